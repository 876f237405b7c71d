' Turns the access rules on a file-system path into effective-permission rows for a report.
' SeparateUserAndGroupsFromAceList reads the path's ACL and sorts each rule by trustee type. It
' builds trustee sets and permission strings keyed by SID plus an inherited-or-explicit,
' allow-or-deny suffix, then hands them to an effective-permission routine. The two Store methods
' take a dictionary keyed the same way and combine inherited and explicit allow and deny strings.
' They write one row per resulting permission, one call at a time for the Access backend or as one
' batch at the end for SQL Server. AssignedServerName, set from the scanned path, is shared state
' for the account lookups; every method here logs its exception and returns rather than
' rethrowing.
Imports System.IO
Imports System.Text
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon.XmlProcessor
Imports NTFSManagerCommon.ADConnectionManager
Imports NTFSManagerCommon.CommonReportProcessor
Imports System.Security.Principal
Imports System.Security.AccessControl

Partial Public Class BuiltinReports
#Region "Private Declarations"

#End Region

#Region " Public Declarations "

#End Region

    ''' <summary>
    ''' Store Effective Permission for Particular User in File System.
    ''' </summary>
    ''' <param name="aceList"></param>
    ''' <param name="strConNew"></param>
    ''' <param name="strTraDo"></param>
    ''' <param name="strTraNa"></param>
    ''' <param name="strParUnc"></param>
    ''' <param name="strUserNa"></param>
    ''' <remarks></remarks>
    Private Sub StoreEffectivePermissionForUser(ByVal aceList As Dictionary(Of String, String), _
                                         ByRef strConNew As String, _
                                         ByRef strTraDo As String, _
                                         ByRef strTraNa As String, _
                                         ByRef strParUnc As String, _
                                         ByRef strUserNa As String)
        Dim strAllowACE As String = String.Empty
        Dim strDenyACE As String = String.Empty
        Dim strEffAccPermissions As String = String.Empty
        Dim value As String = String.Empty
        Dim strAllowACEAllControl As String = String.Empty
        Dim strDenyACEAllControl As String = String.Empty
        Dim strEffAccPermissionsAllControl As String = String.Empty
        Dim i As Integer
        Dim j As Integer
        ' Handed to every CreateFileSecBulkInsertQuery call for the SQL Server backend; after all
        ' rows are decided its contents are joined with ";" and executed in a single
        ' ExecuteTableCommand call, not one per permission.
        Dim sidCreatedObjectssT As List(Of String) = New List(Of String)
        Try
            strAllowACE = String.Empty
            strDenyACE = String.Empty
            strEffAccPermissions = String.Empty
            ' Keys are the SID string plus a suffix: ALLOW and DENY hold strings built from
            ' inherited rules, "$AllowNI" and "$DenyNI" those from explicit rules, matching how
            ' SeparateUserAndGroupsFromAceList fills its collections. A missing key makes
            ' TryGetValue set the variable to Nothing, so an absent category arrives empty.
            aceList.TryGetValue(strConNew & ALLOW, strAllowACE)
            aceList.TryGetValue(strConNew & DENY, strDenyACE)
            aceList.TryGetValue(strConNew & "$AllowNI", strAllowACEAllControl)
            aceList.TryGetValue(strConNew & "$DenyNI", strDenyACEAllControl)
            ' Repeats are removed first because the same permission can be concatenated once for
            ' every rule that named this SID.
            strAllowACE = RemoveRepeatedPermissionsFromString(strAllowACE)
            strDenyACE = RemoveRepeatedPermissionsFromString(strDenyACE)
            strAllowACEAllControl = RemoveRepeatedPermissionsFromString(strAllowACEAllControl)
            strDenyACEAllControl = RemoveRepeatedPermissionsFromString(strDenyACEAllControl)
            'Effective Permissions based on Allow & Deny ACE
            InterSectGrouprights(strAllowACE, _
                                     strDenyACE, _
                                     strEffAccPermissions)
            ' The inherited allow/deny result is appended to the explicit allows, so the second
            ' comparison below checks the explicit deny string against both inherited and explicit
            ' grants, while inherited denies only ever meet inherited allows.
            strAllowACEAllControl = strAllowACEAllControl + strEffAccPermissions


            ' Its third argument receives the outcome; after de-duplication that outcome alone
            ' becomes the effective permission set.
            InterSectGrouprights(strAllowACEAllControl, _
                                     strDenyACEAllControl, _
                                     strEffAccPermissionsAllControl)
            strEffAccPermissionsAllControl = RemoveRepeatedPermissionsFromString(strEffAccPermissionsAllControl)

            ' Cleared because strEffAccPermissions still holds the inherited-only intermediate,
            ' which is already contained in the second stage's input; keeping it would count those
            ' entries twice.
            strEffAccPermissions = ""
            strEffAccPermissions = strEffAccPermissions + strEffAccPermissionsAllControl
            strEffAccPermissions = RemoveRepeatedPermissionsFromString(strEffAccPermissions)

            ' strConNew must be a SID string in SDDL form; a malformed value throws here and the
            ' Catch skips all storing for this user.
            Dim sTrustee As SecurityIdentifier = New SecurityIdentifier(strConNew)
            Dim userDomain As String = String.Empty
            Dim strUserSidN As String = String.Empty
            ' Fills userDomain with the account name and strUserSidN with its account type,
            ' resolved against AssignedServerName, which SeparateUserAndGroupsFromAceList sets
            ' from the scanned path.
            TranslateAccountSid(sTrustee, AssignedServerName, userDomain, strUserSidN)
            ' Only an account of type "User" that IsMemberOfAdminstrator accepts gets the two
            ' extra permissions; groups, aliases and well-known SIDs never receive them here.
            If strUserSidN = "User" AndAlso IsMemberOfAdminstrator(userDomain) Then
                strEffAccPermissions = strEffAccPermissions + "Read Permissions#Change Permissions#"
            End If

            Dim value1() As String  'To inseart multiple objects
            ' Entries are '#'-terminated, so Split leaves a trailing empty element: "Read#Write#"
            ' gives {"Read", "Write", ""}, and the loops below skip the empty one, storing two
            ' rows.
            value1 = Split(strEffAccPermissions, "#")
            ' Only the MDB and SQL options are handled; any other BackEndDatabase value stores no
            ' rows and runs no batch.
            If BackEndDatabase = DatabaseOption.MDB Then 'MS-Access
                'If Particular Permission have blank value then insert blank value in database
                If IsEmptyList(value1) Then
                    StoreFileSecurity2(_secondTableName, AssignedServerName, strTraDo, strTraNa, strParUnc, userDomain, "", "", "", strUserNa)
                End If
                'if Full Control is obtained, then insert full control in database
                If HasFullControl(value1) Then
                    ' This test is a separate If, not an ElseIf of the blank check, so it always
                    ' runs. When HasFullControl matches, one "Full control" row stands in for all
                    ' individual permissions; otherwise each non-empty entry gets its own row.
                    StoreFileSecurity2(_secondTableName, AssignedServerName, strTraDo, strTraNa, strParUnc, userDomain, "Full control", "", "", strUserNa)
                Else
                    For i = 0 To value1.Length - 1
                        If value1(i) <> "" Then
                            ' Server, path, trustee name and user name are the same on every row;
                            ' only the permission column varies, and the two empty-string
                            ' arguments are passed blank each time.
                            StoreFileSecurity2(_secondTableName, AssignedServerName, strTraDo, strTraNa, strParUnc, userDomain, value1(i), "", "", strUserNa)
                        End If
                    Next
                End If
            ElseIf BackEndDatabase = DatabaseOption.SQL Then 'SQL Server
                'If Particular Permission have blank value then insert blank value in database
                If IsEmptyList(value1) Then
                    ' Same blank, full-control and per-entry decisions as the Access branch, but
                    ' each call also receives sidCreatedObjectssT, which is executed only after
                    ' both decisions are made.
                    CreateFileSecBulkInsertQuery(_secondTableName, AssignedServerName, strTraDo, strTraNa, strParUnc, userDomain, "", "", "", strUserNa, sidCreatedObjectssT)
                End If
                'if Full Control is obtained, then insert full control in database
                If HasFullControl(value1) Then
                    CreateFileSecBulkInsertQuery(_secondTableName, AssignedServerName, strTraDo, strTraNa, strParUnc, userDomain, "Full control", "", "", strUserNa, sidCreatedObjectssT)
                Else
                    For j = 0 To value1.Length - 1
                        If value1(j) <> "" Then
                            CreateFileSecBulkInsertQuery(_secondTableName, AssignedServerName, strTraDo, strTraNa, strParUnc, userDomain, value1(j), "", "", strUserNa, sidCreatedObjectssT)
                        End If
                    Next
                End If
            End If
            'For SQL Server, insert Trustee File Link into Create_Objects table
            If BackEndDatabase = DatabaseOption.SQL Then 'SQL Server
                Dim strCreateObjcetsT As String = String.Empty
                ' With nothing collected strCreateObjcetsT stays empty and ExecuteTableCommand is
                ' still called with it here, whereas StoreEffectivePermissionForAssignedGroups
                ' skips the call in that case.
                If sidCreatedObjectssT.Count > 0 Then
                    strCreateObjcetsT = String.Join(";", sidCreatedObjectssT.ToArray)
                End If

                ExecuteTableCommand(_secondTableName, strCreateObjcetsT) 'Trustee File Link gets inserted into Create Objects Table
            End If

        Catch ex As Exception
            ' Err is filled by the caught exception, so its number and description are logged; the
            ' method then returns normally, and on SQL Server any pieces collected before the
            ' failure are not executed.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectivePermissionForUser_File")
        End Try
    End Sub

    ''' <summary>
    ''' Trustee -> Files
    ''' </summary>
    ''' <param name="aceList"></param>
    ''' <param name="colTrust"></param>
    ''' <param name="strTraDo"></param>
    ''' <param name="strTraNa"></param>
    ''' <param name="strParUnc"></param>
    ''' <remarks></remarks>
    Private Sub StoreEffectivePermissionForAssignedGroups(ByVal aceList As Dictionary(Of String, String), _
                                      ByRef colTrust As Dictionary(Of String, String), _
                                      ByRef strTraDo As String, _
                                      ByRef strTraNa As String, _
                                      ByRef strParUnc As String)
        Dim strAllowACE As String = String.Empty
        Dim strDenyACE As String = String.Empty
        Dim strEffAccPermissions As String = String.Empty

        Dim sPermStr As String = String.Empty
        Dim sBPStr As String = String.Empty
        Dim value As String = String.Empty

        Dim strAllowACEAllControl As String = String.Empty
        Dim strDenyACEAllControl As String = String.Empty
        Dim strEffAccPermissionsAllControl As String = String.Empty

        Dim objTrusteeCollection As New Dictionary(Of String, String)

        Dim i As Integer
        Dim j As Integer
        Dim eachTrustee As String

        ' One list for the whole call: pieces from every trustee accumulate here and are executed
        ' together after the loop.
        Dim sidCreatedObjectssT As List(Of String) = New List(Of String)

        Try
            ' Only the keys of colTrust are used, each a SID string; its values are ignored. An
            ' exception for any trustee, such as a malformed SID, leaves the loop, so later
            ' trustees and the final SQL batch are skipped.
            For Each eachTrustee In colTrust.Keys
                strAllowACE = String.Empty
                strDenyACE = String.Empty
                strEffAccPermissions = String.Empty

                aceList.TryGetValue(eachTrustee & ALLOW, strAllowACE)
                aceList.TryGetValue(eachTrustee & DENY, strDenyACE)
                ' The AllControl variables are not reset at the top of the loop, but TryGetValue
                ' always overwrites them, with Nothing when the key is missing, so no explicit
                ' strings carry over from the previous trustee.
                aceList.TryGetValue(eachTrustee & "$AllowNI", strAllowACEAllControl)
                aceList.TryGetValue(eachTrustee & "$DenyNI", strDenyACEAllControl)

                strAllowACE = RemoveRepeatedPermissionsFromString(strAllowACE)
                strDenyACE = RemoveRepeatedPermissionsFromString(strDenyACE)
                strAllowACEAllControl = RemoveRepeatedPermissionsFromString(strAllowACEAllControl)
                strDenyACEAllControl = RemoveRepeatedPermissionsFromString(strDenyACEAllControl)

                'Effective Permissions based on Allow & Deny ACE
                InterSectGrouprights(strAllowACE, _
                                         strDenyACE, _
                                         strEffAccPermissions)
                ' Same two-stage combination as StoreEffectivePermissionForUser: the inherited
                ' result joins the explicit allows before the explicit denies are compared against
                ' them.
                strAllowACEAllControl = strAllowACEAllControl + strEffAccPermissions


                InterSectGrouprights(strAllowACEAllControl, _
                                         strDenyACEAllControl, _
                                         strEffAccPermissionsAllControl)
                strEffAccPermissionsAllControl = RemoveRepeatedPermissionsFromString(strEffAccPermissionsAllControl)

                ' Reset for the same reason as in the user variant: the inherited intermediate is
                ' already part of the second stage's result.
                strEffAccPermissions = ""
                strEffAccPermissions = strEffAccPermissions + strEffAccPermissionsAllControl
                strEffAccPermissions = RemoveRepeatedPermissionsFromString(strEffAccPermissions)

                Dim sTrustee As SecurityIdentifier = New SecurityIdentifier(eachTrustee)

                Dim userDomain As String = String.Empty
                ' Only the account name is needed: rows here are labelled "Explicitly assigned
                ' group" instead of a user name, and no administrator check adds permissions.
                TranslateAccountSidWithoutType(sTrustee.Value, AssignedServerName, userDomain)

                Dim value1() As String  'To inseart multiple objects
                value1 = Split(strEffAccPermissions, "#")
                ' Rows follow the same blank, full-control and per-entry rules as
                ' StoreEffectivePermissionForUser, with "Explicitly assigned group" in the last
                ' column for every trustee.
                If BackEndDatabase = DatabaseOption.MDB Then 'MS-Access

                    'If Particular Permission have blank value then insert blank value in database
                    If IsEmptyList(value1) Then
                        StoreFileSecurity2(_secondTableName, AssignedServerName, strTraDo, strTraNa, strParUnc, userDomain, "", "", "", "Explicitly assigned group")
                    End If

                    'if Full Control is obtained, then insert full control in database
                    If HasFullControl(value1) Then
                        StoreFileSecurity2(_secondTableName, AssignedServerName, strTraDo, strTraNa, strParUnc, userDomain, "Full control", "", "", "Explicitly assigned group")
                    Else
                        For i = 0 To value1.Length - 1
                            If value1(i) <> "" Then
                                StoreFileSecurity2(_secondTableName, AssignedServerName, strTraDo, strTraNa, strParUnc, userDomain, value1(i), "", "", "Explicitly assigned group")
                            End If
                        Next
                    End If

                ElseIf BackEndDatabase = DatabaseOption.SQL Then 'SQL Server

                    'If Particular Permission have blank value then insert blank value in database
                    If IsEmptyList(value1) Then
                        CreateFileSecBulkInsertQuery(_secondTableName, AssignedServerName, strTraDo, strTraNa, strParUnc, userDomain, "", "", "", "Explicitly assigned group", sidCreatedObjectssT)
                    End If

                    'if Full Control is obtained, then insert full control in database
                    If HasFullControl(value1) Then
                        CreateFileSecBulkInsertQuery(_secondTableName, AssignedServerName, strTraDo, strTraNa, strParUnc, userDomain, "Full control", "", "", "Explicitly assigned group", sidCreatedObjectssT)
                    Else
                        For j = 0 To value1.Length - 1
                            If value1(j) <> "" Then
                                CreateFileSecBulkInsertQuery(_secondTableName, AssignedServerName, strTraDo, strTraNa, strParUnc, userDomain, value1(j), "", "", "Explicitly assigned group", sidCreatedObjectssT)
                            End If
                        Next
                    End If
                End If
            Next


            'For SQL Server, insert Trustee Folder or File Link into Create_Objects table
            If BackEndDatabase = DatabaseOption.SQL Then 'SQL Server
                Dim strCreateObjcetsT As String = String.Empty
                ' When no trustee produced a piece, no command is executed at all.
                If sidCreatedObjectssT.Count > 0 Then
                    strCreateObjcetsT = String.Join(";", sidCreatedObjectssT.ToArray)
                    ExecuteTableCommand(_secondTableName, strCreateObjcetsT) 'Trustee File Link gets inserted into Create Objects Table
                End If
            End If
        Catch ex As Exception
            ' Rows already written for earlier trustees on the Access backend remain; on SQL
            ' Server nothing from this call is executed.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectivePermission_File")
        End Try
    End Sub

    ''' <summary>
    ''' Check if the resource is file/folder
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="resourceTypeFile"></param>
    ''' <remarks></remarks>
    Private Sub CheckResourceType(ByVal path As String, ByRef resourceTypeFile As String)
        ' File.Exists is False for directories, for missing paths and for paths the process cannot
        ' access, so every one of these is reported as TYPE_FOLDER; only an existing, reachable
        ' file yields TYPE_FILE.
        Try
            If File.Exists(path) Then
                resourceTypeFile = TYPE_FILE
            Else
                resourceTypeFile = TYPE_FOLDER
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckResourceType")
        End Try
    End Sub

    ''' <summary>
    ''' Get Share Folder Name From UNC Path
    ''' </summary>
    ''' <param name="ShareFolderUNCPath"></param>
    ''' <param name="strShareName"></param>
    ''' <remarks></remarks>
    Public Sub GetShareFolderNameFromUNCPathForFile(ByVal ShareFolderUNCPath As String, ByRef strShareName As String)
        Try
            ' Only a path beginning with "\\" changes the output: "\\srv\share\a.txt" becomes
            ' "srv\share\a.txt". Any other path leaves strShareName as the caller passed it,
            ' because the ByRef argument is never assigned; a Nothing path throws and is logged.
            If ShareFolderUNCPath.StartsWith("\\") Then
                strShareName = ShareFolderUNCPath.Remove(0, 2)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetShareFolderNameFromUNCPathForFile")
        End Try
    End Sub

    ''' <summary>
    ''' Used to trim the path provided for storing (removing the last "\") for export purposes
    ''' </summary>
    ''' <param name="uncPath">Required UNC Path.</param>
    ''' <param name="sharePathDirNameTest">Trimmed UNC path</param>
    Private Sub GetSharePathForStoring(ByVal uncPath As String, ByRef sharePathDirNameTest As String)
        Dim strSharePath As String = String.Empty
        Try
            ' A path equal to _statusText is passed through unchanged; any other path is reduced
            ' to its parent directory.
            If Not String.Equals(_statusText, uncPath) Then
                strSharePath = GetShareFolderNameFromUNCPath(uncPath)
                ' GetDirectoryName drops the last component: if the helper returned
                ' "srv\share\dir", this gives "srv\share", and the next line restores the leading
                ' "\\" to form "\\srv\share".
                strSharePath = Path.GetDirectoryName(strSharePath)
                strSharePath = "\\" + strSharePath
                sharePathDirNameTest = strSharePath
            Else
                sharePathDirNameTest = uncPath
            End If
        Catch ex As Exception
            ' On failure sharePathDirNameTest keeps whatever value the caller supplied.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSharePathFromUNCPathForStoring")
        Finally
            strSharePath = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Separates the access entries of a folder or file into users, groups and well known sids
    ''' </summary>
    ''' <param name="strParUnc">Path of a folder or file.</param>
    ''' <remarks></remarks>
    Private Sub SeparateUserAndGroupsFromAceList(ByRef strTraDo As String, ByRef strTraNa As String, ByRef strParUnc As String, ByVal strUserNa As String)

        Dim objDirectoryAclCol As DirectorySecurity = Nothing
        Dim objDirAccessRules As AuthorizationRuleCollection = Nothing
        Dim inheritedPerm As String = String.Empty
        Dim trusteeType As String = String.Empty
        Dim objectTrustee As String = String.Empty
        Dim ACEType As String = String.Empty
        Dim strServerNa As String = String.Empty

        Dim sidsConsideredT As String = String.Empty

        ' Trustee sets map a SID string to itself, or to "NEXP" when the Report225 branch adds it.
        ' Permission sets map SID plus ALLOW, DENY, "$AllowNI" or "$DenyNI" to concatenated
        ' strings: objGroupsAppliedToACol for users, objGroupAppliedToACol for groups and aliases,
        ' objwellKnownSidAssignedToCol for well-known SIDs.
        Dim objUsersTrusteeCol As New Dictionary(Of String, String)
        ' Filled only in the Report225 branch, with every resolved SID whose translated name
        ' matched its key, whatever its account type.
        Dim objUsersDenyTrusteeCol As New Dictionary(Of String, String)
        Dim objGroupsTrusteeCol As New Dictionary(Of String, String)
        Dim objGroupsAppliedToACol As New Dictionary(Of String, String)
        Dim objGroupAppliedToACol As New Dictionary(Of String, String)
        Dim objwellKnownSidAssignedToCol As New Dictionary(Of String, String)
        ' Receives well-known SIDs from deny rules as well as from allow rules.
        Dim objWSAllowTrusteeCol As New Dictionary(Of String, String)

        Try
            ' AssignedServerName is set before any rule is read, because the account lookups of
            ' the Store methods resolve against it.
            strServerNa = GetServerNameFromUNCPath(strParUnc)
            AssignedServerName = strServerNa

            ' A missing or inaccessible path throws here, so nothing is collected or stored for
            ' it.
            objDirectoryAclCol = Directory.GetAccessControl(strParUnc)
            ' Both explicit and inherited rules are requested, with identities as
            ' SecurityIdentifier; this makes the CType below valid and every
            ' IdentityReference.Value a SID string.
            objDirAccessRules = objDirectoryAclCol.GetAccessRules(True, True, GetType(SecurityIdentifier))

            For Each objFileAccessRule As FileSystemAccessRule In objDirAccessRules
                ' trusteeType decides the bucket: "Alias" and "Group" share one, "User" another,
                ' "Well Known Sid" a third; a rule whose type matches none of these is not
                ' recorded anywhere.
                TranslateAccountSid(CType(objFileAccessRule.IdentityReference, SecurityIdentifier), strServerNa, objectTrustee, trusteeType)
                'To translate the SID into Generic File Permissions
                inheritedPerm = InterpretAccessMaskEffectiveRights(objFileAccessRule.FileSystemRights)
                ACEType = inheritedPerm

                ' Allow and deny rules take identical paths and differ only in the key suffix:
                ' inherited rules use ALLOW or DENY, explicit ones "$AllowNI" or "$DenyNI".
                ' Keeping inherited and explicit apart is what lets the Store methods combine them
                ' in two stages.
                If objFileAccessRule.AccessControlType = System.Security.AccessControl.AccessControlType.Allow Then
                    If trusteeType = "Alias" Or trusteeType = "Group" Then
                        ' Each SID is recorded once per trustee set, however many rules name it.
                        If objGroupsTrusteeCol.ContainsKey(objFileAccessRule.IdentityReference.Value) = False Then
                            objGroupsTrusteeCol.Add(objFileAccessRule.IdentityReference.Value, (objFileAccessRule.IdentityReference.Value))
                        End If
                        If objFileAccessRule.IsInherited = True Then
                            If objGroupAppliedToACol.ContainsKey(objFileAccessRule.IdentityReference.Value & ALLOW) = False Then
                                ' The first rule for a key stores its permission string as it is.
                                objGroupAppliedToACol.Add(objFileAccessRule.IdentityReference.Value & ALLOW, inheritedPerm)
                            Else
                                Dim strprevEffecPer As String = String.Empty
                                Dim sbGroup As StringBuilder = New StringBuilder()
                                objGroupAppliedToACol.TryGetValue(objFileAccessRule.IdentityReference.Value & ALLOW, strprevEffecPer)
                                ' Later rules for the same key are prepended: if the first gave
                                ' "Read#" and the second "Write#", the value becomes
                                ' "Write#Read#". Repeats stay in the string; the Store methods
                                ' remove them with RemoveRepeatedPermissionsFromString.
                                sbGroup.Append(inheritedPerm).Append(strprevEffecPer)
                                objGroupAppliedToACol.Item(objFileAccessRule.IdentityReference.Value & ALLOW) = sbGroup.ToString()
                                sbGroup = Nothing
                                strprevEffecPer = Nothing
                            End If
                        Else
                            ' Non-inherited allow rules go under "$AllowNI" and are merged the
                            ' same way, separate from the inherited string.
                            If objGroupAppliedToACol.ContainsKey(objFileAccessRule.IdentityReference.Value & "$AllowNI") = False Then
                                objGroupAppliedToACol.Add(objFileAccessRule.IdentityReference.Value & "$AllowNI", inheritedPerm)
                            Else
                                Dim strprevEffecPer As String = String.Empty
                                Dim sbGroup As StringBuilder = New StringBuilder()
                                objGroupAppliedToACol.TryGetValue(objFileAccessRule.IdentityReference.Value & "$AllowNI", strprevEffecPer)
                                sbGroup.Append(inheritedPerm).Append(strprevEffecPer)
                                objGroupAppliedToACol.Item(objFileAccessRule.IdentityReference.Value & "$AllowNI") = sbGroup.ToString()
                                sbGroup = Nothing
                                strprevEffecPer = Nothing
                            End If
                        End If
                    ElseIf trusteeType = "User" Then
                        ' Users are listed in objUsersTrusteeCol, but their permission strings go
                        ' into objGroupsAppliedToACol.
                        If objUsersTrusteeCol.ContainsKey(objFileAccessRule.IdentityReference.Value) = False Then
                            objUsersTrusteeCol.Add(objFileAccessRule.IdentityReference.Value, (objFileAccessRule.IdentityReference.Value))
                        End If
                        If objFileAccessRule.IsInherited = True Then
                            If objGroupsAppliedToACol.ContainsKey(objFileAccessRule.IdentityReference.Value & ALLOW) = False Then
                                objGroupsAppliedToACol.Add(objFileAccessRule.IdentityReference.Value & ALLOW, inheritedPerm)
                            Else
                                Dim strprevEffecPer As String = String.Empty
                                Dim sb As StringBuilder = New StringBuilder()
                                objGroupsAppliedToACol.TryGetValue(objFileAccessRule.IdentityReference.Value & ALLOW, strprevEffecPer)
                                sb.Append(inheritedPerm).Append(strprevEffecPer)
                                objGroupsAppliedToACol.Item(objFileAccessRule.IdentityReference.Value & ALLOW) = sb.ToString()
                                sb = Nothing
                                strprevEffecPer = Nothing
                            End If
                        Else
                            If objGroupsAppliedToACol.ContainsKey(objFileAccessRule.IdentityReference.Value & "$AllowNI") = False Then
                                objGroupsAppliedToACol.Add(objFileAccessRule.IdentityReference.Value & "$AllowNI", inheritedPerm)
                            Else
                                Dim strprevEffecPer As String = String.Empty
                                Dim sb As StringBuilder = New StringBuilder()
                                objGroupsAppliedToACol.TryGetValue(objFileAccessRule.IdentityReference.Value & "$AllowNI", strprevEffecPer)
                                sb.Append(inheritedPerm).Append(strprevEffecPer)
                                objGroupsAppliedToACol.Item(objFileAccessRule.IdentityReference.Value & "$AllowNI") = sb.ToString()
                                sb = Nothing
                                strprevEffecPer = Nothing
                            End If
                        End If


                    ElseIf trusteeType = "Well Known Sid" Then 'Well Known Sids
                        ' Well-known SIDs get their own trustee set and permission set, keyed the
                        ' same way as users and groups.
                        If objWSAllowTrusteeCol.ContainsKey(objFileAccessRule.IdentityReference.Value) = False Then
                            objWSAllowTrusteeCol.Add(objFileAccessRule.IdentityReference.Value, (objFileAccessRule.IdentityReference.Value))
                        End If
                        If objFileAccessRule.IsInherited = True Then
                            If objwellKnownSidAssignedToCol.ContainsKey(objFileAccessRule.IdentityReference.Value & ALLOW) = False Then
                                objwellKnownSidAssignedToCol.Add(objFileAccessRule.IdentityReference.Value & ALLOW, inheritedPerm)
                            Else
                                Dim strprevEffecPer As String = String.Empty
                                Dim sb As StringBuilder = New StringBuilder()
                                objwellKnownSidAssignedToCol.TryGetValue(objFileAccessRule.IdentityReference.Value & ALLOW, strprevEffecPer)
                                sb.Append(inheritedPerm).Append(strprevEffecPer)
                                objwellKnownSidAssignedToCol.Item(objFileAccessRule.IdentityReference.Value & ALLOW) = sb.ToString()
                                sb = Nothing
                                strprevEffecPer = Nothing
                            End If
                        Else
                            If objwellKnownSidAssignedToCol.ContainsKey(objFileAccessRule.IdentityReference.Value & "$AllowNI") = False Then
                                objwellKnownSidAssignedToCol.Add(objFileAccessRule.IdentityReference.Value & "$AllowNI", inheritedPerm)
                            Else
                                Dim strprevEffecPer As String = String.Empty
                                Dim sb As StringBuilder = New StringBuilder()
                                objwellKnownSidAssignedToCol.TryGetValue(objFileAccessRule.IdentityReference.Value & "$AllowNI", strprevEffecPer)
                                sb.Append(inheritedPerm).Append(strprevEffecPer)
                                objwellKnownSidAssignedToCol.Item(objFileAccessRule.IdentityReference.Value & "$AllowNI") = sb.ToString()
                                sb = Nothing
                                strprevEffecPer = Nothing
                            End If
                        End If
                    End If
                Else
                    'If AccessRule is "Deny" type.
                    If trusteeType = "Alias" Or trusteeType = "Group" Then
                        ' Deny rules add the SID to the same trustee sets as allow rules, so a
                        ' trustee with only deny rules is still listed for evaluation.
                        If objGroupsTrusteeCol.ContainsKey(objFileAccessRule.IdentityReference.Value) = False Then
                            objGroupsTrusteeCol.Add(objFileAccessRule.IdentityReference.Value, (objFileAccessRule.IdentityReference.Value))
                        End If
                        If objFileAccessRule.IsInherited = True Then
                            If objGroupAppliedToACol.ContainsKey(objFileAccessRule.IdentityReference.Value & DENY) = False Then
                                objGroupAppliedToACol.Add(objFileAccessRule.IdentityReference.Value & DENY, inheritedPerm)
                            Else
                                Dim strprevEffecPer As String = String.Empty
                                Dim sbGroup As StringBuilder = New StringBuilder()
                                objGroupAppliedToACol.TryGetValue(objFileAccessRule.IdentityReference.Value & DENY, strprevEffecPer)
                                sbGroup.Append(inheritedPerm).Append(strprevEffecPer)
                                objGroupAppliedToACol.Item(objFileAccessRule.IdentityReference.Value & DENY) = sbGroup.ToString()
                                sbGroup = Nothing
                                strprevEffecPer = Nothing
                            End If
                        Else
                            If objGroupAppliedToACol.ContainsKey(objFileAccessRule.IdentityReference.Value & "$DenyNI") = False Then
                                objGroupAppliedToACol.Add(objFileAccessRule.IdentityReference.Value & "$DenyNI", inheritedPerm)
                            Else
                                Dim strprevEffecPer As String = String.Empty
                                Dim sbGroup As StringBuilder = New StringBuilder()
                                objGroupAppliedToACol.TryGetValue(objFileAccessRule.IdentityReference.Value & "$DenyNI", strprevEffecPer)
                                sbGroup.Append(inheritedPerm).Append(strprevEffecPer)
                                objGroupAppliedToACol.Item(objFileAccessRule.IdentityReference.Value & "$DenyNI") = sbGroup.ToString()
                                sbGroup = Nothing
                                strprevEffecPer = Nothing
                            End If
                        End If
                    ElseIf trusteeType = "User" Then
                        ' A user named only in deny rules is still added to objUsersTrusteeCol.
                        If objUsersTrusteeCol.ContainsKey(objFileAccessRule.IdentityReference.Value) = False Then
                            objUsersTrusteeCol.Add(objFileAccessRule.IdentityReference.Value, (objFileAccessRule.IdentityReference.Value))
                        End If
                        If objFileAccessRule.IsInherited = True Then
                            If objGroupsAppliedToACol.ContainsKey(objFileAccessRule.IdentityReference.Value & DENY) = False Then
                                objGroupsAppliedToACol.Add(objFileAccessRule.IdentityReference.Value & DENY, inheritedPerm)
                            Else
                                Dim strprevEffecPer As String = String.Empty
                                Dim sbGroup As StringBuilder = New StringBuilder()
                                objGroupsAppliedToACol.TryGetValue(objFileAccessRule.IdentityReference.Value & DENY, strprevEffecPer)
                                sbGroup.Append(inheritedPerm).Append(strprevEffecPer)
                                objGroupsAppliedToACol.Item(objFileAccessRule.IdentityReference.Value & DENY) = sbGroup.ToString()
                                sbGroup = Nothing
                                strprevEffecPer = Nothing
                            End If
                        Else
                            If objGroupsAppliedToACol.ContainsKey(objFileAccessRule.IdentityReference.Value & "$DenyNI") = False Then
                                objGroupsAppliedToACol.Add(objFileAccessRule.IdentityReference.Value & "$DenyNI", inheritedPerm)
                            Else
                                Dim strprevEffecPer As String = String.Empty
                                Dim sbGroup As StringBuilder = New StringBuilder()
                                objGroupsAppliedToACol.TryGetValue(objFileAccessRule.IdentityReference.Value & "$DenyNI", strprevEffecPer)
                                sbGroup.Append(inheritedPerm).Append(strprevEffecPer)
                                objGroupsAppliedToACol.Item(objFileAccessRule.IdentityReference.Value & "$DenyNI") = sbGroup.ToString()
                                sbGroup = Nothing
                                strprevEffecPer = Nothing
                            End If
                        End If

                    ElseIf trusteeType = "Well Known Sid" Then 'Well Known Sids
                        ' Well-known SIDs from deny rules are added to objWSAllowTrusteeCol as
                        ' well.
                        If objWSAllowTrusteeCol.ContainsKey(objFileAccessRule.IdentityReference.Value) = False Then
                            objWSAllowTrusteeCol.Add(objFileAccessRule.IdentityReference.Value, (objFileAccessRule.IdentityReference.Value))
                        End If
                        If objFileAccessRule.IsInherited = True Then
                            If objwellKnownSidAssignedToCol.ContainsKey(objFileAccessRule.IdentityReference.Value & DENY) = False Then
                                objwellKnownSidAssignedToCol.Add(objFileAccessRule.IdentityReference.Value & DENY, inheritedPerm)
                            Else
                                Dim strprevEffecPer As String = String.Empty
                                Dim sb As StringBuilder = New StringBuilder()
                                objwellKnownSidAssignedToCol.TryGetValue(objFileAccessRule.IdentityReference.Value & DENY, strprevEffecPer)
                                sb.Append(inheritedPerm).Append(strprevEffecPer)
                                objwellKnownSidAssignedToCol.Item(objFileAccessRule.IdentityReference.Value & DENY) = sb.ToString()
                                sb = Nothing
                                strprevEffecPer = Nothing
                            End If
                        Else
                            If objwellKnownSidAssignedToCol.ContainsKey(objFileAccessRule.IdentityReference.Value & "$DenyNI") = False Then
                                objwellKnownSidAssignedToCol.Add(objFileAccessRule.IdentityReference.Value & "$DenyNI", inheritedPerm)
                            Else
                                Dim strprevEffecPer As String = String.Empty
                                Dim sb As StringBuilder = New StringBuilder()
                                objwellKnownSidAssignedToCol.TryGetValue(objFileAccessRule.IdentityReference.Value & "$DenyNI", strprevEffecPer)
                                sb.Append(inheritedPerm).Append(strprevEffecPer)
                                objwellKnownSidAssignedToCol.Item(objFileAccessRule.IdentityReference.Value & "$DenyNI") = sb.ToString()
                                sb = Nothing
                                strprevEffecPer = Nothing
                            End If
                        End If

                    End If
                End If
            Next

            ' Every report except "Report225" hands the six collections unchanged to
            ' GetUsersEffectivePermissions.
            If ReportId <> "Report225" Then
                'Report225 Logic will follow in the else part
                GetUsersEffectivePermissions(objUsersTrusteeCol, _
                                             objGroupsAppliedToACol, _
                                             objGroupsTrusteeCol, _
                                             objGroupAppliedToACol, _
                                             objWSAllowTrusteeCol, _
                                             objwellKnownSidAssignedToCol, _
                                             strTraDo, _
                                             strTraNa, _
                                             strParUnc)
            Else
                Dim sidt As String = String.Empty
                Dim userDomain As String = String.Empty
                Dim strUserSidN As String = String.Empty
                Dim dnsDomainName As String = String.Empty
                Dim strUser As String = String.Empty
                Dim listOfAllTrustees As List(Of String) = New List(Of String)

                ' _permissionGroups maps an account name to a list whose first item, when present
                ' and non-empty, is tried first in the SID lookup.
                For Each strKey As String In _permissionGroups.Keys
                    'intializing the variables
                    sidt = String.Empty
                    userDomain = String.Empty
                    strUserSidN = String.Empty
                    dnsDomainName = String.Empty
                    ' Reset on each pass so that a failed lookup never reuses the previous
                    ' account's SID, name or type.
                    listOfAllTrustees = New List(Of String)
                    strUser = String.Empty

                    strUser = strKey
                    _permissionGroups.TryGetValue(strKey, listOfAllTrustees)
                    'get the Sid of trustee
                    If IsInteractive <> "Y" Then
                        ' Lookup order is GetAccountSid with the first list item, then with
                        ' strUserNa if that gave nothing; an empty list leaves sidt empty.
                        If listOfAllTrustees.Count > 0 Then
                            If Not String.IsNullOrEmpty(listOfAllTrustees.Item(0).ToString) Then
                                sidt = GetAccountSid(strKey, listOfAllTrustees.Item(0).ToString())
                            End If
                            If String.IsNullOrEmpty(sidt) Then
                                sidt = GetAccountSid(strKey, strUserNa)
                            End If
                        End If
                    Else
                        ' Same lookup order as the branch above.
                        If listOfAllTrustees.Count > 0 Then
                            If Not String.IsNullOrEmpty(listOfAllTrustees.Item(0).ToString) Then
                                sidt = GetAccountSid(strKey, listOfAllTrustees.Item(0).ToString())
                            End If
                            If String.IsNullOrEmpty(sidt) Then
                                sidt = GetAccountSid(strKey, strUserNa)
                            End If
                        End If
                    End If
                    If Not String.IsNullOrEmpty(sidt) Then
                        ' strUserNa is passed in the server-name position, so the SID is resolved
                        ' against that name; the output fills userDomain with the account name and
                        ' strUserSidN with its type.
                        TranslateAccountSid(New SecurityIdentifier(sidt), strUserNa, userDomain, strUserSidN)
                        ' An UNKNOWN_ACCOUNT result is only logged; processing goes on, and the
                        ' name comparison below decides whether the SID is used.
                        If String.Equals(userDomain, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                            WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & strUser & Space(1) & "on" & Space(1) & strUserNa, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFolderFile")
                        End If
                    Else
                        WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & strUser & Space(1) & "on" & Space(1) & strUserNa, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFolderFile")
                    End If
                    'explicit sid and user name sid match
                    If String.Compare(strUser, userDomain, True) = 0 Then
                        ' Every matched type goes into objUsersDenyTrusteeCol. A SID not already
                        ' found in the ACL is added with the value "NEXP" and an empty "$AllowNI"
                        ' entry, so it is evaluated though no rule on this path names it; SIDs
                        ' already present keep their collected strings.
                        Select Case strUserSidN
                            Case "User"
                                If Not objUsersDenyTrusteeCol.ContainsKey(sidt) Then
                                    objUsersDenyTrusteeCol.Add(sidt, sidt)
                                End If
                                If Not objUsersTrusteeCol.ContainsKey(sidt) Then
                                    objUsersTrusteeCol.Add(sidt, "NEXP")
                                    ' This Add cannot collide: a SID absent from the trustee set
                                    ' got no permission entry in the rule loop, since both are
                                    ' filled together.
                                    objGroupsAppliedToACol.Add(sidt & "$AllowNI", "")
                                End If
                            Case "Group", "Alias"
                                If Not objUsersDenyTrusteeCol.ContainsKey(sidt) Then
                                    objUsersDenyTrusteeCol.Add(sidt, sidt)
                                End If
                                If Not objGroupsTrusteeCol.ContainsKey(sidt) Then
                                    objGroupsTrusteeCol.Add(sidt, "NEXP")
                                    objGroupAppliedToACol.Add(sidt & "$AllowNI", "")
                                End If
                            Case "Well Known Sid"
                                If Not objUsersDenyTrusteeCol.ContainsKey(sidt) Then
                                    objUsersDenyTrusteeCol.Add(sidt, sidt)
                                End If
                                If Not objWSAllowTrusteeCol.ContainsKey(sidt) Then
                                    objWSAllowTrusteeCol.Add(sidt, "NEXP")
                                    objwellKnownSidAssignedToCol.Add(sidt & "$AllowNI", "")
                                End If
                        End Select
                    End If
                Next
                ' The Report225 variant also receives objUsersDenyTrusteeCol, the set of SIDs
                ' resolved from _permissionGroups.
                GetUsersSpecificEffectivePermissionFromDictionary(objUsersTrusteeCol, _
                objGroupsAppliedToACol, _
                objGroupsTrusteeCol, _
                objGroupAppliedToACol, _
                objWSAllowTrusteeCol, _
                objwellKnownSidAssignedToCol, _
                strTraDo, _
                strTraNa, _
                strParUnc, _
                objUsersDenyTrusteeCol)
            End If
        Catch ex As Exception
            ' Any failure, including an ACL read error, is logged and nothing further is stored
            ' for this path; the caller sees a normal return.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFOLDERFILE")
        End Try
    End Sub

End Class
