' Swallows double-click message &H203 while CheckBoxes is on; other messages reach the base
' WndProc.
Namespace NTFSMANAGER
Public Class Treeviewandcheckbox
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        If Not (m.Msg = &H203 AndAlso CheckBoxes) Then
            MyBase.WndProc(m)
        End If
    End Sub
End Class
End Namespace
