Namespace Styling
Class BorderAppearance

    Private _borderLineColor As Color = Drawing.SystemColors.Control

    Public Property BorderLineColor() As Color
        Get
            BorderLineColor = _borderLineColor
        End Get
        Set(ByVal Value As Color)
            _borderLineColor = Value
        End Set
    End Property
End Class
End Namespace
