Namespace ReportSchedulingTests
    ' Archive comparison reads the two reports and its results file through the Jet text driver: a row
    ' only in the target is Added, one only in the reference Deleted, a key in both with other values
    ' Modified (one row from each archive), and an unchanged row is in none; an empty key reads as
    ' Null and is shown as '-'.
    Public Class ArchiveComparerTests
        <Fact>
        Public Sub ComparesTwoArchivesByKey()
            Dim root As String = Path.Combine(Path.GetTempPath(), "compare-" & Guid.NewGuid().ToString("N"))
            For Each archive In {"Week1", "Week2"}
                Directory.CreateDirectory(Path.Combine(root, archive))
            Next
            File.WriteAllText(Path.Combine(root, "Week1", "Shares.csv"), "Share Name,Path,Rights" & vbCrLf & "S1,C:\a,Full" & vbCrLf & "S2,C:\b,Read" & vbCrLf & ",C:\n,Read" & vbCrLf & "S3,C:\c,Read" & vbCrLf)
            File.WriteAllText(Path.Combine(root, "Week2", "Shares.csv"), "Share Name,Path,Rights" & vbCrLf & "S1,C:\a,Full" & vbCrLf & "S2,C:\b,Change" & vbCrLf & "S4,C:\d,Read" & vbCrLf)
            Dim results As DataSet = Nothing
            ArchiveComparer.CompareGivenInputs("Shares", Path.Combine(root, "Week1", "Shares.csv"), Path.Combine(root, "Week2", "Shares.csv"), New List(Of String) From {"Share Name"}, root, results)
            Dim rows = Function(t As String) results.Tables(t).Rows.Cast(Of DataRow).Select(Function(r) r("Compared Folder Name") & " " & r("Share Name") & " " & r("Rights"))
            Assert.Equal({"Week2 S4 Read"}, rows("Added"))
            Assert.Equal({"Week1 - Read", "Week1 S3 Read"}, rows("Deleted"))
            Assert.Equal({"Week1 S2 Read", "Week2 S2 Change"}, rows("Modified").OrderBy(Function(s) s))
            Directory.Delete(root, True)
        End Sub

        ' A second comparison given the same key list finds the same rows as the first.
        <Fact>
        Public Sub SecondComparisonWithTheSameKeyList()
            Dim root As String = Path.Combine(Path.GetTempPath(), "compare-" & Guid.NewGuid().ToString("N"))
            Dim files As New List(Of String)
            For Each archive In {"Week1", "Week2"}
                Directory.CreateDirectory(Path.Combine(root, archive))
                files.Add(Path.Combine(root, archive, "Shares.csv"))
            Next
            File.WriteAllText(files(0), "Share Name,Path,Rights" & vbCrLf & "S1,C:\a,Full" & vbCrLf & "S2,C:\b,Read" & vbCrLf)
            File.WriteAllText(files(1), "Share Name,Path,Rights" & vbCrLf & "S1,C:\a,Full" & vbCrLf)
            Dim keys As New List(Of String) From {"Share Name"}
            For Each run In {1, 2}
                Dim results As DataSet = Nothing
                ArchiveComparer.CompareGivenInputs("Shares", files(0), files(1), keys, root, results)
                Assert.Equal({"Week1 S2"}, results.Tables("Deleted").Rows.Cast(Of DataRow).Select(Function(r) r("Compared Folder Name") & " " & r("Share Name")))
            Next
            Directory.Delete(root, True)
        End Sub
    End Class
End Namespace
