' CustomView: the export dialog the comparison window opens (frmComparison.ExportWindowPath), written
' from its caller: export folder, report (file) name, an option to export into a time-stamped subfolder,
' and OK / Cancel.
Namespace NTFSMANAGER
Public Class CustomView
    Inherits System.Windows.Forms.Form

    Friend WithEvents ExportPathTextBox As New TextBox
    Friend WithEvents ReportNameTextBox As New TextBox
    Friend WithEvents TimeStampCheckBox As New CheckBox
    Friend WithEvents OkButton As New Button
    Friend WithEvents CancelDialogButton As New Button

    Public Sub New()
        Dim pathLabel As New Label With {.Text = "Export path:", .Location = New Point(12, 15), .AutoSize = True}
        Dim nameLabel As New Label With {.Text = "Report name:", .Location = New Point(12, 45), .AutoSize = True}
        ExportPathTextBox.SetBounds(100, 12, 300, 20)
        ReportNameTextBox.SetBounds(100, 42, 300, 20)
        TimeStampCheckBox.Text = "Export to a time-stamped folder"
        TimeStampCheckBox.SetBounds(100, 70, 300, 20)
        OkButton.Text = "&OK"
        OkButton.DialogResult = DialogResult.OK
        OkButton.SetBounds(244, 100, 75, 23)
        CancelDialogButton.Text = "&Cancel"
        CancelDialogButton.DialogResult = DialogResult.Cancel
        CancelDialogButton.SetBounds(325, 100, 75, 23)
        Controls.AddRange(New Control() {pathLabel, nameLabel, ExportPathTextBox, ReportNameTextBox, TimeStampCheckBox, OkButton, CancelDialogButton})
        AcceptButton = OkButton
        CancelButton = CancelDialogButton
        Text = "Export"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(412, 135)
    End Sub
End Class
End Namespace
