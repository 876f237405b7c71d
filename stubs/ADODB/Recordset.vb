' Stand-in for ADODB.Recordset (COM ProgId "ADODB.Recordset"). The rows of the query are read
' from the SQLite file when the recordset opens; AddNew/Update/Delete write straight back to the
' table the query reads (a single-table SELECT), addressing each row by its SQLite rowid.

Namespace ADODB

    <ComVisible(True), ProgId("ADODB.Recordset")>
    Public Class Recordset

        Private Const RowIdColumn As String = "__adodb_rowid"

        ' Single-table SELECT whose rows can be written back (no DISTINCT, JOIN, GROUP BY or UNION).
        Private Shared ReadOnly SingleTable As New Regex( _
            "^\s*SELECT\s+(?!DISTINCT\b)(?<cols>.+?)\s+FROM\s+(?<table>\[[^\]]+\]|[A-Za-z_][\w]*)\s*(?:(?:WHERE|ORDER\s+BY)\b(?<rest>.*))?;?\s*$", _
            RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private Shared ReadOnly NotUpdatable As New Regex("\b(JOIN|UNION|GROUP\s+BY)\b", RegexOptions.IgnoreCase)
        Private Shared ReadOnly Aggregate As New Regex("\b(COUNT|SUM|AVG|MIN|MAX|FIRST|LAST)\s*\(|\bSELECT\b", RegexOptions.IgnoreCase)

        Private mConnection As Connection
        Private mOpen As Boolean
        Private mSource As String
        Private mParameters As IList(Of Object)
        Private mTable As String
        Private mFields As Fields
        Private mRows As New List(Of Object())
        Private mRowIds As New List(Of Long)
        Private mDeleted As New List(Of Boolean)
        Private mPos As Integer
        ' 0 none, 1 editing the current row, 2 adding a new row.
        Private mEditMode As Integer
        Private mEditValues As Object()
        Private mEditSet As Boolean()
        Private mPosBeforeAdd As Integer
        Private mCursorType As Integer = 0
        Private mLockType As Integer = 1
        Private mCursorLocation As Integer = 2

        Public Property CursorType As Integer
            Get
                Return mCursorType
            End Get
            Set(ByVal value As Integer)
                EnsureClosed()
                mCursorType = value
            End Set
        End Property

        Public Property LockType As Integer
            Get
                Return mLockType
            End Get
            Set(ByVal value As Integer)
                EnsureClosed()
                mLockType = value
            End Set
        End Property

        Public Property CursorLocation As Integer
            Get
                Return mCursorLocation
            End Get
            Set(ByVal value As Integer)
                EnsureClosed()
                mCursorLocation = value
            End Set
        End Property

        ''' <summary>A Connection, or a connection string that opens a new one.</summary>
        Public Property ActiveConnection As Object
            Get
                Return mConnection
            End Get
            Set(ByVal value As Object)
                If value Is Nothing OrElse TypeOf value Is DBNull Then
                    mConnection = Nothing
                ElseIf TypeOf value Is Connection Then
                    EnsureClosed()
                    mConnection = DirectCast(value, Connection)
                ElseIf TypeOf value Is String Then
                    EnsureClosed()
                    Dim cn As New Connection()
                    cn.Open(CStr(value))
                    mConnection = cn
                Else
                    Throw JetSql.Fail(-2146825287, "Arguments are of the wrong type, are out of acceptable range, or are in conflict with one another.")
                End If
            End Set
        End Property

        Public ReadOnly Property State As Integer
            Get
                Return If(mOpen, 1, 0)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                EnsureOpen()
                Return mPos >= mRows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                EnsureOpen()
                Return mPos < 0 OrElse LiveCount() = 0
            End Get
        End Property

        ''' <summary>-1 for a forward-only server cursor, as ADO gives; the row count otherwise.</summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                EnsureOpen()
                If mCursorType = 0 AndAlso mCursorLocation <> 3 Then Return -1
                Return LiveCount()
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                If mFields Is Nothing Then mFields = New Fields(Me, New List(Of String), New List(Of String))
                Return mFields
            End Get
        End Property

        ''' <summary>rs("Name") reads the Field; rs("Name") = value sets its Value.</summary>
        Default Public Property Item(ByVal Index As Object) As Object
            Get
                Return Fields(Index)
            End Get
            Set(ByVal value As Object)
                Fields(Index).Value = value
            End Set
        End Property

        Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal CursorType As Integer = -1, Optional ByVal LockType As Integer = -1, Optional ByVal Options As Integer = -1)
            If mOpen Then Throw JetSql.Fail(-2146824583, "Operation is not allowed when the object is open.")
            If ActiveConnection IsNot Nothing AndAlso Not TypeOf ActiveConnection Is Reflection.Missing Then Me.ActiveConnection = ActiveConnection
            If CursorType <> -1 Then mCursorType = CursorType
            If LockType <> -1 Then mLockType = LockType
            If mConnection Is Nothing OrElse mConnection.State = 0 Then
                Throw JetSql.Fail(-2146824582, "The connection cannot be used to perform this operation. It is either closed or invalid in this context.")
            End If
            If Source Is Nothing OrElse TypeOf Source Is Reflection.Missing Then
                Throw JetSql.Fail(-2146824571, "The Source property has not been set.")
            End If
            Dim text As String = CStr(Source).Trim()
            ' A table name (adCmdTable, or a bare name) reads the whole table.
            If (Options <> -1 AndAlso (Options And 2) <> 0) OrElse Regex.IsMatch(text, "^(\[[^\]]+\]|[A-Za-z_]\w*)$") Then
                If Not text.StartsWith("[") Then text = "[" & text & "]"
                text = "SELECT * FROM " & text
            End If
            Load(mConnection, text, mCursorType, mLockType, Nothing)
        End Sub

        Friend Shared Function ReturnsRows(ByVal sql As String) As Boolean
            Return Regex.IsMatch(sql, "^\s*\(*\s*(SELECT|PRAGMA|WITH|VALUES)\b", RegexOptions.IgnoreCase)
        End Function

        Friend Sub Load(ByVal cn As Connection, ByVal commandText As String, ByVal cursorType As Integer, ByVal lockType As Integer, ByVal parameters As IList(Of Object))
            mConnection = cn
            mCursorType = cursorType
            mLockType = lockType
            mSource = commandText
            mParameters = parameters
            Fill()
        End Sub

        Private Sub Fill()
            Dim sql As String = JetSql.Translate(mSource)
            If sql Is Nothing OrElse Not ReturnsRows(sql) Then
                mConnection.NonQuery(sql, mParameters)
                Return
            End If
            mTable = Nothing
            Dim m As Match = SingleTable.Match(sql)
            If mLockType <> 1 AndAlso m.Success AndAlso Not NotUpdatable.IsMatch(sql) AndAlso Not Aggregate.IsMatch(m.Groups("cols").Value) Then
                Dim withId As String = sql.Substring(0, m.Groups("cols").Index) & "_rowid_ AS " & RowIdColumn & ", " & sql.Substring(m.Groups("cols").Index)
                Try
                    Read(withId)
                    mTable = m.Groups("table").Value
                Catch ex As SqliteException
                    mTable = Nothing
                End Try
            End If
            If mTable Is Nothing Then
                Try
                    Read(sql)
                Catch ex As SqliteException
                    Throw JetSql.FromSqlite(ex)
                End Try
            End If
            mPos = 0
            mEditMode = 0
            mOpen = True
        End Sub

        Private Sub Read(ByVal sql As String)
            Dim names As New List(Of String)
            Dim types As New List(Of String)
            Dim rows As New List(Of Object())
            Dim ids As New List(Of Long)
            Using cmd As SqliteCommand = mConnection.NewCommand(sql, mParameters)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    Dim idAt As Integer = -1
                    For i As Integer = 0 To r.FieldCount - 1
                        If r.GetName(i) = RowIdColumn Then
                            idAt = i
                        Else
                            names.Add(r.GetName(i))
                            types.Add(r.GetDataTypeName(i))
                        End If
                    Next
                    While r.Read()
                        Dim values(names.Count - 1) As Object
                        Dim k As Integer = 0
                        For i As Integer = 0 To r.FieldCount - 1
                            If i = idAt Then
                                ids.Add(If(r.IsDBNull(i), -1L, Convert.ToInt64(r.GetValue(i))))
                            Else
                                values(k) = JetSql.FromStore(types(k), RawValue(r, i))
                                k += 1
                            End If
                        Next
                        If idAt < 0 Then ids.Add(-1)
                        rows.Add(values)
                    End While
                End Using
            End Using
            mRows = rows
            mRowIds = ids
            mDeleted = New List(Of Boolean)(New Boolean(rows.Count - 1) {})
            mFields = New Fields(Me, names, types)
        End Sub

        Private Shared Function RawValue(ByVal r As SqliteDataReader, ByVal i As Integer) As Object
            If r.IsDBNull(i) Then Return DBNull.Value
            Try
                Return r.GetValue(i)
            Catch ex As FormatException
                Return DBNull.Value
            Catch ex As InvalidCastException
                Return DBNull.Value
            End Try
        End Function

        Public Sub MoveNext()
            EnsureOpen()
            If mPos >= mRows.Count Then Throw NoCurrentRecord()
            If mEditMode <> 0 Then Update()
            mPos += 1
            While mPos < mRows.Count AndAlso mDeleted(mPos)
                mPos += 1
            End While
        End Sub

        Public Sub AddNew()
            EnsureOpen()
            EnsureUpdatable()
            If mEditMode <> 0 Then Update()
            mPosBeforeAdd = mPos
            mEditValues = New Object(mFields.Count - 1) {}
            For i As Integer = 0 To mEditValues.Length - 1
                mEditValues(i) = DBNull.Value
            Next
            mEditSet = New Boolean(mFields.Count - 1) {}
            mRows.Add(mEditValues)
            mRowIds.Add(-1)
            mDeleted.Add(False)
            mPos = mRows.Count - 1
            mEditMode = 2
        End Sub

        Public Sub Update()
            EnsureOpen()
            If mEditMode = 0 Then Return
            EnsureUpdatable()
            Dim cols As New List(Of String)
            Dim values As New List(Of Object)
            For i As Integer = 0 To mEditSet.Length - 1
                If mEditSet(i) Then
                    cols.Add("[" & mFields.NameAt(i) & "]")
                    values.Add(JetSql.ToStore(mFields.TypeAt(i), mEditValues(i)))
                End If
            Next
            If mEditMode = 2 Then
                Dim sql As String
                If cols.Count = 0 Then
                    sql = "INSERT INTO " & mTable & " DEFAULT VALUES"
                Else
                    sql = "INSERT INTO " & mTable & " (" & String.Join(", ", cols) & ") VALUES (" & String.Join(", ", Enumerable.Repeat("?", cols.Count)) & ")"
                End If
                mConnection.NonQuery(sql, values)
                Using cmd As SqliteCommand = mConnection.NewCommand("SELECT last_insert_rowid()", Nothing)
                    mRowIds(mPos) = Convert.ToInt64(cmd.ExecuteScalar())
                End Using
                Reload(mPos)
            ElseIf cols.Count > 0 Then
                values.Add(mRowIds(mPos))
                mConnection.NonQuery("UPDATE " & mTable & " SET " & String.Join(", ", cols.Select(Function(c) c & " = ?")) & " WHERE _rowid_ = ?", values)
                Reload(mPos)
            End If
            mEditMode = 0
            mEditValues = Nothing
            mEditSet = Nothing
        End Sub

        ''' <summary>Reads a written row back, so defaults and stored forms show as Jet gives them.</summary>
        Private Sub Reload(ByVal pos As Integer)
            Dim values(mFields.Count - 1) As Object
            Using cmd As SqliteCommand = mConnection.NewCommand("SELECT * FROM " & mTable & " WHERE _rowid_ = ?", New Object() {mRowIds(pos)})
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    If r.Read() Then
                        For i As Integer = 0 To mFields.Count - 1
                            values(i) = DBNull.Value
                            For k As Integer = 0 To r.FieldCount - 1
                                If String.Equals(r.GetName(k), mFields.NameAt(i), StringComparison.OrdinalIgnoreCase) Then
                                    values(i) = JetSql.FromStore(r.GetDataTypeName(k), RawValue(r, k))
                                    Exit For
                                End If
                            Next
                        Next
                    End If
                End Using
            End Using
            mRows(pos) = values
        End Sub

        Public Sub CancelUpdate()
            EnsureOpen()
            If mEditMode = 2 Then
                mRows.RemoveAt(mPos)
                mRowIds.RemoveAt(mPos)
                mDeleted.RemoveAt(mPos)
                mPos = mPosBeforeAdd
            End If
            mEditMode = 0
            mEditValues = Nothing
            mEditSet = Nothing
        End Sub

        ''' <summary>Deletes the current row from the table; it stays current until the next move.</summary>
        Public Sub Delete(Optional ByVal AffectRecords As Integer = 1)
            EnsureOpen()
            EnsureUpdatable()
            If mPos < 0 OrElse mPos >= mRows.Count OrElse mDeleted(mPos) Then Throw NoCurrentRecord()
            If mEditMode = 2 Then
                CancelUpdate()
                Return
            End If
            mEditMode = 0
            mConnection.NonQuery("DELETE FROM " & mTable & " WHERE _rowid_ = ?", New Object() {mRowIds(mPos)})
            mDeleted(mPos) = True
        End Sub

        Public Sub Requery(Optional ByVal Options As Integer = -1)
            EnsureOpen()
            mEditMode = 0
            mOpen = False
            Fill()
        End Sub

        Public Sub Close()
            EnsureOpen()
            mOpen = False
            mEditMode = 0
            mRows = New List(Of Object())
            mRowIds = New List(Of Long)
            mDeleted = New List(Of Boolean)
        End Sub

        ' ----- used by Field -----

        Friend Function GetFieldValue(ByVal index As Integer) As Object
            EnsureOpen()
            If mPos < 0 OrElse mPos >= mRows.Count OrElse mDeleted(mPos) Then Throw NoCurrentRecord()
            If mEditMode <> 0 Then Return mEditValues(index)
            Return mRows(mPos)(index)
        End Function

        Friend Sub SetFieldValue(ByVal index As Integer, ByVal value As Object)
            EnsureOpen()
            EnsureUpdatable()
            If mPos < 0 OrElse mPos >= mRows.Count OrElse mDeleted(mPos) Then Throw NoCurrentRecord()
            ' Check the value converts for the column now, as ADO does on assignment.
            JetSql.ToStore(mFields.TypeAt(index), value)
            If mEditMode = 0 Then
                mEditValues = CType(mRows(mPos).Clone(), Object())
                mEditSet = New Boolean(mFields.Count - 1) {}
                mEditMode = 1
            End If
            If value Is Nothing Then value = DBNull.Value
            mEditValues(index) = value
            mEditSet(index) = True
            If mEditMode = 2 Then mRows(mPos) = mEditValues
        End Sub

        Friend Function SampleValue(ByVal index As Integer) As Object
            For Each row As Object() In mRows
                If row(index) IsNot Nothing AndAlso Not TypeOf row(index) Is DBNull Then Return row(index)
            Next
            Return Nothing
        End Function

        ' ----- checks -----

        Private Function LiveCount() As Integer
            Dim n As Integer = 0
            For Each d As Boolean In mDeleted
                If Not d Then n += 1
            Next
            Return n
        End Function

        Private Sub EnsureOpen()
            If Not mOpen Then Throw JetSql.Fail(JetSql.AD_E_OBJECTCLOSED, "Operation is not allowed when the object is closed.")
        End Sub

        Private Sub EnsureClosed()
            If mOpen Then Throw JetSql.Fail(-2146824583, "Operation is not allowed when the object is open.")
        End Sub

        Private Sub EnsureUpdatable()
            If mLockType = 1 Then Throw JetSql.Fail(JetSql.AD_E_NOTUPDATABLE, "Current Recordset does not support updating. This may be a limitation of the provider, or of the selected locktype.")
            If mTable Is Nothing Then Throw JetSql.Fail(JetSql.E_FAIL, "Insufficient key column information for updating or refreshing.")
        End Sub

        Private Shared Function NoCurrentRecord() As Exception
            Return JetSql.Fail(JetSql.AD_E_NOCURRENTRECORD, "Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
        End Function

    End Class

End Namespace
