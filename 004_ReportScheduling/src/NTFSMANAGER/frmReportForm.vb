' Shows the CSV reports found for one entry of a history grid that belongs to another window, and
' lets the user step up and down through that grid's rows. HistoryWindow must be set before the Up
' or Down buttons are used. Each step moves the grid selection and copies the row's "Archive Name"
' and "Exported Date" to the labels. It then rebuilds the tree from the folder in the row's
' "ExportPath" cell. Failures are written to the log instead of being raised.
Imports NTFSManagerCommon
Namespace NTFSMANAGER
Public Class frmReportForm
    Public Const MODULE_NAME = "NTFSMANAGER-Main-frmReportForm"
    ''' <summary>
    ''' While this is Nothing, the Up and Down handlers throw; the exception is caught and logged,
    ''' so nothing moves.
    ''' </summary>
    Private sHistoryWindow As frmHistoryWindow
    Public Property HistoryWindow() As frmHistoryWindow
        Get
            Return sHistoryWindow
        End Get
        Set(ByVal value As frmHistoryWindow)
            sHistoryWindow = value
        End Set
    End Property

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

    Private Sub DownButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DownButton.Click
        Dim intIndex As Long = 0
        Dim intValue As Long = 0
        Dim intCount As Long = 0
        Try
            ' If no row is selected, SelectedRows(0) throws and the handler only logs it.
            intIndex = sHistoryWindow.HistoryGrid.SelectedRows(0).Index
            intCount = sHistoryWindow.HistoryGrid.Rows.Count
            ' The test comes down to intIndex + 1 < intCount. With 5 rows, index 3 moves to 4, but
            ' index 4 gives 5 = intCount and nothing changes.
            If (intIndex >= 0 And intIndex <> intCount And intIndex + 1 <> intCount And intIndex + 1 >= 0) Then
                sHistoryWindow.HistoryGrid.ClearSelection()
                sHistoryWindow.HistoryGrid.Rows(intIndex + 1).Selected = True
                NameValueLabel.Text = sHistoryWindow.HistoryGrid.Rows(intIndex + 1).Cells("Archive Name").Value
                DateValueLabel.Text = sHistoryWindow.HistoryGrid.Rows(intIndex + 1).Cells("Exported Date").Value
                UpdateReports(sHistoryWindow.HistoryGrid.Rows(intIndex + 1).Cells("ExportPath").Value)
                sHistoryWindow.HistoryGrid.Refresh()
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CmdDown.Click")
        End Try
    End Sub

    Private Sub UpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpButton.Click
        Try
            Dim intIndex As Long = sHistoryWindow.HistoryGrid.SelectedRows(0).Index
            ' Index 0, the first row, has no row above it, so nothing changes.
            If intIndex > 0 And ((intIndex - 1) >= 0) Then
                sHistoryWindow.HistoryGrid.ClearSelection()
                sHistoryWindow.HistoryGrid.Rows(intIndex - 1).Selected = True
                NameValueLabel.Text = sHistoryWindow.HistoryGrid.Rows(intIndex - 1).Cells("Archive Name").Value
                DateValueLabel.Text = sHistoryWindow.HistoryGrid.Rows(intIndex - 1).Cells("Exported Date").Value
                UpdateReports(sHistoryWindow.HistoryGrid.Rows(intIndex - 1).Cells("ExportPath").Value)
                sHistoryWindow.HistoryGrid.Refresh()
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdUp_Click")
        End Try
    End Sub
    Public Sub UpdateReports(ByVal strPath As String)

        Dim grp As New List(Of String)
        Try
            ' The tree is cleared first, so an unreadable or missing folder leaves it empty.
            ReportTreeView.Nodes.Clear()
            LoadCommonfiles(strPath, grp)
            For Each grpitem As String In grp
                ReportTreeView.Nodes.Add(grpitem)
            Next
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UpdateReports")
        End Try
    End Sub
    Public Sub LoadCommonfiles(ByVal path As String, ByRef grp As List(Of String))
        Try

            ' A path that does not exist adds no names and raises no error.
            If System.IO.Directory.Exists(path) Then

                For Each fn As String In System.IO.Directory.GetFiles(path, "*.csv")
                    If Not grp.Contains(System.IO.Path.GetFileNameWithoutExtension(fn)) Then
                        grp.Add(System.IO.Path.GetFileNameWithoutExtension(fn))
                    End If
                Next
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadCommonfiles")
        End Try
    End Sub

End Class
End Namespace
