' Stands in for the control arrays of the VB6 upgrade library (VB6.ButtonArray, GroupBoxArray,
' RadioButtonArray): components the designer fills with SetIndex, indexed like VB6 control arrays, that
' raise their controls' events with the control as sender.

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public MustInherit Class BaseControlArray(Of T As Control)
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly m_Controls As New SortedDictionary(Of Short, T)()

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal Container As IContainer)
            If Container IsNot Nothing Then Container.Add(Me)
        End Sub

        ''' <summary>Puts the control at the index and hands its events on to the array's.</summary>
        Public Sub SetIndex(ByVal o As T, ByVal Index As Short)
            If m_Controls.ContainsKey(Index) AndAlso m_Controls(Index) Is o Then Exit Sub
            Dim old As Short = GetIndexOrNone(o)
            If old >= 0 Then m_Controls.Remove(old) Else HookUpControlEvents(o)
            m_Controls(Index) = o
        End Sub

        Private Function GetIndexOrNone(ByVal o As T) As Short
            For Each kv As KeyValuePair(Of Short, T) In m_Controls
                If kv.Value Is o Then Return kv.Key
            Next
            Return -1
        End Function

        Public Function GetIndex(ByVal o As T) As Short
            Dim i As Short = GetIndexOrNone(o)
            If i < 0 Then Throw New ArgumentException("The control is not in this control array.")
            Return i
        End Function

        Default Public ReadOnly Property Item(ByVal Index As Short) As T
            Get
                Dim c As T = Nothing
                If Not m_Controls.TryGetValue(Index, c) Then Throw New IndexOutOfRangeException("Control array element " & Index & " doesn't exist.")
                Return c
            End Get
        End Property

        Public Function Count() As Short
            Return CShort(m_Controls.Count)
        End Function

        Public Function UBound() As Short
            If m_Controls.Count = 0 Then Return -1
            Return m_Controls.Keys.Last()
        End Function

        Protected MustOverride Sub HookUpControlEvents(ByVal o As T)

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

    Public Class ButtonArray
        Inherits BaseControlArray(Of Button)

        Public Event Click As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub HookUpControlEvents(ByVal o As Button)
            AddHandler o.Click, Sub(sender, e) RaiseEvent Click(sender, e)
        End Sub

    End Class

    Public Class GroupBoxArray
        Inherits BaseControlArray(Of GroupBox)

        Public Sub New()
        End Sub

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub HookUpControlEvents(ByVal o As GroupBox)
        End Sub

    End Class

    Public Class RadioButtonArray
        Inherits BaseControlArray(Of RadioButton)

        Public Event CheckedChanged As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub HookUpControlEvents(ByVal o As RadioButton)
            AddHandler o.CheckedChanged, Sub(sender, e) RaiseEvent CheckedChanged(sender, e)
        End Sub

    End Class

End Namespace
