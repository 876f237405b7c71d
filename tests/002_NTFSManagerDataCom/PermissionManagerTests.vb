' Tests of 002 PermissionManager's rule parts taken from the wizards' choices: the rights mask of the
' ticked rights and the propagation flag of the "Apply onto" choice.

Public Class PermissionManagerTests

    ' Rights that overlap (Full Control holds Modify, Read and Execute holds Read) are combined,
    ' not added: a sum carries into bits nobody ticked.
    <Fact>
    Public Sub OverlappingTickedRightsGiveTheBroaderMask()
        Dim manager As New PermissionManager
        manager.ApplyPermissions = New List(Of String) From {"Full Control", "Modify"}
        Assert.Equal(FileSystemRights.FullControl, manager.CollectSelectedPermission())
        Assert.Equal(FileSystemRights.FullControl, manager.CollectSelectedPermissionforRevoke())
        manager.ApplyPermissions = New List(Of String) From {"Read and Execute (List folder contents)", "Read"}
        Assert.Equal(FileSystemRights.ReadAndExecute Or FileSystemRights.Synchronize, manager.CollectSelectedPermission())
    End Sub

    ' "Apply only within this container" adds NoPropagateInherit only where the rule inherits;
    ' "This folder only" has no inheritance, and a folder's ACL refuses propagation without it.
    <Fact>
    Public Sub ApplyImmediateOnThisFolderOnlyKeepsNoPropagation()
        Dim manager As New PermissionManager
        manager.ApplyImmediate = True
        manager.SelectedApplyonto = "This folder only"
        Assert.Equal(0, manager.GetselectedPropagationflag())
        manager.SelectedApplyonto = "Subfolders only"
        Assert.Equal(3, manager.GetselectedPropagationflag())
    End Sub

End Class
