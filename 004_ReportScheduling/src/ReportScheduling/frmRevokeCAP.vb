' frmRevokeCAP: the Revoke CAP (central access policy) dialog that MainForm's "Revoke CAP" item and the
' saved templates window open. Written from its callers: they hand it a PermissionManagerinfo
' (ManagerSelectionInfoObject) preset as cancelled; OK fills the shared folders, the policy, the revoke
' options and the search name the Revoke CAP run reads, and clears IsDialogCancelled. With
' IsSearchLoaded the saved search SearchReportName is read back through DomainTreeHelpers' Revoke CAP
' readers.

Namespace ReportScheduling
Friend Class frmRevokeCAP
    Inherits System.Windows.Forms.Form

    Public Property ManagerSelectionInfoObject As PermissionManagerinfo
    Public Property IsInputFromActionPane As Boolean
    Public Property IsSearchLoaded As Boolean
    Public Property SearchReportName As String = String.Empty

    Friend WithEvents lblFolders As System.Windows.Forms.Label
    Friend WithEvents txtFolders As System.Windows.Forms.TextBox
    Friend WithEvents chkSubDirs As System.Windows.Forms.CheckBox
    Friend WithEvents chkSubFiles As System.Windows.Forms.CheckBox
    Friend WithEvents optRevokeAll As System.Windows.Forms.RadioButton
    Friend WithEvents optRevokeSpecified As System.Windows.Forms.RadioButton
    Friend WithEvents txtPolicyName As System.Windows.Forms.TextBox
    Friend WithEvents lblSearchName As System.Windows.Forms.Label
    Friend WithEvents txtSearchName As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    Public Sub New()
        lblFolders = New System.Windows.Forms.Label With {.Text = "Shared folders (one path per line):", .Location = New System.Drawing.Point(12, 12), .AutoSize = True}
        txtFolders = New System.Windows.Forms.TextBox With {.Multiline = True, .ScrollBars = System.Windows.Forms.ScrollBars.Vertical, .Location = New System.Drawing.Point(12, 30), .Size = New System.Drawing.Size(400, 110)}
        chkSubDirs = New System.Windows.Forms.CheckBox With {.Text = "Apply to sub&folders", .Location = New System.Drawing.Point(12, 148), .AutoSize = True, .Checked = True}
        chkSubFiles = New System.Windows.Forms.CheckBox With {.Text = "Apply to f&iles", .Location = New System.Drawing.Point(200, 148), .AutoSize = True, .Checked = True}
        optRevokeAll = New System.Windows.Forms.RadioButton With {.Text = "Revoke &all central access policies", .Location = New System.Drawing.Point(12, 176), .AutoSize = True, .Checked = True}
        optRevokeSpecified = New System.Windows.Forms.RadioButton With {.Text = "Revoke the &policy:", .Location = New System.Drawing.Point(12, 202), .AutoSize = True}
        txtPolicyName = New System.Windows.Forms.TextBox With {.Location = New System.Drawing.Point(160, 200), .Width = 252, .Enabled = False}
        lblSearchName = New System.Windows.Forms.Label With {.Text = "&Task name:", .Location = New System.Drawing.Point(12, 236), .AutoSize = True}
        txtSearchName = New System.Windows.Forms.TextBox With {.Location = New System.Drawing.Point(160, 233), .Width = 252}
        cmdOK = New System.Windows.Forms.Button With {.Text = "OK", .Location = New System.Drawing.Point(256, 270)}
        cmdCancel = New System.Windows.Forms.Button With {.Text = "Cancel", .Location = New System.Drawing.Point(337, 270), .DialogResult = System.Windows.Forms.DialogResult.Cancel}
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lblFolders, txtFolders, chkSubDirs, chkSubFiles, optRevokeAll, optRevokeSpecified, txtPolicyName, lblSearchName, txtSearchName, cmdOK, cmdCancel})
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ClientSize = New System.Drawing.Size(424, 305)
        Me.Name = "frmRevokeCAP"
        Me.Text = "Revoke Central Access Policy"
    End Sub

    Private Sub frmRevokeCAP_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsSearchLoaded Then Exit Sub
        Dim lstFolders As New List(Of String)
        Dim blnSubDirs As Boolean, blnSubFiles As Boolean, blnSpecified As Boolean, blnAll As Boolean
        Dim strPolicy As String = String.Empty
        DomainTreeHelpers.GetSavedShareFolderListforRevokeCAP(SearchReportName, lstFolders, blnSubDirs, blnSubFiles)
        DomainTreeHelpers.GetSelectedCAPforRevokeCAP(SearchReportName, strPolicy)
        DomainTreeHelpers.GetSelectedRevokeCAPOptions(SearchReportName, blnSpecified, blnAll)
        txtFolders.Text = String.Join(vbCrLf, lstFolders.ToArray())
        chkSubDirs.Checked = blnSubDirs
        chkSubFiles.Checked = blnSubFiles
        optRevokeSpecified.Checked = blnSpecified
        optRevokeAll.Checked = Not blnSpecified
        txtPolicyName.Text = strPolicy
        txtSearchName.Text = SearchReportName
        txtSearchName.ReadOnly = True
    End Sub

    Private Sub optRevokeSpecified_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optRevokeSpecified.CheckedChanged
        txtPolicyName.Enabled = optRevokeSpecified.Checked
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim lstFolders As New List(Of String)
        For Each strLine As String In txtFolders.Lines
            If Not mGlob.ISEmpty(Trim(strLine)) Then lstFolders.Add(Trim(strLine))
        Next
        If lstFolders.Count = 0 Then
            MsgBox("Enter at least one shared folder.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If
        If optRevokeSpecified.Checked And mGlob.ISEmpty(Trim(txtPolicyName.Text)) Then
            MsgBox("Enter the name of the central access policy to revoke.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If
        With ManagerSelectionInfoObject
            .SharedFolderList = lstFolders
            .ApplySubDirs = chkSubDirs.Checked
            .ApplySubFiles = chkSubFiles.Checked
            .RevokeCAP = optRevokeAll.Checked
            .RevokeSpecifiedCAP = optRevokeSpecified.Checked
            .PolicyName = Trim(txtPolicyName.Text)
            .SearchReportName = Trim(txtSearchName.Text)
            .SelectedOptions = New List(Of String)
            .SelectedOptions.Add(IIf(optRevokeAll.Checked, "Revoke all central access policies", "Revoke policy " & .PolicyName))
            If chkSubDirs.Checked Then .SelectedOptions.Add("Apply to subfolders")
            If chkSubFiles.Checked Then .SelectedOptions.Add("Apply to files")
            .IsDialogCancelled = False
        End With
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class
End Namespace
