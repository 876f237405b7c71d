' Stands in for the Report Viewer control (Microsoft.Reporting.WinForms.ReportViewer): no report renderer is
' rebuilt; it shows the rows of its LocalReport's first data source, as they were when the report was
' processed, in a grid, pages, finds, zooms, sorts and prints that grid, and raises the viewer's events around those steps.

Namespace Microsoft.Reporting.WinForms

    Public Enum ZoomMode
        FullPage
        PageWidth
        Percent
    End Enum

    Public Enum DisplayMode
        Normal
        PrintLayout
    End Enum

    Public Enum SortOrder
        Ascending
        Descending
    End Enum

    Public Class RenderingCompleteEventArgs
        Inherits EventArgs

        Public ReadOnly Property Warnings As Warning()
        Public ReadOnly Property Exception As Exception

        Public Sub New(ByVal warnings As Warning(), ByVal exception As Exception)
            Me.Warnings = warnings
            Me.Exception = exception
        End Sub

    End Class

    Public Class ReportErrorEventArgs
        Inherits EventArgs

        Public ReadOnly Property Exception As Exception
        Public Property Handled As Boolean

        Public Sub New(ByVal exception As Exception)
            Me.Exception = exception
        End Sub

    End Class

    Public Class PageNavigationEventArgs
        Inherits CancelEventArgs

        Public ReadOnly Property NewPage As Integer

        Public Sub New(ByVal newPage As Integer)
            Me.NewPage = newPage
        End Sub

    End Class

    Public Class ZoomChangeEventArgs
        Inherits CancelEventArgs

        Public ReadOnly Property ZoomMode As ZoomMode
        Public ReadOnly Property ZoomPercent As Integer

        Public Sub New(ByVal zoomMode As ZoomMode, ByVal zoomPercent As Integer)
            Me.ZoomMode = zoomMode
            Me.ZoomPercent = zoomPercent
        End Sub

    End Class

    Public Class SortEventArgs
        Inherits CancelEventArgs

        Public ReadOnly Property SortItem As String
        Public ReadOnly Property SortDirection As SortOrder

        Public Sub New(ByVal sortItem As String, ByVal sortDirection As SortOrder)
            Me.SortItem = sortItem
            Me.SortDirection = sortDirection
        End Sub

    End Class

    Public Delegate Sub ReportErrorEventHandler(ByVal sender As Object, ByVal e As ReportErrorEventArgs)
    Public Delegate Sub PageNavigationEventHandler(ByVal sender As Object, ByVal e As PageNavigationEventArgs)
    Public Delegate Sub ZoomChangedEventHandler(ByVal sender As Object, ByVal e As ZoomChangeEventArgs)
    Public Delegate Sub SortEventHandler(ByVal sender As Object, ByVal e As SortEventArgs)

    Public Class ReportViewer
        Inherits UserControl

        Public Event RenderingBegin As CancelEventHandler
        Public Event RenderingComplete As EventHandler(Of RenderingCompleteEventArgs)
        Public Event ReportError As ReportErrorEventHandler
        Public Event ReportRefresh As CancelEventHandler
        Public Event PageNavigation As PageNavigationEventHandler
        Public Event ZoomChange As ZoomChangedEventHandler
        Public Event Sort As SortEventHandler
        Public Event Print As CancelEventHandler

        Private m_LocalReport As LocalReport
        Private ReadOnly m_Grid As New DataGridView()
        Private ReadOnly m_Message As New Label()
        Private ReadOnly m_ToolBar As New ToolStrip()
        Private ReadOnly m_PrintButton As ToolStripButton
        Private m_ZoomMode As ZoomMode = ZoomMode.Percent
        Private m_ZoomPercent As Integer = 100
        Private m_DisplayMode As DisplayMode = DisplayMode.Normal
        Private m_CurrentPage As Integer = 1
        Private m_FindText As String
        Private m_FindRow As Integer
        Private m_FindColumn As Integer
        Private m_PrintRow As Integer
        Private m_ShowToolBar As Boolean = True
        Private m_ShowPrintButton As Boolean = True

        Public Property ShowBackButton As Boolean = True
        Public Property ShowCredentialPrompts As Boolean = True
        Public Property ShowDocumentMapButton As Boolean = True
        Public Property ShowExportButton As Boolean = True
        Public Property ShowParameterPrompts As Boolean = True

        Public Sub New()
            m_LocalReport = New LocalReport() With {.Owner = Me}
            m_Grid.Dock = DockStyle.Fill
            m_Grid.ReadOnly = True
            m_Grid.AllowUserToAddRows = False
            m_Grid.AllowUserToDeleteRows = False
            m_Grid.RowHeadersVisible = False
            m_Grid.BackgroundColor = SystemColors.Window
            AddHandler m_Grid.ColumnHeaderMouseClick, AddressOf Grid_ColumnHeaderMouseClick
            AddHandler m_Grid.DataBindingComplete, Sub(s, e) SetColumnsSortable()
            m_Message.Dock = DockStyle.Fill
            m_Message.Visible = False
            m_Message.BackColor = SystemColors.Window
            m_ToolBar.Dock = DockStyle.Top
            m_ToolBar.GripStyle = ToolStripGripStyle.Hidden
            m_ToolBar.Items.Add(New ToolStripButton("Refresh", Nothing, Sub(s, e) UserRefresh()) With {.Name = "refresh"})
            m_PrintButton = New ToolStripButton("Print", Nothing, Sub(s, e) PrintDialog()) With {.Name = "print"}
            m_ToolBar.Items.Add(m_PrintButton)
            m_ToolBar.Items.Add(New ToolStripButton("<", Nothing, Sub(s, e) CurrentPage = m_CurrentPage - 1) With {.Name = "previousPage"})
            m_ToolBar.Items.Add(New ToolStripButton(">", Nothing, Sub(s, e) CurrentPage = m_CurrentPage + 1) With {.Name = "nextPage"})
            Controls.Add(m_Grid)
            Controls.Add(m_Message)
            Controls.Add(m_ToolBar)
        End Sub

        Public ReadOnly Property LocalReport As LocalReport
            Get
                Return m_LocalReport
            End Get
        End Property

        Public Property ShowToolBar As Boolean
            Get
                Return m_ShowToolBar
            End Get
            Set(ByVal value As Boolean)
                m_ShowToolBar = value
                m_ToolBar.Visible = value
            End Set
        End Property

        Public Property ShowPrintButton As Boolean
            Get
                Return m_ShowPrintButton
            End Get
            Set(ByVal value As Boolean)
                m_ShowPrintButton = value
                m_PrintButton.Visible = value
            End Set
        End Property

        ''' <summary>Puts the viewer back as new: an empty LocalReport and an empty grid.</summary>
        Public Sub Reset()
            m_LocalReport.Owner = Nothing
            m_LocalReport = New LocalReport() With {.Owner = Me}
            m_Grid.DataSource = Nothing
            m_Message.Visible = False
            m_CurrentPage = 1
            m_FindText = Nothing
        End Sub

        ''' <summary>Rendering runs to its end before RefreshReport returns, so there is never one to cancel.</summary>
        Public Function CancelRendering(ByVal millisecondsTimeout As Integer) As Boolean
            Return True
        End Function

        ' The toolbar's Refresh: the host may cancel it, or reload the report itself in ReportRefresh.
        Private Sub UserRefresh()
            Dim e As New CancelEventArgs()
            RaiseEvent ReportRefresh(Me, e)
            If Not e.Cancel Then RefreshReport()
        End Sub

        ''' <summary>Processes the report: shows a copy of the first data source's rows in the grid, and its exports render
        ''' that copy; between RenderingBegin and RenderingComplete.</summary>
        Public Sub RefreshReport()
            Dim begin As New CancelEventArgs()
            RaiseEvent RenderingBegin(Me, begin)
            If begin.Cancel Then Exit Sub
            Dim failure As Exception = Nothing
            Try
                If Not m_LocalReport.HasDefinition Then Throw New InvalidOperationException("The report definition has not been specified.")
                m_LocalReport.Processed = Nothing
                Dim table As DataTable = m_LocalReport.ReportTable()
                If table Is Nothing Then Throw New InvalidOperationException("A data source instance has not been supplied for the data source.")
                m_LocalReport.Processed = table.Copy()
                m_Grid.DataSource = m_LocalReport.Processed
                m_Message.Visible = False
                m_Grid.Visible = True
                m_CurrentPage = 1
                m_FindText = Nothing
                ApplyZoom()
            Catch ex As Exception
                failure = ex
                Dim err As New ReportErrorEventArgs(ex)
                RaiseEvent ReportError(Me, err)
                If Not err.Handled Then
                    m_Message.Text = ex.Message
                    m_Message.Visible = True
                    m_Grid.Visible = False
                End If
            End Try
            RaiseEvent RenderingComplete(Me, New RenderingCompleteEventArgs(New Warning() {}, failure))
        End Sub

        ' Paging: a page is as many rows as the grid's height holds.
        Private Function RowsPerPage() As Integer
            Dim rowHeight As Integer = If(m_Grid.Rows.Count > 0, m_Grid.Rows(0).Height, m_Grid.RowTemplate.Height)
            Return Math.Max(1, (m_Grid.ClientSize.Height - m_Grid.ColumnHeadersHeight) \ Math.Max(1, rowHeight))
        End Function

        Friend Function PageCount() As Integer
            Return Math.Max(1, CInt(Math.Ceiling(m_Grid.Rows.Count / RowsPerPage())))
        End Function

        Private Function PageOfRow(ByVal row As Integer) As Integer
            Return row \ RowsPerPage() + 1
        End Function

        Public Property CurrentPage As Integer
            Get
                Return m_CurrentPage
            End Get
            Set(ByVal value As Integer)
                If value < 1 OrElse value > PageCount() OrElse value = m_CurrentPage Then Exit Property
                Dim e As New PageNavigationEventArgs(value)
                RaiseEvent PageNavigation(Me, e)
                If e.Cancel Then Exit Property
                m_CurrentPage = value
                Dim first As Integer = (value - 1) * RowsPerPage()
                If first < m_Grid.Rows.Count Then m_Grid.FirstDisplayedScrollingRowIndex = first
            End Set
        End Property

        Public ReadOnly Property DisplayMode As DisplayMode
            Get
                Return m_DisplayMode
            End Get
        End Property

        ''' <summary>Print layout shows the grid with the page's margins and a border around it; either mode redraws the rows
        ''' the report was processed with, and processes a report that has not been yet.</summary>
        Public Sub SetDisplayMode(ByVal mode As DisplayMode)
            m_DisplayMode = mode
            If mode = DisplayMode.PrintLayout Then
                Padding = New Padding(24)
                m_Grid.BorderStyle = BorderStyle.FixedSingle
            Else
                Padding = New Padding(0)
                m_Grid.BorderStyle = BorderStyle.None
            End If
            If m_LocalReport.Processed Is Nothing Then RefreshReport()
        End Sub

        Public Property ZoomMode As ZoomMode
            Get
                Return m_ZoomMode
            End Get
            Set(ByVal value As ZoomMode)
                ChangeZoom(value, m_ZoomPercent)
            End Set
        End Property

        Public Property ZoomPercent As Integer
            Get
                Return m_ZoomPercent
            End Get
            Set(ByVal value As Integer)
                ChangeZoom(m_ZoomMode, value)
            End Set
        End Property

        Private Sub ChangeZoom(ByVal mode As ZoomMode, ByVal percent As Integer)
            If mode = m_ZoomMode AndAlso percent = m_ZoomPercent Then Exit Sub
            Dim e As New ZoomChangeEventArgs(mode, percent)
            RaiseEvent ZoomChange(Me, e)
            If e.Cancel Then Exit Sub
            m_ZoomMode = mode
            m_ZoomPercent = percent
            ApplyZoom()
        End Sub

        ' Percent scales the grid's text; page width fits the columns to the width; full page fits the rows too.
        Private Sub ApplyZoom()
            Dim scale As Single = If(m_ZoomMode = ZoomMode.Percent, Math.Max(10, m_ZoomPercent) / 100.0F, 1.0F)
            m_Grid.DefaultCellStyle.Font = New Font(Font.FontFamily, Font.Size * scale, Font.Style)
            m_Grid.ColumnHeadersDefaultCellStyle.Font = m_Grid.DefaultCellStyle.Font
            m_Grid.AutoSizeColumnsMode = If(m_ZoomMode = ZoomMode.Percent, DataGridViewAutoSizeColumnsMode.AllCells, DataGridViewAutoSizeColumnsMode.Fill)
            m_Grid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        End Sub

        Private Sub SetColumnsSortable()
            For Each c As DataGridViewColumn In m_Grid.Columns
                c.SortMode = DataGridViewColumnSortMode.Programmatic
            Next
        End Sub

        ' A click on a column header sorts by that column, unless the host cancels Sort.
        Private Sub Grid_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs)
            Dim column As DataGridViewColumn = m_Grid.Columns(e.ColumnIndex)
            Dim direction As SortOrder = If(m_Grid.SortedColumn Is column AndAlso m_Grid.SortOrder = System.Windows.Forms.SortOrder.Ascending, SortOrder.Descending, SortOrder.Ascending)
            Dim args As New SortEventArgs(column.DataPropertyName, direction)
            RaiseEvent Sort(Me, args)
            If args.Cancel Then Exit Sub
            m_Grid.Sort(column, If(direction = SortOrder.Ascending, ListSortDirection.Ascending, ListSortDirection.Descending))
        End Sub

        ''' <summary>Selects the first cell from the start page on that contains the text (any case); returns its page, or 0.</summary>
        Public Function Find(ByVal searchString As String, ByVal startPage As Integer) As Integer
            m_FindText = searchString
            Return FindFrom(Math.Max(0, (startPage - 1) * RowsPerPage()), 0)
        End Function

        ''' <summary>The next match after the last one found; its page, or 0.</summary>
        Public Function FindNext() As Integer
            If String.IsNullOrEmpty(m_FindText) Then Return 0
            Return FindFrom(m_FindRow, m_FindColumn + 1)
        End Function

        Private Function FindFrom(ByVal startRow As Integer, ByVal startColumn As Integer) As Integer
            If String.IsNullOrEmpty(m_FindText) Then Return 0
            For r As Integer = startRow To m_Grid.Rows.Count - 1
                For c As Integer = If(r = startRow, startColumn, 0) To m_Grid.Columns.Count - 1
                    Dim v As Object = m_Grid.Rows(r).Cells(c).FormattedValue
                    If v IsNot Nothing AndAlso v.ToString().IndexOf(m_FindText, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                        m_FindRow = r
                        m_FindColumn = c
                        m_Grid.CurrentCell = m_Grid.Rows(r).Cells(c)
                        m_CurrentPage = PageOfRow(r)
                        Return m_CurrentPage
                    End If
                Next
            Next
            Return 0
        End Function

        ''' <summary>Raises Print (the host may cancel it), then prints the grid through the print dialog.</summary>
        Public Function PrintDialog() As DialogResult
            Dim e As New CancelEventArgs()
            RaiseEvent Print(Me, e)
            If e.Cancel Then Return DialogResult.Cancel
            Using doc As New PrintDocument()
                doc.DocumentName = "Report"
                Dim ps As ReportPageSettings = m_LocalReport.GetDefaultPageSettings()
                doc.DefaultPageSettings.Margins = ps.Margins
                doc.DefaultPageSettings.Landscape = ps.IsLandscape
                AddHandler doc.BeginPrint, Sub(s, a) m_PrintRow = 0
                AddHandler doc.PrintPage, AddressOf PrintGridPage
                Using dlg As New System.Windows.Forms.PrintDialog()
                    dlg.Document = doc
                    dlg.UseEXDialog = True
                    Dim result As DialogResult = dlg.ShowDialog(Me)
                    If result = DialogResult.OK Then doc.Print()
                    Return result
                End Using
            End Using
        End Function

        ' One printed page: the column headers, then as many rows as fit, in equal-width columns; a
        ' row is as high as its longest wrapped cell. The page is laid out in points, as Mono's printer
        ' graphics place text in points whatever the page unit, and text is drawn unclipped (NoClip), as
        ' they drop the text of a clipped layout rectangle.
        Private Sub PrintGridPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
            e.Graphics.PageUnit = GraphicsUnit.Point
            Dim m As Rectangle = e.MarginBounds
            Dim area As New RectangleF(m.Left * 0.72F, m.Top * 0.72F, m.Width * 0.72F, m.Height * 0.72F)
            Dim columns As Integer = Math.Max(1, m_Grid.Columns.Count)
            Dim colWidth As Single = area.Width / CSng(columns)
            Using f As New Font(Font.FontFamily, 8), bold As New Font(Font.FontFamily, 8, FontStyle.Bold), sf As New StringFormat(StringFormatFlags.NoClip)
                Dim lineHeight As Single = f.GetHeight(e.Graphics) + 2
                Dim y As Single = area.Top
                For c As Integer = 0 To m_Grid.Columns.Count - 1
                    e.Graphics.DrawString(m_Grid.Columns(c).HeaderText, bold, Brushes.Black, New RectangleF(area.Left + c * colWidth, y, colWidth, lineHeight), sf)
                Next
                y += lineHeight
                e.Graphics.DrawLine(Pens.Black, area.Left, y, area.Right, y)
                Dim firstRowTop As Single = y
                While m_PrintRow < m_Grid.Rows.Count
                    Dim texts As String() = m_Grid.Rows(m_PrintRow).Cells.Cast(Of DataGridViewCell)().Select(Function(cell) If(cell.FormattedValue Is Nothing, "", cell.FormattedValue.ToString())).ToArray()
                    Dim rowHeight As Single = texts.Select(Function(t) e.Graphics.MeasureString(t, f, CInt(colWidth), sf).Height + 2).Concat({lineHeight}).Max()
                    ' A row higher than the page still prints, alone on its page.
                    If y > firstRowTop AndAlso y + rowHeight > area.Bottom Then Exit While
                    For c As Integer = 0 To texts.Length - 1
                        e.Graphics.DrawString(texts(c), f, Brushes.Black, New RectangleF(area.Left + c * colWidth, y, colWidth, rowHeight), sf)
                    Next
                    y += rowHeight
                    m_PrintRow += 1
                End While
            End Using
            e.HasMorePages = m_PrintRow < m_Grid.Rows.Count
        End Sub

    End Class

End Namespace
