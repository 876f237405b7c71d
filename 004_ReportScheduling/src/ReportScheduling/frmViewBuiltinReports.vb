' frmViewBuiltinReports: the "New Reports" window (MainForm.MnuNewReports_Click shows it as an MDI child).
' Written from its caller and MainForm's report tree: it lists the built-in report categories and
' reports (Reports.GetReportCategories / GetReportTitles, as MainForm.PopulateReportTree reads them);
' opening a report selects it in the main window's action tree and runs that tree's Open button.

Namespace ReportScheduling
Friend Class frmViewBuiltinReports
    Inherits System.Windows.Forms.Form

    Friend WithEvents tvwReports As System.Windows.Forms.TreeView

    Public Sub New()
        tvwReports = New System.Windows.Forms.TreeView With {.Dock = System.Windows.Forms.DockStyle.Fill, .HideSelection = False}
        Me.Controls.Add(tvwReports)
        Me.ClientSize = New System.Drawing.Size(360, 420)
        Me.Name = "frmViewBuiltinReports"
        Me.Text = "Built-in Reports"
    End Sub

    Private Sub frmViewBuiltinReports_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim objReports As New Reports
            objReports.GObj_DataHandler = StartupHelpers.GObj_DataHandler
            For Each strCategory As String In objReports.GetReportCategories
                Dim objNode As System.Windows.Forms.TreeNode = tvwReports.Nodes.Add(strCategory.ToLower, strCategory)
                StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" + strCategory
                For Each strTitle As String In objReports.GetReportTitles
                    ' Each title is "Name;Key".
                    objNode.Nodes.Add(Mid(strTitle, InStr(strTitle, ";") + 1), Mid(strTitle, 1, InStr(strTitle, ";") - 1))
                Next
            Next
            tvwReports.ExpandAll()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "frmViewBuiltinReports", "Load")
        End Try
    End Sub

    Private Sub tvwReports_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwReports.NodeMouseDoubleClick
        If e.Node.Parent Is Nothing Then Exit Sub
        Dim objFound() As System.Windows.Forms.TreeNode = My.Forms.MainForm.TvwActionStandard.Nodes.Find(e.Node.Name, True)
        If objFound.Length = 0 Then Exit Sub
        My.Forms.MainForm.TvwActionStandard.SelectedNode = objFound(0)
        My.Forms.MainForm.cmdOpen.PerformClick()
    End Sub

End Class
End Namespace
