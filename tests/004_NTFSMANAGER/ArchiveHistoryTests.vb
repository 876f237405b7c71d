Namespace ReportSchedulingTests
    ' Archive History's Delete (DoCleanUp): the selected archive leaves the grid's history table, so the
    ' grid no longer lists it, and its export folder is deleted; the other archive stays.
    Public Class ArchiveHistoryTests
        <Fact>
        Public Sub DeleteRemovesTheSelectedArchiveAndItsFolder()
            Dim folder As String = Path.Combine(Path.GetTempPath(), "archive-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            File.WriteAllText(Path.Combine(folder, "Shares.csv"), "a")
            Dim table As New DataTable
            table.Columns.Add("Archive Name")
            table.Columns.Add("ExportPath")
            table.Rows.Add("A", "/none")
            table.Rows.Add("B", folder)
            table.Rows.Add("C", "/none")
            Using window As New NTFSMANAGER.frmHistoryWindow()
                window.HistoryGrid.DataSource = table
                window.HistoryGrid.ClearSelection()
                window.HistoryGrid.Rows(1).Selected = True
                window.DoCleanUp()
                Assert.Equal({"A", "C"}, table.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
                Assert.Equal("C", window.HistoryGrid.Rows(1).Cells(0).Value)
            End Using
            Assert.False(Directory.Exists(folder))
        End Sub
    End Class
End Namespace
