' Check Names in the e-mail dialog: the To box keeps drawing with the fonts it was given (with fonts
' disposed under it, Mono's box hangs or fails to draw: the wait bounds it).

Public Class CheckNamesTests

    <Fact>
    Public Sub ResolvedAddressesLeaveTheToBoxWithUsableFonts()
        Dim check As Threading.Tasks.Task = Threading.Tasks.Task.Run(
            Sub()
                Using box As New Windows.Forms.RichTextBox, g As Drawing.Graphics = Drawing.Graphics.FromImage(New Drawing.Bitmap(10, 10))
                    box.Text = "alice@example.com;bob@example.com"
                    Assert.True(CBool(New Pelvera.DirectoryServices.ActiveDirectory("p", "p", "").GetDisplayNames(box)))
                    For Each i As Integer In {0, box.TextLength}
                        box.Select(i, 0)
                        g.MeasureString("x", box.SelectionFont)
                    Next
                End Using
            End Sub)
        Assert.True(check.Wait(60000))
    End Sub

End Class
