' Walks each root path in SharedFolderList and pushes an NTFS permission change down to its
' contents. The change is one of three: a central access policy, the user's add, replace or
' remove-explicit choice applied to descendants, or the stripping of explicit rules. Each public
' entry point records the root in _currentFolder for status text and hands an existing folder to a
' traversal; a missing path is reported as not found, and a path that exists as a file is passed
' over. The descendant traversal handles subfolders, then files, then the folder itself, and
' changes only items whose access rules are protected from inheritance. Failures clear
' IsErrorFreeStatus, append to ErrorDescription and go to the log instead of being thrown, and the
' methods share fields such as _directorySecurity, _fileSecurity and _inheritanceEnabled, so those
' hold whatever path was read last.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSManagerCommon

Partial Public Class PermissionManager

#Region "CAP root-level application methods"
    ''' <summary>
    ''' Runs the central access policy pass over every entry in SharedFolderList. A folder goes to
    ''' ApplyCapToFilesRecursive and a missing path is recorded as not found. A path that exists as
    ''' a file falls through both branches and is left untouched.
    ''' </summary>
    Public Sub ApplyingCAPtoSubFiles()
        Try
            Dim Sub_folder As String
            For Each Sub_folder In SharedFolderList
                ' _currentFolder is set before any work so that status messages raised further
                ' down name the root share being processed.
                _currentFolder = Sub_folder
                SetStausTextnew(_currentFolder, "", "Applying central access policy to files...", "")
                'Checks the availability of sub_folder 
                If Directory.Exists(Sub_folder) Then
                    'If Sub_folder is a folder,calling ApplyCapToFilesRecursive function
                    'for applying central access policy 
                    ApplyCapToFilesRecursive(Sub_folder)
                ElseIf Not File.Exists(Sub_folder) Then
                    ' The Contains check keeps one "not found" entry per path in ErrorDescription
                    ' even if the list holds the same path twice, but the log still gets a line
                    ' every time.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Sub_folder & " not found") Then
                        ErrorDescription.Add(Sub_folder & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, Sub_folder & " not found", "DataCom-Permission Manager", "ApplyingCAPtoSubFiles")
                End If
            Next
        Catch ex As Exception
            ' An exception here ends the loop, so roots after the failing one are not processed.
            ' In VB the Err object holds the caught exception, which is why Err.Description and
            ' Err.Number carry its details here.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyingCAPtoSubFiles")
        End Try
    End Sub
    ''' <summary>
    ''' This method use to applu central access policy to subfolders.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ApplyingCAPtoSubNode()
        ' Same loop as ApplyingCAPtoSubFiles, but each existing folder is handed to
        ' ApplyCapToShareFolders, and status and log entries carry this method's name.
        Try
            'Contains the Share file path 
            Dim Sub_folder1 As String
            For Each Sub_folder1 In SharedFolderList
                _currentFolder = Sub_folder1
                SetStausTextnew(_currentFolder, "", "Applying central access policy to the sub-folders...", "")
                'Checks the availability of sub_folder 
                If Directory.Exists(Sub_folder1) Then
                    'If Sub_folder is a folder,calling ApplyCapToShareFolders for applying central access policy 
                    ApplyCapToShareFolders(Sub_folder1)
                ElseIf Not File.Exists(Sub_folder1) Then
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Sub_folder1 & " not found") Then
                        ErrorDescription.Add(Sub_folder1 & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, Sub_folder1 & " not found", "DataCom-Permission Manager", "ApplyingCAPtoSubNode")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyingCAPtoSubNode")
        End Try
    End Sub

    ''' <summary>
    ''' This method is used to traverse the share based on the option selected(Add, Replace,Remove explicit permission) by user.
    ''' </summary>
    ''' <param name="AddPermissions">Add permissions option</param>
    ''' <param name="ReplacePermissions">Replace permissions option</param>
    ''' <param name="RemoveExplicitPermissions">Remove explicit permissions option</param>
    ''' <remarks></remarks>
    Public Sub ApplyPermissionOnDescendants(ByVal AddPermissions As Boolean, ByVal ReplacePermissions As Boolean, ByVal RemoveExplicitPermissions As Boolean)
        ' Starts the descendant pass by calling TraverseSubDirectories for each existing root
        ' folder, with the three option flags passed through unchanged; missing roots are reported
        ' as not found and roots that are files are skipped.
        Try
            'Contains the Share file path 
            Dim Sub_folder As String
            For Each Sub_folder In SharedFolderList
                _currentFolder = Sub_folder
                SetStausTextnew(_currentFolder, "", "Applying Permissions on descendants...", "")
                'Checks the availability of sub_folder 
                If Directory.Exists(Sub_folder) Then
                    'If Sub_folder is a folder,calling 'TraverseSubDirectories' function for applying permission to descendants
                    TraverseSubDirectories(Sub_folder, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
                ElseIf Not File.Exists(Sub_folder) Then
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Sub_folder & " not found") Then
                        ErrorDescription.Add(Sub_folder & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, Sub_folder & " not found", "DataCom-Permission Manager", "ApplyPermissionOnDescendants")
                End If
            Next
        Catch ex As Exception
            ' Only failures outside TraverseSubDirectories reach here, such as in the existence
            ' checks, because that method catches its own exceptions; reaching here stops the
            ' remaining roots.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyPermissionOnDescendants")
        End Try
    End Sub

    ''' <summary>
    ''' This function is used to traverse the share based on the option selected by user for applying permission(Add, Replace,Remove explicit permission).
    ''' </summary>
    ''' <param name="DirectoryPath">Directory path</param>
    ''' <param name="AddPermissions">Add permissions option</param>
    ''' <param name="ReplacePermissions">Replace permissions option</param>
    ''' <param name="RemoveExplicitPermissions">Remove explicit permissions option</param>
    ''' <remarks></remarks>
    Private Sub TraverseSubDirectories(ByVal DirectoryPath As String, ByVal AddPermissions As Boolean, ByVal ReplacePermissions As Boolean, ByVal RemoveExplicitPermissions As Boolean)
        ' Handles only the level directly below a root. Each subfolder gets the full recursive
        ' pass and each file is handled directly, but the root folder itself is never passed to
        ' ApplyPermissionsToNoninheritedDirectory. All subfolders of the root are done before any
        ' of its files.
        Dim DirInfo As DirectoryInfo = Nothing
        Dim FolName As String = String.Empty
        Dim FilName As String = String.Empty
        Try
            DirInfo = New DirectoryInfo(DirectoryPath)
            Dim folderInfo As DirectoryInfo
            Dim fileInfo As FileInfo
            For Each folderInfo In DirInfo.GetDirectories()
                FolName = folderInfo.FullName
                SetStausTextnew(_currentFolder, FolName, "Applying permissions on descendants...", "")
                TraverseDirectoryForPermissions(FolName, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
            Next
            For Each fileInfo In DirInfo.GetFiles()
                FilName = fileInfo.FullName
                SetStausTextnew(_currentFolder, FilName, "Applying permissions on descendants...", "")
                ApplyPermissionsToNoninheritedFile(FilName, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
            Next
        Catch ex As Exception
            ' A failure while listing or processing stops the rest of this root only. The log tag
            ' differs from this method's name, so search the log by that tag.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharetoRemoveExplicitwithallowedInheritance")
        End Try
    End Sub

    ''' <summary>
    ''' This function will traverse the descendants of the root share and apply permissions based on the selected option.
    ''' </summary>
    ''' <param name="DirectoryPath">Root share Directory path </param>
    ''' <param name="AddPermissions">Add permissions option</param>
    ''' <param name="ReplacePermissions">Replace permissions option</param>
    ''' <param name="RemoveExplicitPermissions">Remove explicit permissions option</param>
    ''' <remarks></remarks>
    Private Sub TraverseDirectoryForPermissions(ByVal DirectoryPath As String, ByVal AddPermissions As Boolean, ByVal ReplacePermissions As Boolean, ByVal RemoveExplicitPermissions As Boolean)
        ' Post-order walk: in every branch the subfolders are recursed first, then the folder's
        ' files, and the folder itself last. For example, folder A holding empty folder B and file
        ' f.txt is handled as B, then f.txt, then A.
        Dim DirInfo As DirectoryInfo = Nothing
        Dim FolName As String = String.Empty
        Dim FilName As String = String.Empty
        Try
            DirInfo = New DirectoryInfo(DirectoryPath)
            'Check for the empty folder.
            If DirInfo.GetDirectories.Count = 0 And DirInfo.GetFiles.Count = 0 Then
                ' An empty folder has nothing to recurse into, so only the folder itself is
                ' handled.
                SetStausTextnew(_currentFolder, DirectoryPath, "Applying Permissions on descendants...", "")
                ApplyPermissionsToNoninheritedDirectory(DirectoryPath, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
            Else
                If (DirInfo.GetDirectories.Count > 0) And (DirInfo.GetFiles.Count > 0) Then
                    'Traverses subfolder under the folder
                    Dim folderInfo As DirectoryInfo
                    Dim fileInfo As FileInfo
                    For Each folderInfo In DirInfo.GetDirectories()
                        FolName = folderInfo.FullName
                        SetStausTextnew(_currentFolder, FolName, "Applying Permissions on descendants...", "")
                        ' Each nested call has its own Catch, so a failing subfolder does not stop
                        ' its siblings or this folder from being processed.
                        TraverseDirectoryForPermissions(FolName, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
                    Next
                    'Traverses file under the folder
                    For Each fileInfo In DirInfo.GetFiles()
                        FilName = fileInfo.FullName
                        SetStausTextnew(_currentFolder, FilName, "Applying Permissions on descendants...", "")
                        ApplyPermissionsToNoninheritedFile(FilName, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
                    Next
                    SetStausTextnew(_currentFolder, DirectoryPath, "Applying Permissions on descendants...", "")
                    ' The folder is handled after its contents, so any change to its own ACL comes
                    ' after its children have been processed.
                    ApplyPermissionsToNoninheritedDirectory(DirectoryPath, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
                Else
                    If (DirInfo.GetDirectories.Count > 0) Then
                        'Traverses subfolder under the folder
                        Dim folderInfo As DirectoryInfo
                        For Each folderInfo In DirInfo.GetDirectories()
                            FolName = folderInfo.FullName
                            SetStausTextnew(_currentFolder, FolName, "Applying Permissions on descendants...", "")
                            TraverseDirectoryForPermissions(FolName, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
                        Next
                        SetStausTextnew(_currentFolder, DirectoryPath, "Applying Permissions on descendants...", "")
                        ApplyPermissionsToNoninheritedDirectory(DirectoryPath, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
                    ElseIf (DirInfo.GetFiles.Count > 0) Then
                        'Traverses file under the folder
                        Dim fileInfo As FileInfo
                        For Each fileInfo In DirInfo.GetFiles()
                            FilName = fileInfo.FullName
                            SetStausTextnew(_currentFolder, FilName, "Applying Permissions on descendants...", "")
                            ApplyPermissionsToNoninheritedFile(FilName, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
                        Next
                        SetStausTextnew(_currentFolder, DirectoryPath, "Applying Permissions on descendants...", "")
                        ApplyPermissionsToNoninheritedDirectory(DirectoryPath, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
                    End If
                End If
            End If
        Catch ex As Exception
            ' An error here skips the rest of this folder, including the folder itself, and is
            ' logged under a tag other than the method name.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseDirectoryforRootShareToApplyPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' This function will apply permission to the file based on the 'Add, replace,Remove explicit' option.
    ''' </summary>
    ''' <param name="fileName">Non inherited file name</param>
    ''' <param name="AddPermissions">Add permissions option</param>
    ''' <param name="ReplacePermissions">Replace permissions option</param>
    ''' <param name="RemoveExplicitPermissions">Remove explicit permissions option</param>
    ''' <remarks></remarks>
    Private Sub ApplyPermissionsToNoninheritedFile(ByVal fileName As String, ByVal AddPermissions As Boolean, ByVal ReplacePermissions As Boolean, ByVal RemoveExplicitPermissions As Boolean)
        ' Only files whose access rules are protected from inheritance are changed; files that
        ' inherit are read and left as they are. Add takes precedence over Replace, and Replace
        ' over RemoveExplicit. Within each option the grant mode is checked before the copy mode,
        ' and with no flag set nothing happens.
        Try
            Dim FileDetails As New FileInfo(fileName)
            'Gets the file access controls entries
            _fileSecurity = File.GetAccessControl(fileName, AccessControlSections.Access)

            ' _inheritanceEnabled is a shared field. RemoveExplicitAccountsFromFile sets it again
            ' from the same file before using it.
            If _fileSecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            If Not _inheritanceEnabled Then
                'If file has protected permission
                'Chech for 'Add option' is Selected
                If AddPermissions Then
                    'If Add Option Selected,Add permission
                    If IsGrantActive Then
                        ApplyNewFilePermissions(fileName, False)
                    ElseIf IsCopyActive Then
                        ApplyPermissionsToFile(fileName, False)
                    End If
                ElseIf ReplacePermissions Then
                    If IsGrantActive Then
                        ResetFilePermissions(fileName)
                    ElseIf IsCopyActive Then
                        ' In copy mode, Replace runs the removal based on CopyPermission before
                        ' the copied rules are applied.
                        RemoveExistingAccountsFromFile(fileName, CopyPermission)
                        ApplyPermissionsToFile(fileName, False)
                    End If
                ElseIf RemoveExplicitPermissions Then
                    If IsGrantActive Then
                        ' Explicit rules are removed before the new ones are added, so the rules
                        ' applied next are not caught by the removal.
                        RemoveExplicitAccountsFromFile(fileName)
                        ApplyNewFilePermissions(fileName, False)
                    ElseIf IsCopyActive Then
                        RemoveExplicitAccountsFromFile(fileName)
                        ApplyPermissionsToFile(fileName, False)
                    End If
                End If
            End If
        Catch exp As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyPermissionsOnNoninheritedFiles")
        End Try
    End Sub
    ''' <summary>
    ''' This procedure will apply permission to the directory based on the 'Add, replace, remove explicit' option
    ''' </summary>
    ''' <param name="DirectoryPath">Non inherited directory name</param>
    ''' <param name="AddPermissions">Add permissions option</param>
    ''' <param name="ReplacePermissions">Replace permissions option</param>
    ''' <param name="RemoveExplicitPermissions">Remove explicit permissions option</param>
    ''' <remarks></remarks>
    Private Sub ApplyPermissionsToNoninheritedDirectory(ByVal DirectoryPath As String, ByVal AddPermissions As Boolean, ByVal ReplacePermissions As Boolean, ByVal RemoveExplicitPermissions As Boolean)
        ' Directory counterpart of ApplyPermissionsToNoninheritedFile, with the same option
        ' precedence and the same skip for folders that inherit. The False passed to
        ' ApplynewPermissiontoDirectory turns off its domain trust check.
        Try
            Dim DirDetails As New DirectoryInfo(DirectoryPath)
            _directorySecurity = Directory.GetAccessControl(DirectoryPath, AccessControlSections.Access)
            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            If Not _inheritanceEnabled Then
                'If file has protected permission
                'Chech for 'Add option' is Selected
                If AddPermissions Then
                    'If Add Option Selected,Add permission
                    If IsGrantActive Then
                        ApplynewPermissiontoDirectory(DirectoryPath, False)
                    ElseIf IsCopyActive Then
                        AddnewPermissiontoDirectory(DirectoryPath, False)
                    End If
                ElseIf ReplacePermissions Then
                    If IsGrantActive Then
                        ResetDirectoryPermissions(DirectoryPath)
                    ElseIf IsCopyActive Then
                        ' Unlike the file path, Replace in copy mode makes a single call here,
                        ' with no separate removal step before it.
                        ApplyPermissionsToDirectory(DirectoryPath)
                    End If
                ElseIf RemoveExplicitPermissions Then
                    If IsGrantActive Then
                        ' Removal comes first so that the rules added next survive.
                        RemoveExplicitAccountsFromDirectory(DirectoryPath)
                        ApplynewPermissiontoDirectory(DirectoryPath, False)
                    ElseIf IsCopyActive Then
                        RemoveExplicitAccountsFromDirectory(DirectoryPath)
                        AddnewPermissiontoDirectory(DirectoryPath, False)
                    End If
                End If
            End If
        Catch exp As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyPermissionsOnNoninheritedDir")
        End Try
    End Sub

#End Region

#Region "Remove Explicit root level application Methods"
    ''' <summary>
    ''' For each existing root folder, calls RemoveExplicitAccessFromShare; missing roots are
    ''' reported as not found and roots that are files are skipped.
    ''' </summary>
    Public Sub RemoveExplicitPermissionfromSubNode()
        Try
            'Contains the Share file path 
            Dim Sub_folder1 As String
            For Each Sub_folder1 In SharedFolderList
                _currentFolder = Sub_folder1
                SetStausTextnew(_currentFolder, "", "Removing all existing explicit accounts from the descendants...", "")
                'Checks the availability of sub_folder 
                If Directory.Exists(Sub_folder1) Then
                    'If Sub_folder is a folder,calling RemoveExplicitAccessFromShare function for removing the explicit permission.
                    RemoveExplicitAccessFromShare(Sub_folder1)
                ElseIf Not File.Exists(Sub_folder1) Then
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Sub_folder1 & " not found") Then
                        ErrorDescription.Add(Sub_folder1 & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, Sub_folder1 & " not found", "DataCom-Permission Manager", "RemoveExplicitPermissionfromSubNode")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveExplicitPermissionfromSubNode")
        End Try
    End Sub
    ''' <summary>
    ''' This function is used to remove all the existing explicit accounts from shared folder's subfolder.
    ''' </summary>
    ''' <param name="DirectoryPath"> Sub folder path</param>
    ''' <remarks></remarks>
    Private Sub RemoveExplicitAccountsFromDirectory(ByVal DirectoryPath As String)
        ' Reads only the explicit rules (includeExplicit True, includeInherited False) as SIDs and
        ' removes every rule for each such identity. If anything was removed, it reapplies through
        ' ApplyInheritanceToPath the protection state found at the start.
        Try
            Dim DirDetails As New DirectoryInfo(DirectoryPath)
            _directorySecurity = Directory.GetAccessControl(DirectoryPath, AccessControlSections.Access)
            _changesMade = False
            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            ' _currentAccessRule is a class field used as the loop variable. The rule collection
            ' is read before the loop, so removing rules from _directorySecurity inside it does
            ' not change what is iterated.
            For Each _currentAccessRule In _directorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                If _currentAccessRule.IsInherited = False Then
                    ' RemoveAccessRuleAll matches on identity and allow/deny type, so the
                    ' FullControl rights here do not limit it: every Allow rule for that SID goes,
                    ' whatever rights it held. With two Allow rules for one SID, the first pass
                    ' removes both, and the second finds nothing left to remove but writes the ACL
                    ' again.
                    Dim FileSystemAccessRuleNew = New FileSystemAccessRule(_currentAccessRule.IdentityReference, FileSystemRights.FullControl, _currentAccessRule.InheritanceFlags, _currentAccessRule.PropagationFlags, _currentAccessRule.AccessControlType)
                    RemoveSpecificAccountFromDirectory(FileSystemAccessRuleNew, _directorySecurity, DirDetails)
                    _changesMade = True
                End If
            Next
            If _changesMade Then
                ApplyInheritanceToPath(DirectoryPath, _inheritanceEnabled)
            End If
        Catch exp As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryExplicitAccounts")
            ' After any failure _changesMade is left True, while on the success path it reflects
            ' whether a rule was removed.
            _changesMade = True
        End Try
    End Sub

    ''' <summary>
    ''' Removes all rules matching the identity and type of the given rule from the in-memory
    ''' descriptor and writes the whole descriptor back to the folder. Errors are recorded and
    ''' swallowed so the caller's loop continues.
    ''' </summary>
    Private Sub RemoveSpecificAccountFromDirectory(ByVal Daccessnewrule As FileSystemAccessRule, ByVal Daccessnew As DirectorySecurity, ByVal DirectInfo As DirectoryInfo)
        Try
            Daccessnew.RemoveAccessRuleAll(Daccessnewrule)
            DirectInfo.SetAccessControl(Daccessnew)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSpecificAccountallpermissionforDir")
        End Try
    End Sub
    ''' <summary>
    ''' File version of RemoveSpecificAccountFromDirectory. The descriptor passed in is changed in
    ''' place, so later removals on the same object build on earlier ones.
    ''' </summary>
    Private Sub RemoveSpecificAccountFromFile(ByVal faccessnewrule As FileSystemAccessRule, ByVal faccessnew As FileSecurity, ByVal FileInfo As FileInfo)
        Try
            faccessnew.RemoveAccessRuleAll(faccessnewrule)
            FileInfo.SetAccessControl(faccessnew)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSpecificAccountallpermissionforFile")
        End Try
    End Sub
    ''' <summary>
    ''' This function will remove explicit added account from the file.
    ''' </summary>
    ''' <param name="FileName">File name</param>
    ''' <remarks></remarks>
    Private Sub RemoveExplicitAccountsFromFile(ByVal FileName As String)
        ' Same steps as RemoveExplicitAccountsFromDirectory, applied to a single file and its
        ' FileSecurity.
        Try
            Dim FileDetails As New FileInfo(FileName)
            _fileSecurity = File.GetAccessControl(FileName, AccessControlSections.Access)
            _changesMade = False
            If _fileSecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            For Each _currentAccessRule In _fileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                If _currentAccessRule.IsInherited = False Then
                    Dim accessRule = New FileSystemAccessRule(_currentAccessRule.IdentityReference, FileSystemRights.FullControl, _currentAccessRule.InheritanceFlags, _currentAccessRule.PropagationFlags, _currentAccessRule.AccessControlType)
                    RemoveSpecificAccountFromFile(accessRule, _fileSecurity, FileDetails)
                    _changesMade = True
                End If
            Next
            If _changesMade Then
                ' ApplyInheritanceToPath receives the protection state read before any removal
                ' took place.
                ApplyInheritanceToPath(FileName, _inheritanceEnabled)
            End If
        Catch exp As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileExplicitAccounts")
            _changesMade = True
        End Try
    End Sub
#End Region

#Region "NonInherited Files and Directory Application Methods"
    ''' <summary>
    ''' This function will apply permission to non inherited directory.
    ''' </summary>
    ''' <param name="pathdir">non inherited directory</param>
    ''' <remarks></remarks>
    Public Sub ApplynewPermissiontoDirectory(ByVal pathdir As String, ByVal CheckTrust As Boolean)
        ' Reads the folder ACL, builds one rule per selected account, and writes the ACL after
        ' each rule. ApplyInheritanceToPath runs at the end with the protection state read at the
        ' start, even if no account could be added.
        Try
            Dim DirDetails As New DirectoryInfo(pathdir)
            _directorySecurity = Directory.GetAccessControl(pathdir, AccessControlSections.Access)
            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            ' These selections are read once per folder, so every account in the loop gets the
            ' same access type, flags and rights.
            _accessControlType = GetAccessType()
            _inheritanceFlags = GetselectedInheritenceflag()
            _propagationFlags = GetselectedPropagationflag()
            _rights = CollectSelectedPermission()
            ' Each account name is trimmed before use and shown in the status text in place of a
            ' path.
            For Each SelectedAccount As String In SelectedAccounts
                _accountName = SelectedAccount.Trim()
                SetStausTextnew(_currentFolder, _accountName, "Applying new permissions to the share's existing permissions...", "")
                'gets the SID value
                _accountSid = GetSidValue(_accountName, pathdir)

                ' An empty SID means the name could not be resolved; that account is reported and
                ' skipped while the remaining accounts continue.
                If _accountSid <> String.Empty Then
                    'Check for both share path and User name trust.
                    If (CheckTrust) Then
                        ' A domain mismatch only adds a note to ErrorDescription and the log,
                        ' without the Contains check used elsewhere. IsErrorFreeStatus is not
                        ' cleared and the rule is still added.
                        If (IsAccountInSameDomain(pathdir, _accountName) = False AndAlso CheckUserAndShareDomain(pathdir, _accountName) = False) Then
                            ErrorDescription.Add("The domains for the share path """ & pathdir & """ and the user name """ & _accountName & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")

                            mGlob.WriteToLog(Err.Number, "The domains for the share path """ & pathdir & """ and the user name """ & _accountName & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "ApplynewPermissiontoDirectory")

                        End If
                    End If
                    ' The SID string is turned into a SecurityIdentifier, so the rule refers to
                    ' the account by SID rather than by name.
                    Dim FileSystemAccessruleNew As FileSystemAccessRule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), _rights, _inheritanceFlags, _propagationFlags, _accessControlType)
                    AddPermissionToDirectory(FileSystemAccessruleNew, _directorySecurity, DirDetails)

                Else
                    IsErrorFreeStatus = False
                    ErrorDescription.Add("Unable to add the account " & _accountName & " to the directory " & pathdir & " permission list")
                    mGlob.WriteToLog(Err.Number, "Unable to add the account " & _accountName & " to the directory " & pathdir & " permission list", "DataCom-Permission Manager", "ApplynewPermissiontoDirectory")
                End If
            Next
            ApplyInheritanceToPath(pathdir, _inheritanceEnabled)
        Catch exp As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplynewPermissiontoDirectory")
        End Try
    End Sub
    ''' <summary>
    ''' Adds the rule to the in-memory descriptor and writes the full descriptor to the folder at
    ''' once. The same DirectorySecurity object is passed for each account, so each write carries
    ''' all rules added so far. Errors are recorded and swallowed.
    ''' </summary>
    Private Sub AddPermissionToDirectory(ByVal Daccessnewrule As FileSystemAccessRule, ByVal Daccessnew As DirectorySecurity, ByVal DirectInfo As DirectoryInfo)
        Try
            Daccessnew.AddAccessRule(Daccessnewrule)
            DirectInfo.SetAccessControl(Daccessnew) 'Sets the acl to the directory
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "AddpermissiontoDir")
        End Try
    End Sub
    ''' <summary>
    ''' File version of AddPermissionToDirectory, with the same write after each added rule and the
    ''' same error handling.
    ''' </summary>
    Private Sub AddPermissionToFile(ByVal faccessnewrule As FileSystemAccessRule, ByVal faccessnew As FileSecurity, ByVal FileInfo As FileInfo)
        Try
            faccessnew.AddAccessRule(faccessnewrule)
            FileInfo.SetAccessControl(faccessnew) 'Sets the acl to the file
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "AddpermissiontoFile")
        End Try
    End Sub
#End Region

End Class
