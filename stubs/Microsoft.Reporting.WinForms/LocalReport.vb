' Stands in for the Report Viewer's LocalReport and its helper types: it keeps the report definition and the
' data sources, and renders the first data source's rows as plain text for every format (no renderer here).

Namespace Microsoft.Reporting.WinForms

    Public Delegate Function CreateStreamCallback(ByVal name As String, ByVal extension As String, ByVal encoding As Encoding,
                                                  ByVal mimeType As String, ByVal willSeek As Boolean) As Stream

    ''' <summary>A renderer's warning; this plain renderer has none to give.</summary>
    Public NotInheritable Class Warning

        Public ReadOnly Property Message As String

        Private Sub New()
        End Sub

    End Class

    Public NotInheritable Class ReportDataSource

        Public Property Name As String
        Public Property Value As Object

        Public Sub New(ByVal name As String, ByVal dataSourceValue As DataTable)
            Me.Name = name
            Value = dataSourceValue
        End Sub

    End Class

    Public NotInheritable Class ReportDataSourceCollection
        Inherits Collection(Of ReportDataSource)

        Friend Sub New()
        End Sub

    End Class

    ''' <summary>The page size and margins the report definition asks for, in hundredths of an inch.</summary>
    Public NotInheritable Class ReportPageSettings

        Public ReadOnly Property PaperSize As PaperSize
        Public ReadOnly Property Margins As Margins
        Public ReadOnly Property IsLandscape As Boolean

        Friend Sub New(ByVal paperSize As PaperSize, ByVal margins As Margins, ByVal isLandscape As Boolean)
            Me.PaperSize = paperSize
            Me.Margins = margins
            Me.IsLandscape = isLandscape
        End Sub

    End Class

    Public MustInherit Class Report

        Friend m_Definition As Byte()


        ''' <summary>Keeps a copy of the report definition (RDL/RDLC); the caller may dispose the stream.</summary>
        Public Sub LoadReportDefinition(ByVal report As Stream)
            Using ms As New MemoryStream()
                report.CopyTo(ms)
                m_Definition = ms.ToArray()
            End Using
        End Sub

        Friend ReadOnly Property HasDefinition As Boolean
            Get
                Return m_Definition IsNot Nothing
            End Get
        End Property

        Public MustOverride Function GetTotalPages() As Integer

        ''' <summary>Page size and margins from the definition's PageWidth/PageHeight/...Margin elements
        ''' (Letter with 1in margins where it names none).</summary>
        Public Function GetDefaultPageSettings() As ReportPageSettings
            Dim width As Integer = 850, height As Integer = 1100
            Dim left As Integer = 100, right As Integer = 100, top As Integer = 100, bottom As Integer = 100
            If m_Definition IsNot Nothing Then
                Try
                    Dim doc As XDocument
                    Using ms As New MemoryStream(m_Definition)
                        doc = XDocument.Load(ms)
                    End Using
                    For Each el As XElement In doc.Root.Elements()
                        Select Case el.Name.LocalName
                            Case "PageWidth" : width = ToHundredths(el.Value, width)
                            Case "PageHeight" : height = ToHundredths(el.Value, height)
                            Case "LeftMargin" : left = ToHundredths(el.Value, left)
                            Case "RightMargin" : right = ToHundredths(el.Value, right)
                            Case "TopMargin" : top = ToHundredths(el.Value, top)
                            Case "BottomMargin" : bottom = ToHundredths(el.Value, bottom)
                        End Select
                    Next
                Catch ex As System.Xml.XmlException
                End Try
            End If
            Return New ReportPageSettings(New PaperSize("Custom", width, height), New Margins(left, right, top, bottom), width > height)
        End Function

        ' An RDL size ("8.5in", "2.54cm", "25mm", "72pt") in hundredths of an inch.
        Private Shared Function ToHundredths(ByVal size As String, ByVal fallback As Integer) As Integer
            Dim s As String = size.Trim().ToLowerInvariant()
            Dim factor As Double
            If s.EndsWith("in") Then
                factor = 100
            ElseIf s.EndsWith("cm") Then
                factor = 100 / 2.54
            ElseIf s.EndsWith("mm") Then
                factor = 10 / 2.54
            ElseIf s.EndsWith("pt") Then
                factor = 100 / 72
            Else
                Return fallback
            End If
            Dim v As Double
            If Not Double.TryParse(s.Substring(0, s.Length - 2), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v) AndAlso
               Not Double.TryParse(s.Substring(0, s.Length - 2), v) Then Return fallback
            Return CInt(Math.Round(v * factor))
        End Function

        Friend MustOverride Function ReportTable() As DataTable

        ''' <summary>The rows as text: a line of column names, then one line per row, fields split by tabs.</summary>
        Friend Function RenderText() As String
            Dim table As DataTable = ReportTable()
            If table Is Nothing Then Throw New InvalidOperationException("A data source instance has not been supplied for the data source.")
            Dim sb As New StringBuilder()
            sb.AppendLine(String.Join(vbTab, table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName)))
            For Each row As DataRow In table.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                sb.AppendLine(String.Join(vbTab, row.ItemArray.Select(Function(v) If(v Is Nothing OrElse TypeOf v Is DBNull, "", v.ToString()))))
            Next
            Return sb.ToString()
        End Function

        Private Function RenderBytes() As Byte()
            If m_Definition Is Nothing Then Throw New InvalidOperationException("The report definition has not been specified.")
            Return Encoding.UTF8.GetBytes(RenderText())
        End Function

        Public Function Render(ByVal format As String, ByVal deviceInfo As String, ByRef mimeType As String, ByRef encoding As String,
                               ByRef fileNameExtension As String, ByRef streams As String(), ByRef warnings As Warning()) As Byte()
            Dim bytes As Byte() = RenderBytes()
            mimeType = "text/plain"
            encoding = "utf-8"
            fileNameExtension = "txt"
            streams = New String() {}
            warnings = New Warning() {}
            Return bytes
        End Function

        Public Sub Render(ByVal format As String, ByVal deviceInfo As String, ByVal createStream As CreateStreamCallback, ByRef warnings As Warning())
            Dim bytes As Byte() = RenderBytes()
            warnings = New Warning() {}
            Dim s As Stream = createStream("Report", "txt", Encoding.UTF8, "text/plain", False)
            If s IsNot Nothing Then s.Write(bytes, 0, bytes.Length)
        End Sub

    End Class

    Public NotInheritable Class LocalReport
        Inherits Report
        Implements IDisposable

        Private ReadOnly m_DataSources As New ReportDataSourceCollection()
        Friend Owner As ReportViewer
        ' The copy of the rows the viewer processed this report with (RefreshReport); renders use it while it stands.
        Friend Processed As DataTable

        Public Sub New()
        End Sub

        Public ReadOnly Property DataSources As ReportDataSourceCollection
            Get
                Return m_DataSources
            End Get
        End Property

        ''' <summary>The processed rows, else the DataTable of the first data source (a DataView gives its table).</summary>
        Friend Overrides Function ReportTable() As DataTable
            If Processed IsNot Nothing Then Return Processed
            If m_DataSources.Count = 0 Then Return Nothing
            Dim v As Object = m_DataSources(0).Value
            If TypeOf v Is DataTable Then Return DirectCast(v, DataTable)
            If TypeOf v Is DataView Then Return DirectCast(v, DataView).ToTable()
            Return Nothing
        End Function

        ''' <summary>The pages the viewer shows the rows on; one page where no viewer shows them.</summary>
        Public Overrides Function GetTotalPages() As Integer
            If Owner IsNot Nothing Then Return Owner.PageCount()
            Return 1
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_DataSources.Clear()
            m_Definition = Nothing
        End Sub

    End Class

End Namespace
