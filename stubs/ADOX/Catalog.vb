' Stand-in for the COM library ADOX (ProgIds "ADOX.Catalog", "ADOX.Table", "ADOX.Column"):
' Catalog.Create makes the database file a Jet connection string names (kept as SQLite), and
' Tables lists, adds and drops its tables through the ADODB stand-in's connection.

Namespace ADOX

    <ComVisible(True), ProgId("ADOX.Catalog")>
    Public Class Catalog

        Private mConnection As ADODB.Connection

        ''' <summary>Makes a new, empty database; an existing file raises "Database already exists."</summary>
        Public Function Create(ByVal ConnectString As String) As Object
            Dim keys = ADODB.JetSql.ParseConnectionString(ConnectString)
            Dim provider As String = Nothing
            keys.TryGetValue("Provider", provider)
            If ADODB.JetSql.IsSqlServerProvider(provider) Then
                Throw ADODB.JetSql.Fail(ADODB.JetSql.E_FAIL, "[DBNETLIB][ConnectionOpen (Connect()).]SQL Server does not exist or access denied.")
            End If
            Dim path As String = Nothing
            If Not keys.TryGetValue("Data Source", path) OrElse String.IsNullOrEmpty(path) Then
                Throw ADODB.JetSql.Fail(ADODB.JetSql.E_FAIL, "Could not find installable ISAM.")
            End If
            If IO.File.Exists(ADODB.JetSql.FindFile(path)) Then Throw ADODB.JetSql.Fail(-2147217897, "Database already exists.")
            Dim dir As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(path))
            If Not IO.Directory.Exists(dir) Then Throw ADODB.JetSql.Fail(ADODB.JetSql.E_FAIL, "'" & path & "' is not a valid path.  Make sure that the path name is spelled correctly and that you are connected to the server on which the file resides.")
            Using cn As SqliteConnection = ADODB.JetSql.OpenFile(path)
                Using cmd As SqliteCommand = cn.CreateCommand()
                    ' Writes the file header, so the new file is a database even with no table.
                    cmd.CommandText = "PRAGMA user_version = 1"
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Dim result As New ADODB.Connection()
            result.Open(ConnectString)
            mConnection = result
            Return result
        End Function

        ''' <summary>An open ADODB.Connection, or a connection string to open one.</summary>
        Public Property ActiveConnection As Object
            Get
                Return mConnection
            End Get
            Set(ByVal value As Object)
                If TypeOf value Is ADODB.Connection Then
                    mConnection = DirectCast(value, ADODB.Connection)
                Else
                    Dim cn As New ADODB.Connection()
                    cn.Open(CStr(value))
                    mConnection = cn
                End If
            End Set
        End Property

        Public ReadOnly Property Tables As Tables
            Get
                If mConnection Is Nothing Then Throw ADODB.JetSql.Fail(-2146825037, "Operation is not allowed on an object referencing a closed or invalid connection.")
                Return New Tables(mConnection)
            End Get
        End Property

    End Class

    <ComVisible(True), ProgId("ADOX.Table")>
    Public Class Table

        Private ReadOnly mColumns As New Columns()

        Public Property Name As String = ""

        ''' <summary>"TABLE", "SYSTEM TABLE" or "VIEW", as ADOX reports.</summary>
        Public Property Type As String = "TABLE"

        Public ReadOnly Property Columns As Columns
            Get
                Return mColumns
            End Get
        End Property

    End Class

    <ComVisible(True), ProgId("ADOX.Column")>
    Public Class Column
        Public Property Name As String = ""
        ''' <summary>ADO DataTypeEnum; adVarWChar (202) by default.</summary>
        Public Property Type As Integer = 202
        Public Property DefinedSize As Integer
    End Class

    Public Class Columns
        Implements IEnumerable

        Private ReadOnly mItems As New List(Of Column)

        Public Sub Append(ByVal Item As Object, Optional ByVal Type As Integer = 202, Optional ByVal DefinedSize As Integer = 0)
            If TypeOf Item Is Column Then
                mItems.Add(DirectCast(Item, Column))
            Else
                mItems.Add(New Column() With {.Name = CStr(Item), .Type = Type, .DefinedSize = DefinedSize})
            End If
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Column
            Get
                Return ADODB.JetSql.FindItem(mItems, Function(c) c.Name, Index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function

    End Class

    ''' <summary>The tables of the catalog's database, read when the collection is asked for.</summary>
    Public Class Tables
        Implements IEnumerable

        Private ReadOnly mConnection As ADODB.Connection
        Private ReadOnly mItems As New List(Of Table)

        Friend Sub New(ByVal connection As ADODB.Connection)
            mConnection = connection
            Using cmd As SqliteCommand = connection.NewCommand("SELECT name, type FROM sqlite_master WHERE type IN ('table', 'view') ORDER BY name", Nothing)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        Dim name As String = r.GetString(0)
                        Dim kind As String = If(r.GetString(1) = "view", "VIEW", If(name.StartsWith("sqlite_", StringComparison.OrdinalIgnoreCase), "SYSTEM TABLE", "TABLE"))
                        Dim t As New Table() With {.Name = name, .Type = kind}
                        Using cols As SqliteCommand = connection.NewCommand("PRAGMA table_info([" & name & "])", Nothing)
                            Using c As SqliteDataReader = cols.ExecuteReader()
                                While c.Read()
                                    t.Columns.Append(New Column() With {.Name = c.GetString(1), .Type = ADODB.JetSql.AdoType(Convert.ToString(c.GetValue(2)), Nothing)})
                                End While
                            End Using
                        End Using
                        mItems.Add(t)
                    End While
                End Using
            End Using
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Table
            Get
                Return ADODB.JetSql.FindItem(mItems, Function(t) t.Name, Index)
            End Get
        End Property

        ''' <summary>Creates the table with its appended columns (Jet types from their DataTypeEnum).</summary>
        Public Sub Append(ByVal Item As Object)
            Dim t As Table = DirectCast(Item, Table)
            Dim defs As New List(Of String)
            For Each c As Column In t.Columns
                defs.Add("[" & c.Name & "] " & JetTypeName(c))
            Next
            mConnection.Execute("CREATE TABLE [" & t.Name & "] (" & String.Join(", ", defs) & ")", Nothing, 128)
            mItems.Add(t)
        End Sub

        Public Sub Delete(ByVal Item As Object)
            Dim name As String = If(TypeOf Item Is Table, DirectCast(Item, Table).Name, CStr(Item))
            mConnection.Execute("DROP TABLE [" & name & "]", Nothing, 128)
            mItems.RemoveAll(Function(t) String.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase))
        End Sub

        Private Shared Function JetTypeName(ByVal c As Column) As String
            Select Case c.Type
                Case 2 : Return "SHORT"
                Case 3 : Return "LONG"
                Case 4 : Return "SINGLE"
                Case 5 : Return "DOUBLE"
                Case 6 : Return "CURRENCY"
                Case 7, 133, 134, 135 : Return "DATETIME"
                Case 11 : Return "YESNO"
                Case 17 : Return "BYTE"
                Case 72 : Return "GUID"
                Case 128, 204 : Return "BINARY"
                Case 131 : Return "DECIMAL"
                Case 201, 203 : Return "MEMO"
                Case 205 : Return "LONGBINARY"
                Case Else : Return "TEXT" & If(c.DefinedSize > 0, "(" & c.DefinedSize & ")", "")
            End Select
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function

    End Class

End Namespace
