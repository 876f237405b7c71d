' Tests of 009 Pelvera.ReportViewer: the RDL 2005 definition built for a DataTable, and the CSV and
' HTML exports of the report's table, through Main as 004 and 003 drive it; and the viewer window's Print Layout and its Export and Report Settings dialogs.

Public Class ReportViewerTests

    Private Shared Function Table() As DataTable
        Dim dt As New DataTable("T")
        dt.Columns.Add("Account") : dt.Columns.Add("Folder") : dt.Columns.Add("Rights")
        dt.Rows.Add("alice", "C:\Data", "Read")
        dt.Rows.Add("bob", "C:\Data\Sub", "Full Control")
        dt.Rows.Add("carol", "D:\Share", "Modify")
        Return dt
    End Function

    Private Shared Function NewManager(Optional ByVal isEval As Boolean = False, Optional ByVal evalRows As Integer = 0, Optional ByVal isChartEnabled As Boolean = False) As Main
        Dim dir = Path.Combine(Path.GetTempPath(), "rvmtest")
        Directory.CreateDirectory(dir)
        Dim m As New Main("Test Product", "1.0", "TP", dir, Path.Combine(dir, "err.log"), isEval, "", evalRows, False, False, False, isChartEnabled)
        m.AddReportHeader("Report Name", "Rights")
        Return m
    End Function

    <Fact>
    Public Sub DefinitionForATableIsRdl2005WithOneColumnPerField()
        Dim m = NewManager()
        Assert.True(m.CreateReportUsingDataTable(Table()))
        Dim stream = DirectCast(GetType(Main).GetField("reportStream_", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m), MemoryStream)
        Dim xml = Text.Encoding.UTF8.GetString(stream.ToArray())
        Assert.Contains("xmlns=""http://schemas.microsoft.com/sqlserver/reporting/2005/01/reportdefinition""", xml)

        stream.Position = 0
        Dim report = DirectCast(New XmlSerializer(GetType(Rdl.Report)).Deserialize(stream), Rdl.Report)
        Dim dataSets = report.Items.OfType(Of Rdl.DataSetsType)().Single()
        Dim fields = dataSets.DataSet(0).Items.OfType(Of Rdl.FieldsType)().Single().Field.Where(Function(f) f IsNot Nothing).ToList()
        Assert.Equal({"Account", "Folder", "Rights"}, fields.Select(Function(f) CStr(f.Items(0))).ToArray())

        Dim body = report.Items.OfType(Of Rdl.BodyType)().Single()
        Dim items = body.Items.OfType(Of Rdl.ReportItemsType)().Single().Items
        Dim tbl = items.OfType(Of Rdl.TableType)().Single()
        Dim columns = tbl.Items.OfType(Of Rdl.TableColumnsType)().Single().TableColumn.Where(Function(c) c IsNot Nothing)
        Assert.Equal(fields.Count, columns.Count())
        ' The report name header is a name/value textbox pair above the table.
        Assert.Equal(2, items.OfType(Of Rdl.TextboxType)().Count())
    End Sub

    ' A chart with a category group but no data value (its field names no column) fails the settings check: the
    ' body holds the warning textbox instead of a chart.
    <Fact>
    Public Sub ChartWithACategoryButNoDataValueShowsTheInvalidSettingsMessage()
        Dim m = NewManager(isChartEnabled:=True)
        m.SetChartGeneralProperties("C1", "Rights", "Column")
        m.AddChartValueAxisProperties("C1", "Size")
        m.AddChartCategoryAxisProperties("C1", "G1", "Account")
        m.SetActiveChart("C1")
        Assert.True(m.CreateReportUsingDataTable(Table()))
        Dim stream = DirectCast(GetType(Main).GetField("reportStream_", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m), MemoryStream)
        Dim report = DirectCast(New XmlSerializer(GetType(Rdl.Report)).Deserialize(stream), Rdl.Report)
        Dim items = report.Items.OfType(Of Rdl.BodyType)().Single().Items.OfType(Of Rdl.ReportItemsType)().Single().Items
        Assert.Empty(items.OfType(Of Rdl.ChartType)())
        Assert.Contains(items.OfType(Of Rdl.TextboxType)(), Function(t) t.Name = "TextboxForUserMessage")
    End Sub

    ' A chart's category entries each become a grouping, also one whose group and label are different
    ' columns and that follows another entry.
    <Fact>
    Public Sub EveryChartCategoryEntryBecomesAGrouping()
        Dim m = NewManager(isChartEnabled:=True)
        m.SetChartGeneralProperties("Chart1", "Rights", "Column")
        m.AddChartValueAxisProperties("Chart1", "Rights", "Rights")
        m.AddChartCategoryAxisProperties("Chart1", "ByAccount", "Account")
        m.AddChartCategoryAxisProperties("Chart1", "ByFolder", "Folder", "Rights")
        Assert.True(m.CreateReportUsingDataTable(Table()))
        Dim stream = DirectCast(GetType(Main).GetField("reportStream_", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m), MemoryStream)
        Dim groupings = XDocument.Parse(Text.Encoding.UTF8.GetString(stream.ToArray())).Descendants().
            Where(Function(e) e.Name.LocalName = "Grouping" AndAlso e.Ancestors().Any(Function(a) a.Name.LocalName = "CategoryGroupings"))
        Assert.Equal({"ByAccount", "ByFolder"}, groupings.Select(Function(g) CStr(g.Attribute("Name"))).ToArray())
    End Sub

    Private Shared Function ExportText(ByVal m As Main, ByVal format As String) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "rvmtest", Guid.NewGuid().ToString("N"))
        Assert.True(m.Export(dir, "rights", format))
        Return File.ReadAllText(Directory.GetFiles(dir, "*." & format).Single())
    End Function

    <Fact>
    Public Sub CsvExportHasTheReportHeadersThenTheColumnsAndEveryRow()
        Dim m = NewManager()
        m.CreateReportUsingDataTable(Table())
        Dim lines = ExportText(m, "csv").Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.StartsWith("""Test Product v1.0""", lines(0))
        Assert.Equal("""Report Name:"",""Rights""", lines(1))
        Assert.Equal("""Account"",""Folder"",""Rights""", lines(2))
        Assert.Equal("""bob"",""C:\Data\Sub"",""Full Control""", lines(4))
        Assert.Equal(6, lines.Length)
    End Sub

    <Fact>
    Public Sub HtmlExportShowsTheCellsInATable()
        Dim m = NewManager()
        m.CreateReportUsingDataTable(Table())
        Dim html = ExportText(m, "html")
        Assert.Contains("<table", html.ToLower())
        Assert.Contains("carol", html)
        Assert.Contains("D:\Share", html)
    End Sub

    <Fact>
    Public Sub EvaluationCopyExportsOnlyTheAllowedRows()
        Dim m = NewManager(True, 2)
        m.CreateReportUsingDataTable(Table())
        Dim csv = ExportText(m, "csv")
        Assert.Contains("alice", csv)
        Assert.DoesNotContain("carol", csv)
    End Sub

    ' An Access export reports what became of its data table, not only that the file is there: a
    ' column whose name holds a closing bracket, which ends the bracketed name in the SQL, leaves
    ' the file without it.
    <Fact>
    Public Sub AccessExportFailsWhenItsDataTableIsNotMade()
        Dim m = NewManager()
        m.CreateReportUsingDataTable(Table())
        Assert.True(m.Export(Path.Combine(Path.GetTempPath(), "rvmtest", Guid.NewGuid().ToString("N")), "rights", "mdb"))
        Dim dt = Table()
        dt.Columns.Add("Size]")
        m.CreateReportUsingDataTable(dt)
        Dim dir = Path.Combine(Path.GetTempPath(), "rvmtest", Guid.NewGuid().ToString("N"))
        Assert.False(m.Export(dir, "rights", "mdb"))
        Assert.Single(Directory.GetFiles(dir, "*.mdb"))
    End Sub

    ' An Access export makes a column of a type that has no Jet type of its own in the export's
    ' list, such as Long, and succeeds.
    <Fact>
    Public Sub AccessExportMakesALongColumn()
        Dim m = NewManager()
        Dim dt = Table()
        dt.Columns.Add("Size", GetType(Long))
        dt.Rows(0)("Size") = 5000000000L
        m.CreateReportUsingDataTable(dt)
        Assert.True(m.Export(Path.Combine(Path.GetTempPath(), "rvmtest", Guid.NewGuid().ToString("N")), "rights", "mdb"))
    End Sub

    ' The viewer window as 004 opens it: the report built from a table, then LoadReportViewer.
    Private Shared Function ViewerForm(Optional ByRef m As Main = Nothing) As Form
        Dim dir = Path.Combine(Path.GetTempPath(), "rvmtest")
        Directory.CreateDirectory(dir)
        m = New Main("Test Product", "1.0", "TP", dir, Path.Combine(dir, "err.log"), False, "", 0)
        m.CreateReportUsingDataTable(Table())
        Assert.True(m.LoadReportViewer())
        Return DirectCast(GetType(Main).GetField("_frmManager", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m), Form)
    End Function

    ' Print Layout on reloads the report. With a sort set, an export then sorts the report's table into a new one
    ' and clears the old; the preview and a PDF export keep the rows the report was processed with, also when
    ' Print Layout is turned off, and Refresh shows them sorted.
    <Fact>
    Public Sub SortedExportLeavesTheRowsInThePreview()
        Dim m As Main = Nothing
        Using form = ViewerForm(m)
            Dim generator = GetType(Main).GetProperty("InstRdlGenerator", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m)
            Dim columns = DirectCast(generator.GetType().GetField("lstTableInitialProperties").GetValue(generator), List(Of ReportStructures.TableProperties))
            For i = 0 To columns.Count - 1
                Dim p = columns(i)
                p.IsSortOnThisColumn = p.ColumnName = "Account" : p.IsSortByAscendingOrder = False
                columns(i) = p
            Next
            Dim grid = form.Controls.Find("rvMain", True)(0).Controls.OfType(Of DataGridView)().Single()
            Dim layout = DirectCast(form.Controls.Find("tsMain", True)(0), ToolStrip).Items("tsMainBtnPrintLayout")
            layout.PerformClick()
            Assert.Contains("carol", ExportText(m, "csv"))
            Assert.Equal(3, grid.Rows.Count)
            Assert.Contains("carol", ExportText(m, "pdf"))
            layout.PerformClick()
            Assert.Equal(3, grid.Rows.Count)
            DirectCast(form.Controls.Find("tsExtendedMain", True)(0), ToolStrip).Items("btnRefresh").PerformClick()
            Assert.Equal({"carol", "bob", "alice"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)).ToArray())
        End Using
    End Sub

    ' Export and Report Settings, on either toolbar, dispose their dialog once it has closed, so Mono's
    ' finalizer never disposes it later.
    <Fact>
    Public Sub ExportAndSettingsDialogsAreDisposedOnceClosed()
        Using form = ViewerForm()
            For Each button In {"tsMain/tsMainbtnExport", "tsMain/tsMainbtnReportSettings", "tsExtendedMain/btnExport", "tsExtendedMain/btnReportSettings"}
                Dim names = button.Split("/"c)
                Dim dialog As Form = Nothing
                Using closer As New System.Windows.Forms.Timer With {.Interval = 100}
                    AddHandler closer.Tick, Sub()
                                                dialog = Application.OpenForms.OfType(Of Form)().FirstOrDefault(Function(f) f.Modal)
                                                If dialog IsNot Nothing Then closer.Stop() : dialog.Close()
                                            End Sub
                    closer.Start()
                    DirectCast(form.Controls.Find(names(0), True)(0), ToolStrip).Items(names(1)).PerformClick()
                End Using
                Assert.True(dialog IsNot Nothing AndAlso dialog.IsDisposed, button)
            Next
        End Using
    End Sub

    ' Report Settings: a width set while a column subset is shown is kept when a smaller subset is chosen.
    <Fact>
    Public Sub ColumnWidthSetUnderASubsetIsKeptByTheNextSubset()
        Dim m As Main = Nothing
        Using form = ViewerForm(m)
            Using dialog = DirectCast(Activator.CreateInstance(GetType(Main).Assembly.GetType("Pelvera.ReportViewer.Manager.ReportSettingsDialog"), m), Form)
                dialog.Show()
                Dim tabs = DirectCast(dialog.Controls.Find("tbsReportSettings", True)(0), TabControl)
                tabs.SelectedTab = tabs.TabPages("tabTable")
                Dim columns = DirectCast(dialog.Controls.Find("cmbColumnNames", True)(0), ComboBox)
                Dim width = dialog.Controls.Find("txtColumnWidth", True)(0)
                Dim pick = Sub(names As String())
                               Using chooser As New System.Windows.Forms.Timer With {.Interval = 100}
                                   AddHandler chooser.Tick, Sub()
                                                                Dim list = Application.OpenForms.OfType(Of Form)().Where(Function(f) f.Modal).SelectMany(Function(f) f.Controls.OfType(Of CheckedListBox)()).FirstOrDefault()
                                                                If list Is Nothing Then Return
                                                                chooser.Stop()
                                                                For i = 0 To list.Items.Count - 1
                                                                    list.SetItemChecked(i, names.Contains(CStr(list.Items(i))))
                                                                Next
                                                                list.FindForm().AcceptButton.PerformClick()
                                                            End Sub
                                   chooser.Start()
                                   DirectCast(dialog.Controls.Find("btnSelectColumns", True)(0), Button).PerformClick()
                               End Using
                           End Sub
                pick({"Account", "Folder"})
                columns.SelectedIndex = 0
                width.Text = "3"
                pick({"Account"})
                columns.SelectedIndex = 0
                Assert.Equal("3", width.Text)
            End Using
        End Using
    End Sub

End Class
