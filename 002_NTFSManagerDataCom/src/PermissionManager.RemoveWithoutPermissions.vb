' Strips explicit access rules from the folders and files in SharedFolderList. One mode removes
' every explicit rule; the other removes only the rules of the accounts in SelectedAccounts. The
' two public entry points look at each path. A folder goes to a folder routine, and its subfolders
' are walked depth-first if asked. Its files can then be walked recursively. A file goes straight
' to a file routine. Each per-path routine loads the Access section of the ACL into a shared
' field, notes whether inheritance is protected, removes the matching non-inherited rules, and
' calls ApplyInheritanceToPath if anything changed. Failures clear IsErrorFreeStatus, add the
' message to ErrorDescription once, and are logged, and the walk goes on.
Imports NTFSManagerCommon.mGlob
Imports System.IO
Imports System
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.DirectoryServices
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports System.IO.FileAttributes
Imports System.Management.Automation

Partial Public Class PermissionManager


#Region "RemovePermissiondeclaration"
#End Region

#Region "RemoveFileAllAccountswithPermissionSelection"
    ' Function Name	: RemoveSelectedAccountsFromFile
    ' Description	: To remove the selected account with the selectedpermission from the file level

    Private Sub RemoveSelectedAccountsFromFile(ByVal FilePath As String)
        ' Removes the rules of the selected accounts from one file, filtered by
        ' SelectedAceTypelist. SelectedAceTypelist is tested in the order Allow, then Deny, then
        ' Both. A list holding both "Allow" and "Deny" therefore behaves as Allow only. With Allow
        ' or Deny, the first pass removes at most one matching rule per account because of Exit
        ' For. With Both it removes every explicit rule of that account. The rights revoked are
        ' the ones from CollectSelectedPermissionforRevoke, passed to RemoveRuleFromFile.
        Dim revokeaccessrule As System.Security.AccessControl.FileSystemAccessRule
        Dim FileobjPermission As System.IO.FileInfo
        ' Keeps every SID that resolved, so the Synchronize cleanup pass after the account loop
        ' can match rules without resolving the names again.
        Dim selectedSids As New List(Of String)
        Try

            FileobjPermission = New System.IO.FileInfo(FilePath)
            ' Read once before any rule is touched. The same rights value is then used for every
            ' account and every matching rule on this file.
            _rights = CollectSelectedPermissionforRevoke()
            ' Only the Access section is read. Owner and audit data are not part of this security
            ' object.
            _fileSecurity = System.IO.File.GetAccessControl(FilePath, System.Security.AccessControl.AccessControlSections.Access)
            ' _changesMade is a shared field, so it is reset here. A true value left over from the
            ' previous path would otherwise trigger ApplyInheritanceToPath on this file for no
            ' reason.
            _changesMade = False
            ' A protected ACL does not inherit from its parent. The result is stored so
            ' ApplyInheritanceToPath can put the same inheritance state back after the removals.
            If _fileSecurity.AreAccessRulesProtected = True Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            For Each Account As String In SelectedAccounts
                ' An empty string back from GetSidValue means the account could not be resolved
                ' for this path. That case is reported in the Else branch instead of being matched
                ' against rules.
                _accountSid = GetSidValue(Account, FilePath)

                If _accountSid <> String.Empty Then
                    selectedSids.Add(_accountSid)
                    ' The arguments ask for explicit rules only, with identities as
                    ' SecurityIdentifier. IdentityReference.ToString then yields a SID string that
                    ' can be compared with _accountSid, ignoring case.
                    For Each _currentAccessRule In _fileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                        ' The Try is per rule. One failing removal is logged, and the remaining
                        ' rules and accounts are still processed.
                        Try
                            If _currentAccessRule.IsInherited = False And String.Equals(_accountSid, _currentAccessRule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                                ' ElseIf gives Allow priority. Example: a list of {"Deny",
                                ' "Allow"} takes this branch, so Deny rules of the account are
                                ' left in place.
                                If SelectedAceTypelist.Contains("Allow") Then
                                    If _currentAccessRule.AccessControlType = System.Security.AccessControl.AccessControlType.Allow Then
                                        RemoveRuleFromFile(_rights, _fileSecurity, _currentAccessRule, FileobjPermission)
                                        _changesMade = True
                                        Exit For
                                    End If
                                ElseIf SelectedAceTypelist.Contains("Deny") Then
                                    If _currentAccessRule.AccessControlType = System.Security.AccessControl.AccessControlType.Deny Then
                                        RemoveRuleFromFile(_rights, _fileSecurity, _currentAccessRule, FileobjPermission)
                                        _changesMade = True
                                        Exit For
                                    End If
                                ElseIf SelectedAceTypelist.Contains("Both") Then
                                    ' No Exit For here, so Both removes every explicit rule of the
                                    ' account, whether Allow or Deny.
                                    RemoveRuleFromFile(_rights, _fileSecurity, _currentAccessRule, FileobjPermission)
                                    _changesMade = True
                                End If
                            End If
                        Catch ex As Exception
                            IsErrorFreeStatus = False
                            If ErrorDescription.Contains(Err.Description) = False Then
                                ErrorDescription.Add(Err.Description)
                            End If
                            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedAccounts")
                            ' Set even on failure, so inheritance is still reapplied to whatever
                            ' partial change the failed removal may have left.
                            _changesMade = True
                        End Try
                    Next
                Else
                    ' The account is still recorded as an error. _changesMade is also set, so
                    ' ApplyInheritanceToPath runs for this file even if nothing was removed.
                    IsErrorFreeStatus = False
                    ErrorDescription.Add("Unable to Remove the Selected Account: " & Account & " from the path " & FilePath)
                    Call WriteToLog(Err.Number, "Unable to Remove the Selected Account: " & Account & " from the path " & FilePath, "DataCom-Permission Manager", "RemoveFileSelectedAccount")
                    _changesMade = True
                End If
            Next
            ' This second pass runs only for Allow or Both. It reloads the ACL so it sees what the
            ' removals above left behind. It then removes every explicit rule of a selected account
            ' whose rights are exactly Synchronize.
            If SelectedAceTypelist.Contains("Both") Or SelectedAceTypelist.Contains("Allow") Then
                _fileSecurity = System.IO.File.GetAccessControl(FilePath, System.Security.AccessControl.AccessControlSections.Access)

                For Each _currentAccessRule In _fileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                    ' The rights test is equality, not a flag test. A rule whose rights are
                    ' exactly Synchronize matches. A rule with Synchronize combined with ReadData
                    ' does not.
                    If _currentAccessRule.IsInherited = False And _currentAccessRule.FileSystemRights = FileSystemRights.Synchronize And selectedSids.Exists(Function(s) String.Equals(s, _currentAccessRule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase)) Then
                        ' A fresh rule is built with every field of the stored rule, so the
                        ' removal targets that exact entry.
                        revokeaccessrule = New System.Security.AccessControl.FileSystemAccessRule(_currentAccessRule.IdentityReference, _currentAccessRule.FileSystemRights, _currentAccessRule.InheritanceFlags, _currentAccessRule.PropagationFlags, _currentAccessRule.AccessControlType)
                        RemoveSpecificAccountFromFile(revokeaccessrule, _fileSecurity, FileobjPermission)
                        _changesMade = True
                    End If
                Next
            End If
            ' Inheritance is reapplied only when something was removed or an error was recorded
            ' along the way.
            If _changesMade Then
                Call ApplyInheritanceToPath(FilePath, _inheritanceEnabled)
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedAccounts")
            _changesMade = True
        End Try
    End Sub

#End Region

#Region "Removeallaccountswithoutpermissionselection"

    ''' <summary>
    ''' Public entry that removes every explicit rule, with no filtering by account or permission.
    ''' ApplySubDirs chooses between the single-folder routine and the depth-first routine over
    ''' subfolders. ApplySubFiles adds a second walk over all files below the folder, and that walk
    ''' runs after the folder walk. A path that is a file is handled on its own. A path that is
    ''' neither a folder nor a file is reported as not found.
    ''' </summary>
    Public Sub RemoveallAccountswithoutPermissionSelection(ByVal ApplySubDirs As Boolean, ByVal ApplySubFiles As Boolean)

        Try
            For Each Folderpath As String In SharedFolderList
                ' The nested routines read _currentFolder when they post status text, so it must
                ' be set before they are called.
                _currentFolder = Folderpath
                SetStausTextnew(_currentFolder, "", "Removing all existing explicit accounts...", "")
                If System.IO.Directory.Exists(Folderpath) = True Then
                    If Not ApplySubDirs Then
                        RemoveAllDirectoryAccounts(Folderpath)
                    Else
                        RemoveAllDirectoryAccountsWithSubDirs(Folderpath)
                    End If
                    If ApplySubFiles = True Then
                        ' Runs after the folder ACLs have been processed. Files in the top folder
                        ' and in every subfolder are handled by the recursive file walk.
                        RemoveAllFileAccountsRecursive(Folderpath)
                    End If
                ElseIf System.IO.File.Exists(Folderpath) = True Then
                    RemoveFileAccountsWithoutPermissionSelection(Folderpath)
                Else
                    IsErrorFreeStatus = False
                    ErrorDescription.Add(Folderpath & " not found")
                    Call WriteToLog(Err.Number, Folderpath & " not found", "DataCom-Permission Manager", "RemoveallAccountswithoutPermissionSelection")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveallAccountswithoutPermissionSelection")
        End Try

    End Sub
#End Region

#Region "RemoveAllFileAccountwithoutpermissionSelectionwithApplySubFiles"
    ' Function Name	: RemoveAllFileAccountsRecursive
    ' Description	: To remove all accounts without permission selection from the files of a folder and its subfolders


    Private Sub RemoveAllFileAccountsRecursive(ByVal filepath As String)

        ' Walks one folder: its files first, then its subfolders recursively. Example: for A
        ' containing f1 and subfolder B containing f2, the order is f1, then f2. If GetFiles or
        ' GetDirectories fails, the error is recorded and that subtree is dropped. The calling
        ' level still goes on to the next sibling folder.
        Dim SubfileDirectory() As String
        Dim subfilesdACL() As String
        Dim SubFileDir As String
        Dim subfile As String
        Try
            SubfileDirectory = System.IO.Directory.GetFiles(filepath)

            For Each subfile In SubfileDirectory
                SetStausTextnew(_currentFolder, subfile, "Removing all existing explicit accounts...", "")
                ' The path of each file found is passed on to
                ' RemoveFileAccountsWithoutPermissionSelection.
                RemoveFileAccountsWithoutPermissionSelection(subfile)
            Next

            subfilesdACL = System.IO.Directory.GetDirectories(filepath)
            For Each SubFileDir In subfilesdACL
                RemoveAllFileAccountsRecursive(SubFileDir)

            Next


        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveallFileAccountwithoutpermissionSelectionwithApplySubFiles")
        End Try
    End Sub

#End Region

#Region "RemoveselectedaccountswithoutpermissionSelection"

    ''' <summary>
    ''' Public entry for removing the selected accounts with no permission filter. It dispatches
    ''' just like the remove-all entry, but uses the selected-account routines. The not-found
    ''' message is added to ErrorDescription only if it is not already there, so repeated paths give
    ''' one entry.
    ''' </summary>
    Public Sub RemoveselectedAccountwithoutpermissionSelection(ByVal ApplysubDir As Boolean, ByVal ApplysubFiles As Boolean)

        Try
            For Each Folderpath As String In SharedFolderList
                _currentFolder = Folderpath
                SetStausTextnew(_currentFolder, "", "Removing the selected accounts...", "")
                If System.IO.Directory.Exists(Folderpath) = True Then
                    If Not ApplysubDir Then
                        RemoveSelectedDirectoryAccounts(Folderpath)
                    Else
                        RemoveSelectedDirectoryAccountsWithSubDirs(Folderpath)
                    End If
                    If ApplysubFiles = True Then
                        RemoveSelectedFileAccountsRecursive(Folderpath)
                    End If
                ElseIf System.IO.File.Exists(Folderpath) = True Then
                    RemoveSelectedFileAccount(Folderpath)
                Else
                    IsErrorFreeStatus = False
                    If ErrorDescription.Contains(Folderpath & " not found") = False Then
                        ErrorDescription.Add(Folderpath & " not found")
                    End If
                    Call WriteToLog(Err.Number, Folderpath & " not found", "DataCom-Permission Manager", "RemoveselectedAccountwithoutpermissionSelection")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedAccountwithoutpermissionSelection")
        End Try

    End Sub

    ' Function Name	: RemoveSelectedDirectoryAccounts
    ' Description	: To remove the selected accounts from the folder level

    Private Sub RemoveSelectedDirectoryAccounts(ByVal folderpath As String)
        ' Removes every explicit rule of each selected account from one folder, whatever its type
        ' or rights. It resets and reuses the same shared fields as the file routines. An account
        ' whose SID comes back empty is skipped without an error entry.
        Dim FolderObjPermission As System.IO.DirectoryInfo
        Try
            FolderObjPermission = New System.IO.DirectoryInfo(folderpath)
            _directorySecurity = System.IO.Directory.GetAccessControl(folderpath, System.Security.AccessControl.AccessControlSections.Access)
            _changesMade = False
            If _directorySecurity.AreAccessRulesProtected = True Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            For Each Account As String In SelectedAccounts
                _accountSid = GetSidValue(Account, folderpath)

                If _accountSid <> String.Empty Then
                    For Each _currentAccessRule In _directorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                        Try
                            If _currentAccessRule.IsInherited = False And String.Equals(_accountSid, _currentAccessRule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                                ' A copy of the stored rule, carrying its identity, rights, flags
                                ' and type, is handed to RemoveSpecificAccountFromDirectory
                                ' together with the shared security object.
                                _copiedAccessRule = New System.Security.AccessControl.FileSystemAccessRule(_currentAccessRule.IdentityReference, _currentAccessRule.FileSystemRights, _currentAccessRule.InheritanceFlags, _currentAccessRule.PropagationFlags, _currentAccessRule.AccessControlType)
                                RemoveSpecificAccountFromDirectory(_copiedAccessRule, _directorySecurity, FolderObjPermission)
                                _changesMade = True
                            End If
                        Catch ex As Exception
                            IsErrorFreeStatus = False
                            If ErrorDescription.Contains(Err.Description) = False Then
                                ErrorDescription.Add(Err.Description)
                            End If
                            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedDirAccountwithoutpermissionSelection")
                            ' Set in the failure case as well, so inheritance is still reapplied
                            ' for this folder.
                            _changesMade = True
                        End Try
                    Next
                End If
            Next
            If _changesMade Then
                ' The inheritance state read at the start is applied again, so removing rules does
                ' not change whether the folder inherits from its parent.
                ApplyInheritanceToPath(folderpath, _inheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedDirAccountwithoutpermissionSelection")
            _changesMade = True
        End Try
    End Sub
#End Region

#Region "RemoveselectedaccountswithoutpermissionSelectionwithApplySubDir"
    ' Function Name	: RemoveSelectedDirectoryAccountsWithSubDirs
    ' Description	: To remove the selected accounts from the folder level with subdirs


    Private Sub RemoveSelectedDirectoryAccountsWithSubDirs(ByVal FolderPath As String)
        ' Processes the folder's subtree bottom-up. Every subfolder is handled before the folder
        ' itself. Example: for A\B\C the order is C, then B, then A. Both branches end in
        ' RemoveSelectedDirectoryAccounts on FolderPath. The subfolder count only decides whether
        ' the children are visited first.
        Dim Folderobjpermission As System.IO.DirectoryInfo = Nothing
        Dim strSub As String

        strSub = String.Empty
        Try

            Folderobjpermission = New System.IO.DirectoryInfo(FolderPath)
            SetStausTextnew(_currentFolder, FolderPath, "Removing the selected accounts...", "")
            If Folderobjpermission.GetDirectories.Count <> 0 Then
                For Each subdirinfo As System.IO.DirectoryInfo In Folderobjpermission.GetDirectories
                    strSub = subdirinfo.FullName
                    SetStausTextnew(_currentFolder, strSub, "Removing the selected accounts...", "")
                    ' Goes down through the recursive helper. The top folder's own ACL is handled
                    ' after this loop.
                    TraverseRemoveSelectedDirectoryAccounts(strSub)
                Next
                ' The status is set back to the top folder after the last child, so the progress
                ' text names the folder now being changed.
                SetStausTextnew(_currentFolder, FolderPath, "Removing the selected accounts...", "")
                RemoveSelectedDirectoryAccounts(FolderPath)
            Else
                RemoveSelectedDirectoryAccounts(FolderPath)
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedDirAccountwithoutpermissionSelectionwithApplySubDir")
        End Try

    End Sub


    ''' <summary>
    ''' The recursive step of the bottom-up walk. It visits all descendants of FolderPath before
    ''' changing FolderPath itself. A failure caught here drops the rest of that branch, and the
    ''' parent loop carries on with its next sibling.
    ''' </summary>
    Private Sub TraverseRemoveSelectedDirectoryAccounts(ByVal FolderPath As String)

        Dim DirInfo As System.IO.DirectoryInfo = Nothing
        DirInfo = New System.IO.DirectoryInfo(FolderPath)
        Dim subdirinfo As System.IO.DirectoryInfo
        Try
            SetStausTextnew(_currentFolder, FolderPath, "Removing the selected accounts...", "")
            If DirInfo.GetDirectories.Count <> 0 Then
                For Each subdirinfo In DirInfo.GetDirectories
                    SetStausTextnew(_currentFolder, subdirinfo.FullName, "Removing the selected accounts...", "")
                    TraverseRemoveSelectedDirectoryAccounts(subdirinfo.FullName)
                Next
                SetStausTextnew(_currentFolder, FolderPath, "Removing the selected accounts...", "")
                RemoveSelectedDirectoryAccounts(FolderPath)
            Else
                RemoveSelectedDirectoryAccounts(FolderPath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseRemoveselectedDirAccountwithoutpermissionSelection")
        End Try

    End Sub

#End Region

#Region "Removeallaccountswithoutpermissionselection"
    ''' <summary>
    ''' File counterpart of RemoveSelectedDirectoryAccounts. Every explicit rule of each selected
    ''' account is removed, with no check on type or rights. Unresolved accounts are skipped without
    ''' an error entry.
    ''' </summary>
    Private Sub RemoveSelectedFileAccount(ByVal filepath As String)
        Dim FileObjPermission As System.IO.FileInfo


        Try
            FileObjPermission = New System.IO.FileInfo(filepath)
            _fileSecurity = System.IO.File.GetAccessControl(filepath, System.Security.AccessControl.AccessControlSections.Access)
            _changesMade = False
            If _fileSecurity.AreAccessRulesProtected = True Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            For Each strAccount As String In SelectedAccounts

                _accountSid = GetSidValue(strAccount, filepath)

                If _accountSid <> String.Empty Then
                    For Each _currentAccessRule In _fileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                        Try

                            If _currentAccessRule.IsInherited = False And String.Equals(_accountSid, _currentAccessRule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                                _copiedAccessRule = New System.Security.AccessControl.FileSystemAccessRule(_currentAccessRule.IdentityReference, _currentAccessRule.FileSystemRights, _currentAccessRule.InheritanceFlags, _currentAccessRule.PropagationFlags, _currentAccessRule.AccessControlType)
                                ' The copy of the rule and the shared _fileSecurity are both
                                ' passed in. The removal works on the same security object that
                                ' was read at the start of this call.
                                RemoveSpecificAccountFromFile(_copiedAccessRule, _fileSecurity, FileObjPermission)
                                _changesMade = True
                            End If
                        Catch ex As Exception
                            IsErrorFreeStatus = False
                            If ErrorDescription.Contains(Err.Description) = False Then
                                ErrorDescription.Add(Err.Description)
                            End If
                            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedfileAccountwithoutpermissionSelection")
                            _changesMade = True
                        End Try

                    Next
                End If
            Next
            If _changesMade Then
                ' Skipped when no selected account had an explicit rule on the file, so the ACL of
                ' an untouched file is not rewritten.
                ApplyInheritanceToPath(filepath, _inheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedfileAccountwithoutpermissionSelection")
            _changesMade = True
        End Try
    End Sub

    ''' <summary>
    ''' Pre-order walk for the selected-account mode. The files of a folder are handled before its
    ''' subfolders are entered. A failure in listing stops only that folder's subtree.
    ''' </summary>
    Private Sub RemoveSelectedFileAccountsRecursive(ByVal filepath As String)

        Dim SubfileDiretory() As String
        Dim SubfilesdACL() As String
        Dim Subfiledirectory As String
        Dim Subfile As String
        Try
            SubfileDiretory = System.IO.Directory.GetFiles(filepath)

            For Each Subfile In SubfileDiretory
                SetStausTextnew(_currentFolder, Subfile, "Removing the selected accounts...", "")
                RemoveSelectedFileAccount(Subfile)
            Next
            SubfilesdACL = System.IO.Directory.GetDirectories(filepath)
            For Each Subfiledirectory In SubfilesdACL
                RemoveSelectedFileAccountsRecursive(Subfiledirectory)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedFileAccountwithoutpermissionSelectionwithApplySubFiles")
        End Try
    End Sub

#End Region

#Region "RemoveAllFolderAccountswithoutPermissionSelectionwithApplySubDir"
    ' Function Name	: RemoveAllDirectoryAccounts
    ' Description	: To remove all the explicit accounts from the folder level


    Private Sub RemoveAllDirectoryAccounts(ByVal folderpath As String)
        ' Removes every explicit rule from one folder, whatever its account. Rules are matched by
        ' the fields of the stored rule. The protection flag read first is reapplied through
        ' ApplyInheritanceToPath once anything has changed.
        Dim FolderObjPermission As System.IO.DirectoryInfo
        Try
            FolderObjPermission = New System.IO.DirectoryInfo(folderpath)
            _directorySecurity = System.IO.Directory.GetAccessControl(folderpath, System.Security.AccessControl.AccessControlSections.Access)
            _changesMade = False
            If _directorySecurity.AreAccessRulesProtected = True Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If
            For Each _currentAccessRule In _directorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try
                    If _currentAccessRule.IsInherited = False Then
                        ' For rights equal to one of the three listed raw values, the Else branch
                        ' builds the copy with FullControl in place of the stored value. For any
                        ' other value, the copy keeps the rights exactly as stored.
                        If Not (_currentAccessRule.FileSystemRights = 268435456 Or _currentAccessRule.FileSystemRights = -536805376 Or _currentAccessRule.FileSystemRights = -1610612736) Then
                            _copiedAccessRule = New System.Security.AccessControl.FileSystemAccessRule(_currentAccessRule.IdentityReference, _currentAccessRule.FileSystemRights, _currentAccessRule.InheritanceFlags, _currentAccessRule.PropagationFlags, _currentAccessRule.AccessControlType)
                            RemoveSpecificAccountFromDirectory(_copiedAccessRule, _directorySecurity, FolderObjPermission)
                            _changesMade = True
                        Else
                            ' Identity, flags and type are still taken from the stored rule. Only
                            ' the rights differ from the rule being iterated.
                            _copiedAccessRule = New System.Security.AccessControl.FileSystemAccessRule(_currentAccessRule.IdentityReference, FileSystemRights.FullControl, _currentAccessRule.InheritanceFlags, _currentAccessRule.PropagationFlags, _currentAccessRule.AccessControlType)
                            RemoveSpecificAccountFromDirectory(_copiedAccessRule, _directorySecurity, FolderObjPermission)
                            _changesMade = True
                        End If
                    End If
                Catch ex As Exception
                    IsErrorFreeStatus = False
                    If ErrorDescription.Contains(Err.Description) = False Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveallDirAccountwithoutpermissionSelection")
                    ' As in the other routines, a failed removal still leads to inheritance being
                    ' reapplied for this folder.
                    _changesMade = True
                End Try
            Next
            If _changesMade Then
                ApplyInheritanceToPath(folderpath, _inheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveallDirAccountwithoutpermissionSelection")
            _changesMade = True
        End Try
    End Sub
    ' Function Name	: RemoveAllDirectoryAccountsWithSubDirs
    ' Description	: To remove all the explicit accounts from the folder level with subdirs


    Private Sub RemoveAllDirectoryAccountsWithSubDirs(ByVal FolderPath As String)
        ' Bottom-up walk for the remove-all mode, in the same order as the selected-account
        ' version: all subfolders first, then FolderPath. Example: for A with subfolders B and C,
        ' the order is B's subtree, C's subtree, then A.
        Dim folderobjectpermission As System.IO.DirectoryInfo = Nothing
        Dim Strsub As String = String.Empty
        Try


            folderobjectpermission = New System.IO.DirectoryInfo(FolderPath)
            SetStausTextnew(_currentFolder, FolderPath, "Removing all existing explicit accounts...", "")
            If folderobjectpermission.GetDirectories.Count <> 0 Then
                For Each subdirinfo As System.IO.DirectoryInfo In folderobjectpermission.GetDirectories
                    Strsub = subdirinfo.FullName
                    SetStausTextnew(_currentFolder, Strsub, "Removing all existing explicit accounts...", "")
                    ' The recursive helper handles the child and everything below it before
                    ' returning here for the next child.
                    TraverseRemoveAllDirectoryAccounts(Strsub)
                Next
                SetStausTextnew(_currentFolder, FolderPath, "Removing all existing explicit accounts...", "")
                ' The top folder is handled last. By then its _currentFolder status has been
                ' restored by the line above.
                RemoveAllDirectoryAccounts(FolderPath)
            Else
                RemoveAllDirectoryAccounts(FolderPath)
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveallDirAccountwithoutpermissionSelectionwithApplySubDirs")
        End Try
    End Sub
    ''' <summary>
    ''' The recursive step of the remove-all folder walk. Descendants are handled depth-first, and
    ''' subdirpath itself comes after them. An error caught here ends this branch only, and the
    ''' parent loop goes on to the next sibling.
    ''' </summary>
    Private Sub TraverseRemoveAllDirectoryAccounts(ByVal subdirpath As String)
        Dim Dirinfo As System.IO.DirectoryInfo = Nothing

        Dim subdirinfo As System.IO.DirectoryInfo
        Try

            Dirinfo = New System.IO.DirectoryInfo(subdirpath)
            SetStausTextnew(_currentFolder, subdirpath, "Removing all existing explicit accounts...", "")
            If Dirinfo.GetDirectories.Count <> 0 Then
                For Each subdirinfo In Dirinfo.GetDirectories
                    SetStausTextnew(_currentFolder, subdirinfo.FullName, "Removing all existing explicit accounts...", "")
                    TraverseRemoveAllDirectoryAccounts(subdirinfo.FullName)
                Next

                SetStausTextnew(_currentFolder, subdirpath, "Removing all existing explicit accounts...", "")
                RemoveAllDirectoryAccounts(subdirpath)
            Else
                RemoveAllDirectoryAccounts(subdirpath)
            End If


        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            Call WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSubDirpath")

        End Try
    End Sub

#End Region

End Class
