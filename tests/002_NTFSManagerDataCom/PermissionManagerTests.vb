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

    ' Replacing an entry's account with a SID that cannot be read fails before the old entry
    ' is taken out, on a folder and on a file: the entry stays.
    <Fact>
    Public Sub ReplaceWithUnreadableSidKeepsTheOldEntry()
        Dim manager As New PermissionManager
        Dim users As New Security.Principal.SecurityIdentifier("S-1-5-32-545")
        Dim folderAcl As New DirectorySecurity, fileAcl As New FileSecurity
        folderAcl.AddAccessRule(New FileSystemAccessRule(users, FileSystemRights.Modify, AccessControlType.Allow))
        fileAcl.AddAccessRule(New FileSystemAccessRule(users, FileSystemRights.Modify, AccessControlType.Allow))
        mGlob.shareEnum.Clear()
        mGlob.shareEnum.Add(Path.GetTempPath(), "Users", FileSystemRights.Modify, 0, 0, 0, False, users)
        Dim field = Sub(name As String, value As Object) GetType(PermissionManager).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(manager, value)
        Dim method = Function(name As String) GetType(PermissionManager).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance)
        field("_directorySecurity", folderAcl) : field("_directoryInfo", New DirectoryInfo(Path.GetTempPath()))
        field("_fileSecurity", fileAcl) : field("_fileInfo", New FileInfo(Path.Combine(Path.GetTempPath(), "Report.txt")))
        method("ReplaceSelectedAccountOnDirectory").Invoke(manager, {0, "Users", "Alice", False})
        method("ReplaceSelectedAccountOnFile").Invoke(manager, {0, "Users", "Alice"})
        Assert.Equal(1, folderAcl.GetAccessRules(True, False, GetType(Security.Principal.SecurityIdentifier)).Count)
        Assert.Equal(1, fileAcl.GetAccessRules(True, False, GetType(Security.Principal.SecurityIdentifier)).Count)
        mGlob.shareEnum.Clear()
    End Sub

    ' Keeping an account's special rights after its basic rights are set re-adds only entries that
    ' hold no basic right, on a folder and a file, allow and deny: a Modify entry is skipped and no
    ' ACL is read for it (reading one fails here), an entry of Read Attributes alone is re-added.
    <Fact>
    Public Sub KeepingSpecialRightsSkipsEntriesWithABasicRight()
        Dim users As New Security.Principal.SecurityIdentifier("S-1-5-32-545")
        Dim file = Path.GetTempFileName()
        For Each target In {Path.GetTempPath(), file}
            For Each accessType As Short In {0, 1}
                For Each rights In {FileSystemRights.Modify, FileSystemRights.ReadAttributes}
                    Dim manager As New PermissionManager With {.SharedFolder = target, .SelectedAccountSid = users, .IsErrorFreeStatus = True, .lstSelectedIndex = New List(Of Integer) From {0}}
                    mGlob.shareEnum.Clear()
                    mGlob.shareEnum.Add(target, "Users", rights, accessType, If(target = file, 0S, 3S), 0, False, users)
                    If accessType = 0 Then manager.PersistSpecialAllowpermissions() Else manager.PersistSpecialDenypermissions()
                    Assert.Equal(rights = FileSystemRights.Modify, manager.IsErrorFreeStatus)
                Next
            Next
        Next
        mGlob.shareEnum.Clear()
        IO.File.Delete(file)
    End Sub

End Class
