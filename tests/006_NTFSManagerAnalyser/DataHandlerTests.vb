' Tests of 006 DataHandler.CheckDb: it makes each resource's database file and its tables (through the
' stubs/ ADODB and ADOX replacement) in a temporary data folder.

Public Class DataHandlerTests

    Private Shared Function RowCount(ByVal db As String, ByVal sql As String) As Integer
        Dim cn As Object = CreateObject("ADODB.Connection")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
        Dim rs As Object = CreateObject("ADODB.Recordset")
        rs.Open(sql, cn, 0, 1)
        Dim n As Integer = 0
        Do While Not rs.EOF
            n += 1
            rs.MoveNext()
        Loop
        rs.Close()
        cn.Close()
        Return n
    End Function

    <Fact>
    Public Sub CheckDbCreatesTheFilesAndSeedsTheSettingsOnce()
        Dim folder = Path.Combine(Path.GetTempPath(), "h006-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Try
            Dim handler As New DataHandler
            handler.GStr_Path = folder
            ' The domain list file comes first, as at program start: upgrading the settings file reads it.
            Assert.True(handler.CheckDb("DomainList"))
            Assert.Equal(0, RowCount(handler.DbName("ServerList"), "Select [Domain Name], [Host Name], [Server Type] from [tblServers]"))
            Assert.True(handler.CheckDb("Filter"))
            Dim db = handler.DbName("Filter")
            Assert.True(File.Exists(db))
            ' The second call finds the file, upgrades it and seeds again; the seed adds rows only to empty tables.
            Assert.True(handler.CheckDb("Filter"))
            Assert.Equal(1, RowCount(db, "Select * from [tblTipSetting]"))
            Assert.Equal(5, RowCount(db, "Select * from [tblCustomPropertySettings]"))
            ' The domain list file exists now: CreateMDB refuses to make it again, so CheckDb reports False.
            Assert.False(handler.CheckDb("DomainList"))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
