Namespace ReportScheduling
Partial Module DomainTreeHelpers


    ''' <summary>
    ''' Used to set/reset treeview visibility
    ''' </summary>
    Public Sub SetTreeVisible(ByRef AFrm As Object, ByRef Visibility As Boolean)
        ' Members are late-bound, so a form lacking them fails at run time.
        With AFrm
            .tvwEnterprise.Enabled = Visibility
            .tvwEnterprise.Visible = Visibility
            If Visibility = False Then
                ' Hiding twice in a row saves 0, so the original position is lost.
                .GSin_OldPannelPosition = .PannelRes.Left
                .PannelRes.Left = 0
            Else
                .PannelRes.Left = .GSin_OldPannelPosition
            End If
            SetWidth(AFrm, .PannelRes.Left)
        End With
    End Sub


End Module
End Namespace
