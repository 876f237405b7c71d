' Written for the start path: MainForm's constructor, which builds the designer's form
' (MainForm.3.Designer's InitializeComponent).
Namespace ReportScheduling
Partial Friend Class MainForm

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
End Namespace
