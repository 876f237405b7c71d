' Applies or clears a central access policy on each path in SharedFolderList, and walks directory
' trees to hand folders and files to the account-replacement routines. Policy changes run Get-Acl
' and Set-Acl in a fresh PowerShell runspace per path. Before each script, the folder's
' inheritance state is stored in _inheritanceEnabled, and ApplyInheritanceToPath reapplies it
' afterwards. The traversal methods differ only in which folders and files they reach;
' ReplaceAccountOnPathIfMatched filters folders by name. No method throws to its caller: failures
' set IsErrorFreeStatus to False, add to ErrorDescription and write to the log.
Imports System.Threading

Imports System.Security
Imports System.Security.AccessControl
Imports System.Collections.ObjectModel
Imports System.Management.Automation
Imports System.Management.Automation.Runspaces

Imports System.Text

Imports System.Security.Principal

Imports NTFSManagerCommon

Imports System.Data.SqlClient

Imports System.IO

Partial Public Class PermissionManager

#Region "Central Access Policy Management"

    'Revoke CAP from the selected shares
    Public Sub RevokeSpecifiedCAPfromshare(ByVal policyname As String)
        ' One Try wraps the whole loop, so an exception raised in the loop itself stops the
        ' remaining paths. Failures inside RevokeIfPolicyMatches are caught there, and the loop
        ' goes on to the next path.
        Try
            ' SharedFolderList must be filled before this call. _currentFolder is overwritten on
            ' each pass, so afterwards it holds the last path processed.
            For Each item In SharedFolderList
                _currentFolder = item
                SetStausTextnew(_currentFolder, "", "Revoking central access policy from the shares...", "")
                ' Accepts either an existing directory or an existing file. Any other path is
                ' recorded as not found and skipped, and nothing is changed for it.
                If System.IO.Directory.Exists(item) Or System.IO.File.Exists(item) Then
                    RevokeIfPolicyMatches(policyname, item)
                Else
                    IsErrorFreeStatus = False
                    ' The Contains check keeps a single "not found" entry per path, even when a
                    ' path is listed twice or ErrorDescription already holds it from an earlier
                    ' call.
                    If Not ErrorDescription.Contains(item & " not found") Then
                        ErrorDescription.Add(item & " not found")
                    End If

                    NTFSManagerCommon.mGlob.WriteToLog(Err.Number, item & " not found", "DataCom-Permission Manager", "RevokeCAPfromshare")
                End If

            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RevokeSpecifiedCAPfromshare")
        End Try
    End Sub


    ''' <summary>
    ''' Clears the policy on one path, but only when the policy reported as applied there equals
    ''' policyname. Inheritance is reapplied only when the policy is cleared; on a mismatch the path
    ''' is left untouched.
    ''' </summary>
    Private Sub RevokeIfPolicyMatches(ByVal policyname As String, ByVal item As String)
        Try
            Dim policylist As String = String.Empty
            Dim fn As New DirectoryInfo(item)
            ' Only the Access section is read, because the protection flag of the access rules is
            ' the only thing used from it.
            _directorySecurity = Directory.GetAccessControl(item, System.Security.AccessControl.AccessControlSections.Access)

            ' AreAccessRulesProtected being True means inheritance is blocked, so
            ' _inheritanceEnabled holds the opposite value. It is captured before the script runs
            ' so that the same state can be reapplied once Set-Acl has finished.
            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If

            'Get the names of applied CAP on the folder
            _accessControl.GetAppliedCAPonFolders(item, policylist)
            ' This compares the whole string, ignoring case. For example, "Finance Policy" matches
            ' "finance policy", but it does not match "Finance Policy, HR Policy". An empty
            ' policylist never matches a non-empty name.
            If String.Equals(policyname, policylist, StringComparison.InvariantCultureIgnoreCase) Then
                ' Clears the policy first and then reapplies the inheritance state captured above;
                ' reversing these two steps would reapply inheritance to an ACL that is about to
                ' be rewritten.
                RunScriptToRevokeCAP(item)
                ApplyInheritanceToPath(item, _inheritanceEnabled)
            End If


        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RevokeSpecifiedCAP")
        End Try
    End Sub


    'Revoke CAP from the selected shares
    Public Sub RevokeCAPfromshare()
        Try
            ' Works like RevokeSpecifiedCAPfromshare, except that every existing path is cleared
            ' no matter which policy it currently has.
            For Each item In SharedFolderList
                _currentFolder = item
                SetStausTextnew(_currentFolder, "", "Revoking central access policy from the shares...", "")
                If System.IO.Directory.Exists(item) Or System.IO.File.Exists(item) Then
                    RevokeCAPOnFolder(item)
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(item & " not found") Then
                        ErrorDescription.Add(item & " not found")
                    End If

                    NTFSManagerCommon.mGlob.WriteToLog(Err.Number, item & " not found", "DataCom-Permission Manager", "RevokeCAPfromshare")
                End If

            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RevokeCAPfromshare")
        End Try
    End Sub


    ''' <summary>
    ''' Clears the policy on one path without checking it first. It captures inheritance before
    ''' running the script and reapplies it afterwards, using the same order as
    ''' RevokeIfPolicyMatches.
    ''' </summary>
    Private Sub RevokeCAPOnFolder(ByVal item As String)
        Try
            Dim fn As New DirectoryInfo(item)
            _directorySecurity = Directory.GetAccessControl(item, System.Security.AccessControl.AccessControlSections.Access)

            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If

            RunScriptToRevokeCAP(item)
            ApplyInheritanceToPath(item, _inheritanceEnabled)

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RevokeCAP")
        End Try
    End Sub


    'Apply the selected CAP to the selected shares

    Public Sub ApplyCAPtoshare()
        Try
            ' Each existing path receives the policy held in the PolicyName member. Missing paths
            ' are recorded once each and skipped.
            For Each item In SharedFolderList

                _currentFolder = item
                SetStausTextnew(_currentFolder, "", "Applying new central access policy to the share...", "")
                If System.IO.Directory.Exists(item) Or System.IO.File.Exists(item) Then
                    ApplyCAPToFolder(item)
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(item & " not found") Then
                        ErrorDescription.Add(item & " not found")
                    End If

                    NTFSManagerCommon.mGlob.WriteToLog(Err.Number, item & " not found", "DataCom-Permission Manager", "ApplyCAPtoshare")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyCAPtoshare")
        End Try
    End Sub

    ''' <summary>
    ''' Applies the policy from the PolicyName member to one path. The inheritance state is read
    ''' before RunScript and reapplied after it, so the protection setting set before the call is
    ''' put back.
    ''' </summary>
    Private Sub ApplyCAPToFolder(ByVal item As String)
        Try
            Dim fn As New DirectoryInfo(item)
            _directorySecurity = Directory.GetAccessControl(item, System.Security.AccessControl.AccessControlSections.Access)

            If _directorySecurity.AreAccessRulesProtected Then
                _inheritanceEnabled = False
            Else
                _inheritanceEnabled = True
            End If

            ' PolicyName here is the class member, not a parameter; RunScript then decides whether
            ' the policy is passed by SID or by name.
            RunScript(item, PolicyName)
            ApplyInheritanceToPath(item, _inheritanceEnabled)

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyCAP")
        End Try
    End Sub


    ''' <summary>
    ''' Sets or clears the central access policy on foldername by running Get-Acl and Set-Acl in a
    ''' new runspace. It returns the text output of the pipeline, or an empty string when the invoke
    ''' throws. Failures are recorded in ErrorDescription and IsErrorFreeStatus and are not thrown.
    ''' </summary>
    Public Function RunScript(ByVal foldername As String, ByVal policyname As String) As String
        Dim scriptText As String = String.Empty
        Dim provisionPages As StringBuilder = New StringBuilder()
        Dim extrahead As String = String.Empty
        Dim rspace As Runspace = Nothing
        Try

            ' A new runspace is created and opened for every call, so each folder pays the full
            ' open and close cost.
            rspace = RunspaceFactory.CreateRunspace
            rspace.Open()
            ' The path is bound as a PowerShell variable instead of being pasted into the script
            ' text, so spaces or quotes in it need no escaping.
            rspace.SessionStateProxy.SetVariable("targetFolder", foldername)
            Dim pipeline As Pipeline = rspace.CreatePipeline

            ' The -audit switch makes Get-Acl read the system ACL as well, which needs the
            ' SeSecurityPrivilege checked for in the Catch below.
            scriptText = "$acl = get-acl $targetFolder -audit"


            ' The text "No Central Access Policy", in any letter case, means clear the policy
            ' instead of setting one.
            If String.Equals(policyname, "No Central Access Policy", StringComparison.InvariantCultureIgnoreCase) Then
                extrahead = "set-acl $targetFolder $acl -ClearCentralAccessPolicy"
            ElseIf Not String.IsNullOrWhiteSpace(PolicySid) Then
                rspace.SessionStateProxy.SetVariable("targetPolicy", PolicySid)
                extrahead = "set-acl $targetFolder $acl $targetPolicy"


            Else
                rspace.SessionStateProxy.SetVariable("targetPolicy", policyname)
                extrahead = "set-acl $targetFolder $acl $targetPolicy"
            End If

            ' Both scripts run in the same runspace, so the second script reads the $acl variable
            ' assigned by the first.
            pipeline.Commands.AddScript(scriptText)
            pipeline.Commands.AddScript(extrahead)

            ' Out-String converts whatever the pipeline emits into text, which is collected into
            ' the return value below.
            pipeline.Commands.Add("Out-String")

            Dim results As Collection(Of PSObject) = pipeline.Invoke()

            ' HadErrors catches non-terminating errors, which do not throw. This message is added
            ' without a Contains check, so every failing folder adds its own entry.
            If pipeline.HadErrors Then
                IsErrorFreeStatus = False

                ErrorDescription.Add("Could not set central access policy on " + foldername)

                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "APPlyCAP")
            End If

            rspace.Close()

            ' The output is read after Close; results is already a local collection returned by
            ' Invoke.
            For Each obj As PSObject In results
                provisionPages.AppendLine(obj.ToString())
            Next

            scriptText = Nothing
            extrahead = Nothing

        Catch e As Exception
            IsErrorFreeStatus = False

            ' When the process lacks SeSecurityPrivilege, the Contains check adds that message
            ' only once, so many folders failing for the same reason leave one entry. Any other
            ' exception adds a separate message for each folder.
            If Not String.Equals(e.Message.ToString, "The process does not possess the 'SeSecurityPrivilege' privilege which is required for this operation.", StringComparison.InvariantCultureIgnoreCase) Then
                ErrorDescription.Add("Could not set central access policy on " + foldername)
            Else
                If Not ErrorDescription.Contains(Err.Description) Then
                    ErrorDescription.Add(Err.Description)
                End If
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "APPlyCAP")

        Finally
            ' This also runs on the exception path, so a runspace that was opened is always
            ' closed, whether or not Invoke throws.
            If rspace IsNot Nothing Then rspace.Close()
        End Try


        Return provisionPages.ToString()

    End Function

    ''' <summary>
    ''' Same flow as RunScript, but it always clears the policy with -ClearCentralAccessPolicy and
    ''' needs no policy variable. It returns the text output, or an empty string on exception.
    ''' </summary>
    Public Function RunScriptToRevokeCAP(ByVal foldername As String) As String
        Dim scriptText As String = String.Empty
        Dim provisionPages As StringBuilder = New StringBuilder()
        Dim extrahead As String = String.Empty
        Dim rspace As Runspace = Nothing
        Try

            rspace = RunspaceFactory.CreateRunspace
            rspace.Open()
            rspace.SessionStateProxy.SetVariable("targetFolder", foldername)
            Dim pipeline As Pipeline = rspace.CreatePipeline

            scriptText = "$acl = get-acl $targetFolder -audit"
            ' Clearing depends only on $acl from the first script, so the PolicyName and PolicySid
            ' members play no part here.
            extrahead = "set-acl $targetFolder $acl -ClearCentralAccessPolicy"

            pipeline.Commands.AddScript(scriptText)
            pipeline.Commands.AddScript(extrahead)

            pipeline.Commands.Add("Out-String")

            Dim results As Collection(Of PSObject) = pipeline.Invoke()

            ' Errors that do not throw are recorded per folder, mirroring RunScript.
            If pipeline.HadErrors Then
                IsErrorFreeStatus = False

                ErrorDescription.Add("Could not remove central access policy from " + foldername)

                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "Revoke CAP")
            End If

            rspace.Close()

            For Each obj As PSObject In results
                provisionPages.AppendLine(obj.ToString())
            Next
            scriptText = Nothing
            extrahead = Nothing
        Catch e As Exception
            IsErrorFreeStatus = False

            If Not String.Equals(e.Message.ToString, "The process does not possess the 'SeSecurityPrivilege' privilege which is required for this operation.", StringComparison.InvariantCultureIgnoreCase) Then
                ErrorDescription.Add("Could not remove central access policy from " + foldername)
            Else
                If Not ErrorDescription.Contains(Err.Description) Then
                    ErrorDescription.Add(Err.Description)
                End If
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "Revoke CAP")
        Finally
            If rspace IsNot Nothing Then rspace.Close()
        End Try
        Return provisionPages.ToString()
    End Function

