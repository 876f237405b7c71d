' Stand-in for the Jet OLE DB provider through System.Data.OleDb (OleDbConnection, OleDbCommand,
' OleDbDataAdapter), which Mono does not implement. It cannot be an assembly of its own, since Mono's
' System.Data holds these names: one copy of this source is compiled into each part that uses
' OleDb, and Visual Basic takes the type of the part's own sources. It reads the Jet files through
' the ADODB stand-in (stubs/ADODB), which keeps them as SQLite databases and translates the Jet SQL.
' Only the members the parts call are here.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements Global.System.IDisposable

        Friend ReadOnly Ado As New Global.ADODB.Connection()

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Ado.ConnectionString = connectionString
        End Sub

        Public Property ConnectionString As String
            Get
                Return Ado.ConnectionString
            End Get
            Set(ByVal value As String)
                Ado.ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Ado.State = 1, ConnectionState.Open, ConnectionState.Closed)
            End Get
        End Property

        Public Sub Open()
            Ado.Open()
        End Sub

        ''' <summary>Closing a closed connection does nothing, as OleDb gives.</summary>
        Public Sub Close()
            If Ado.State = 1 Then Ado.Close()
        End Sub

        Public Sub Dispose() Implements Global.System.IDisposable.Dispose
            Close()
        End Sub

    End Class

    Public Class OleDbCommand

        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection()

        ''' <summary>Runs CommandText on the open Connection; ? placeholders take the parameters by position.</summary>
        Friend Function Run() As Global.ADODB.Recordset
            Dim cmd As New Global.ADODB.Command()
            cmd.ActiveConnection = Connection.Ado
            cmd.CommandText = CommandText
            For Each p As OleDbParameter In Parameters
                cmd.Parameters.Append(cmd.CreateParameter(p.ParameterName, , , , p.Value))
            Next
            Return cmd.Execute()
        End Function

    End Class

    Public Class OleDbParameter
        Public Property ParameterName As String
        Public Property Value As Object
    End Class

    Public Class OleDbParameterCollection
        Inherits Global.System.Collections.ObjectModel.Collection(Of OleDbParameter)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Dim p As New OleDbParameter With {.ParameterName = parameterName, .Value = value}
            Add(p)
            Return p
        End Function
    End Class

    Public Class OleDbDataAdapter
        Implements Global.System.IDisposable

        Public Property SelectCommand As OleDbCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand With {.CommandText = selectCommandText, .Connection = selectConnection}
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnectionString As String)
            Me.New(selectCommandText, New OleDbConnection(selectConnectionString))
        End Sub

        ''' <summary>Fills dataSet's table srcTable ("Table" when not named), made when missing; returns the rows added.</summary>
        Public Function Fill(ByVal dataSet As DataSet, Optional ByVal srcTable As String = "Table") As Integer
            If Not dataSet.Tables.Contains(srcTable) Then dataSet.Tables.Add(srcTable)
            Return Fill(dataSet.Tables(srcTable))
        End Function

        ''' <summary>Runs SelectCommand and appends its rows; a closed connection is opened for the read and closed again.</summary>
        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Dim cn As OleDbConnection = SelectCommand.Connection
            Dim wasClosed As Boolean = (cn.State = ConnectionState.Closed)
            If wasClosed Then cn.Open()
            Try
                Return Fill(dataTable, SelectCommand.Run())
            Finally
                If wasClosed Then cn.Close()
            End Try
        End Function

        ''' <summary>
        ''' Appends the rows of an ADODB Recordset from its current row on. Columns are matched by
        ''' name and added when missing; a repeated name takes a number (Name1, Name2...).
        ''' </summary>
        Public Function Fill(ByVal dataTable As DataTable, ByVal ADODBRecordSet As Object) As Integer
            Dim rs As Global.ADODB.Recordset = DirectCast(ADODBRecordSet, Global.ADODB.Recordset)
            Dim targets As New Global.System.Collections.Generic.List(Of DataColumn)
            For Each f As Global.ADODB.Field In rs.Fields
                Dim name As String = f.Name
                Dim k As Integer = 0
                While targets.Exists(Function(c) String.Equals(c.ColumnName, name, Global.System.StringComparison.OrdinalIgnoreCase))
                    k += 1
                    name = f.Name & k
                End While
                If Not dataTable.Columns.Contains(name) Then dataTable.Columns.Add(name, ClrType(f.Type))
                targets.Add(dataTable.Columns(name))
            Next
            Dim count As Integer = 0
            While Not rs.EOF
                Dim row As DataRow = dataTable.NewRow()
                For i As Integer = 0 To targets.Count - 1
                    row(targets(i)) = rs.Fields(i).Value
                Next
                dataTable.Rows.Add(row)
                count += 1
                rs.MoveNext()
            End While
            Return count
        End Function

        ''' <summary>The .NET type OleDb gives for an ADO column type.</summary>
        Private Shared Function ClrType(ByVal adoType As Integer) As Global.System.Type
            Select Case adoType
                Case 2 : Return GetType(Short)
                Case 3 : Return GetType(Integer)
                Case 4 : Return GetType(Single)
                Case 5 : Return GetType(Double)
                Case 6, 131 : Return GetType(Decimal)
                Case 7 : Return GetType(Date)
                Case 11 : Return GetType(Boolean)
                Case 17 : Return GetType(Byte)
                Case 202, 203 : Return GetType(String)
                Case Else : Return GetType(Object)
            End Select
        End Function

        Public Sub Dispose() Implements Global.System.IDisposable.Dispose
        End Sub

    End Class

End Namespace
