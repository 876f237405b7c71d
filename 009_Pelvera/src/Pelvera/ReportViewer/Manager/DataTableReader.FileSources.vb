' The XML and CSV file sources of the report (Main.UseXmlFile / UseCsvFile): the file is read into a
' DataTable, which then goes the DataTable way (Main.UseDataTable). Written from the callers.

Namespace Pelvera.ReportViewer.Manager
Partial Friend Class DataTableReader

    Friend Shared Function DesignRdlFromXMLFile(ByVal sourceXMLFilePath As String, ByVal objRvm As Main) As Boolean
        Dim ds As New DataSet
        ds.ReadXml(sourceXMLFilePath)
        If ds.Tables.Count = 0 Then Return False
        Return objRvm.UseDataTable(ds.Tables(0))
    End Function

    ''' <summary>The first line holds the column names; fields are comma separated and may be quoted.</summary>
    Friend Shared Function DesignRdlFromCSVFile(ByVal sourceCSVFilePath As String, ByVal objRvm As Main) As Boolean
        Dim dt As New DataTable("Properties")
        Using parser As New TextFieldParser(sourceCSVFilePath)
            parser.TextFieldType = FieldType.Delimited
            parser.SetDelimiters(",")
            parser.HasFieldsEnclosedInQuotes = True
            If parser.EndOfData Then Return False
            For Each name As String In parser.ReadFields()
                dt.Columns.Add(name)
            Next
            While Not parser.EndOfData
                dt.Rows.Add(parser.ReadFields())
            End While
        End Using
        Return objRvm.UseDataTable(dt)
    End Function

End Class
End Namespace