#End Region

#Region "Migration Modifier Account"

    ''' <summary>
    ''' This is the single point where a folder's name is checked against the search filters before
    ''' ReplaceSelectedAccountsForDirectory runs. Only the last segment of a UNC path is compared,
    ''' ignoring case. For example, with SearchStartString "sales", the folder \\srv\share\Sales2020
    ''' gives "Sales2020", which matches.
    ''' </summary>
    Private Sub ReplaceAccountOnPathIfMatched(ByVal MigrateSecID As System.Security.Principal.SecurityIdentifier, ByVal AclRuleDirectory As String)
        Try
            ' When both filters are set, only SearchStartString is checked and SearchEndString is
            ' ignored. When neither is set, every folder passed in is processed.
            If Not String.IsNullOrEmpty(SearchStartString) Or Not String.IsNullOrEmpty(SearchEndString) Then
                If Not String.IsNullOrEmpty(SearchStartString) Then
                    ' GetPathNameFromUNCPath returns an empty string for a path that is not UNC,
                    ' so with a filter set, local paths never match.
                    Dim foldername As String = GetPathNameFromUNCPath(AclRuleDirectory)
                    If foldername.StartsWith(SearchStartString, StringComparison.InvariantCultureIgnoreCase) Then
                        ReplaceSelectedAccountsForDirectory(MigrateSecID, AclRuleDirectory)
                    End If
                ElseIf Not String.IsNullOrEmpty(SearchEndString) Then
                    Dim foldername As String = GetPathNameFromUNCPath(AclRuleDirectory)
                    If foldername.EndsWith(SearchEndString, StringComparison.InvariantCultureIgnoreCase) Then
                        ReplaceSelectedAccountsForDirectory(MigrateSecID, AclRuleDirectory)
                    End If
                End If
            Else
                ReplaceSelectedAccountsForDirectory(MigrateSecID, AclRuleDirectory)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CheckPatternAndReplaceAccount")
        End Try
    End Sub


    ''' <summary>
    ''' Returns the last backslash-separated segment of a UNC path, or an empty string for any other
    ''' path. For example, "\\srv\share\Dept" gives "Dept", "\\srv" gives "srv", and "\\srv\share\"
    ''' gives an empty string because of the trailing separator.
    ''' </summary>
    Public Function GetPathNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        Dim retVal As String = String.Empty
        Try
            ' The check is case-sensitive only in the trivial sense that backslashes have no case;
            ' a null argument throws and is recorded by the Catch.
            If ShareFolderUNCPath.StartsWith("\\") Then
                retVal = ShareFolderUNCPath.Remove(0, 2)
                Dim values() As String = Split(retVal, "\")
                retVal = values(values.Count - 1)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "GetServerNameFromUNCPath")
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Runs the file-level replacement on every file in the subtree below AclRuleDirectory,
    ''' handling the files in each folder before moving into its subfolders. Folders themselves are
    ''' not changed here, and files are not checked against the name filters.
    ''' </summary>
    Private Sub TraverseFilesToReplaceAccount(ByVal MigrateSecID As System.Security.Principal.SecurityIdentifier, ByVal AclRuleDirectory As String)
        Try
            ' An exception while listing or processing this folder stops this folder's remaining
            ' items. The caller's own Try lets its loop go on to the next sibling.
            Dim target() As String = Directory.GetFiles(AclRuleDirectory)
            For Each itm As String In target
                ' For a path that is not UNC, the status shows an empty name, because
                ' GetPathNameFromUNCPath returns an empty string.
                SetStausTextnew(GetPathNameFromUNCPath(itm), "", "Replacing permissions for the selected accounts...", "")
                ReplaceSelectedAccountsForFile(MigrateSecID, itm)
            Next
            Dim targetFolder() As String = Directory.GetDirectories(AclRuleDirectory)
            For Each itm In targetFolder
                SetStausTextnew(GetPathNameFromUNCPath(itm), "", "Replacing permissions for the selected accounts...", "")
                TraverseFilesToReplaceAccount(MigrateSecID, itm)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseFilestoReplaceModifierAccount")
        End Try
    End Sub

    ''' <summary>
    ''' Processes every folder under the share, subfolders before their parents, and the share root
    ''' last. Files are not touched.
    ''' </summary>
    Private Sub TraverseShareToReplaceAccount(ByVal MigrateSecID As System.Security.Principal.SecurityIdentifier, ByVal ShareFolder As String)
        Try
            Dim fnewSearchString As DirectoryInfo
            fnewSearchString = Nothing
            Dim tempFoldername As String = String.Empty

            fnewSearchString = New DirectoryInfo(ShareFolder)

            ' Both branches end with the root. The branch with subfolders processes the whole tree
            ' below each one first, through TraverseDirectoryForReplaceAccount.
            If fnewSearchString.GetDirectories.Count <> 0 Then
                For Each direc In fnewSearchString.GetDirectories()
                    tempFoldername = direc.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(tempFoldername), "", "Replacing permissions for the selected accounts...", "")
                    TraverseDirectoryForReplaceAccount(MigrateSecID, tempFoldername)
                Next

                SetStausTextnew(GetPathNameFromUNCPath(ShareFolder), "", "Replacing permissions for the selected accounts...", "")
                ReplaceAccountOnPathIfMatched(MigrateSecID, ShareFolder)
            Else
                SetStausTextnew(GetPathNameFromUNCPath(ShareFolder), "", "Replacing permissions for the selected accounts...", "")
                ReplaceAccountOnPathIfMatched(MigrateSecID, ShareFolder)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharetoReplaceModifierAccount")
        End Try
    End Sub


    ''' <summary>
    ''' Recursive post-order walk: each folder is handed to ReplaceAccountOnPathIfMatched only after
    ''' all of its descendants. Files are never processed here.
    ''' </summary>
    Private Sub TraverseDirectoryForReplaceAccount(ByVal MigrateSecID As System.Security.Principal.SecurityIdentifier, ByVal AclRuleDirectory As String)
        Dim fnewSearchString As DirectoryInfo = Nothing
        Try
            fnewSearchString = New DirectoryInfo(AclRuleDirectory)
            ' This status line shows the full path; the lines below show only the last segment for
            ' UNC paths.
            SetStausTextnew(AclRuleDirectory, " ", "Replacing permissions for the selected accounts...", "")
            If fnewSearchString.GetDirectories.Count <> 0 Then
                For Each direc In fnewSearchString.GetDirectories()
                    SetStausTextnew(GetPathNameFromUNCPath(direc.FullName), "", "Replacing permissions for the selected accounts...", "")
                    TraverseDirectoryForReplaceAccount(MigrateSecID, direc.FullName)
                Next
                SetStausTextnew(GetPathNameFromUNCPath(AclRuleDirectory), "", "Replacing permissions for the selected accounts...", "")
                ReplaceAccountOnPathIfMatched(MigrateSecID, AclRuleDirectory)
            Else
                SetStausTextnew(GetPathNameFromUNCPath(AclRuleDirectory), "", "Replacing permissions for the selected accounts...", "")
                ReplaceAccountOnPathIfMatched(MigrateSecID, AclRuleDirectory)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseDirectoryforReplaceRootShareNew")
        End Try
    End Sub


    ''' <summary>
    ''' Only leaf folders, those with no subfolders, are handed to ReplaceAccountOnPathIfMatched.
    ''' Intermediate folders and the root, when it has children, are skipped. When ReplaceOnFiles is
    ''' set, each leaf's own files are processed as well.
    ''' </summary>
    Private Sub TraverseDirsToReplaceOnLeafNodes(ByVal MigrateSecID As System.Security.Principal.SecurityIdentifier, ByVal ShareFolder As String, ByVal ReplaceOnFiles As Boolean)
        Try
            Dim fnewSearchString() As String = Directory.GetDirectories(ShareFolder)
            ' Because a leaf has no subfolders, TraverseFilesToReplaceAccount reaches only that
            ' leaf's files.
            If fnewSearchString.Count = 0 Then
                SetStausTextnew(GetPathNameFromUNCPath(ShareFolder), "", "Replacing permissions for the selected accounts...", "")
                ReplaceAccountOnPathIfMatched(MigrateSecID, ShareFolder)
                If ReplaceOnFiles Then
                    TraverseFilesToReplaceAccount(MigrateSecID, ShareFolder)
                End If
            End If
            Dim item As String
            ' For a leaf, the array is empty and the loop does nothing; otherwise the recursion
            ' goes deeper until it reaches leaves.
            For Each item In fnewSearchString
                TraverseDirsToReplaceOnLeafNodes(MigrateSecID, item, ReplaceOnFiles)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseDirstoReplaceModifierAccountOnLeafNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Processes the share root and its files, and passes each immediate subfolder to
    ''' ProcessFoldersUpToNLevels with the Subfolderlevel member as the depth. The subfolders are
    ''' done before the root.
    ''' </summary>
    Private Sub TraverseShareForSpecificLevel(ByVal MigrateSecID As System.Security.Principal.SecurityIdentifier, ByVal ShareFolder As String, ByVal ReplaceOnFile As Boolean)
        Dim tempFoldername As String = String.Empty
        Dim fnewSearchString As System.IO.DirectoryInfo = Nothing
        Dim FileObj As FileInfo
        Try
            fnewSearchString = New DirectoryInfo(ShareFolder)
            If fnewSearchString.GetDirectories.Count <> 0 Then
                For Each direc In fnewSearchString.GetDirectories()
                    tempFoldername = direc.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(tempFoldername), "", "Replacing permissions for the selected accounts...", "")
                    ' With Subfolderlevel at 0 or below, the call returns without doing anything,
                    ' so only the root and its files are processed.
                    ProcessFoldersUpToNLevels(tempFoldername, Subfolderlevel, MigrateSecID, ReplaceOnFile)
                Next
                SetStausTextnew(GetPathNameFromUNCPath(ShareFolder), "", "Replacing permissions for the selected accounts...", "")
                ReplaceAccountOnPathIfMatched(MigrateSecID, ShareFolder)
                If ReplaceOnFile Then
                    ' The root's files skip the name filters and go straight to
                    ' ReplaceSelectedAccountsForFile, unlike the root folder itself.
                    For Each FileObj In fnewSearchString.GetFiles()
                        SetStausTextnew(GetPathNameFromUNCPath(FileObj.FullName), "", "Replacing permissions for the selected accounts...", "")
                        ReplaceSelectedAccountsForFile(MigrateSecID, FileObj.FullName)
                    Next
                End If
            Else
                SetStausTextnew(GetPathNameFromUNCPath(ShareFolder), "", "Replacing permissions for the selected accounts...", "")
                ReplaceAccountOnPathIfMatched(MigrateSecID, ShareFolder)
                If ReplaceOnFile Then
                    For Each FileObj In fnewSearchString.GetFiles()
                        SetStausTextnew(GetPathNameFromUNCPath(FileObj.FullName), "", "Replacing permissions for the selected accounts...", "")
                        ReplaceSelectedAccountsForFile(MigrateSecID, FileObj.FullName)
                    Next
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseShareforSpecificleveltoReplaceModifierAccount")
        End Try
    End Sub

    ''' <summary>
    ''' Processes ShareFolder and, when ReplaceOnFile is set, its files, after first recursing into
    ''' its children with Nlevels reduced by one. Because a call with Nlevels at 0 or below does
    ''' nothing, a depth of N reaches folders up to N levels below the share. For example, with
    ''' Subfolderlevel 2, a child of the share gets 2 and is processed, a grandchild gets 1 and is
    ''' processed, and a great-grandchild gets 0 and is skipped.
    ''' </summary>
    Private Sub ProcessFoldersUpToNLevels(ByVal ShareFolder As String, ByVal Nlevels As Integer, ByVal MigrateSecID As System.Security.Principal.SecurityIdentifier, ByVal ReplaceOnFile As Boolean)
        Dim fn As DirectoryInfo = Nothing
        Try
            If Nlevels > 0 Then
                fn = New DirectoryInfo(ShareFolder)
                ' Both branches process this folder and its files in the same way; the only
                ' difference is whether children are visited first.
                If fn.GetDirectories.Count <> 0 Then
                    For Each direc In fn.GetDirectories()
                        SetStausTextnew(GetPathNameFromUNCPath(direc.FullName), "", "Replacing permissions for the selected accounts...", "")
                        ProcessFoldersUpToNLevels(direc.FullName, Nlevels - 1, MigrateSecID, ReplaceOnFile)
                    Next
                    SetStausTextnew(GetPathNameFromUNCPath(ShareFolder), "", "Replacing permissions for the selected accounts...", "")
                    ReplaceAccountOnPathIfMatched(MigrateSecID, ShareFolder)
                    If ReplaceOnFile Then
                        Dim item As FileInfo
                        For Each item In fn.GetFiles
                            SetStausTextnew(GetPathNameFromUNCPath(item.FullName), "", "Replacing permissions for the selected accounts...", "")
                            ReplaceSelectedAccountsForFile(MigrateSecID, item.FullName)
                        Next
                    End If
                Else
                    SetStausTextnew(GetPathNameFromUNCPath(ShareFolder), "", "Replacing permissions for the selected accounts...", "")
                    ReplaceAccountOnPathIfMatched(MigrateSecID, ShareFolder)
                    If ReplaceOnFile Then
                        Dim item As FileInfo
                        For Each item In fn.GetFiles
                            SetStausTextnew(GetPathNameFromUNCPath(item.FullName), "", "Replacing permissions for the selected accounts...", "")
                            ReplaceSelectedAccountsForFile(MigrateSecID, item.FullName)
                        Next
                    End If
                End If
            End If


        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersUptoNlevels")
        End Try
    End Sub

    ''' <summary>
    ''' Passes each immediate subfolder of the share to ProcessFoldersToNthLevel with the
    ''' Subfolderlevel member as the depth. Unlike the other share traversals, this method does not
    ''' itself process the share root or its files.
    ''' </summary>
    Private Sub TraverseShareToNthLevel(ByVal MigrateSecID As System.Security.Principal.SecurityIdentifier, ByVal ShareFolder As String, ByVal ReplaceOnFile As Boolean)
        Dim tempFoldername As String = String.Empty
        Dim fnewSearchString As DirectoryInfo = Nothing
        Try
            fnewSearchString = New DirectoryInfo(ShareFolder)
            If fnewSearchString.GetDirectories.Count <> 0 Then
                For Each direc In fnewSearchString.GetDirectories()
                    tempFoldername = direc.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(tempFoldername), "", "Replacing permissions for the selected accounts...", "")
                    ProcessFoldersToNthLevel(tempFoldername, Subfolderlevel, MigrateSecID, ReplaceOnFile)
                Next
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharetoNthleveltoReplaceModifierAccount")
        End Try
    End Sub


#End Region

End Class
