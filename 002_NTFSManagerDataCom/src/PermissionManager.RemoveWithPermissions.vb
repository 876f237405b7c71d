' Strips explicit access rules from each path in SharedFolderList in four modes: selected or all
' accounts, each with selected or exact permissions. It also turns inheritance back on for the
' files of a folder. Each public entry point records the current root in _currentFolder for status
' text and dispatches on whether the path is a directory, a file or missing. It can then walk the
' whole directory tree and, separately, every file beneath the root. Tree walks handle
' subdirectories before their parent. Shared fields such as _directorySecurity,
' _currentAccessRule, _rights, _changesMade and _inheritanceEnabled hold state for the path being
' processed. No exception leaves these methods: each failure clears IsErrorFreeStatus, adds its
' message to ErrorDescription once and logs it through mGlob.WriteToLog.
Imports System.Management
Imports System.Management.Automation
Imports System.Management.Automation.Runspaces
Imports System.IO
Imports System.Threading
Imports Microsoft.VisualBasic.FileIO
Imports System.DirectoryServices
Imports System.Drawing
Imports NTFSManagerCommon
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Pelvera.NTFSManager.DynamicAccessControl


Partial Public Class PermissionManager



#Region "Variables"

#End Region

#Region " To inherit permissions from parent "

    ''' <summary>
    ''' Resets the files of one folder to inherited permissions. An empty folder, with no files and
    ''' no subfolders, goes to RefreshEmptyFolderChain with i at zero and the method returns. A
    ''' folder with files has each file's explicit accounts removed before inheritance is turned on
    ''' for it. When the folder holds only subdirectories, neither branch runs and nothing is
    ''' changed.
    ''' </summary>
    Private Sub EnableInheritanceInDirectory(ByVal cpath As String)
        Dim dirinfo As DirectoryInfo
        Dim dirsCommon() As DirectoryInfo
        Dim spath As String
        Dim i As Integer

        Try
            dirinfo = New DirectoryInfo(cpath)
            i = 0
            ' Both arrays are read up front only to decide which case applies; the file loop below
            ' enumerates the folder again.
            Dim FilesInDirectory() As FileInfo = dirinfo.GetFiles()
            dirsCommon = dirinfo.GetDirectories()
            If (FilesInDirectory.Length = 0 And dirsCommon.Length = 0) Then
                RefreshEmptyFolderChain(cpath, i)

                Exit Sub
            End If
            If (FilesInDirectory.Length > 0) Then
                ' Order matters per file: explicit accounts go first, then inheritance is
                ' re-enabled, so the file ends up carrying only what its parent passes down.
                For Each currentFile As FileInfo In dirinfo.GetFiles()

                    spath = currentFile.FullName
                    RemoveExplicitAccountsFromFile(spath)
                    EnableInheritedPermission(spath)

                Next
                Exit Sub
            End If
        Catch ex As Exception
            ' Inside a Catch block the VB Err object reflects the caught exception, so
            ' Err.Description is that exception's message; a message already in ErrorDescription
            ' is not added twice.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseFiles")
        End Try

    End Sub

    ''' <summary>
    ''' Same per-file sequence as the files branch above, but with no empty-folder handling: an
    ''' empty folder simply yields no iterations. An error on any file ends the loop for the
    ''' remaining files of this folder.
    ''' </summary>
    Private Sub EnableInheritanceForDirectoryFiles(ByVal cpath As String)
        Dim dirinfo As DirectoryInfo
        Dim FilesInDirectory() As FileInfo

        Dim spath As String


        Try
            dirinfo = New DirectoryInfo(cpath)


            FilesInDirectory = dirinfo.GetFiles()

            For Each currentFile As FileInfo In FilesInDirectory

                spath = currentFile.FullName
                RemoveExplicitAccountsFromFile(spath)
                EnableInheritedPermission(spath)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseFiles")
        End Try

    End Sub

    ''' <summary>
    ''' Turns off rule protection on a directory or file so it inherits from its parent. Only the
    ''' Access section is read, so writing the descriptor back leaves the owner and audit rules
    ''' untouched. A path that is neither a directory nor a file is recorded as "not found" rather
    ''' than raising.
    ''' </summary>
    Private Sub EnableInheritedPermission(ByVal spath As String)
        Try
            If (Directory.Exists(spath)) Then

                _directorySecurity = Directory.GetAccessControl(spath, AccessControlSections.Access)
                Dim DirInfo As DirectoryInfo = New DirectoryInfo(spath)
                ' isProtected False enables inheritance; the second argument only matters when
                ' protecting, so existing explicit rules stay in place here.
                _directorySecurity.SetAccessRuleProtection(False, True)
                ' The same descriptor is written twice, once through the static Directory call and
                ' once through the DirectoryInfo instance.
                Directory.SetAccessControl(spath, _directorySecurity)
                DirInfo.SetAccessControl(_directorySecurity)
            ElseIf (File.Exists(spath)) Then

                _fileSecurity = File.GetAccessControl(spath, AccessControlSections.Access)
                Dim FileInfo As FileInfo = New FileInfo(spath)
                _fileSecurity.SetAccessRuleProtection(False, True)
                ' As in the directory branch, the descriptor is written both through File and
                ' through the FileInfo instance.
                File.SetAccessControl(spath, _fileSecurity)
                FileInfo.SetAccessControl(_fileSecurity)
            Else
                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains(spath & " not found") Then ErrorDescription.Add(spath & " not found")

                mGlob.WriteToLog(Err.Number, spath & " not found", "DataCom-Permission Manager", "AllowinheritedpermissionfromParent")
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "AllowInheritedPermissionfromparent")
        End Try
    End Sub
