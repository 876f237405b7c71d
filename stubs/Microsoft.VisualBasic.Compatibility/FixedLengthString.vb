' Stands in for VB6.FixedLengthString of the VB6 upgrade library: a string kept at a fixed length,
' padded with spaces or cut, as VB6's String * n was.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Class FixedLengthString

        Private m_Length As Integer
        Private m_Value As String

        Public Sub New(ByVal MaxChars As Integer)
            m_Length = MaxChars
            m_Value = New String(ChrW(0), MaxChars)
        End Sub

        Public Property Value() As String
            Get
                Return m_Value
            End Get
            Set(ByVal v As String)
                If v Is Nothing Then v = ""
                m_Value = If(v.Length >= m_Length, v.Substring(0, m_Length), v.PadRight(m_Length))
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return m_Value
        End Function

    End Class

End Namespace
