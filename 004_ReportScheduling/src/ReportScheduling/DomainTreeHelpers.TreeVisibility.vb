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
                ' A position of 0 is not saved, so hiding twice in a row keeps the original
                ' position.
                If .PannelRes.Left <> 0 Then .GSin_OldPannelPosition = .PannelRes.Left
                .PannelRes.Left = 0
            Else
                .PannelRes.Left = .GSin_OldPannelPosition
            End If
            SetWidth(AFrm, .PannelRes.Left)
        End With
    End Sub


End Module
End Namespace