#End Region

#Region "To remove selected accounts && selected permissions "

    ''' <summary>
    ''' Entry point for removing the selected accounts with the selected permissions from every root
    ''' in SharedFolderList. ApplySubDir picks between the single folder and the whole directory
    ''' tree. ApplysubFiles then also sweeps every file beneath the root, at any depth. A root that
    ''' is a file gets the single-file removal, and a missing root is logged as "not found".
    ''' </summary>
    Public Sub RemoveSelectedAccountandPermissions(ByVal ApplySubDir As Boolean, ByVal ApplysubFiles As Boolean)
        Try

            ' The Try wraps the whole loop, so an exception raised here, outside the called
            ' helpers that catch their own, stops the remaining roots.
            For Each _currentPath2 In SharedFolderList
                _currentFolder = _currentPath2
                SetStausTextnew(_currentFolder, "", "Removing the selected accounts with selected permissions...", "")
                If (Directory.Exists(_currentPath2)) Then
                    If (ApplySubDir = False) Then
                        'Without ApplySubDir
                        RemoveSelectedAccountsFromDirectory(_currentPath2)
                    Else
                        'With ApplySubDir
                        RemoveSelectedAccountsFromDirectoryTree(_currentPath2)
                    End If
                    ' Runs after the directory pass and independently of ApplySubDir, so files
                    ' deep in the tree are handled even when only the root folder's own rules were
                    ' changed.
                    If (ApplysubFiles = True) Then
                        'Apply sub files is checked so we need to remove already add apply sub files permission
                        RemoveSelectedAccountsFromFiles(_currentPath2)
                    End If
                ElseIf (File.Exists(_currentPath2)) Then
                    RemoveSelectedAccountsFromFile(_currentPath2)
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(_currentPath2 & " not found") Then ErrorDescription.Add(_currentPath2 & " not found")
                    mGlob.WriteToLog(Err.Number, _currentPath2 & " not found", "DataCom-Permission Manager", "RemoveSelectedAccountandPermissions")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSelectedAccountandPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first sweep: the files of cpath are handled first, then each subdirectory is recursed
    ''' into. Each recursive call has its own Try, so a folder that cannot be listed is logged and
    ''' its siblings still get processed by the caller's loop.
    ''' </summary>
    Private Sub RemoveSelectedAccountsFromFiles(ByVal cpath As String)
        Try
            Dim files As String() = Directory.GetFiles(cpath)
            For Each file In files
                SetStausTextnew(_currentFolder, file, "Removing the selected accounts with selected permissions...", "")
                'remove already add apply sub files permission
                RemoveSelectedAccountsFromFile(file)

            Next file
            Dim directories As String() = Directory.GetDirectories(cpath)
            For Each directory In directories
                RemoveSelectedAccountsFromFiles(directory)
            Next directory
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedAccountswithApplySubFiles")
        End Try
    End Sub

#End Region

#Region "To remove All accounts with Selected Permissions"

    ''' <summary>
    ''' Same dispatch as RemoveSelectedAccountandPermissions, but every existing explicit account is
    ''' targeted instead of the selected ones. RemoveDirectoryAllAccounts handles a single folder
    ''' and RemoveDirectoryAccountsRecursively handles a tree.
    ''' </summary>
    Public Sub RemoveAllaccountwithselectedPermissions(ByVal ApplySubDir As Boolean, ByVal ApplySubFiles As Boolean)
        Try

            For Each _currentPath2 In SharedFolderList
                _currentFolder = _currentPath2
                SetStausTextnew(_currentFolder, "", "Removing all existing explicit accounts with the selected permissions...", "")

                If (Directory.Exists(_currentPath2)) Then
                    If (ApplySubDir = False) Then
                        'Without ApplySubDir
                        RemoveDirectoryAllAccounts(_currentPath2)
                    Else
                        'With ApplySubDir
                        RemoveDirectoryAccountsRecursively(_currentPath2)
                    End If
                    ' The file sweep is independent of ApplySubDir and always walks the full depth
                    ' beneath the root.
                    If (ApplySubFiles = True) Then
                        'Apply sub files is checked so we need to remove already add apply sub files permission
                        RemoveAllAccountsFromFiles(_currentPath2)
                    End If
                ElseIf (File.Exists(_currentPath2)) Then
                    RemoveFileAllAccounts(_currentPath2)
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(_currentPath2 & " not found") Then ErrorDescription.Add(_currentPath2 & " not found")
                    mGlob.WriteToLog(Err.Number, _currentPath2 & " not found", "DataCom-Permission Manager", "RemoveAllaccountwithselectedPermissions")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveAllaccountwithselectedPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first file sweep for the all-accounts mode: this folder's files come first, then each
    ''' subdirectory. A failure while listing one folder is caught inside that call, so its siblings
    ''' continue.
    ''' </summary>
    Private Sub RemoveAllAccountsFromFiles(ByVal cpath As String)
        Try
            Dim files As String() = Directory.GetFiles(cpath)
            For Each file In files
                SetStausTextnew(_currentFolder, file, "Removing all existing explicit accounts with the selected permissions...", "")

                RemoveFileAllAccounts(file)

            Next file
            Dim directories As String() = Directory.GetDirectories(cpath)
            For Each directory In directories
                RemoveAllAccountsFromFiles(directory)
            Next directory
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileAllAccountswithApplySubFiles")
        End Try
    End Sub
#End Region

#Region "To remove Exactly selected account with same permissions"

    ''' <summary>
    ''' Exact-permission variant for the selected accounts. Single folders go to
    ''' RemoveDirectorySelectedAccounts and trees to RemoveDirectorySelectedAccountsRecursively,
    ''' while files use RemoveFileSelectedAccounts.
    ''' </summary>
    Public Sub RemoveSelectedAccountwithExactPermission(ByVal ApplysubDir As Boolean, ByVal ApplysubFiles As Boolean)
        Try
            For Each _currentPath2 In SharedFolderList

                _currentFolder = _currentPath2
                SetStausTextnew(_currentFolder, "", "Removing the selected accounts with the selected permissions...", "")
                If (Directory.Exists(_currentPath2)) Then
                    If (ApplysubDir = False) Then
                        'Without ApplySubDir
                        RemoveDirectorySelectedAccounts(_currentPath2)
                    Else
                        'With ApplySubDir
                        RemoveDirectorySelectedAccountsRecursively(_currentPath2)
                    End If
                    ' Walks all files under the root regardless of ApplysubDir, reaching every
                    ' nested level.
                    If (ApplysubFiles = True) Then
                        'If applysubfiles is checked, so we will be removing the permissions thats already added by applysubfiles option
                        RemoveSelectedExactAccountsFromFiles(_currentPath2)
                    End If

                ElseIf (File.Exists(_currentPath2)) Then
                    RemoveFileSelectedAccounts(_currentPath2)
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(_currentPath2 & " not found") Then ErrorDescription.Add(_currentPath2 & " not found")

                    mGlob.WriteToLog(Err.Number, _currentPath2 & " not found", "DataCom-Permission Manager", "RemoveSelectedAccountwithExactPermission")
                End If

            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSelectedAccountwithExactPermission")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive file sweep for the exact-permission selected-account mode, with files before
    ''' subdirectories and a separate error scope per folder.
    ''' </summary>
    Private Sub RemoveSelectedExactAccountsFromFiles(ByVal cpath As String)
        Try
            Dim files As String() = Directory.GetFiles(cpath)
            For Each file In files
                SetStausTextnew(_currentFolder, file, "Removing the selected accounts with the selected permissions...", "")
                RemoveFileSelectedAccounts(file)
            Next file
            Dim directories As String() = Directory.GetDirectories(cpath)
            For Each directory In directories
                RemoveSelectedExactAccountsFromFiles(directory)
            Next directory
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedAccountswithExactMatchwithApplySubFiles")
        End Try
    End Sub


