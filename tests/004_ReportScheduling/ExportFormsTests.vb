Namespace ReportSchedulingTests
    ' The export wizard's e-mail delivery step checks each address with PowerExportForm.IsValidMailAddress.
    Public Class ExportFormsTests

        ' One "@" with a dotted domain passes (spaces trimmed); no dot in the domain, a second "@" or a
        ' dot just before the "@" fails.
        <Fact>
        Public Sub MailAddressRuleOfTheDeliveryStep()
            Using f As New PowerExportForm
                Assert.True(f.IsValidMailAddress(" admin@example.com "))
                Assert.False(f.IsValidMailAddress("admin@example"))
                Assert.False(f.IsValidMailAddress("admin@mail@example.com"))
                Assert.False(f.IsValidMailAddress("admin.@example.com"))
            End Using
        End Sub

    End Class
End Namespace
