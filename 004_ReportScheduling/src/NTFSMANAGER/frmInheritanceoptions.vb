' frmInheritanceoptions: the question the permissions modifier asks when its "include inheritable
' permissions" box is cleared. Written from its caller (frmPermissionsModifier.ApplyInheritanceOption):
' Copy sets inheritanceoptions 0, Remove 1, Cancel 2 (no change); closing the window leaves
' IsDialogCancelled set.

Namespace NTFSMANAGER
Friend Class frmInheritanceoptions
    Inherits System.Windows.Forms.Form

    Public Property ManagerSelectionInfoObject As PermissionManagerinfo

    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    Public Sub New()
        lblMessage = New System.Windows.Forms.Label With {.Location = New System.Drawing.Point(12, 12), .Size = New System.Drawing.Size(400, 100), _
            .Text = "This object will no longer inherit permissions from its parent." & vbCrLf & vbCrLf & _
                    "Copy: the inherited permissions are kept as explicit permissions on this object." & vbCrLf & _
                    "Remove: the inherited permissions are removed; only the explicit permissions stay." & vbCrLf & _
                    "Cancel: nothing is changed."}
        cmdCopy = New System.Windows.Forms.Button With {.Text = "&Copy", .Tag = 0, .Location = New System.Drawing.Point(175, 120)}
        cmdRemove = New System.Windows.Forms.Button With {.Text = "&Remove", .Tag = 1, .Location = New System.Drawing.Point(256, 120)}
        cmdCancel = New System.Windows.Forms.Button With {.Text = "Cancel", .Tag = 2, .Location = New System.Drawing.Point(337, 120)}
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lblMessage, cmdCopy, cmdRemove, cmdCancel})
        Me.AcceptButton = cmdCopy
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ClientSize = New System.Drawing.Size(424, 155)
        Me.Name = "frmInheritanceoptions"
        Me.Text = "NTFS Security Manager"
    End Sub

    Private Sub frmInheritanceoptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ManagerSelectionInfoObject.IsDialogCancelled = True
    End Sub

    Private Sub OptionButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCopy.Click, cmdRemove.Click, cmdCancel.Click
        ManagerSelectionInfoObject.inheritanceoptions = CInt(CType(sender, System.Windows.Forms.Button).Tag)
        ManagerSelectionInfoObject.IsDialogCancelled = False
        Me.Close()
    End Sub

End Class
End Namespace