#End Region

#Region "To Remove Allaccount with Exact Permission"

    ''' <summary>
    ''' Exact-permission variant for all accounts. A directory root uses
    ''' RemoveDirectoryAllAccountsExactMatch, either alone or through the tree walker, and a file
    ''' root uses RemoveAllAccountsFromFile.
    ''' </summary>
    Public Sub RemoveAllAccountwithExactPermission(ByVal ApplySubDir As Boolean, ByVal ApplysubFiles As Boolean)
        Try
            For Each _currentPath2 In SharedFolderList

                _currentFolder = _currentPath2
                SetStausTextnew(_currentFolder, "", "Removing all existing explicit accounts with the selected permissions...", "")
                If (Directory.Exists(_currentPath2)) Then
                    If (ApplySubDir = False) Then
                        'Without ApplySubDir
                        RemoveDirectoryAllAccountsExactMatch(_currentPath2)
                    Else
                        'With ApplySubDir
                        RemoveAllExactAccountsFromDirectoryTree(_currentPath2)
                    End If
                    ' Independent of ApplySubDir: every file below the root is visited, however
                    ' deep.
                    If (ApplysubFiles = True) Then
                        'Apply sub files is checked so we need to remove already add apply sub files permission
                        RemoveAllExactAccountsFromFiles(_currentPath2)
                    End If
                ElseIf (File.Exists(_currentPath2)) Then
                    RemoveAllAccountsFromFile(_currentPath2)
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(_currentPath2 & " not found") Then ErrorDescription.Add(_currentPath2 & " not found")

                    mGlob.WriteToLog(Err.Number, _currentPath2 & " not found", "DataCom-Permission Manager", "RemoveAllAccountwithExactPermission")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveAllAccountwithExactPermission")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive file sweep for the all-accounts exact mode. Each file goes through
    ''' RemoveAllAccountsFromFile, then the walk descends into each subdirectory, each level in its
    ''' own Try.
    ''' </summary>
    Private Sub RemoveAllExactAccountsFromFiles(ByVal cpath As String)
        Try
            Dim files As String() = Directory.GetFiles(cpath)
            For Each file In files
                SetStausTextnew(_currentFolder, file, "Removing the selected accounts with the selected permissions...", "")

                RemoveAllAccountsFromFile(file)

            Next file
            Dim directories As String() = Directory.GetDirectories(cpath)
            For Each directory In directories
                RemoveAllExactAccountsFromFiles(directory)
            Next directory
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileAllAccountswithExactMatchwithApplySubFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Tree walk for the all-accounts exact mode. Every subdirectory tree is processed before the
    ''' root itself, and both branches end by processing cpath. The subdirectory check only decides
    ''' whether children are walked first. For example, with root R holding A, which holds B, the
    ''' order is B, then A, then R.
    ''' </summary>
    Private Sub RemoveAllExactAccountsFromDirectoryTree(ByVal cpath As String)
        Dim subDirPath As String
        Dim dirinfo As DirectoryInfo = Nothing
        subDirPath = String.Empty
        Try
            dirinfo = New DirectoryInfo(cpath)
            SetStausTextnew(_currentFolder, cpath, "Removing all existing explicit accounts with the selected permissions...", "")
            ' GetDirectories is called once for the count and again for the loop, so the listing
            ' is read twice.
            If (dirinfo.GetDirectories().Count() <> 0) Then
                For Each subDir As DirectoryInfo In dirinfo.GetDirectories()
                    subDirPath = subDir.FullName
                    SetStausTextnew(_currentFolder, subDirPath, "Removing all existing explicit accounts with the selected permissions...", "")
                    RemoveAllExactAccountsRecursive(subDirPath)
                Next
                SetStausTextnew(_currentFolder, cpath, "Removing all existing explicit accounts with the selected permissions...", "")
                ' The root is handled last, after all descendants have been changed.
                RemoveDirectoryAllAccountsExactMatch(cpath)
            Else
                RemoveDirectoryAllAccountsExactMatch(cpath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryAllAccountswithExactMatchwithApplySubDir")
        End Try
    End Sub

    ''' <summary>
    ''' Post-order recursion: every child subtree is processed before cpath itself. A leaf folder
    ''' skips the loop and is processed directly. An exception in one subtree is caught within that
    ''' call, so the caller moves on to the next sibling.
    ''' </summary>
    Private Sub RemoveAllExactAccountsRecursive(ByVal cpath As String)
        Dim dirinfo As DirectoryInfo = Nothing
        Try
            dirinfo = New DirectoryInfo(cpath)
            SetStausTextnew(_currentFolder, cpath, "Removing all existing explicit accounts with the selected permissions...", "")
            If (dirinfo.GetDirectories().Count() <> 0) Then
                For Each subDir As DirectoryInfo In dirinfo.GetDirectories()
                    SetStausTextnew(_currentFolder, subDir.FullName, "Removing all existing explicit accounts with the selected permissions...", "")
                    RemoveAllExactAccountsRecursive(subDir.FullName)
                Next
                RemoveDirectoryAllAccountsExactMatch(cpath)
            Else
                RemoveDirectoryAllAccountsExactMatch(cpath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseRemoveDirectoryAllAccountswithExactMatch")
        End Try
    End Sub
#End Region

#Region "To remove selected accounts from directories"

    ''' <summary>
    ''' Core removal for the selected accounts on one directory. It reads the directory's access
    ''' rules, removes matching explicit rules for each account resolved to a SID, then clears the
    ''' Synchronize-only rules left behind. If anything changed or failed, it reapplies the
    ''' inheritance state that was read at the start. _rights holds the permissions chosen for
    ''' revoking and is passed with each matched rule.
    ''' </summary>
    Private Sub RemoveSelectedAccountsFromDirectory(ByVal cpath As String)
        Dim syncRule As FileSystemAccessRule
        Dim dirinfo As DirectoryInfo
        Dim selectedSids As New List(Of String)
        Try
            dirinfo = New DirectoryInfo(cpath)
            _rights = CollectSelectedPermissionforRevoke()
            _directorySecurity = Directory.GetAccessControl(cpath, AccessControlSections.Access)
            _changesMade = False
            ' Captured before any change, so the closing ApplyInheritanceToPath restores the
            ' protection state the folder had on entry.
            If (_directorySecurity.AreAccessRulesProtected) Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            For Each account As String In SelectedAccounts
                ' An empty SID means the account could not be resolved for this path; the else
                ' branch logs it and still marks a change.
                _accountSid = GetSidValue(account, cpath)
                If (_accountSid <> String.Empty) Then
                    ' Only resolved SIDs are kept, and they limit the Synchronize cleanup below to
                    ' the accounts handled here.
                    selectedSids.Add(_accountSid)
                    ' Explicit rules only, with identities given as SecurityIdentifier, so
                    ' IdentityReference.ToString yields a SID string that can be compared,
                    ' ignoring case, with _accountSid.
                    For Each _currentAccessRule In _directorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                        Try
                            If (Not _currentAccessRule.IsInherited And String.Equals(_accountSid, _currentAccessRule.IdentityReference.ToString(), StringComparison.InvariantCultureIgnoreCase)) Then
                                ' The ace-type tests are an If/ElseIf chain: when the list holds
                                ' Allow, the Deny and Both branches are never tried, even if also
                                ' present.
                                If (SelectedAceTypelist.Contains("Allow")) Then
                                    If (_currentAccessRule.AccessControlType = AccessControlType.Allow) Then
                                        RemoveRuleFromDirectory(_rights, _directorySecurity, _currentAccessRule, dirinfo)
                                        _changesMade = True
                                        ' With Allow or Deny selected, only the first matching
                                        ' rule of this account is handed over before the loop
                                        ' ends; with Both there is no exit, so every matching
                                        ' explicit rule is passed.
                                        Exit For
                                    End If
                                ElseIf (SelectedAceTypelist.Contains("Deny")) Then
                                    If (_currentAccessRule.AccessControlType = AccessControlType.Deny) Then
                                        RemoveRuleFromDirectory(_rights, _directorySecurity, _currentAccessRule, dirinfo)
                                        _changesMade = True
                                        Exit For
                                    End If
                                ElseIf (SelectedAceTypelist.Contains("Both")) Then
                                    RemoveRuleFromDirectory(_rights, _directorySecurity, _currentAccessRule, dirinfo)
                                    _changesMade = True
                                End If
                            End If
                        Catch ex As Exception
                            ' An error on one rule is logged and the loop goes on with the next
                            ' rule. Setting _changesMade still triggers the inheritance reapply at
                            ' the end.
                            IsErrorFreeStatus = False
                            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
                            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedAccounts")
                            _changesMade = True
                        End Try
                    Next
                Else
                    IsErrorFreeStatus = False
                    ' This message names the account and path and is added on each failure,
                    ' without the duplicate check used elsewhere.
                    ErrorDescription.Add("Unable to Remove the Selected Account: " & account & " from the Directory " & cpath & " permission list")
                    mGlob.WriteToLog(Err.Number, "Unable to Remove the Selected Account: " & account & " from the Directory " & cpath & " permission list", "DataCom-Permission Manager", "RemoveDirectorySelectedAccount")
                    _changesMade = True
                End If
            Next
            ' A removal can leave behind an explicit rule whose rights are exactly
            ' Synchronize, which grants nothing else. Such rules of the selected accounts are
            ' cleared, only when Allow or Both is selected.
            If (SelectedAceTypelist.Contains("Both") Or SelectedAceTypelist.Contains("Allow")) Then
                ' Re-read from disk, so this scan sees the rules as they stand after the removals
                ' above.
                _directorySecurity = Directory.GetAccessControl(cpath, AccessControlSections.Access)
                For Each _currentAccessRule In _directorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                    ' Rights must equal Synchronize exactly, so a rule that still carries other
                    ' bits is left alone. For example, a Modify plus Synchronize rule whose Modify
                    ' bits were revoked would now equal Synchronize and match. Allow or Deny type
                    ' is not tested here.
                    If (Not _currentAccessRule.IsInherited And _currentAccessRule.FileSystemRights = FileSystemRights.Synchronize And selectedSids.Exists(Function(s) String.Equals(s, _currentAccessRule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase))) Then
                        ' A fresh rule is built with the same identity, rights, inheritance flags,
                        ' propagation flags and type as the matched rule, and is passed for
                        ' removal.
                        syncRule = New FileSystemAccessRule(_currentAccessRule.IdentityReference, _currentAccessRule.FileSystemRights, _currentAccessRule.InheritanceFlags, _currentAccessRule.PropagationFlags, _currentAccessRule.AccessControlType)
                        RemoveSpecificAccountFromDirectory(syncRule, _directorySecurity, dirinfo)
                        _changesMade = True
                    End If
                Next
            End If
            ' Skipped when nothing matched and no error occurred, so untouched folders keep their
            ' descriptor as it was.
            If (_changesMade) Then
                ApplyInheritanceToPath(cpath, _inheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedAccounts")
            _changesMade = True
        End Try
    End Sub

    ''' <summary>
    ''' Tree walk for removing selected accounts. Each subdirectory tree is handled fully before
    ''' cpath, and cpath is processed in both branches. The subdirectory count only decides whether
    ''' children come first. For example, root R with A, which holds B, is processed as B, A, R.
    ''' </summary>
    Private Sub RemoveSelectedAccountsFromDirectoryTree(ByVal cpath As String)
        Dim subDirPath As String
        Dim dirinfo As DirectoryInfo = Nothing
        subDirPath = String.Empty
        Try
            dirinfo = New DirectoryInfo(cpath)
            SetStausTextnew(_currentFolder, cpath, "Removing the selected accounts with selected permissions...", "")
            If (dirinfo.GetDirectories().Count() <> 0) Then
                For Each subDir As DirectoryInfo In dirinfo.GetDirectories()
                    subDirPath = subDir.FullName
                    SetStausTextnew(_currentFolder, subDirPath, "Removing the selected accounts with selected permissions...", "")
                    RemoveSelectedAccountsRecursive(subDirPath)
                Next
                ' The root's own rules are changed only after every descendant has been processed.
                RemoveSelectedAccountsFromDirectory(cpath)
            Else
                RemoveSelectedAccountsFromDirectory(cpath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedAccountswithApplySubDir")
        End Try
    End Sub

    ''' <summary>
    ''' Post-order recursion for the selected-account removal. Children are processed first, then
    ''' the status text is reset to cpath before its own rules are handled. A failure in one subtree
    ''' is caught there, and the caller continues with the remaining siblings.
    ''' </summary>
    Private Sub RemoveSelectedAccountsRecursive(ByVal cpath As String)
        Dim dirinfo As DirectoryInfo = Nothing
        Try
            dirinfo = New DirectoryInfo(cpath)
            SetStausTextnew(_currentFolder, cpath, "Removing the selected accounts with selected permissions...", "")
            If (dirinfo.GetDirectories().Count() <> 0) Then
                For Each subDir As DirectoryInfo In dirinfo.GetDirectories()
                    SetStausTextnew(_currentFolder, subDir.FullName, "Removing the selected accounts with selected permissions...", "")
                    RemoveSelectedAccountsRecursive(subDir.FullName)
                Next
                SetStausTextnew(_currentFolder, cpath, "Removing the selected accounts with selected permissions...", "")
                RemoveSelectedAccountsFromDirectory(cpath)
            Else
                ' Leaf folder: no children to visit, so its rules are processed at once.
                RemoveSelectedAccountsFromDirectory(cpath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseRemoveDirectorySelectedAccounts")
        End Try
    End Sub

#End Region

End Class
