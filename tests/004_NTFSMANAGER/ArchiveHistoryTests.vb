Namespace ReportSchedulingTests
    ' Archive History (frmHistoryWindow) on a data folder made for the test, and its report list window.
    <Collection("mGlob state")>
    Public Class ArchiveHistoryTests
        Implements IDisposable

        Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "history-" & Guid.NewGuid().ToString("N"))
        ' No window manager raises Activated here: this timer does, so the progress dialog runs the window's job.
        Private WithEvents activator As New System.Windows.Forms.Timer With {.Interval = 50, .Enabled = True}

        Private Sub ActivateProgressDialogs() Handles activator.Tick
            For Each dialog As Form In Application.OpenForms.OfType(Of ProgressDialogForm)().ToList()
                GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog, {EventArgs.Empty})
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            activator.Dispose()
            mGlob.CommonAppDataPath = Nothing
            If Directory.Exists(root) Then Directory.Delete(root, True)
        End Sub

        ' The data folder, with Archive.src made as the product makes it and one history row per archive named.
        Private Function Archives(ParamArray names As String()) As Object
            mGlob.CommonAppDataPath = root
            ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = root
            ProductConfiguration.ConfigurationManager.Serialize()
            Dim handler As New NTFSManagerAnalyser.DataHandler With {.GStr_Path = mGlob.CurrentPath("", True)}
            Directory.CreateDirectory(mGlob.RetrieveDataFromConfiguration())
            If names.Length = 0 Then Return Nothing
            handler.CheckDb("Archive")
            Dim cn As Object = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & handler.DbName("Archive"))
            Dim insert As Object = CreateObject("ADODB.Command")
            insert.ActiveConnection = cn
            insert.CommandText = "insert into [tblArchiveHistory] ([Archive Name],[Exported Date],[ExportPath]) values (?,'12/15/2026',?)"
            For Each name As String In names
                insert.Execute(, {name, Path.Combine(root, name)})
            Next
            Return cn
        End Function

        ' Delete (DoCleanUp): the selected archive leaves the grid's history table, so the grid no longer
        ' lists it, and its export folder is deleted; the other archive stays.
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

        ' Refresh after a Delete reloads the history: the archive left is listed.
        <Fact>
        Public Sub RefreshAfterDeleteListsTheArchiveLeft()
            Archives("A", "B").Close()
            Using window As New NTFSMANAGER.frmHistoryWindow()
                window.Show()
                window.HistoryGrid.Rows(0).Selected = True
                window.DoCleanUp()
                window.RefreshButton.PerformClick()
                Assert.Equal(1, window.HistoryGrid.RowCount)
                Assert.Equal("B", window.HistoryGrid.Rows(0).Cells("Archive Name").Value)
            End Using
        End Sub

        ' Clear all empties the history table and the grid.
        <Fact>
        Public Sub ClearAllEmptiesTableAndGrid()
            Dim cn As Object = Archives("A", "B")
            Using window As New NTFSMANAGER.frmHistoryWindow()
                window.Show()
                window.EventId = "ClearEntireHistory"
                window.Prepare()
                Assert.Equal(0, window.HistoryGrid.RowCount)
            End Using
            Assert.True(cn.Execute("select * from [tblArchiveHistory]").EOF)
            cn.Close()
        End Sub

        ' With no archive yet the "no history items" panel shows instead of the grid, and nothing is logged.
        <Fact>
        Public Sub NoArchiveShowsTheNoHistoryPanel()
            Archives()
            Using window As New NTFSMANAGER.frmHistoryWindow()
                window.Show()
                Assert.True(window.EmptyPanel.Visible And Not window.HistoryGrid.Visible)
            End Using
            Assert.False(File.Exists(mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)))
        End Sub

        ' The report list's Down and Up step through the archives, and the row stepped to is the only one selected.
        <Fact>
        Public Sub DownAndUpStepThroughTheArchivesSelectingOneRow()
            Dim table As New DataTable
            For Each column As String In {"Archive Name", "Exported Date", "ExportPath"}
                table.Columns.Add(column)
            Next
            For Each name As String In {"A", "B", "C"}
                table.Rows.Add(name, "1", "/none")
            Next
            Using window As New NTFSMANAGER.frmHistoryWindow(), list As New NTFSMANAGER.frmReportForm With {.HistoryWindow = window}
                window.HistoryGrid.DataSource = table
                window.HistoryGrid.Rows(0).Selected = True
                list.Show()
                For Each stepTo In {(list.DownButton, "B"), (list.DownButton, "C"), (list.UpButton, "B"), (list.UpButton, "A")}
                    stepTo.Item1.PerformClick()
                    Assert.Equal(stepTo.Item2, list.NameValueLabel.Text)
                    Assert.Equal(1, window.HistoryGrid.SelectedRows.Count)
                Next
            End Using
        End Sub

        ' E-mail from a change history window: a mail the dialog sends reads as sent.
        <Fact>
        Public Sub ChangeHistoryMailSentReadsAsSent()
            Archives()
            Dim table As New DataTable
            table.Columns.Add("Share Name")
            table.Rows.Add("Public")
            Using window As New NTFSMANAGER.frmCAPHistory With {.ReportHeaderName = "Change History"}, sender As New System.Windows.Forms.Timer With {.Interval = 100}
                AddHandler sender.Tick, Sub() Application.OpenForms.OfType(Of Form)().Where(Function(f) f.Modal).ToList().ForEach(Sub(dialog) dialog.DialogResult = DialogResult.OK)
                sender.Start()
                Assert.True(DomainTreeHelpers.EmailReportViewerDataEXForPermissionChangeData(window, table, Today, Today, "All"))
            End Using
        End Sub
    End Class
End Namespace
