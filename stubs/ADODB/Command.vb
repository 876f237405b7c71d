' Stand-in for ADODB.Command (COM ProgId "ADODB.Command") with its Parameters: CommandText with
' ? placeholders runs on the ActiveConnection with the appended parameter values in order.

Namespace ADODB

    <ComVisible(True), ProgId("ADODB.Command")>
    Public Class Command

        Private mConnection As Connection
        Private ReadOnly mParameters As New Parameters()

        Public Property CommandText As String = ""

        ''' <summary>adCmdText (1) and adCmdUnknown (8) run the text; adCmdTable (2) reads the named table.</summary>
        Public Property CommandType As Integer = 8

        Public Property ActiveConnection As Object
            Get
                Return mConnection
            End Get
            Set(ByVal value As Object)
                If value Is Nothing OrElse TypeOf value Is Connection Then
                    mConnection = DirectCast(value, Connection)
                ElseIf TypeOf value Is String Then
                    Dim cn As New Connection()
                    cn.Open(CStr(value))
                    mConnection = cn
                Else
                    Throw JetSql.Fail(-2146825287, "Arguments are of the wrong type, are out of acceptable range, or are in conflict with one another.")
                End If
            End Set
        End Property

        Public ReadOnly Property Parameters As Parameters
            Get
                Return mParameters
            End Get
        End Property

        Public Function CreateParameter(Optional ByVal Name As String = "", Optional ByVal Type As Integer = 0, Optional ByVal Direction As Integer = 1, Optional ByVal Size As Integer = 0, Optional ByVal Value As Object = Nothing) As Parameter
            Return New Parameter() With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
        End Function

        ''' <summary>Runs CommandText; Parameters (an array) replaces the appended values for this run.</summary>
        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Parameters As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            If mConnection Is Nothing OrElse mConnection.State = 0 Then
                Throw JetSql.Fail(-2146824582, "The connection cannot be used to perform this operation. It is either closed or invalid in this context.")
            End If
            Dim values As New List(Of Object)
            If TypeOf Parameters Is Array Then
                For Each v As Object In DirectCast(Parameters, Array)
                    values.Add(v)
                Next
            Else
                For Each p As Parameter In mParameters
                    values.Add(p.Value)
                Next
            End If
            Dim text As String = CommandText
            If CommandType = 2 Then text = "SELECT * FROM [" & text.Trim("["c, "]"c) & "]"
            Return mConnection.Run(text, values, RecordsAffected, Options)
        End Function

    End Class

    Public Class Parameter
        Public Property Name As String = ""
        ''' <summary>ADO DataTypeEnum (202 adVarWChar...).</summary>
        Public Property Type As Integer
        ''' <summary>adParamInput (1).</summary>
        Public Property Direction As Integer = 1
        Public Property Size As Integer
        Public Property Value As Object
    End Class

    Public Class Parameters
        Implements IEnumerable

        Private ReadOnly mItems As New List(Of Parameter)

        Public Sub Append(ByVal Item As Object)
            mItems.Add(DirectCast(Item, Parameter))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Parameter
            Get
                Return JetSql.FindItem(mItems, Function(p) p.Name, Index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function

    End Class

End Namespace
