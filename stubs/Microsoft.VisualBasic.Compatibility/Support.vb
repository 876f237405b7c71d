' Stands in for the Support module of the VB6 upgrade library (Microsoft.VisualBasic.Compatibility.VB6):
' twips/pixels at the screen's DPI, VB6-style Format, list item data and strings, fonts, default buttons.

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Enum MouseButtonConstants As Short
        LeftButton = 1
        RightButton = 2
        MiddleButton = 4
    End Enum

    Public Module Support

        Private m_DpiX As Single
        Private m_DpiY As Single

        ' The screen's resolution, read once; 96 DPI where no display answers.
        Private Sub ReadDpi()
            If m_DpiX > 0 Then Exit Sub
            Try
                Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                    m_DpiX = g.DpiX
                    m_DpiY = g.DpiY
                End Using
            Catch
            End Try
            If m_DpiX <= 0 Then m_DpiX = 96
            If m_DpiY <= 0 Then m_DpiY = 96
        End Sub

        Private Function TwipsPerPixelX() As Single
            ReadDpi()
            Return 1440.0F / m_DpiX
        End Function

        Private Function TwipsPerPixelY() As Single
            ReadDpi()
            Return 1440.0F / m_DpiY
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * TwipsPerPixelX()
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TwipsPerPixelY()
        End Function

        Public Function TwipsToPixelsX(ByVal X As Double) As Double
            Return X / TwipsPerPixelX()
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y / TwipsPerPixelY()
        End Function

        ''' <summary>VB6's Format: the VB6 date tokens (m for month, n or m after h for minutes, h for the
        ''' 24-hour clock unless AM/PM is given, any case) become .NET's, then VB's own Strings.Format does the work.</summary>
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "",
                               Optional ByVal DayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday,
                               Optional ByVal WeekOfYear As FirstWeekOfYear = FirstWeekOfYear.Jan1) As String
            If Expression Is Nothing OrElse TypeOf Expression Is DBNull Then Return ""
            If Style Is Nothing OrElse Style.Length = 0 OrElse Array.IndexOf(NamedStyles, Style.ToLowerInvariant()) >= 0 Then Return Strings.Format(Expression, Style)
            If TypeOf Expression Is String AndAlso IsDateStyle(Style) AndAlso Information.IsDate(Expression) Then
                Expression = CDate(Expression)
            ElseIf TypeOf Expression Is String AndAlso Information.IsNumeric(Expression) Then
                Expression = CDbl(Expression)
            End If
            If TypeOf Expression Is Date Then Style = DateStyleToNet(Style)
            Return Strings.Format(Expression, Style)
        End Function

        Private ReadOnly NamedStyles As String() = {"general date", "long date", "medium date", "short date", "long time", "medium time", "short time",
                                                     "general number", "currency", "fixed", "standard", "percent", "scientific", "yes/no", "true/false", "on/off"}

        Private Function IsDateStyle(ByVal Style As String) As Boolean
            Return Style.IndexOfAny("dDmMyYhHnNsS".ToCharArray()) >= 0
        End Function

        Private Function DateStyleToNet(ByVal Style As String) As String
            Dim sb As New StringBuilder()
            Dim twelveHour As Boolean = Style.ToUpperInvariant().Contains("AM/PM")
            Dim lastWasHour As Boolean = False
            Dim i As Integer = 0
            While i < Style.Length
                Dim c As Char = Style(i)
                Dim lc As Char = Char.ToLowerInvariant(c)
                If c = """"c Then
                    Dim j As Integer = Style.IndexOf(""""c, i + 1)
                    If j < 0 Then j = Style.Length - 1
                    sb.Append("'"c).Append(Style.Substring(i + 1, Math.Max(0, j - i - 1))).Append("'"c)
                    i = j + 1
                    Continue While
                End If
                If c = "\"c AndAlso i + 1 < Style.Length Then
                    sb.Append(Style, i, 2)
                    i += 2
                    Continue While
                End If
                If Style.Length - i >= 5 AndAlso Style.Substring(i, 5).ToUpperInvariant() = "AM/PM" Then
                    sb.Append("tt")
                    i += 5
                    Continue While
                End If
                Dim n As Integer = 1
                While i + n < Style.Length AndAlso Char.ToLowerInvariant(Style(i + n)) = lc
                    n += 1
                End While
                Select Case lc
                    Case "d"c, "y"c, "s"c
                        sb.Append(lc, n)
                        If lc = "s"c Then lastWasHour = False
                    Case "h"c
                        sb.Append(If(twelveHour, "h"c, "H"c), Math.Min(n, 2))
                        lastWasHour = True
                    Case "n"c
                        sb.Append("m"c, Math.Min(n, 2))
                        lastWasHour = False
                    Case "m"c
                        If lastWasHour AndAlso n <= 2 Then
                            sb.Append("m"c, n)
                        Else
                            sb.Append("M"c, n)
                        End If
                        lastWasHour = False
                    Case Else
                        sb.Append(c, n)
                End Select
                i += n
            End While
            Return sb.ToString()
        End Function

        ' Item data and strings of a ListBox or ComboBox; an item carries its data as a ListBoxItem.
        Private Function ItemsOf(ByVal List As ListControl) As IList
            If TypeOf List Is ComboBox Then Return DirectCast(List, ComboBox).Items
            Return DirectCast(List, ListBox).Items
        End Function

        Public Function GetItemData(ByVal List As ListControl, ByVal Index As Integer) As Integer
            Dim item As Object = ItemsOf(List)(Index)
            If TypeOf item Is ListBoxItem Then Return DirectCast(item, ListBoxItem).ItemData
            Return 0
        End Function

        Public Sub SetItemData(ByVal List As ListControl, ByVal Index As Integer, ByVal ItemData As Integer)
            Dim items As IList = ItemsOf(List)
            Dim item As Object = items(Index)
            If TypeOf item Is ListBoxItem Then
                DirectCast(item, ListBoxItem).ItemData = ItemData
            Else
                items(Index) = New ListBoxItem(List.GetItemText(item), ItemData)
            End If
        End Sub

        Public Function GetItemString(ByVal List As ListControl, ByVal Index As Integer) As String
            If Index = -1 Then Return ""   ' no item selected, as the callers' SelectedIndex gives it
            Dim item As Object = ItemsOf(List)(Index)
            If TypeOf item Is ListBoxItem Then Return DirectCast(item, ListBoxItem).ItemString
            Return List.GetItemText(item)
        End Function

        Public Sub SetItemString(ByVal List As ListControl, ByVal Index As Integer, ByVal ItemString As String)
            Dim items As IList = ItemsOf(List)
            Dim item As Object = items(Index)
            If TypeOf item Is ListBoxItem Then
                items(Index) = New ListBoxItem(ItemString, DirectCast(item, ListBoxItem).ItemData)
            Else
                items(Index) = ItemString
            End If
        End Sub

        ''' <summary>A copy of the array (VB6 assigned arrays by value).</summary>
        Public Function CopyArray(ByVal Source As Array) As Array
            If Source Is Nothing Then Return Nothing
            Return DirectCast(Source.Clone(), Array)
        End Function

        ''' <summary>Makes the button its form's default (Enter) button, or stops it being that.</summary>
        Public Sub SetDefault(ByVal Button As Button, ByVal Value As Boolean)
            Dim f As Form = Button.FindForm()
            If f Is Nothing Then Exit Sub
            If Value Then
                f.AcceptButton = Button
            ElseIf f.AcceptButton Is Button Then
                f.AcceptButton = Nothing
            End If
        End Sub

        Private Function FontChangeStyle(ByVal CurrentFont As Font, ByVal Style As FontStyle, ByVal Value As Boolean) As Font
            If CurrentFont Is Nothing Then Return Nothing
            Dim s As FontStyle = If(Value, CurrentFont.Style Or Style, CurrentFont.Style And Not Style)
            Return New Font(CurrentFont, s)
        End Function

        Public Function FontChangeBold(ByVal CurrentFont As Font, ByVal Bold As Boolean) As Font
            Return FontChangeStyle(CurrentFont, FontStyle.Bold, Bold)
        End Function

        Public Function FontChangeItalic(ByVal CurrentFont As Font, ByVal Italic As Boolean) As Font
            Return FontChangeStyle(CurrentFont, FontStyle.Italic, Italic)
        End Function

        Public Function FontChangeUnderline(ByVal CurrentFont As Font, ByVal Underline As Boolean) As Font
            Return FontChangeStyle(CurrentFont, FontStyle.Underline, Underline)
        End Function

        Public Function FontChangeSize(ByVal CurrentFont As Font, ByVal Size As Decimal) As Font
            If CurrentFont Is Nothing Then Return Nothing
            Return New Font(CurrentFont.FontFamily, CSng(Size), CurrentFont.Style, CurrentFont.Unit)
        End Function

    End Module

End Namespace
