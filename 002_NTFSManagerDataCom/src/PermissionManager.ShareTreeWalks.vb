' Walks folder trees beneath a share and drives per-path permission and central-access-policy
' calls in a fixed order. Three families of walkers share one pattern. The explicit-account
' walkers call the account-removal and inheritance methods on folders and files. The CAP walkers
' call RunScript or RunScriptToRevokeCAP on every subfolder, or only on paths whose applied policy
' matches a given name. The root-share walkers recurse through each other via
' ProcessShareDescendant. Every method catches its own exceptions, clears IsErrorFreeStatus, adds
' the message to ErrorDescription once, and logs through mGlob under a fixed label, so callers
' check those members rather than catch anything.
Imports System.IO
Imports NTFSManagerCommon
Partial Public Class PermissionManager
    'For AppliedCAP Changes

#Region " Methods "

    Private Function GetDomainNameFromAccount(ByVal fileName As String) As String
        Dim domainname As String = String.Empty
        Try
            If (fileName.IndexOf("\") > 0) Then
                Dim words As String() = Split(fileName, "\")
                domainname = words(0)
            End If
        Catch ex As Exception
            ' Shared error pattern: an exception here, such as a Nothing argument, only flips the
            ' status flag, records the message once and logs it, so the caller always gets the
            ' empty string back.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            ' The label passed to the log is the literal string shown, which differs from the
            ' method name, so log searches must use these labels.
            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "GetDomainnamefromAccount")
        End Try
        Return domainname
    End Function

    ''' <summary>
    ''' The subfolder list is taken before the direct files are handled. Each immediate subfolder
    ''' then has its explicit accounts removed and inheritance enabled, in that order, and
    ''' ProcessFolderTree handles everything below it.
    ''' </summary>
    Private Sub ProcessDirectoryTree(ByVal directoryPath As String)


        Try
            Dim dirInfo As New DirectoryInfo(directoryPath)
            dirInfo.Refresh()

            Dim entries() As String = Directory.GetDirectories(directoryPath)

            ' This call acts on the top folder's own files and runs before any subfolder is
            ' touched.
            EnableInheritanceForDirectoryFiles(directoryPath)

            ' One Try wraps the whole loop, so an exception on one subfolder skips all of its
            ' later siblings. Failures inside ProcessFolderTree are caught there and do not stop
            ' this loop.
            For Each thePath As String In entries
                Dim ThePathName As String = thePath

                RemoveExplicitAccountsFromDirectory(ThePathName)
                EnableInheritedPermission(ThePathName)
                ProcessFolderTree(ThePathName)

            Next

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseDirectory")
        End Try

    End Sub



    ''' <summary>
    ''' Called when a folder lists as empty. It lists the folder again until something shows up,
    ''' then hands the folder to ProcessFolderTree. Exceptions here are logged and recorded in
    ''' IsErrorFreeStatus and ErrorDescription.
    ''' </summary>
    Private Sub RefreshEmptyFolderChain(ByVal directoryPath As String, ByVal count As Integer)
        ' Each call lists the folder again. The count is passed ByVal and grows by one per empty
        ' listing. Starting from 0, calls with counts 0 through 499 make 500 listings in all
        ' before the error is recorded. There is no wait between attempts, and each retry adds a
        ' stack frame.
        Try
            Dim dirInfo As New DirectoryInfo(directoryPath)
            Dim SingleFolder As System.IO.DirectoryInfo() = dirInfo.GetDirectories()
            Dim SingleFile As System.IO.FileInfo() = dirInfo.GetFiles()

            If SingleFolder.Length <= 0 And SingleFile.Length <= 0 Then

                dirInfo.Refresh()
                count = count + 1
                ' At count 499 the increment gives 500, which fails "< 500", so the give-up branch
                ' runs instead of a further call.
                If count < 500 Then
                    RefreshEmptyFolderChain(directoryPath, count)
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("The current path " & directoryPath & " subfolders and files not found") Then
                        ErrorDescription.Add("The current path " & directoryPath & " subfolders and files not found")
                    End If
                    ' The literal 5 is passed as the error number because no exception exists at
                    ' this point.
                    mGlob.WriteToLog(5, "The current path " & directoryPath & " subfolders and files not found", "DataCom-Permission Manager", "UpdatedRefreshDirectory")
                    ' Only the innermost call exits here. The outer frames just clear their locals
                    ' and return, so ProcessFolderTree never runs for a folder that stayed empty.
                    Exit Sub
                End If
            Else
                ' As soon as any listing finds a subfolder or a file, the folder goes to the
                ' normal tree walk, and the retry chain ends.
                ProcessFolderTree(directoryPath)
            End If

            dirInfo = Nothing
            SingleFolder = Nothing
            SingleFile = Nothing
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "UpdatedRefreshDirectory")
        End Try
    End Sub

    ''' <summary>
    ''' Post-order walk. Subfolders are handled first and recurse all the way down, then the files
    ''' directly in this folder, and only then the folder itself. Each file gets
    ''' RemoveExplicitAccountsFromFile followed by EnableInheritedPermission, and the folder gets
    ''' RemoveExplicitAccountsFromDirectory followed by EnableInheritedPermission.
    ''' </summary>
    Private Sub RemoveExplicitAccountsRecursive(ByVal FolderPath As String)
        Dim dir As System.IO.DirectoryInfo = Nothing
        Dim folderName = String.Empty
        Dim filename As String = String.Empty
        Try
            dir = New DirectoryInfo(FolderPath)

            ' Every GetDirectories and GetFiles call lists the disk again, so the four branches
            ' below can see different contents if the folder changes during the walk. All four
            ' branches finish with the same two calls on FolderPath.
            If Not (dir.GetDirectories().Count = 0 And dir.GetFiles().Count = 0) Then

                If dir.GetDirectories().Count > 0 And dir.GetFiles().Count > 0 Then

                    ' Each subfolder recursion has its own Try. An error deep in one subtree is
                    ' logged there, and this loop goes on with the next sibling.
                    For Each oDir As DirectoryInfo In dir.GetDirectories
                        folderName = oDir.FullName
                        SetStausTextnew(_currentFolder, folderName, "Removing all existing explicit accounts from the descendants...", "")
                        RemoveExplicitAccountsRecursive(folderName)
                    Next ' for each folder

                    For Each Fil As FileInfo In dir.GetFiles
                        filename = Fil.FullName
                        SetStausTextnew(_currentFolder, filename, "Removing all existing explicit accounts from the descendants...", "")
                        RemoveExplicitAccountsFromFile(filename)
                        EnableInheritedPermission(filename)

                    Next 'file

                    ' The folder itself is processed after its contents, in every branch.
                    SetStausTextnew(_currentFolder, FolderPath, "Removing all existing explicit accounts from the descendants...", "")
                    RemoveExplicitAccountsFromDirectory(FolderPath)

                    EnableInheritedPermission(FolderPath)

                ElseIf dir.GetDirectories().Count > 0 Then
                    For Each oDir2 As DirectoryInfo In dir.GetDirectories
                        folderName = oDir2.FullName
                        SetStausTextnew(_currentFolder, folderName, "Removing all existing explicit accounts from the descendants...", "")
                        RemoveExplicitAccountsRecursive(folderName)
                    Next ' for each folder
                    SetStausTextnew(_currentFolder, FolderPath, "Removing all existing explicit accounts from the descendants...", "")
                    RemoveExplicitAccountsFromDirectory(FolderPath)
                    EnableInheritedPermission(FolderPath)
                ElseIf dir.GetFiles().Count > 0 Then

                    For Each Fil As FileInfo In dir.GetFiles
                        filename = Fil.FullName
                        SetStausTextnew(_currentFolder, filename, "Removing all existing explicit accounts from the descendants...", "")
                        RemoveExplicitAccountsFromFile(filename)
                        EnableInheritedPermission(filename)
                    Next 'file

                    SetStausTextnew(_currentFolder, FolderPath, "Removing all existing explicit accounts from the descendants...", "")
                    RemoveExplicitAccountsFromDirectory(FolderPath)
                    EnableInheritedPermission(FolderPath)

                End If
            Else
                ' Empty folder: there is nothing to descend into, so only the folder's own
                ' accounts and inheritance are handled.
                SetStausTextnew(_currentFolder, FolderPath, "Removing all existing explicit accounts from the descendants...", "")
                RemoveExplicitAccountsFromDirectory(FolderPath)
                EnableInheritedPermission(FolderPath)

            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseDirectoryforRootShareNew")
        End Try

    End Sub

    ''' <summary>
    ''' Touches only the immediate subfolders of the share. Each subfolder tree goes to
    ''' RevokeSpecifiedCapFromFolderTree with the same policy name. The share folder and its direct
    ''' files are left alone.
    ''' </summary>
    Private Sub RevokeSpecifiedCapFromShareFolders(ByVal FolderPath As String, ByVal currentCapName As String)
        Dim dir As System.IO.DirectoryInfo = Nothing
        Dim folderName = String.Empty
        Dim filename As String = String.Empty

        Try

            dir = New DirectoryInfo(FolderPath)

            For Each oDir2 As DirectoryInfo In dir.GetDirectories
                folderName = oDir2.FullName
                SetStausTextnew(_currentFolder, folderName, "Revoking central access policy from the sub-folders...", "")
                RevokeSpecifiedCapFromFolderTree(folderName, currentCapName)
            Next


        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseSharetoRemoveSpecifiedCAP")
        End Try


    End Sub

    ''' <summary>
    ''' Unconditional variant of the above. Every subfolder tree beneath the share goes to
    ''' RevokeCapFromFolderTree, while the share folder and its direct files are not passed to it.
    ''' </summary>
    Private Sub RevokeCapFromShareFolders(ByVal FolderPath As String)
        Dim dir As System.IO.DirectoryInfo = Nothing
        Dim folderName = String.Empty
        Dim filename As String = String.Empty
        Try

            dir = New DirectoryInfo(FolderPath)

            For Each oDir2 As DirectoryInfo In dir.GetDirectories
                folderName = oDir2.FullName
                SetStausTextnew(_currentFolder, folderName, "Revoking central access policy from the sub-folders...", "")
                RevokeCapFromFolderTree(folderName)
            Next


        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseSharetoRemoveCAP")
        End Try

    End Sub

    ''' <summary>
    ''' Depth-first walk that passes every file in the tree to RunScriptToRevokeCAP, one folder
    ''' level at a time, files before subfolders. Folders themselves are never passed.
    ''' </summary>
    Private Sub RevokeCapFromFilesRecursive(ByVal dirPath As String)
        Try
            ' Process the list of files found in the directory. 

            Dim fileEntries() As String = Directory.GetFiles(dirPath)
            For Each file As String In fileEntries
                SetStausTextnew(_currentFolder, file, "Revoking central access policy from files...", "")
                RunScriptToRevokeCAP(file)
            Next

            ' Recurse into subdirectories of this directory. 
            Dim subdirectoryEntries() As String = Directory.GetDirectories(dirPath)
            For Each subdirectory As String In subdirectoryEntries
                RevokeCapFromFilesRecursive(subdirectory)
            Next subdirectory

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseFilestoRevokeCAP")
        End Try

    End Sub

    ''' <summary>
    ''' Same walk as RevokeCapFromFilesRecursive, but a file is revoked only when the policy read
    ''' back for it matches currentCapName.
    ''' </summary>
    Private Sub RevokeSpecifiedCapFromFiles(ByVal dirPath As String, ByVal currentCapName As String)
        Try
            ' Process the list of files found in the directory. 

            Dim fileEntries() As String = Directory.GetFiles(dirPath)
            For Each file As String In fileEntries

                SetStausTextnew(_currentFolder, file, "Revoking central access policy from files...", "")
                ' Declared inside the loop with an initializer, so it resets for each file. In VB
                ' a Dim without one would keep the previous file's value across loop passes.
                Dim AppliedCAP As String = String.Empty
                _accessControl.GetAppliedCAPonFolders(file, AppliedCAP)
                ' The comparison uses the invariant culture and ignores case, so a name differing
                ' only in letter case still counts as a match and the file is revoked.
                If String.Equals(currentCapName, AppliedCAP, System.StringComparison.InvariantCultureIgnoreCase) Then
                    RunScriptToRevokeCAP(file)
                End If
            Next

            ' Recurse into subdirectories of this directory. 
            Dim subdirectoryEntries() As String = Directory.GetDirectories(dirPath)
            For Each subdirectory As String In subdirectoryEntries
                RevokeSpecifiedCapFromFiles(subdirectory, currentCapName)
            Next subdirectory

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseFilestoRemoveSpecifiedCAP")
        End Try

    End Sub

    ''' <summary>
    ''' Depth-first walk that passes every file in the tree to RunScript together with the class
    ''' member PolicyName. PolicyName must therefore be set before the walk starts, and it is read
    ''' again for each file.
    ''' </summary>
    Private Sub ApplyCapToFilesRecursive(ByVal dirPath As String)
        Try
            ' Process the list of files found in the directory. 

            Dim fileEntries() As String = Directory.GetFiles(dirPath)
            For Each file As String In fileEntries
                SetStausTextnew(_currentFolder, file, "Applying central access policy to files...", "")
                RunScript(file, PolicyName)
            Next

            ' Recurse into subdirectories of this directory. 
            Dim subdirectoryEntries() As String = Directory.GetDirectories(dirPath)
            For Each subdirectory As String In subdirectoryEntries
                ApplyCapToFilesRecursive(subdirectory)
            Next subdirectory

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseFilestoApplyCAP")
        End Try

    End Sub

    ''' <summary>
    ''' Applies the policy through ApplyCapToFolderTree to each immediate subfolder and everything
    ''' below it. The share folder and its direct files are not passed to it, so any policy for them
    ''' has to come from elsewhere.
    ''' </summary>
    Private Sub ApplyCapToShareFolders(ByVal FolderPath As String)
        Dim dir As System.IO.DirectoryInfo = Nothing
        Dim folderName = String.Empty
        Dim filename As String = String.Empty
        Try

            dir = New DirectoryInfo(FolderPath)

            For Each oDir2 As DirectoryInfo In dir.GetDirectories
                folderName = oDir2.FullName
                SetStausTextnew(_currentFolder, folderName, "Applying central access policy to the sub-folders...", "")
                ApplyCapToFolderTree(folderName)
            Next


        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseSharetoApplyCAP")
        End Try


    End Sub


    ''' <summary>
    ''' Traverse the directory to revoke the specified CAP from all the sub folders.
    ''' </summary>
    ''' <param name="FolderPath">Path of the top directory.</param>
    ''' <remarks></remarks>

    Private Sub RevokeSpecifiedCapFromFolderTree(ByVal FolderPath As String, ByVal capName As String)
        ' Post-order walk. All subfolders are handled first, then this folder's applied policy is
        ' read and compared with capName, and RunScriptToRevokeCAP runs only on a match. A folder
        ' therefore loses the policy only after all its descendants have been processed.
        Dim dir As System.IO.DirectoryInfo = Nothing
        Dim folderName = String.Empty
        Dim AppliedCAP As String = String.Empty
        Try

            dir = New DirectoryInfo(FolderPath)


            ' Both branches end with the same check on FolderPath. They differ only in the status
            ' call, which gets an empty path for a leaf folder.
            If dir.GetDirectories().Count <> 0 Then

                For Each oDir2 As DirectoryInfo In dir.GetDirectories
                    folderName = oDir2.FullName
                    SetStausTextnew(_currentFolder, folderName, "Revoking central access policy from the sub-folders...", "")
                    ' Each recursive call has its own Try, so a failure in one subtree does not
                    ' stop the remaining siblings or the check on this folder.
                    RevokeSpecifiedCapFromFolderTree(folderName, capName)
                Next
                SetStausTextnew(_currentFolder, FolderPath, "Revoking central access policy from the sub-folders...", "")
                _accessControl.GetAppliedCAPonFolders(FolderPath, AppliedCAP)
                If String.Equals(capName, AppliedCAP, System.StringComparison.InvariantCultureIgnoreCase) Then
                    RunScriptToRevokeCAP(FolderPath)

                End If

            Else
                SetStausTextnew(_currentFolder, "", "Revoking central access policy from the sub-folders...", "")
                _accessControl.GetAppliedCAPonFolders(FolderPath, AppliedCAP)
                If String.Equals(capName, AppliedCAP, System.StringComparison.InvariantCultureIgnoreCase) Then
                    RunScriptToRevokeCAP(FolderPath)

                End If

            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseDirectoryforRootShareNewtoRemoveSpecifiedCAP")
        End Try

    End Sub
    ''' <summary>
    ''' Same post-order walk as RevokeSpecifiedCapFromFolderTree, but RunScriptToRevokeCAP runs on
    ''' every folder in the tree without any policy check.
    ''' </summary>
    Private Sub RevokeCapFromFolderTree(ByVal FolderPath As String)
        Dim dir As System.IO.DirectoryInfo = Nothing
        Dim folderName = String.Empty
        Dim AppliedCAP As String = String.Empty
        Try

            dir = New DirectoryInfo(FolderPath)


            If dir.GetDirectories().Count <> 0 Then

                For Each oDir2 As DirectoryInfo In dir.GetDirectories
                    folderName = oDir2.FullName
                    SetStausTextnew(_currentFolder, folderName, "Revoking central access policy from the sub-folders...", "")
                    RevokeCapFromFolderTree(folderName)
                Next
                SetStausTextnew(_currentFolder, FolderPath, "Revoking central access policy from the sub-folders...", "")
                RunScriptToRevokeCAP(FolderPath)


            Else
                ' Leaf folder: the status call gets an empty path, and the revoke still runs on
                ' FolderPath.
                SetStausTextnew(_currentFolder, "", "Revoking central access policy from the sub-folders...", "")
                RunScriptToRevokeCAP(FolderPath)
            End If


        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseDirectoryforRootShareNewtoRemoveCAP")
        End Try

    End Sub

    ''' <summary>
    ''' Traverse the directory to apply the assigned CAP on all the sub folders.
    ''' </summary>
    ''' <param name="FolderPath">Path of the top directory.</param>
    ''' <remarks></remarks>
    Private Sub ApplyCapToFolderTree(ByVal FolderPath As String)
        ' Post-order walk that runs RunScript with the class member PolicyName on every folder in
        ' the tree, deepest folders first and this folder last. Files are not touched here;
        ' ApplyCapToFilesRecursive covers them.
        Dim dir As System.IO.DirectoryInfo = Nothing
        Dim folderName = String.Empty
        Try

            dir = New DirectoryInfo(FolderPath)

            If dir.GetDirectories().Count <> 0 Then

                For Each oDir2 As DirectoryInfo In dir.GetDirectories
                    folderName = oDir2.FullName
                    SetStausTextnew(_currentFolder, folderName, "Applying central access policy to the sub-folders...", "")
                    ApplyCapToFolderTree(folderName)
                Next
                SetStausTextnew(_currentFolder, FolderPath, "Applying central access policy to the sub-folders...", "")
                RunScript(FolderPath, PolicyName)

            Else
                SetStausTextnew(_currentFolder, "", "Applying central access policy to the sub-folders...", "")
                RunScript(FolderPath, PolicyName)
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseDirectoryforRootShareNewtoApplyCAP")
        End Try
    End Sub

    ''' <summary>
    ''' Handles everything below the share but not the share folder itself. Each subfolder goes
    ''' through RemoveExplicitAccountsRecursive, and each file directly in the share gets
    ''' RemoveExplicitAccountsFromFile and EnableInheritedPermission.
    ''' </summary>
    Private Sub RemoveExplicitAccessFromShare(ByVal FolderPath As String)
        Dim dir As System.IO.DirectoryInfo = Nothing
        Dim folderName = String.Empty
        Dim filename As String = String.Empty
        Try

            dir = New DirectoryInfo(FolderPath)

            For Each oDir2 As DirectoryInfo In dir.GetDirectories
                folderName = oDir2.FullName
                SetStausTextnew(_currentFolder, folderName, "Removing all existing explicit accounts from the descendants...", "")
                RemoveExplicitAccountsRecursive(folderName)
            Next ' for each folder

            ' Direct files are handled after all subfolder trees. A listing failure in the folder
            ' loop is caught below and also skips these files.
            For Each Fil As FileInfo In dir.GetFiles
                filename = Fil.FullName
                SetStausTextnew(_currentFolder, filename, "Removing all existing explicit accounts from the descendants...", "")
                RemoveExplicitAccountsFromFile(filename)
                EnableInheritedPermission(filename)
            Next 'file


        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseSharetoRemoveExplicitwithallowedInheritance")
        End Try
    End Sub

    ''' <summary>
    ''' Handles one level of a share. Both listings are captured first, then
    ''' EnableInheritanceInDirectory runs on this folder. Each subfolder then goes through
    ''' CollectFolderDescendantDetails, explicit-account removal, EnableInheritedPermission and
    ''' ProcessShareDescendant, in that order.
    ''' </summary>
    Private Sub ProcessRootShareFolders(ByVal directoryPath As String)

        Try
            Dim count As Integer = 0
            Dim dirInfo As New DirectoryInfo(directoryPath)
            Dim lstSubDirectory As System.IO.DirectoryInfo() = dirInfo.GetDirectories()
            Dim lstFiles As System.IO.FileInfo() = dirInfo.GetFiles()

            ' Runs even when the folder turns out empty, and after the listings were taken, so its
            ' effect does not change which branch runs below.
            EnableInheritanceInDirectory(directoryPath)



            ' Empty on this listing: the folder goes to the retry chain with the count starting at
            ' 0. That chain may later hand it to ProcessFolderTree.
            If Not (lstSubDirectory.Length > 0 Or lstFiles.Length > 0) Then
                RefreshEmptyFolderChain(directoryPath, count)
            Else


                If (lstSubDirectory.Length > 0) Then

                    Dim dirInfo1 As New DirectoryInfo(directoryPath)
                    Dim lstSubDirectory1 As System.IO.DirectoryInfo() = dirInfo1.GetDirectories()

                    ' Loops over the listing captured before EnableInheritanceInDirectory ran.
                    ' Files directly in this folder get no call of their own here.
                    For Each subDirInfo As DirectoryInfo In lstSubDirectory
                        Dim subDirectory As String = subDirInfo.FullName

                        CollectFolderDescendantDetails(subDirectory)

                        RemoveExplicitAccountsFromDirectory(subDirectory)

                        EnableInheritedPermission(subDirectory)

                        ' Mutual recursion: for a subfolder with descendants this calls back into
                        ' ProcessRootShareFolders, so deeper levels repeat the same four steps.
                        ProcessShareDescendant(subDirectory)

                    Next


                End If
            End If

            dirInfo = Nothing
            lstSubDirectory = Nothing
            lstFiles = Nothing
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseDirectoryforRootShare")
        End Try

    End Sub

    ''' <summary>
    ''' Routes a path by type. A directory goes to ProcessRootShareFolders when IsDescendentExist
    ''' says it has descendants, or to ProcessFolderTree otherwise. A path that is neither a
    ''' directory nor a file is recorded as not found. An existing file falls through with no call.
    ''' </summary>
    Private Sub ProcessShareDescendant(ByVal Path As String)
        Try
            If System.IO.Directory.Exists(Path) Then
                If IsDescendentExist(Path) Then
                    ProcessRootShareFolders(Path)
                Else
                    ProcessFolderTree(Path)
                End If
            ElseIf Not System.IO.File.Exists(Path) Then

                ' No exception was raised on this path, so the flag and the message are set by
                ' hand, using the same deduplication as the catch blocks.
                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains(Path & " not found") Then
                    ErrorDescription.Add(Path & " not found")
                End If

                mGlob.WriteToLog(Err.Number(), Path & " not found", "DataCom-Permission Manager", "TraverserShareDescendant")
                Return
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverserShareDescendant")
        End Try
    End Sub


    ''' <summary>
    ''' Recursive walk. First the folder's direct files go to EnableInheritanceForDirectoryFiles,
    ''' then each subfolder gets EnableInheritedPermission and explicit-account removal and is
    ''' walked in turn. Here inheritance is enabled before accounts are removed, the reverse of the
    ''' order in ProcessDirectoryTree.
    ''' </summary>
    Private Sub ProcessFolderTree(ByVal directoryPath As String)


        Try
            Dim dirInfo As New DirectoryInfo(directoryPath)
            Dim subDirectories() As System.IO.DirectoryInfo = dirInfo.GetDirectories()

            EnableInheritanceForDirectoryFiles(directoryPath)


            ' The loop reuses dirInfo as its control variable. This is harmless only because the
            ' subfolder array was already captured above.
            For Each dirInfo In subDirectories
                Dim subDirectory As String = dirInfo.FullName
                EnableInheritedPermission(subDirectory)


                RemoveExplicitAccountsFromDirectory(subDirectory)

                ' Each recursion has its own Try, so a failing subfolder is logged and its
                ' siblings are still processed.
                ProcessFolderTree(subDirectory)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseDirectory")
        End Try


    End Sub

    ''' <summary>
    ''' Same steps and order as ProcessDirectoryTree, but the subfolder listing is lazy.
    ''' </summary>
    Private Sub ProcessDirectoryTreeEnumerated(ByVal directoryPath As String)
        Try

            Dim ThisDirInfo As New DirectoryInfo(directoryPath)
            ' A query over EnumerateDirectories is deferred, so the folder is actually listed only
            ' when the loop below starts. That happens after EnableInheritanceForDirectoryFiles
            ' has run, and each entry is produced as the loop advances.
            Dim lstSubDirectory = From subDirectory In ThisDirInfo.EnumerateDirectories()


            EnableInheritanceForDirectoryFiles(directoryPath)

            ' An exception while enumerating or processing one entry leaves this loop, and any
            ' later subfolders are not visited.
            For Each dirInfo In lstSubDirectory
                Dim subDirName As String = dirInfo.FullName


                RemoveExplicitAccountsFromDirectory(subDirName)

                EnableInheritedPermission(subDirName)

                ProcessFolderTree(subDirName)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number(), Err.Description(), "DataCom-Permission Manager", "TraverseDirectory")
        End Try

    End Sub

#End Region

End Class
