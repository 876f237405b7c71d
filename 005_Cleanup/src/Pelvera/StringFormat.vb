' Pelvera.Windows.Application.Text.StringFormat: text helpers the cleanup's queries use.
Namespace Pelvera.Windows.Application.Text

    Public NotInheritable Class StringFormat

        ' Wraps the value in single quotes and doubles any quote inside it: it's gives 'it''s'.
        Public Shared Function Quotes(ByVal data As Object) As String
            Return "'" & Replace(data.ToString(), "'", "''") & "'"
        End Function

    End Class

End Namespace
