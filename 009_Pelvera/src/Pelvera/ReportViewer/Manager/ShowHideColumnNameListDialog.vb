' The column chooser ReportSettingsDialog opens from its "select columns" button: every column of
' the report in a checked list; OK hands back the checked names in list order. Written from its caller.
Namespace Pelvera.ReportViewer.Manager
Friend Class ShowHideColumnNameListDialog
    Inherits System.Windows.Forms.Form

    Private ReportManager As Main
    Private WithEvents lstColumns As New CheckedListBox
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button

    Public Sub New(ByVal manager As Main, ByVal settingsDialog As ReportSettingsDialog, ByVal allColumnNames As List(Of String))
        ReportManager = manager
        Me.Text = "Select Columns"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ClientSize = New Size(300, 320)
        lstColumns.SetBounds(10, 10, 280, 260)
        lstColumns.CheckOnClick = True
        btnOK.Text = "OK"
        btnOK.SetBounds(130, 282, 75, 25)
        btnOK.DialogResult = DialogResult.OK
        btnCancel.Text = "Cancel"
        btnCancel.SetBounds(215, 282, 75, 25)
        btnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {lstColumns, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        ' The columns shown now stay checked; with no subset chosen yet every column is shown.
        For Each name As String In allColumnNames
            lstColumns.Items.Add(name, settingsDialog.lstCacheSelectedColumnNames.Count = 0 OrElse settingsDialog.lstCacheSelectedColumnNames.Contains(name))
        Next
    End Sub

    Public Function GetSelectedColumnNames() As List(Of String)
        Dim names As New List(Of String)
        For Each name As Object In lstColumns.CheckedItems
            names.Add(name.ToString)
        Next
        Return names
    End Function

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        If lstColumns.CheckedItems.Count = 0 Then
            MessageBox.Show("Select at least one column.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.DialogResult = DialogResult.None
        End If
    End Sub
End Class
End Namespace
