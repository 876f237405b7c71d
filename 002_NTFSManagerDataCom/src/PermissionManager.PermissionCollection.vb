' Collects explicit NTFS access rules and Central Access Policy names for folders and files, and
' writes each finding as one row in a report table. Single-path collectors read one access control
' list, either for every account or only for the accounts in SelectedAccounts. The recursive entry
' points run a collector on the start folder and then hand each subfolder to a Traverse method,
' which repeats this depth-first with the parent before its children. Each matching rule is turned
' into text by ConvertRightsToText and GetApplyTo and written by StoreCollectedPermission, and
' policy names go through StoreCollectedCaps. No method lets an exception escape: each clears
' IsErrorFreeStatus, adds the message to ErrorDescription once, and logs it, so one failing folder
' does not stop its siblings.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal

Partial Public Class PermissionManager


    ''' <summary>
    ''' Reads the directory's rule list once, then for each selected account looks up its SID text
    ''' and stores every explicit rule whose identity matches it. An account that cannot be resolved
    ''' produces an error entry, and the loop moves on to the next account.
    ''' </summary>
    Private Sub CollectDirectoryAccountPermissions(ByVal iPath As String)

        Dim di As DirectoryInfo
        Dim fAce As FileSystemRights
        Dim objSecurity As DirectorySecurity
        Dim objAC As AuthorizationRuleCollection

        'Variables to hold the Rule Properties
        Dim objFileSystemAccessRule As FileSystemAccessRule
        Dim boolIsInherited As Boolean
        Dim strApplyTo As String
        Dim PermissionsOrg As String
        Dim strAccessType As String
        Dim strCATPerm As String
        Dim strAccountName As String
        Dim serverName As String
        Try

            di = New DirectoryInfo(iPath)

            fAce = 0
            objSecurity = Nothing
            objAC = Nothing

            boolIsInherited = False

            serverName = String.Empty
            strApplyTo = String.Empty
            PermissionsOrg = String.Empty
            strAccessType = String.Empty
            strCATPerm = String.Empty
            strAccountName = String.Empty


            serverName = GetServerNameFromUNCPath(iPath)

            objSecurity = Directory.GetAccessControl(iPath)
            ' The arguments ask for explicit rules only (includeExplicit True, includeInherited
            ' False), with identities as SecurityIdentifier. IdentityReference.ToString()
            ' therefore yields the SID string, which is what _accountSid is compared with below.
            ' Because inherited rules are filtered out here, every stored row is marked Inherited
            ' "No".
            objAC = objSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            For Each strSelected As String In SelectedAccounts
                ' _accountSid is a class-level field overwritten for each account. An empty result
                ' is taken to mean the account has no resolvable SID for this path.
                _accountSid = GetSidValue(strSelected, iPath)
                If Not _accountSid = String.Empty Then
                    For Each objFileSystemAccessRule In objAC
                        ' VB's And evaluates both sides, and the SID comparison ignores case. An
                        ' account with several explicit rules on the folder, for example one Allow
                        ' and one Deny, produces one row per rule.
                        If objFileSystemAccessRule.IsInherited = False And (String.Equals(_accountSid, objFileSystemAccessRule.IdentityReference.ToString(), System.StringComparison.InvariantCultureIgnoreCase)) = True Then
                            strCATPerm = ConvertRightsToText(objFileSystemAccessRule.FileSystemRights)
                            ' _applyTo is also a shared field, set again for every rule just
                            ' before the row is written.
                            _applyTo = GetApplyTo(objFileSystemAccessRule.InheritanceFlags, objFileSystemAccessRule.PropagationFlags, iPath) ''Apply Sub folder Changed
                            strAccessType = objFileSystemAccessRule.AccessControlType.ToString()
                            boolIsInherited = True
                            ' The row is stored under the account name exactly as it appears in
                            ' SelectedAccounts, not under a name translated from the SID.
                            StoreCollectedPermission(iPath, strSelected, strCATPerm, strAccessType, _applyTo, "No")
                        End If
                    Next
                Else
                    IsErrorFreeStatus = False
                    ' The Contains check keeps one list entry per unresolved account, even when
                    ' the same account fails on every folder of a recursive walk. The log below is
                    ' still written on each occurrence.
                    If (Not ErrorDescription.Contains("Unable to Find the Permissions of Account" & strSelected)) Then
                        ErrorDescription.Add("Unable to Find the Permissions of Account" & strSelected)
                    End If
                    NTFSManagerCommon.mGlob.WriteToLog(Err.Number, "Unable to Find the Permissions of Account" & strSelected, "DataCom-Permission Manager", "CollectSelectedAccountDirPermissions")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            ' Inside a Catch block the VB Err object reflects the caught exception, so
            ' Err.Description and Err.Number describe the failure.
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedAccountDirPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for the selected-account folder walk. It collects the start folder, then passes
    ''' each subfolder to TraverseCollectAccountDirectories, which recurses further. Only
    ''' directories are visited; files are not collected here.
    ''' </summary>
    Private Sub CollectAccountPermissionsRecursive(ByVal iPath As String)
        Dim di As DirectoryInfo = Nothing
        Dim subdirpath As String = String.Empty
        Try

            di = New DirectoryInfo(iPath)
            SetStausTextnew(_currentFolder, iPath, "Collecting permissions report...", "")

            ' GetDirectories is evaluated before any collection. If listing the subfolders throws,
            ' for example because access is denied, the Catch runs and this folder's own rules are
            ' never collected. Both branches collect the folder, and only the loop differs. For
            ' root containing A, where A contains B, rows come in the order root, A, A\B, then
            ' root's next child.
            If di.GetDirectories.Count <> 0 Then
                CollectDirectoryAccountPermissions(iPath)
                For Each dinew As DirectoryInfo In di.GetDirectories
                    subdirpath = dinew.FullName
                    SetStausTextnew(_currentFolder, subdirpath, "Collecting permissions report...", "")
                    ' Subfolders go to the Traverse method rather than back into this one. The
                    ' Traverse method catches its own errors, so a failing child does not end this
                    ' loop.
                    TraverseCollectAccountDirectories(subdirpath)
                Next
            Else
                CollectDirectoryAccountPermissions(iPath)
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedAccountDirPermissionswithSubdir")
        End Try
    End Sub

    ''' <summary>
    ''' File counterpart of the selected-account collector. The rule list comes from
    ''' File.GetAccessControl and the same matching applies, so each explicit rule for a selected
    ''' account becomes one row.
    ''' </summary>
    Private Sub CollectFileAccountPermissions(ByVal iPath As String)

        Dim fi As FileInfo
        Dim fAce As FileSystemRights
        Dim objSecurity As FileSecurity
        Dim objAC As AuthorizationRuleCollection

        'Variables to hold the Rule Properties
        Dim objFileSystemAccessRule As FileSystemAccessRule
        Dim boolIsInherited As Boolean
        Dim strApplyTo As String
        Dim PermissionsOrg As String
        Dim strAccessType As String
        Dim strCATPerm As String
        Dim strAccountName As String
        Dim serverName As String
        Try
            fi = New FileInfo(iPath)
            fAce = 0
            objSecurity = Nothing
            objAC = Nothing
            boolIsInherited = False

            serverName = String.Empty
            strApplyTo = String.Empty
            PermissionsOrg = String.Empty
            strAccessType = String.Empty
            strCATPerm = String.Empty
            strAccountName = String.Empty

            serverName = GetServerNameFromUNCPath(iPath)

            objSecurity = File.GetAccessControl(iPath)
            ' As for directories, inherited rules are excluded and identities come back as SID
            ' strings for the comparison below.
            objAC = objSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))

            For Each strSelected As String In SelectedAccounts
                _accountSid = GetSidValue(strSelected, iPath)
                If Not _accountSid = String.Empty Then
                    For Each objFileSystemAccessRule In objAC
                        ' Matching ignores case, and each matching rule is stored separately.
                        If objFileSystemAccessRule.IsInherited = False And (String.Equals(_accountSid, objFileSystemAccessRule.IdentityReference.ToString(), System.StringComparison.InvariantCultureIgnoreCase)) = True Then
                            strCATPerm = ConvertRightsToText(objFileSystemAccessRule.FileSystemRights)
                            _applyTo = GetApplyTo(objFileSystemAccessRule.InheritanceFlags, objFileSystemAccessRule.PropagationFlags, iPath) ''Apply Sub folder Changed
                            strAccessType = objFileSystemAccessRule.AccessControlType.ToString()
                            boolIsInherited = True
                            StoreCollectedPermission(iPath, strSelected, strCATPerm, strAccessType, _applyTo, "No")
                        End If
                    Next
                Else
                    IsErrorFreeStatus = False
                    ' Each unresolved account is added to the shared list at most once, no matter
                    ' how many paths report it.
                    If (Not ErrorDescription.Contains("Unable to Find the Permissions of Account" & strSelected)) Then
                        ErrorDescription.Add("Unable to Find the Permissions of Account" & strSelected)
                    End If
                    NTFSManagerCommon.mGlob.WriteToLog(Err.Number, "Unable to Find the Permission of Account" & strSelected, "DataCom-Permission Manager", "CollectSelectedAccountDirPermissions")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedAccountFilePermissions")
        End Try
    End Sub

    ''''''''''''''''''''''''Central Access Policy''''''''''''''''''''


    Private Sub CollectFolderCapPolicy(ByVal ipath As String, ByVal SubDirIncludeFlag As Boolean)

        ' Looks up the policy applied to one folder and stores it as a row when the filter below
        ' accepts it. Only a non-blank CAPname after the lookup leads to a stored row.
        Try

            Dim CAPname As String = String.Empty

            ' The rest of the method works only from the value CAPname holds once this call
            ' returns.
            _accessControl.GetAppliedCAPonFolders(ipath, CAPname)
            ' With SubDirIncludeFlag True, only folders whose policy equals PolicyName (ignoring
            ' case) are stored, which narrows a walk to where that one policy applies. With
            ' PolicyName "Finance", a folder showing "finance" is stored and one showing "HR" is
            ' skipped. With the flag False, any non-blank policy is stored, so "HR" would be kept.
            If SubDirIncludeFlag = True Then
                If (String.Equals(PolicyName, CAPname, System.StringComparison.InvariantCultureIgnoreCase)) And Not String.IsNullOrWhiteSpace(CAPname) Then
                    StoreCollectedCaps(ipath, CAPname)
                End If
            Else
                '' CAP Applied on path.so ,this value will be added
                If Not String.IsNullOrWhiteSpace(CAPname) Then
                    StoreCollectedCaps(ipath, CAPname)
                End If
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedpathDirCAP")
        End Try
    End Sub

    ''' <summary>
    ''' Collects every explicit rule on a directory, for all accounts. Each SID is translated to a
    ''' name using the server taken from the UNC path. Only the account name part is stored, and the
    ''' domain is not written.
    ''' </summary>
    Private Sub CollectDirectoryPermissions(ByVal iPath As String)

        Dim di As DirectoryInfo
        Dim fAce As FileSystemRights
        Dim objSecurity As DirectorySecurity
        Dim objAC As AuthorizationRuleCollection

        'Variables to hold the Rule Properties
        Dim objFileSystemAccessRule As FileSystemAccessRule
        Dim boolIsInherited As Boolean
        Dim PermissionsOrg As String
        Dim strAccessType As String
        Dim strCATPerm As String
        Dim accountNameOnly As String
        Dim accountDomain As String
        Dim serverName As String
        Try

            di = New DirectoryInfo(iPath)

            fAce = 0
            objSecurity = Nothing
            objAC = Nothing
            boolIsInherited = False

            serverName = String.Empty
            accountDomain = String.Empty
            PermissionsOrg = String.Empty
            strAccessType = String.Empty
            strCATPerm = String.Empty
            accountNameOnly = String.Empty


            serverName = GetServerNameFromUNCPath(iPath)

            objSecurity = Directory.GetAccessControl(iPath)
            ' Inherited rules are excluded, which is why each row below is stored with Inherited
            ' "No".
            objAC = objSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            For Each objFileSystemAccessRule In objAC
                If objFileSystemAccessRule.IsInherited = False Then
                    ' The stored user/group name is whatever accountNameOnly holds after this
                    ' call. accountDomain is filled alongside it but is not passed to
                    ' StoreCollectedPermission.
                    TranslateAccountSid(objFileSystemAccessRule.IdentityReference, serverName, accountNameOnly, accountDomain)
                    strCATPerm = ConvertRightsToText(objFileSystemAccessRule.FileSystemRights)
                    _applyTo = GetApplyTo(objFileSystemAccessRule.InheritanceFlags, objFileSystemAccessRule.PropagationFlags, iPath) ''Apply Sub folder Changed
                    strAccessType = objFileSystemAccessRule.AccessControlType.ToString()
                    boolIsInherited = True
                    ' One row is written per explicit rule, so a folder with three explicit
                    ' entries produces three rows and three database connections.
                    StoreCollectedPermission(iPath, accountNameOnly, strCATPerm, strAccessType, _applyTo, "No")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedpathDirPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for the policy walk. It checks the start folder, then sends each subfolder
    ''' through TraverseCollectDirectoryCaps with the same SubDirIncludeFlag, so the same filter
    ''' applies across the whole tree.
    ''' </summary>
    Private Sub CollectDirectoryCapsRecursive(ByVal ipath As String, ByVal SubDirIncludeFlag As Boolean)

        Dim di As DirectoryInfo = Nothing
        Dim subdirpath As String = String.Empty
        Try

            di = New DirectoryInfo(ipath)

            ' The first status update passes an empty path. Later updates name each subfolder as
            ' it is entered.
            SetStausTextnew(_currentFolder, String.Empty, "Collecting Central Access Policies report...", "")

            ' If listing the subfolders fails, the Catch runs before CollectFolderCapPolicy, so
            ' this folder's policy is not recorded.
            If di.GetDirectories.Count <> 0 Then
                CollectFolderCapPolicy(ipath, SubDirIncludeFlag)
                For Each dinew As DirectoryInfo In di.GetDirectories
                    subdirpath = dinew.FullName
                    SetStausTextnew(_currentFolder, subdirpath, "Collecting Central Access Policies report...", "")
                    TraverseCollectDirectoryCaps(subdirpath, SubDirIncludeFlag)
                Next
            Else
                CollectFolderCapPolicy(ipath, SubDirIncludeFlag)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedpathDirCAPswithApplySubDir")
        End Try

    End Sub

    ''' <summary>
    ''' Entry point for the all-accounts folder walk. It collects the start folder, then recurses
    ''' through TraverseCollectDirectoryPermissions for each subfolder. Files inside the folders are
    ''' not visited.
    ''' </summary>
    Private Sub CollectDirectoryPermissionsRecursive(ByVal ipath As String)
        Dim di As DirectoryInfo = Nothing
        Dim subdirpath As String = String.Empty
        Try

            di = New DirectoryInfo(ipath)

            SetStausTextnew(_currentFolder, String.Empty, "Collecting permissions report...", "")

            ' Both branches collect the folder, and a leaf folder simply skips the loop. A
            ' GetDirectories failure skips collection of this folder entirely.
            If di.GetDirectories.Count <> 0 Then
                CollectDirectoryPermissions(ipath)
                For Each dinew As DirectoryInfo In di.GetDirectories
                    subdirpath = dinew.FullName
                    SetStausTextnew(_currentFolder, subdirpath, "Collecting permissions report...", "")
                    TraverseCollectDirectoryPermissions(subdirpath)
                Next
            Else
                CollectDirectoryPermissions(ipath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedpathDirPermissionswithApplySubDir")

        End Try
    End Sub

    ''' <summary>
    ''' Recursive step of the policy walk. It checks this folder, then calls itself for each
    ''' subfolder. Recursion depth equals folder depth below the start path.
    ''' </summary>
    Private Sub TraverseCollectDirectoryCaps(ByVal ipath As String, ByVal SubDirIncludeFlag As Boolean)

        Dim di As DirectoryInfo = Nothing
        Dim subdirpath As String = String.Empty
        Try

            di = New DirectoryInfo(ipath)

            SetStausTextnew(_currentFolder, ipath, "Collecting Central Access Policies report...", "")

            ' Each call catches its own errors, so an unreadable subfolder only cuts off its own
            ' branch while the parent loop continues with the next sibling.
            If di.GetDirectories.Count <> 0 Then
                CollectFolderCapPolicy(ipath, SubDirIncludeFlag)
                For Each dinew As DirectoryInfo In di.GetDirectories
                    subdirpath = dinew.FullName
                    SetStausTextnew(_currentFolder, subdirpath, "Collecting Central Access Policies report...", "")
                    TraverseCollectDirectoryCaps(subdirpath, SubDirIncludeFlag)
                Next
            Else
                CollectFolderCapPolicy(ipath, SubDirIncludeFlag)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraversetoCollectSelectedpathDirCAPs")
        End Try

    End Sub
    ''' <summary>
    ''' Recursive step of the all-accounts walk. It collects this folder, then calls itself for
    ''' every subfolder, so a parent's rows are always written before its children's rows.
    ''' </summary>
    Private Sub TraverseCollectDirectoryPermissions(ByVal ipath As String)
        Dim di As DirectoryInfo = Nothing
        Dim subdirpath As String = String.Empty
        Try

            di = New DirectoryInfo(ipath)

            SetStausTextnew(_currentFolder, ipath, "Collecting permissions report...", "")

            ' As in the other walkers, the subfolder listing is read before collection, and a
            ' failure here means neither this folder nor anything below it is reported.
            If di.GetDirectories.Count <> 0 Then
                CollectDirectoryPermissions(ipath)
                For Each dinew As DirectoryInfo In di.GetDirectories
                    subdirpath = dinew.FullName
                    SetStausTextnew(_currentFolder, subdirpath, "Collecting permissions report...", "")
                    TraverseCollectDirectoryPermissions(subdirpath)
                Next
            Else
                CollectDirectoryPermissions(ipath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraversetoCollectSelectedpathDirPermissions")

        End Try
    End Sub
    ''' <summary>
    ''' Recursive step of the selected-account walk, in the same shape as the other Traverse
    ''' methods. It collects this folder for the selected accounts, then descends into each
    ''' subfolder.
    ''' </summary>
    Private Sub TraverseCollectAccountDirectories(ByVal ipath As String)
        Dim di As DirectoryInfo = Nothing
        Dim subdirpath As String = String.Empty
        Try

            di = New DirectoryInfo(ipath)

            SetStausTextnew(_currentFolder, ipath, "Collecting permissions report...", "")

            ' Subfolders are listed twice, once for the count and once for the loop. A folder
            ' created or removed between the two reads affects only which children are visited.
            If di.GetDirectories.Count <> 0 Then
                CollectDirectoryAccountPermissions(ipath)
                For Each dinew As DirectoryInfo In di.GetDirectories
                    subdirpath = dinew.FullName
                    SetStausTextnew(_currentFolder, subdirpath, "Collecting permissions report...", "")
                    TraverseCollectAccountDirectories(subdirpath)
                Next
            Else
                CollectDirectoryAccountPermissions(ipath)
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraversetoCollectSelectedAccountDir")
        End Try
    End Sub

    ''' <summary>
    ''' File counterpart of CollectDirectoryPermissions. It reads explicit rules with
    ''' File.GetAccessControl, translates each SID to an account name, and stores one row per rule.
    ''' </summary>
    Private Sub CollectFilePermissions(ByVal iPath As String)

        Dim fi As FileInfo
        Dim fAce As FileSystemRights
        Dim objSecurity As FileSecurity
        Dim objAC As AuthorizationRuleCollection

        'Variables to hold the Rule Properties
        Dim objFileSystemAccessRule As FileSystemAccessRule
        Dim boolIsInherited As Boolean
        Dim PermissionsOrg As String
        Dim strAccessType As String
        Dim strCATPerm As String
        Dim serverName As String
        Dim accountNameOnly As String
        Dim accountDomain As String
        Try
            fi = New FileInfo(iPath)
            fAce = 0
            objSecurity = Nothing
            objAC = Nothing
            boolIsInherited = False

            serverName = String.Empty
            accountDomain = String.Empty
            PermissionsOrg = String.Empty
            strAccessType = String.Empty
            strCATPerm = String.Empty
            accountNameOnly = String.Empty

            serverName = GetServerNameFromUNCPath(iPath)

            objSecurity = File.GetAccessControl(iPath)
            objAC = objSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            For Each objFileSystemAccessRule In objAC
                If objFileSystemAccessRule.IsInherited = False Then
                    ' Only accountNameOnly reaches the stored row. The server name from the path
                    ' decides where the translation is done.
                    TranslateAccountSid(objFileSystemAccessRule.IdentityReference, serverName, accountNameOnly, accountDomain)
                    strCATPerm = ConvertRightsToText(objFileSystemAccessRule.FileSystemRights)
                    _applyTo = GetApplyTo(objFileSystemAccessRule.InheritanceFlags, objFileSystemAccessRule.PropagationFlags, iPath) ''Apply Sub folder Changed
                    strAccessType = objFileSystemAccessRule.AccessControlType.ToString()
                    boolIsInherited = True
                    ' The Inherited column is the literal "No", which matches the explicit-only
                    ' filter applied when the rules were read.
                    StoreCollectedPermission(iPath, accountNameOnly, strCATPerm, strAccessType, _applyTo, "No")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedpathFilePermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one policy row. It opens a fresh connection on every call and chooses the back end
    ''' from BackEndDatabase: the local MDB file found through CurrentPath, or the named connection
    ''' built from the machine name.
    ''' </summary>
    Private Sub StoreCollectedCaps(ByVal strpath As String, ByVal capName As String)
        Dim blnConnected As Boolean
        Dim cnADO, rsADO As Object
        Dim strSQL As String
        Dim sinherit As String
        Dim sfilter As String
        Dim blnSaved As Boolean
        Dim datacheck As Boolean

        Try

            blnSaved = False
            cnADO = Nothing
            rsADO = Nothing
            strSQL = String.Empty
            ''Local Variables

            sinherit = String.Empty
            sfilter = String.Empty

            'Set the default state to not connected
            blnConnected = False
            datacheck = False
            ' The same BackEndDatabase test is repeated below to pick the matching recordset
            ' helper.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                blnConnected = AppConstants.DataAccessHelpers.OpenConnection(cnADO, NTFSManagerCommon.mGlob.CurrentPath("PermissionManager.dat", True))
            Else
                blnConnected = AppConstants.DataAccessHelpers.OpenDBConnectionEx(cnADO, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If blnConnected = True Then

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The "Where 1=2" condition returns no rows. The result is an empty recordset
                    ' that still carries the table's columns, which AddNew can use to insert a row
                    ' without reading existing data.
                    strSQL = "SELECT * FROM [tblManagerCAPReports] Where 1=2"
                    datacheck = AppConstants.DataAccessHelpers.OpenRecordSet(rsADO, strSQL, cnADO, AppConstants.AppDefinitions.CursorType.adOpenForwardOnly, AppConstants.AppDefinitions.RecordLockType.adLockOptimistic, AppConstants.AppDefinitions.CursorLocation.adUseServer)
                Else
                    strSQL = "SELECT * FROM [tblManagerCAPReports] Where 1=2"
                    datacheck = AppConstants.DataAccessHelpers.OpenRecordsetEx(cnADO, rsADO, strSQL)
                End If

                'has anything been returned?
                If datacheck = True Then
                    ' cnADO and rsADO are declared As Object, so AddNew, the column assignments
                    ' and update are resolved by late binding at run time.
                    rsADO.AddNew()
                    rsADO("Folder/File Path") = strpath
                    rsADO("CAP Name") = capName
                    rsADO.update()
                End If

            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "StoreCollectedCAPS")
        Finally
            ' The recordset is opened only after a successful connection, so it is closed only
            ' in that case. CloseConnection runs either way.
            If blnConnected = True Then
                AppConstants.DataAccessHelpers.CloseRecordset(rsADO, True)
            End If
            AppConstants.DataAccessHelpers.CloseConnection(cnADO)
        End Try
    End Sub
    ''' <summary>
    ''' Writes one permission row in the same way as StoreCollectedCaps: a new connection per call,
    ''' an empty recordset, AddNew, and Update. A walk that stores N rules therefore opens and
    ''' closes N connections.
    ''' </summary>
    Private Sub StoreCollectedPermission(ByVal strpath As String, ByVal UserOrGroup As String, ByVal SPerms As String, ByVal AccessType As String, ByVal ApplyTo As String, ByVal Inherited As String)
        Dim blnConnected As Boolean
        Dim cnADO, rsADO As Object
        Dim strSQL As String
        Dim sinherit As String
        Dim sfilter As String
        Dim blnSaved As Boolean
        Dim checkdata As Boolean
        Try
            blnSaved = False
            cnADO = Nothing
            rsADO = Nothing
            strSQL = String.Empty
            ''Local Variables

            sinherit = String.Empty
            sfilter = String.Empty

            'Set the default state to not connected
            blnConnected = False
            checkdata = False
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                blnConnected = AppConstants.DataAccessHelpers.OpenConnection(cnADO, NTFSManagerCommon.mGlob.CurrentPath("PermissionManager.dat", True))
            Else
                blnConnected = AppConstants.DataAccessHelpers.OpenDBConnectionEx(cnADO, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If blnConnected = True Then

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The zero-row query gives an updatable recordset shaped like
                    ' tblManagerReports without fetching any existing rows.
                    strSQL = "SELECT * FROM [tblManagerReports] Where 1=2"
                    checkdata = AppConstants.DataAccessHelpers.OpenRecordSet(rsADO, strSQL, cnADO, AppConstants.AppDefinitions.CursorType.adOpenForwardOnly, AppConstants.AppDefinitions.RecordLockType.adLockOptimistic, AppConstants.AppDefinitions.CursorLocation.adUseServer)
                Else
                    strSQL = "SELECT * FROM [tblManagerReports] Where 1=2"
                    checkdata = AppConstants.DataAccessHelpers.OpenRecordsetEx(cnADO, rsADO, strSQL)
                End If

                'has anything been returned?
                If checkdata = True Then
                    rsADO.AddNew()
                    ' Column names must match tblManagerReports exactly, including the slash and
                    ' spaces. A misspelled name raises an error at run time, which the Catch below
                    ' records.
                    rsADO("Folder/File Path") = strpath
                    rsADO("User/Group Name") = UserOrGroup
                    rsADO("Permissions") = SPerms
                    rsADO("ApplyTo") = ApplyTo
                    rsADO("Access control Type") = AccessType
                    rsADO("Inherited") = Inherited
                    rsADO.update()
                End If
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "StoreCollectedPermissions")
        Finally
            ' The recordset is closed only after a successful connection, and the connection close
            ' runs in every case.
            If blnConnected = True Then
                AppConstants.DataAccessHelpers.CloseRecordset(rsADO, True)
            End If
            AppConstants.DataAccessHelpers.CloseConnection(cnADO)
        End Try
    End Sub


    ''' <summary>
    ''' Produces the text form of a rights mask. It clears the shared _advancedPermissions and
    ''' _basicPermissions lists, lets CollectRights build a list of rights from the mask, and joins
    ''' that list with FormatRightsList.
    ''' </summary>
    Private Function ConvertRightsToText(ByVal accessMask As System.Security.AccessControl.FileSystemRights) As String
        ' Assigning to the function name sets the return value. If anything below throws, the
        ' caller receives an empty string and still stores the row with a blank Permissions
        ' column.
        ConvertRightsToText = String.Empty
        Dim lstReturn As List(Of String) = Nothing
        Try
            ' The two lists are class fields, and they are cleared here so that rights from the
            ' previous rule do not carry over into this one.
            _advancedPermissions.Clear()
            _basicPermissions.Clear()
            lstReturn = CollectRights(accessMask)
            ConvertRightsToText = FormatRightsList(lstReturn)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SeperateBasicandAdvancedPermission")
        End Try
    End Function


End Class
