' Builds an HTML report from a DataGridView's column headers and cell values, shows it in an
' embedded browser on this modal form, and offers the browser's page setup and print dialogs. A
' caller passes a filled grid to ExportInHtml_Preview. That method stores the tab name in
' InputTab, builds the markup in a StringBuilder, assigns it to PreviewBrowser.DocumentText and
' then blocks in ShowDialog. The print and page setup buttons act on whatever document the browser
' holds at that moment.
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Text
Imports System.Drawing.Printing
Imports System.ComponentModel.Design
Imports Pelvera.Windows.Application
Imports System.Runtime.InteropServices

Namespace NTFSMANAGER
Public Class frmComparePrintPreview
    Private _resulttable As New DataTable
    Private _inputtab As String = String.Empty
    Public Sub New()
        InitializeComponent()
    End Sub
    Public Property Resulttable() As DataTable
        Get
            Return _resulttable
        End Get
        Set(ByVal value As DataTable)
            ' Clears the rows of the table currently held before swapping in the new one, so any
            ' other reference to the old table sees it emptied.
            Resulttable.Clear()
            _resulttable = value
        End Set
    End Property

    Public Property InputTab() As String
        Get
            Return _inputtab
        End Get
        Set(ByVal value As String)
            _inputtab = value
        End Set
    End Property
    Public Function LoadDataTableForExport(ByVal dgComparedresult As DataGridView, ByVal SelectedTabName As String) As Boolean
        Try

        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Returns True once the dialog is closed; if an exception is caught, the function falls
    ''' through and returns the default False.
    ''' </summary>
    Public Function ExportInHtml_Preview(ByVal dgComparedresult As DataGridView, ByVal SelectedTabName As String, Optional ByVal iscompareall As Boolean = False) As Boolean
        Dim OutputFilePath As String = String.Empty
        Dim strComparefolder As String = String.Empty
        Dim strReferencefolder As String = String.Empty
        Dim htmlGeneration As String = String.Empty
        Dim strComparedfolder As String
        Dim strRefFolder As String = String.Empty

        Dim sbHtml As New StringBuilder
        Try
            InputTab = SelectedTabName
            sbHtml.Append("<HTML>").Append("<HEAD><TITLE>Testreport</TITLE></HEAD>").Append("<BODY>").Append("<TABLE width=100%>")
            ' Date.Now is concatenated using the current culture's default date and time format.
            sbHtml.Append("<tr>").Append("<td align=left><B>Admin Report Kit for Windows Enterprise v7.4</B></td>").Append("<td align=right>" & Date.Now & "</td><br>").Append("</tr>")
            sbHtml.Append("<Tr ><Td Colspan='3'><Hr/></Td></Tr>").Append("<tr ><td  VAlign='Top'><b>Report Name:&nbsp</b>Testreport</td></tr>")
            strComparedfolder = "Compared folders2"
            sbHtml.Append("<tr ><td  VAlign='Top'><b>Reference archive&nbsp</b>" & strRefFolder & "</td></tr>")
            sbHtml.Append("<tr><td  VAlign='Top'><b>Compared archive(s)&nbsp</b>" & strComparedfolder & "</td></tr>")
            sbHtml.Append("<Tr><Td Colspan='3'><Hr color=red ></hr></Td></Tr>")
            ' Opens the inner data table nested inside the outer layout table, which is why two
            ' table closing tags are appended at the end.
            sbHtml.Append("<table border=1px  style=border-color:lightgray; border-style:solid; border-collapse :collapse;  cellpadding=1; cellspacing=0 ; title=Test tables>")
            sbHtml.Append("<br>")

            sbHtml.Append("<tr>")
            For index As Integer = 0 To dgComparedresult.Columns.Count - 1
                ' Convert.ToString turns a Nothing header into an empty string, and HtmlEncode
                ' makes text such as "A<B" display literally instead of being parsed as markup.
                sbHtml.Append("<th align=left style=background-color:ActiveBorder borderStyle=solid>" & "<b>" & System.Net.WebUtility.HtmlEncode(Convert.ToString(dgComparedresult.Columns(index).HeaderCell.Value)) & "</b></th>")
            Next
            sbHtml.Append("</tr>")

            ' With zero grid rows, the table gets a single "No changes were found" row under the
            ' headers instead of data.
            If dgComparedresult.Rows.Count < 1 Then
                sbHtml.Append("<tr border=1  border-right=1Px Solid border-bottom=1Px Solid>").Append("<td>No changes were found</td>").Append("</tr>")

            ElseIf dgComparedresult.Rows.Count > 0 Then

                For rowindex As Integer = 0 To dgComparedresult.Rows.Count - 1
                    sbHtml.Append("<tr>")
                    For colindex As Integer = 0 To dgComparedresult.Columns.Count - 1
                        ' Cells are written in the same column order as the headers, and each
                        ' value is encoded the same way as the headers.
                        sbHtml.Append("<TD style=border-right:1Px Solid style=border-bottom:1Px Solid>" & System.Net.WebUtility.HtmlEncode(Convert.ToString(dgComparedresult.Rows(rowindex).Cells(colindex).Value)) & "</td>")
                    Next
                    sbHtml.Append("</tr>")
                Next
            End If
            sbHtml.Append("</TABLE>").Append("</Table>").Append("</BODY>").Append("</HTML>")
            PreviewBrowser.DocumentText = sbHtml.ToString
            ' ShowDialog blocks until the user closes the form, so the caller regains control only
            ' after the preview is dismissed.
            Me.ShowDialog()
            Return True
        Catch ex As Exception

        End Try

    End Function

    Private Sub PageSetupButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PageSetupButton.Click
        ' Opens the browser's own page setup dialog for the document currently loaded in the
        ' preview.
        PreviewBrowser.ShowPageSetupDialog()
    End Sub
    Private Sub frmComparePrintPreview_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    End Sub
    Private Sub ExportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportButton.Click
    End Sub

    Private Sub PrintButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintButton.Click
        ' Prints through the browser's print dialog, so the output is the rendered HTML report.
        PreviewBrowser.ShowPrintDialog()
    End Sub

End Class
End Namespace
