' The culture Main.ModifyCultureSettings puts on the thread when it is not en-US: a copy of the named
' culture without the user's overrides, so numbers written into the report definition ("0.5in") use
' that culture's "." decimal separator. Written from its caller.

Namespace Pelvera.ReportViewer.Manager
Friend Class CustomCultureInfo
    Inherits CultureInfo

    Public Sub New(ByVal reportManager As Main, ByVal name As String, ByVal modification As String)
        MyBase.New(name, False)
    End Sub
End Class
End Namespace
