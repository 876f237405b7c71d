' Tests of 007's data-folder path rule and the connection table kept in ConnectionDetails.xml.

Namespace NTFSManagerCommonTests
    ' mGlob keeps its folders in module state, so these run one at a time on their own folder.
    <Collection("mGlob state")>
    Public Class CommonTests
        Implements IDisposable

        Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "n007-" & Guid.NewGuid().ToString("N"))

        ' The data folder is the configured CommonAppPath (plus the product folder when missing).
        Private Sub UseDataFolder(ByVal commonAppPath As String)
            Directory.CreateDirectory(root)
            mGlob.CommonAppDataPath = root
            ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = commonAppPath
            ProductConfiguration.ConfigurationManager.Serialize()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Directory.Exists(root) Then Directory.Delete(root, True)
        End Sub

        <Fact>
        Public Sub CurrentPathAddsTheProductFolderOnceAndJoinsWithBackslash()
            UseDataFolder("D:\Data")
            Assert.Equal(Path.Combine("D:\Data", mGlob.APPDATA_FOLDER) & "\NTFSManagerMain.lst", mGlob.CurrentPath("NTFSManagerMain.lst", True))
            UseDataFolder("D:\Data\" & mGlob.APPDATA_FOLDER.ToUpper())
            Assert.Equal("D:\Data\" & mGlob.APPDATA_FOLDER.ToUpper() & "x", mGlob.CurrentPath("x", False))
        End Sub

        ' A profile saved to the connection table, written as ConnectionDetails.xml and read back,
        ' keeps its row and its domain-name key; saving it again in edit mode replaces the row.
        <Fact>
        Public Sub ConnectionTableRoundTripsThroughConnectionDetailsXml()
            Directory.CreateDirectory(root)
            Dim file As String = Path.Combine(root, "ConnectionDetails.xml")
            ADConnectionManager.ConnectionTable = New DataTable("Profile Details")
            Assert.True(ADConnectionManager.SaveInConnectionTable(Nothing, "CORP", "corp.local", 1, False, "admin", True, "Not Connected", "", True))
            Assert.True(ADConnectionManager.SaveInConnectionTable(Nothing, "CORP", "corp.local", 1, False, "operator", True, "Connected", "", True))
            ADConnectionManager.ConnectionTable.WriteXml(file)

            ADConnectionManager.ConnectionTable = New DataTable("Profile Details")
            ADConnectionManager.ReadExistingDomainConnections(file)
            Dim table As DataTable = ADConnectionManager.ConnectionTable
            Assert.Equal(1, table.Rows.Count)
            Assert.True(table.Rows.Contains("CORP"))
            Assert.Equal("operator", table.Rows.Find("CORP")("User Name"))
        End Sub

        ' Editing a stored connection whose option column says "select a domain" opens the dialog
        ' with that choice, read from its own column and not from the logon-context flag.
        <Fact>
        Public Sub EditingAConnectionReadsTheSelectDomainOptionFromItsColumn()
            ADConnectionManager.ConnectionTable = New DataTable("Profile Details")
            ADConnectionManager.SaveInConnectionTable(Nothing, "CORP", "corp.local", 1, True, "admin", True, "Connected", "", True)
            Dim shown As ConnectionSelInfo = Nothing
            Using closer As New System.Windows.Forms.Timer With {.Interval = 100}, grid As New DataGridView
                AddHandler closer.Tick, Sub()
                                            For Each dialog In Application.OpenForms.OfType(Of frmEnumeration)().ToList()
                                                shown = dialog.ConnectInfo : dialog.Close()
                                            Next
                                        End Sub
                closer.Start()
                ADConnectionManager.EditExistingConnection("CORP", grid)
            End Using
            Assert.True(shown.SelectDomain)
            Assert.True(shown.Connect)
        End Sub

        ' Every permission wizard's first step asks for the domain of the folder's computer (netapi32
        ' NetWkstaGetInfo): this machine answers its name and domain; a computer that can't be reached fails.
        <Fact>
        Public Sub GetComputerDomainNameAnswersThisMachineAndFailsForAnUnreachableOne()
            Dim domain As String = "", computer As String = "", errors As Object = Nothing
            Assert.True(mGlob.GetComputerDomainName(Environment.MachineName, Nothing, Nothing, False, 0, domain, computer, errors))
            Assert.Equal(Environment.MachineName.ToUpper(), computer)
            Assert.False(mGlob.ISEmpty(domain))
            Assert.False(mGlob.GetComputerDomainName("NO-SUCH-HOST", Nothing, Nothing, False, 0, domain, computer, errors))
            Assert.Equal(1, errors(0))
        End Sub

        ' A revoke record that fails part way (no options list) closes the activity log, so the
        ' record after it is still written.
        <Fact>
        Public Sub FailedRevokeRecordLeavesTheActivityLogWritable()
            UseDataFolder(root)
            Directory.CreateDirectory(Path.Combine(root, mGlob.APPDATA_FOLDER))
            Dim none As New List(Of String)
            mGlob.Revokepermissionlognew("<Revoke permissions>", none, none, none, none, "", "", Nothing)
            mGlob.InheritanceLog("Enable", "C:\Share")
            Assert.Contains("Enable Was Applied", File.ReadAllText(mGlob.CurrentPath("Activitylog.log", True)))
        End Sub

    End Class
End Namespace
