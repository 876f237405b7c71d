' The grant wizard's account list (frmGrantPermissionWizard.LoadDCAllAccountsListToListView) reads a
' Jet file through OleDb, as the report windows do.

Namespace NTFSManagerPermissionWizardTests
    <Collection("mGlob state")>
    Public Class GrantWizardAccountListTests

        ' The query's ? takes "\\" & the server, so only that server's accounts reach the grid; the file
        ' is found whatever the case of its name, as Jet finds it on Windows.
        <Fact>
        Public Sub ServerAccountsOfTheJetFileFillTheGrid()
            Dim file As String = Path.Combine(Path.GetTempPath(), "Accounts-" & Guid.NewGuid().ToString("N") & ".ark")
            CreateObject("ADOX.Catalog").Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file)
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file)
            cn.Execute("Create table [tblDCAllAccounts] ([Account Name] Text(255),[Account Type] Text(50),[ServerName] Text(255))")
            cn.Execute("Insert into [tblDCAllAccounts] values ('CORP\Auditors','Group','\\DC01')")
            cn.Execute("Insert into [tblDCAllAccounts] values ('CORP\Guest','User','\\SRV01')")
            cn.Close()
            NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
            Try
                Using wizard As New NTFSMANAGER.frmGrantPermissionWizard, grid As New DataGridView
                    wizard.LoadDCAllAccountsListToListView(grid, "DC01", file.Replace("Accounts-", "ACCOUNTS-"))
                    Dim rows As DataRowCollection = DirectCast(grid.DataSource, DataTable).Rows
                    Assert.Equal(1, rows.Count)
                    Assert.Equal("CORP\Auditors", rows(0)("Account Name"))
                End Using
            Finally
                IO.File.Delete(file)
            End Try
        End Sub

    End Class
End Namespace
