' Stand-in for ADODB.Field and ADODB.Fields: the columns of an open Recordset, found by name
' (case-insensitive, as ADO does) or by ordinal; Value reads and writes the current row.

Namespace ADODB

    Public Class Fields
        Implements IEnumerable

        Private ReadOnly mOwner As Recordset
        Private ReadOnly mNames As List(Of String)
        Private ReadOnly mTypes As List(Of String)
        Private ReadOnly mItems As New List(Of Field)

        Friend Sub New(ByVal owner As Recordset, ByVal names As List(Of String), ByVal types As List(Of String))
            mOwner = owner
            mNames = names
            mTypes = types
            For i As Integer = 0 To names.Count - 1
                mItems.Add(New Field(owner, i, names(i)))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        ''' <summary>A field by ordinal or name; a missing one raises ADO's error 3265.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return JetSql.FindItem(mItems, Function(f) f.Name, Index)
            End Get
        End Property

        Friend Function NameAt(ByVal i As Integer) As String
            Return mNames(i)
        End Function

        Friend Function TypeAt(ByVal i As Integer) As String
            Return mTypes(i)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' One column of the current row. It converts as its Value does, so code that reads
    ''' rs("Name") without .Value gets the value, as ADO's default property gives.
    ''' </summary>
    Public Class Field
        Implements IConvertible

        Private ReadOnly mOwner As Recordset
        Private ReadOnly mIndex As Integer
        Private ReadOnly mName As String

        Friend Sub New(ByVal owner As Recordset, ByVal index As Integer, ByVal name As String)
            mOwner = owner
            mIndex = index
            mName = name
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property

        Public Property Value As Object
            Get
                Return mOwner.GetFieldValue(mIndex)
            End Get
            Set(ByVal v As Object)
                mOwner.SetFieldValue(mIndex, v)
            End Set
        End Property

        ''' <summary>The ADO DataTypeEnum of the column (202 text, 203 memo, 3 long, 7 date, 11 yes/no...).</summary>
        Public ReadOnly Property Type As Integer
            Get
                Return JetSql.AdoType(mOwner.Fields.TypeAt(mIndex), mOwner.SampleValue(mIndex))
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Convert.ToString(Value, CultureInfo.CurrentCulture)
        End Function

        Private Function ConvertibleValue() As IConvertible
            Dim o As Object = Value
            If TypeOf o Is IConvertible Then Return DirectCast(o, IConvertible)
            Throw New InvalidCastException()
        End Function

        Public Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            Return Convert.GetTypeCode(Value)
        End Function
        Public Function ToBoolean(ByVal p As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Return ConvertibleValue().ToBoolean(p)
        End Function
        Public Function ToByte(ByVal p As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return ConvertibleValue().ToByte(p)
        End Function
        Public Function ToChar(ByVal p As IFormatProvider) As Char Implements IConvertible.ToChar
            Return ConvertibleValue().ToChar(p)
        End Function
        Public Function ToDateTime(ByVal p As IFormatProvider) As Date Implements IConvertible.ToDateTime
            Return ConvertibleValue().ToDateTime(p)
        End Function
        Public Function ToDecimal(ByVal p As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return ConvertibleValue().ToDecimal(p)
        End Function
        Public Function ToDouble(ByVal p As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return ConvertibleValue().ToDouble(p)
        End Function
        Public Function ToInt16(ByVal p As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return ConvertibleValue().ToInt16(p)
        End Function
        Public Function ToInt32(ByVal p As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return ConvertibleValue().ToInt32(p)
        End Function
        Public Function ToInt64(ByVal p As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return ConvertibleValue().ToInt64(p)
        End Function
        Public Function ToSByte(ByVal p As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return ConvertibleValue().ToSByte(p)
        End Function
        Public Function ToSingle(ByVal p As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return ConvertibleValue().ToSingle(p)
        End Function
        Public Function ToString1(ByVal p As IFormatProvider) As String Implements IConvertible.ToString
            Return ConvertibleValue().ToString(p)
        End Function
        Public Function ToType(ByVal t As System.Type, ByVal p As IFormatProvider) As Object Implements IConvertible.ToType
            Return ConvertibleValue().ToType(t, p)
        End Function
        Public Function ToUInt16(ByVal p As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return ConvertibleValue().ToUInt16(p)
        End Function
        Public Function ToUInt32(ByVal p As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return ConvertibleValue().ToUInt32(p)
        End Function
        Public Function ToUInt64(ByVal p As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return ConvertibleValue().ToUInt64(p)
        End Function

    End Class

End Namespace
