' Stands in for the Visual Basic Power Packs shapes (ShapeContainer, Shape, LineShape, RectangleShape):
' a container control that draws the lines and rectangles the designers give it on its parent's background.

Namespace Microsoft.VisualBasic.PowerPacks

    Public Class ShapeContainer
        Inherits Control

        Private ReadOnly m_Shapes As ShapeCollection
        Private m_LaidOutSize As Size

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint Or
                     ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.Transparent
            m_Shapes = New ShapeCollection(Me)
            m_LaidOutSize = Size
        End Sub

        Public ReadOnly Property Shapes() As ShapeCollection
            Get
                Return m_Shapes
            End Get
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each s As Shape In m_Shapes
                If s.Visible Then s.DrawOn(e.Graphics)
            Next
        End Sub

        ' Anchored shapes follow the container's edges as controls do.
        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            Dim dx As Integer = Width - m_LaidOutSize.Width
            Dim dy As Integer = Height - m_LaidOutSize.Height
            m_LaidOutSize = Size
            If dx <> 0 OrElse dy <> 0 Then
                For Each s As Shape In m_Shapes
                    s.FollowAnchor(dx, dy)
                Next
            End If
            MyBase.OnResize(e)
        End Sub

    End Class

    Public Class ShapeCollection
        Inherits System.Collections.ObjectModel.Collection(Of Shape)

        Private ReadOnly m_Owner As ShapeContainer

        Friend Sub New(ByVal Owner As ShapeContainer)
            m_Owner = Owner
        End Sub

        Public Sub AddRange(ByVal Shapes() As Shape)
            For Each s As Shape In Shapes
                Add(s)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Shape)
            MyBase.InsertItem(index, item)
            item.SetParent(m_Owner)
            m_Owner.Invalidate()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Me(index).SetParent(Nothing)
            MyBase.RemoveItem(index)
            m_Owner.Invalidate()
        End Sub

    End Class

    Public MustInherit Class Shape
        Inherits System.ComponentModel.Component

        Private m_Parent As ShapeContainer
        Private m_BorderColor As Color = SystemColors.WindowText
        Private m_BorderWidth As Integer = 1
        Private m_Visible As Boolean = True

        Public Property Name As String
        Public Property Enabled As Boolean = True
        Public Property Anchor As AnchorStyles = AnchorStyles.Top Or AnchorStyles.Left

        Public Property Parent() As ShapeContainer
            Get
                Return m_Parent
            End Get
            Set(ByVal value As ShapeContainer)
                If value Is m_Parent Then Exit Property
                If m_Parent IsNot Nothing Then m_Parent.Shapes.Remove(Me)
                If value IsNot Nothing Then value.Shapes.Add(Me)
            End Set
        End Property

        Friend Sub SetParent(ByVal Container As ShapeContainer)
            m_Parent = Container
        End Sub

        Public Property BorderColor() As Color
            Get
                Return m_BorderColor
            End Get
            Set(ByVal value As Color)
                m_BorderColor = value
                Invalidate()
            End Set
        End Property

        Public Property BorderWidth() As Integer
            Get
                Return m_BorderWidth
            End Get
            Set(ByVal value As Integer)
                m_BorderWidth = value
                Invalidate()
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                m_Visible = value
                Invalidate()
            End Set
        End Property

        Public Sub Invalidate()
            If m_Parent IsNot Nothing Then m_Parent.Invalidate()
        End Sub

        Friend MustOverride Sub DrawOn(ByVal g As Graphics)

        Friend MustOverride Sub FollowAnchor(ByVal dx As Integer, ByVal dy As Integer)

        ' How far a shape's near and far edges move when its container grows by delta along one axis.
        Protected Shared Sub AnchorMoves(ByVal nearAnchored As Boolean, ByVal farAnchored As Boolean, ByVal delta As Integer,
                                         ByRef nearMove As Integer, ByRef farMove As Integer)
            If farAnchored AndAlso nearAnchored Then
                nearMove = 0 : farMove = delta
            ElseIf farAnchored Then
                nearMove = delta : farMove = delta
            ElseIf Not nearAnchored Then
                nearMove = delta \ 2 : farMove = delta \ 2
            Else
                nearMove = 0 : farMove = 0
            End If
        End Sub

    End Class

    Public Class LineShape
        Inherits Shape

        Private m_X1, m_Y1, m_X2, m_Y2 As Integer

        Public Sub New()
        End Sub

        Public Sub New(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
            m_X1 = x1 : m_Y1 = y1 : m_X2 = x2 : m_Y2 = y2
        End Sub

        Public Property X1() As Integer
            Get
                Return m_X1
            End Get
            Set(ByVal value As Integer)
                m_X1 = value : Invalidate()
            End Set
        End Property

        Public Property Y1() As Integer
            Get
                Return m_Y1
            End Get
            Set(ByVal value As Integer)
                m_Y1 = value : Invalidate()
            End Set
        End Property

        Public Property X2() As Integer
            Get
                Return m_X2
            End Get
            Set(ByVal value As Integer)
                m_X2 = value : Invalidate()
            End Set
        End Property

        Public Property Y2() As Integer
            Get
                Return m_Y2
            End Get
            Set(ByVal value As Integer)
                m_Y2 = value : Invalidate()
            End Set
        End Property

        Friend Overrides Sub DrawOn(ByVal g As Graphics)
            Using p As New Pen(BorderColor, BorderWidth)
                g.DrawLine(p, m_X1, m_Y1, m_X2, m_Y2)
            End Using
        End Sub

        Friend Overrides Sub FollowAnchor(ByVal dx As Integer, ByVal dy As Integer)
            Dim nearX, farX, nearY, farY As Integer
            AnchorMoves((Anchor And AnchorStyles.Left) <> 0, (Anchor And AnchorStyles.Right) <> 0, dx, nearX, farX)
            AnchorMoves((Anchor And AnchorStyles.Top) <> 0, (Anchor And AnchorStyles.Bottom) <> 0, dy, nearY, farY)
            If m_X1 <= m_X2 Then m_X1 += nearX : m_X2 += farX Else m_X2 += nearX : m_X1 += farX
            If m_Y1 <= m_Y2 Then m_Y1 += nearY : m_Y2 += farY Else m_Y2 += nearY : m_Y1 += farY
        End Sub

    End Class

    Public Class RectangleShape
        Inherits Shape

        Private m_Bounds As Rectangle

        Public Sub New()
        End Sub

        Public Property Location() As Point
            Get
                Return m_Bounds.Location
            End Get
            Set(ByVal value As Point)
                m_Bounds.Location = value : Invalidate()
            End Set
        End Property

        Public Property Size() As Size
            Get
                Return m_Bounds.Size
            End Get
            Set(ByVal value As Size)
                m_Bounds.Size = value : Invalidate()
            End Set
        End Property

        Friend Overrides Sub DrawOn(ByVal g As Graphics)
            Using p As New Pen(BorderColor, BorderWidth)
                g.DrawRectangle(p, m_Bounds)
            End Using
        End Sub

        Friend Overrides Sub FollowAnchor(ByVal dx As Integer, ByVal dy As Integer)
            Dim nearX, farX, nearY, farY As Integer
            AnchorMoves((Anchor And AnchorStyles.Left) <> 0, (Anchor And AnchorStyles.Right) <> 0, dx, nearX, farX)
            AnchorMoves((Anchor And AnchorStyles.Top) <> 0, (Anchor And AnchorStyles.Bottom) <> 0, dy, nearY, farY)
            m_Bounds = Rectangle.FromLTRB(m_Bounds.Left + nearX, m_Bounds.Top + nearY, m_Bounds.Right + farX, m_Bounds.Bottom + farY)
        End Sub

    End Class

End Namespace
