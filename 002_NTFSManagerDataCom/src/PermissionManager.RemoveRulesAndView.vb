' Removes selected explicit access rules from a file and builds permission and Central Access
' Policy reports over a list of shared paths. The removal side reads a file's ACL and filters its
' explicit rules by the Allow/Deny/Both selection. It strips the rights chosen for revocation from
' each matching rule, then reapplies the inheritance state it captured before the edits. The
' reporting side walks each entry of SharedFolderList after clearing the relevant report,
' recursing depth-first through folders and files and handing each object to collectors that add
' rows through StoreCollectedPermission, while _currentFolder holds the top-level path for status
' text. Every method catches its own exceptions, sets IsErrorFreeStatus to False, adds each
' distinct error text once to ErrorDescription and logs it, so one failing object does not stop
' the rest of a scan.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSManagerCommon
Partial Public Class PermissionManager

    ''' <summary>
    ''' Removes the selected rights from each explicit rule on one file whose Allow/Deny type
    ''' matches the selection. It works through the shared fields _fileSecurity, _rights,
    ''' _inheritanceEnabled and _changesMade, so two calls that use those fields cannot overlap.
    ''' </summary>
    Private Sub RemoveAllAccountsFromFile(ByVal filepath As String)
        Try
            Dim FileInfo As New IO.FileInfo(filepath)
            ' Only the Access section (the DACL) is read; owner, group and audit data are not
            ' loaded.
            _fileSecurity = System.IO.File.GetAccessControl(filepath, AccessControlSections.Access)
            _changesMade = False
            ' Protected rules mean inheritance from the parent is blocked. The flag is captured
            ' here, before any edit, and that captured value is what ApplyInheritanceToPath
            ' receives at the end.
            If _fileSecurity.AreAccessRulesProtected = True Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            ' The rights mask to revoke is computed once and used for every matching rule on this
            ' file.
            _rights = CollectSelectedPermissionforRevoke()
            ' The arguments ask for explicit rules only, with identities as SIDs. The returned
            ' collection is iterated while _fileSecurity is edited and written back inside the
            ' loop.
            For Each _currentAccessRule In _fileSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
                Try
                    If Not _currentAccessRule.IsInherited Then
                        ' "Both" is checked first, so a list holding "Both" together with "Allow"
                        ' or "Deny" removes rules of either type. If the list holds none of the
                        ' three values, nothing is removed and _changesMade stays False.
                        If SelectedAceTypelist.Contains("Both") Then
                            RemoveSpecificRuleFromFile(_rights, _fileSecurity, _currentAccessRule, FileInfo)
                            _changesMade = True
                        ElseIf SelectedAceTypelist.Contains("Allow") Then
                            If _currentAccessRule.AccessControlType = System.Security.AccessControl.AccessControlType.Allow Then
                                RemoveSpecificRuleFromFile(_rights, _fileSecurity, _currentAccessRule, FileInfo)
                                _changesMade = True
                            End If
                        ElseIf SelectedAceTypelist.Contains("Deny") Then
                            If _currentAccessRule.AccessControlType = System.Security.AccessControl.AccessControlType.Deny Then
                                RemoveSpecificRuleFromFile(_rights, _fileSecurity, _currentAccessRule, FileInfo)
                                _changesMade = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' A failure on one rule is recorded and the loop moves on. _changesMade is
                    ' still set, so inheritance is reapplied for the rules that were already
                    ' edited.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Err.Description) Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileAllAccountswithExactMatch")
                    _changesMade = True
                End Try
            Next
            ' Inheritance is reapplied only when at least one rule was touched or an error
            ' occurred, so a file with no matching rules is not written again.
            If _changesMade = True Then
                ApplyInheritanceToPath(filepath, _inheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileAllAccountswithExactMatch")
            _changesMade = True
        End Try
    End Sub

    ''' <summary>
    ''' Builds a rule with the original identity, inheritance flags, propagation flags and
    ''' Allow/Deny type, but with CollectedPermission as its rights. RemoveAccessRule then strips
    ''' those rights from matching entries of that identity and type and does not need an exact
    ''' match. For example, removing Write from an entry that grants Modify leaves that entry's
    ''' other bits in place.
    ''' </summary>
    Private Sub RemoveRuleFromDirectory(ByVal CollectedPermission As FileSystemRights, ByVal dsecurity As DirectorySecurity, ByVal ace As FileSystemAccessRule, ByVal dinfo As System.IO.DirectoryInfo)
        Try
            _copiedAccessRule = New FileSystemAccessRule(ace.IdentityReference, CollectedPermission, ace.InheritanceFlags, ace.PropagationFlags, ace.AccessControlType)
            dsecurity.RemoveAccessRule(_copiedAccessRule)
            ' The edit exists only in the in-memory DirectorySecurity until this write. Because
            ' each call commits at once, several calls on one directory cause separate writes.
            dinfo.SetAccessControl(dsecurity)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveAClEntries")
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same partial removal as RemoveRuleFromDirectory to a file, committing the change
    ''' through fInfo.
    ''' </summary>
    Private Sub RemoveRuleFromFile(ByVal CollectedPermission As FileSystemRights, ByVal fsecurity As FileSecurity, ByVal ace As FileSystemAccessRule, ByVal fInfo As System.IO.FileInfo)
        Try
            _copiedAccessRule = New FileSystemAccessRule(ace.IdentityReference, CollectedPermission, ace.InheritanceFlags, ace.PropagationFlags, ace.AccessControlType)
            fsecurity.RemoveAccessRule(_copiedAccessRule)
            fInfo.SetAccessControl(fsecurity)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveAClEntriesinFiles")
        End Try
    End Sub

    ''' <summary>
    ''' RemoveSpecific removes an entry only when its identity, type, flags and rights all equal the
    ''' built rule. So an entry that grants Modify stays as it is when CollectedPermission is Read.
    ''' The file is written back whether or not an entry matched.
    ''' </summary>
    Private Sub RemoveSpecificRuleFromFile(ByVal CollectedPermission As FileSystemRights, ByVal fsecurity As FileSecurity, ByVal ace As FileSystemAccessRule, ByVal fInfo As System.IO.FileInfo)
        Try
            _copiedAccessRule = New FileSystemAccessRule(ace.IdentityReference, CollectedPermission, ace.InheritanceFlags, ace.PropagationFlags, ace.AccessControlType)
            fsecurity.ModifyAccessRule(AccessControlModification.RemoveSpecific, _copiedAccessRule, True)
            fInfo.SetAccessControl(fsecurity)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSpecificAClEntriesinfiles")
        End Try
    End Sub

    ''' <summary>
    ''' Directory counterpart of RemoveSpecificRuleFromFile, with the same exact-match rule and an
    ''' immediate write through dinfo.
    ''' </summary>
    Private Sub RemoveSpecificRuleFromDirectory(ByVal CollectedPermission As FileSystemRights, ByVal dsecurity As DirectorySecurity, ByVal ace As FileSystemAccessRule, ByVal dinfo As System.IO.DirectoryInfo)
        Try
            _copiedAccessRule = New FileSystemAccessRule(ace.IdentityReference, CollectedPermission, ace.InheritanceFlags, ace.PropagationFlags, ace.AccessControlType)
            dsecurity.ModifyAccessRule(AccessControlModification.RemoveSpecific, _copiedAccessRule, True)
            dinfo.SetAccessControl(dsecurity)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSpecificAClEntriesinDirectory")
        End Try
    End Sub

#Region "View Permissions"
    ''' <summary>
    ''' Reports explicit rules below each existing directory in SharedFolderList; paths that are not
    ''' directories are skipped without an error entry. The top folder's files are reported but its
    ''' own ACL is not, because TraverseDirectory calls CollectDirectoryAccounts only on subfolders.
    ''' </summary>
    Public Sub SearchShareSubnodeExplicitpermissions(ByVal IncludeDescendants As Boolean)
        Try
            ' Clearing first means the table holds only this run's rows.
            ClearReportTable()
            For Each _currentPath2 In Me.SharedFolderList
                ' _currentFolder keeps the top-level path, so status updates from deeper recursion
                ' can show it beside the item being processed.
                _currentFolder = _currentPath2
                SetStausTextnew(_currentFolder, "", "Collecting permissions report...", "")
                If System.IO.Directory.Exists(_currentPath2) Then
                    TraverseDirectory(_currentPath2, IncludeDescendants)
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SearchShareSubnodeExplicitpermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Walks depth-first: this folder's files, then each subfolder's own rules, then that
    ''' subfolder's contents. Subfolders are listed before the files, so if listing fails (for
    ''' example, access denied), neither this folder's files nor its subtree are reported. The
    ''' caller's loop still continues with the next sibling.
    ''' </summary>
    Private Sub TraverseDirectory(ByVal FolderPath As String, ByVal IncludeDescendants As Boolean)
        Try
            Dim dInfo As New IO.DirectoryInfo(FolderPath)
            Dim dList As IO.DirectoryInfo() = dInfo.GetDirectories()
            TraverseFiles(FolderPath, IncludeDescendants)
            For Each di As IO.DirectoryInfo In dList
                Dim FoldersPath As String = di.FullName
                SetStausTextnew(_currentFolder, FoldersPath, "Collecting permissions report...", "")
                CollectDirectoryAccounts(FoldersPath, IncludeDescendants)
                TraverseDirectory(FoldersPath, IncludeDescendants)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseDirectorytoView")
        End Try
    End Sub

    ''' <summary>
    ''' Lists only the files directly in Folderpath; deeper files are reached through
    ''' TraverseDirectory's recursion. Errors inside CollectFileAccounts are caught there, so one
    ''' unreadable file does not end the loop.
    ''' </summary>
    Private Sub TraverseFiles(ByVal Folderpath As String, ByVal IncludeDescendants As Boolean)

        Try
            Dim filesys As New IO.DirectoryInfo(Folderpath)
            Dim fList As IO.FileInfo() = filesys.GetFiles()
            For Each fi As IO.FileInfo In fList
                CollectFileAccounts(fi.FullName, IncludeDescendants)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseFilestoview")
        End Try
    End Sub
    ''' <summary>
    ''' A directory gets CollectDirectoryAccountPermissions, or CollectAccountPermissionsRecursive
    ''' when ApplySubDir is True. With ApplysubFiles it also gets every file below it. A file gets
    ''' only its own collection, and anything else is logged as "&lt;path&gt; not found". For
    ''' example, ApplySubDir False with ApplysubFiles True runs the single-folder collector on the
    ''' top folder plus CollectFileAccountPermissions on files at every depth.
    ''' </summary>
    Public Sub SearchselectedAccountpathPermissions(ByVal ApplySubDir As Boolean, ByVal ApplysubFiles As Boolean)
        Try
            ClearReportTable()
            For Each _currentPath2 In Me.SharedFolderList
                _currentFolder = _currentPath2
                SetStausTextnew(_currentFolder, "", "Collecting permissions report...", "")
                If System.IO.Directory.Exists(_currentPath2) Then
                    If ApplySubDir = False Then
                        CollectDirectoryAccountPermissions(_currentPath2)
                    Else
                        CollectAccountPermissionsRecursive(_currentPath2)
                    End If
                    If ApplysubFiles = True Then
                        CollectAccountFilesRecursive(_currentPath2)
                    End If
                ElseIf System.IO.File.Exists(_currentPath2) Then
                    CollectFileAccountPermissions(_currentPath2)
                Else
                    IsErrorFreeStatus = False
                    ' The not-found text is added once per distinct path, even if that path
                    ' appears twice in the list.
                    If Not ErrorDescription.Contains(_currentPath2 + " not found") Then
                        ErrorDescription.Add(_currentPath2 + " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, _currentPath2 + " not found", "DataCom-Permission Manager", "SearchselectedAccountpathPermissions")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SearchselectedAccountpathPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Handles the files of folderpath first, then recurses into each subfolder, so files at every
    ''' depth reach CollectFileAccountPermissions. Folders themselves are not reported here. A
    ''' failed listing skips only that folder's remaining work and its subtree.
    ''' </summary>
    Private Sub CollectAccountFilesRecursive(ByVal folderpath As String)
        Try
            Dim files As String() = System.IO.Directory.GetFiles(folderpath)
            For Each filename As String In files
                SetStausTextnew(_currentFolder, filename, "Collecting permissions report...", "")
                CollectFileAccountPermissions(filename)
            Next
            Dim subdirs As String() = System.IO.Directory.GetDirectories(folderpath)
            For Each subdir As String In subdirs
                CollectAccountFilesRecursive(subdir)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedAccountFilePermissionswithSubfiles")
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same dispatch as SearchselectedAccountpathPermissions for Central Access Policy
    ''' data, but clears the CAP report instead of the permissions table. CollectFolderCapPolicy
    ''' serves both files and folders, and RevokeSpecified is passed unchanged to every collector.
    ''' </summary>
    Public Sub SearchselectedpathCAP(ByVal ApplySubDir As Boolean, ByVal ApplysubFiles As Boolean, ByVal RevokeSpecified As Boolean)
        Try
            ClearCapReports()
            For Each _currentPath2 In Me.SharedFolderList
                _currentFolder = _currentPath2
                SetStausTextnew(_currentFolder, "", "Collecting Central Access Policies report...", "")
                If System.IO.Directory.Exists(_currentPath2) Then
                    If ApplySubDir = False Then
                        CollectFolderCapPolicy(_currentPath2, RevokeSpecified)
                    Else
                        CollectDirectoryCapsRecursive(_currentPath2, RevokeSpecified)
                    End If
                    If ApplysubFiles = True Then
                        CollectFileCapsWithSubfiles(_currentPath2, RevokeSpecified)
                    End If
                ElseIf System.IO.File.Exists(_currentPath2) Then
                    CollectFolderCapPolicy(_currentPath2, RevokeSpecified)
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(_currentPath2 + " not found") Then
                        ErrorDescription.Add(_currentPath2 + " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, _currentPath2 + " not found", "DataCom-Permission Manager", "SearchselectedpathCAP")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SearchselectedpathCAP")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same dispatch for the general permissions report with the non-account collectors.
    ''' It clears the same table as the account search, so running one of these searches discards
    ''' the other's rows.
    ''' </summary>
    Public Sub SearchselectedpathPermissions(ByVal ApplySubDir As Boolean, ByVal ApplysubFiles As Boolean)
        Try
            ClearReportTable()
            For Each _currentPath2 In Me.SharedFolderList
                _currentFolder = _currentPath2
                SetStausTextnew(_currentFolder, "", "Collecting permissions report...", "")
                If System.IO.Directory.Exists(_currentPath2) Then
                    If ApplySubDir = False Then
                        CollectDirectoryPermissions(_currentPath2)
                    Else
                        CollectDirectoryPermissionsRecursive(_currentPath2)
                    End If
                    If ApplysubFiles = True Then
                        CollectFilePermissionsWithSubfiles(_currentPath2)
                    End If
                ElseIf System.IO.File.Exists(_currentPath2) Then
                    CollectFilePermissions(_currentPath2)
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(_currentPath2 + " not found") Then
                        ErrorDescription.Add(_currentPath2 + " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, _currentPath2 + " not found", "DataCom-Permission Manager", "SearchselectedpathPermissions")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SearchselectedpathPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Walks files depth-first, as CollectAccountFilesRecursive does, and sends each file at every
    ''' level to CollectFolderCapPolicy with the revoke flag.
    ''' </summary>
    Private Sub CollectFileCapsWithSubfiles(ByVal folderpath As String, ByVal RevokeSpecifiedtype As Boolean)
        Try
            Dim files As String() = System.IO.Directory.GetFiles(folderpath)
            For Each filename As String In files
                SetStausTextnew(_currentFolder, filename, "Collecting Central Access Policies report...", "")
                CollectFolderCapPolicy(filename, RevokeSpecifiedtype)
            Next
            Dim subdirs As String() = System.IO.Directory.GetDirectories(folderpath)
            For Each subdir As String In subdirs
                CollectFileCapsWithSubfiles(subdir, RevokeSpecifiedtype)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedpathFileCAPswithApplySubFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same depth-first file walk, passing each file at every level to
    ''' CollectFilePermissions.
    ''' </summary>
    Private Sub CollectFilePermissionsWithSubfiles(ByVal folderpath As String)
        Try
            Dim files As String() = System.IO.Directory.GetFiles(folderpath)
            For Each filename As String In files
                SetStausTextnew(_currentFolder, filename, "Collecting permissions report...", "")
                CollectFilePermissions(filename)
            Next
            Dim subdirs As String() = System.IO.Directory.GetDirectories(folderpath)
            For Each subdir As String In subdirs
                CollectFilePermissionsWithSubfiles(subdir)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedpathFilePermissionswithApplySubFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one report row for each explicit rule on a file. With IncludeDescendants True, a file
    ''' is reported only when its rules are protected, meaning inheritance from the parent is
    ''' disabled. With False, every file's explicit rules are reported. For example, a file that
    ''' inherits and also has one explicit Allow rule yields one row when the flag is False and none
    ''' when it is True.
    ''' </summary>
    Private Sub CollectFileAccounts(ByVal Filepath As String, ByVal IncludeDescendants As Boolean)

        Dim Accountname As String
        Dim f As FileInfo
        Dim AclStatus As Boolean
        Dim acl As AuthorizationRuleCollection
        Dim fsecurity As System.Security.AccessControl.FileSecurity
        Dim aclPermission As FileSystemRights
        Dim Ace_Type As String
        Dim Ace_Value As String
        Dim dns_name As String
        Dim strPath As String
        Dim Server_Name As String
        Try
            ' Get a FileInfo object to the specified file.
            f = New FileInfo(Filepath)
            aclPermission = 0
            fsecurity = Nothing
            acl = Nothing
            AclStatus = False
            Server_Name = String.Empty
            dns_name = String.Empty
            strPath = String.Empty
            Ace_Type = String.Empty
            Ace_Value = String.Empty
            Accountname = String.Empty

            ' The server part of the UNC path is worked out once here and passed with each SID to
            ' TranslateAccountSid below.
            Server_Name = GetServerNameFromUNCPath(Filepath)
            fsecurity = System.IO.File.GetAccessControl(Filepath)
            ' Requests explicit rules only, with SecurityIdentifier identities, which is what
            ' makes the CType cast to SecurityIdentifier below valid.
            acl = fsecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            If IncludeDescendants = True Then
                If fsecurity.AreAccessRulesProtected = True Then
                    For Each Aces As FileSystemAccessRule In acl
                        If Not Aces.IsInherited Then
                            ' Of the names passed to the translation, only Accountname reaches the
                            ' stored row; dns_name is not used further here.
                            TranslateAccountSid(CType(Aces.IdentityReference, System.Security.Principal.SecurityIdentifier), Server_Name, Accountname, dns_name)
                            Ace_Value = ConvertRightsToText(Aces.FileSystemRights)
                            _applyTo = GetApplyTo(Aces.InheritanceFlags, Aces.PropagationFlags, Filepath)
                            Ace_Type = Aces.AccessControlType.ToString
                            AclStatus = True
                            ' Every row is stored with "No" as the final value, consistent with
                            ' only non-inherited rules getting this far. _applyTo is the shared
                            ' field just set from this rule's inheritance and propagation flags.
                            StoreCollectedPermission(Filepath, Accountname, Ace_Value, Ace_Type, _applyTo, "No")
                        End If
                    Next
                End If
            Else
                For Each Aces As FileSystemAccessRule In acl
                    If Not Aces.IsInherited Then
                        TranslateAccountSid(CType(Aces.IdentityReference, System.Security.Principal.SecurityIdentifier), Server_Name, Accountname, dns_name)
                        Ace_Value = ConvertRightsToText(Aces.FileSystemRights)
                        _applyTo = GetApplyTo(Aces.InheritanceFlags, Aces.PropagationFlags, Filepath)
                        Ace_Type = Aces.AccessControlType.ToString
                        AclStatus = True
                        StoreCollectedPermission(Filepath, Accountname, Ace_Value, Ace_Type, _applyTo, "No")
                    End If
                Next
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectFileExistAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Directory counterpart of CollectFileAccounts with the same IncludeDescendants filter. True
    ''' reports only folders whose inheritance is blocked; False reports the explicit rules on every
    ''' folder. TraverseDirectory calls it for each subfolder before walking that subfolder's
    ''' contents.
    ''' </summary>
    Private Sub CollectDirectoryAccounts(ByVal Folderpath As String, ByVal IncludeDescendants As Boolean)

        Dim Accountname As String
        Dim d As DirectoryInfo
        Dim AclStatus As Boolean
        Dim acl As AuthorizationRuleCollection
        Dim dirsecurity As System.Security.AccessControl.DirectorySecurity
        Dim aclPermission As FileSystemRights
        Dim Ace_Type As String
        Dim Ace_Value As String
        Dim dns_name As String
        Dim strPath As String
        Dim Server_Name As String
        Try
            ' Get a DirectoryInfo object to the specified directory.
            d = New DirectoryInfo(Folderpath)
            aclPermission = 0
            dirsecurity = Nothing
            acl = Nothing
            AclStatus = False
            Server_Name = String.Empty
            dns_name = String.Empty
            strPath = String.Empty
            Ace_Type = String.Empty
            Ace_Value = String.Empty
            Accountname = String.Empty

            Server_Name = GetServerNameFromUNCPath(Folderpath)
            ' The single-argument overload reads the folder's access rules along with its owner
            ' and group sections.
            dirsecurity = System.IO.Directory.GetAccessControl(Folderpath)
            acl = dirsecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            If IncludeDescendants = True Then
                If dirsecurity.AreAccessRulesProtected = True Then
                    For Each Aces As FileSystemAccessRule In acl
                        If Not Aces.IsInherited Then
                            TranslateAccountSid(CType(Aces.IdentityReference, System.Security.Principal.SecurityIdentifier), Server_Name, Accountname, dns_name)
                            Ace_Value = ConvertRightsToText(Aces.FileSystemRights)
                            _applyTo = GetApplyTo(Aces.InheritanceFlags, Aces.PropagationFlags, Folderpath)
                            Ace_Type = Aces.AccessControlType.ToString
                            AclStatus = True
                            ' As in the file case, each stored row carries "No" and the _applyTo
                            ' value computed from this rule's flags just above.
                            StoreCollectedPermission(Folderpath, Accountname, Ace_Value, Ace_Type, _applyTo, "No")
                        End If
                    Next
                End If
            Else
                For Each Aces As FileSystemAccessRule In acl
                    If Not Aces.IsInherited Then
                        TranslateAccountSid(CType(Aces.IdentityReference, System.Security.Principal.SecurityIdentifier), Server_Name, Accountname, dns_name)
                        Ace_Value = ConvertRightsToText(Aces.FileSystemRights)
                        _applyTo = GetApplyTo(Aces.InheritanceFlags, Aces.PropagationFlags, Folderpath)
                        Ace_Type = Aces.AccessControlType.ToString
                        AclStatus = True
                        StoreCollectedPermission(Folderpath, Accountname, Ace_Value, Ace_Type, _applyTo, "No")
                    End If
                Next
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectExistSubDirAccounts")
        End Try
    End Sub
#End Region

End Class
