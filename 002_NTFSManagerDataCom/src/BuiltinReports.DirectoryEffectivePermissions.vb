' Builds an effective-permission report for one directory from its access control list and writes
' the result rows to the report database. SeparateUserAndGroupsFromAceList reads every allow and
' deny rule on the directory, sorts each account into a user, group or well-known SID list, and
' files the rights strings under keys made from the SID plus a suffix.
' GetUserEffectivePermissionFromDictionary then folds group and well-known SID rights into each
' user. StoreEffectivePermissionForUser2 and StoreEffectivePermission reduce each account's
' strings to one net set and store it. The AssignedServerName field is set in the first step and
' read by both store methods, so the steps must run in that order.
Imports System.Text
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSManagerCommon

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Collects the directory's rules into six dictionaries and hands them to the matching report
    ''' path. Every ACE key is the SID string followed by ALLOW or DENY for inherited rules, or
    ''' "$AllowNI" or "$DenyNI" for non-inherited ones. An account's rules therefore end up under at
    ''' most four keys. Any exception ends the whole method, so nothing is stored for the directory
    ''' if reading or translating fails before the hand-off. The failure is logged with the Err
    ''' values.
    ''' </summary>
    Private Sub SeparateUserAndGroupsFromAceList(ByRef ServerName As String, _
                                                 ByRef Domain As String, _
                                                 ByRef Directory As String, _
                                                 ByRef AccountName As String, _
                                                 ByRef DomainName As String)
        Dim aceCollection As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
        Dim directorySecurity As System.Security.AccessControl.DirectorySecurity = Nothing
        Dim accountType As String = String.Empty
        Dim selServer As String = String.Empty
        Dim localServerName As String = String.Empty
        Dim permission As String = String.Empty
        Dim effectiveAcePermissionName As String = String.Empty
        Dim ntAcntDom As String = String.Empty
        ' Despite its name, this holds both the allow and the deny entries of accounts classed as
        ' "User", keyed by SID plus suffix.
        Dim exclDeniedAcls As New Dictionary(Of String, String)
        ' Allow and deny rights strings for accounts classed as "Group" or "Alias", keyed by SID
        ' plus suffix.
        Dim discretionaryaceList As New Dictionary(Of String, String)
        ' Allow and deny rights strings for well-known SIDs, but only for rules that pass
        ' IsPermissionAppllicable.
        Dim wellKnownSidAcls As New Dictionary(Of String, String)
        ' The three list dictionaries that follow this one hold each SID once, mapped to itself.
        ' Later steps iterate over them to know which accounts to report, while the ACE
        ' dictionaries supply the rights.
        Dim userListDictionary As New Dictionary(Of String, String)
        Dim groupListDictionary As New Dictionary(Of String, String)
        Dim wellKnowSidDictionary As New Dictionary(Of String, String)
        Dim userPermissionName As String = String.Empty
        ' Used only on the Report224 path: it holds the SIDs of the requested recipients that
        ' resolved and matched by name.
        Dim userPermissionReportDictionary As New Dictionary(Of String, String)

        Try
            ' AssignedServerName is a class-level field. The store methods use it to translate
            ' SIDs and as a column value, so it must be set here before they run.
            localServerName = GetServerNameFromUNCPath(Directory)
            AssignedServerName = localServerName
            directorySecurity = System.IO.Directory.GetAccessControl(Directory)
            ' Asking for SecurityIdentifier identities makes each IdentityReference.Value a SID
            ' string. Passing True twice includes both explicit and inherited rules. This is why
            ' every dictionary key in this file is a SID string.
            aceCollection = directorySecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
            For Each fileSystemAce As FileSystemAccessRule In aceCollection
                'To get server name and domain name of sid representing account
                TranslateAccountSid(CType(fileSystemAce.IdentityReference, SecurityIdentifier), localServerName, selServer, accountType)
                ' The rights text is stored as-is. Later it is split on "#" into individual
                ' permission names.
                permission = InterpretAccessMaskEffectiveRights(fileSystemAce.FileSystemRights)
                effectiveAcePermissionName = permission
                'it AccessControlType= allow
                If fileSystemAce.AccessControlType = System.Security.AccessControl.AccessControlType.Allow Then
                    ' Only four account types are handled: "Alias" and "Group" share one bucket,
                    ' and "User" and "Well Known Sid" each have their own. A rule whose account
                    ' translates to any other type is skipped entirely.
                    If accountType = "Alias" Or accountType = "Group" Then
                        If groupListDictionary.ContainsKey(fileSystemAce.IdentityReference.Value) = False Then
                            groupListDictionary.Add(fileSystemAce.IdentityReference.Value, fileSystemAce.IdentityReference.Value)
                        End If
                        If fileSystemAce.IsInherited = True Then
                            If discretionaryaceList.ContainsKey(fileSystemAce.IdentityReference.Value & ALLOW) = False Then
                                discretionaryaceList.Add(fileSystemAce.IdentityReference.Value & ALLOW, permission)
                            Else
                                'if the key is already present in the dictonary means it need to be merged
                                Dim ValueDictionary As String = String.Empty
                                Dim sb As New System.Text.StringBuilder
                                discretionaryaceList.TryGetValue(fileSystemAce.IdentityReference.Value & ALLOW, ValueDictionary)
                                ' The new rights go in front of what is already stored, with no
                                ' separator added. Example: if the key holds "Read#" and a second
                                ' inherited allow rule yields "Write#", the value becomes
                                ' "Write#Read#". Repeats are removed later by
                                ' RemoveRepeatedPermissionsFromString.
                                sb.Append(permission).Append(ValueDictionary)
                                discretionaryaceList(fileSystemAce.IdentityReference.Value & ALLOW) = sb.ToString
                                sb = Nothing
                                ValueDictionary = Nothing
                            End If
                        Else
                            'if not Inheted rights then check whether the key is 
                            'exist in the dictonary and add it on to dictonary
                            If discretionaryaceList.ContainsKey(fileSystemAce.IdentityReference.Value & "$AllowNI") = False Then
                                discretionaryaceList.Add(fileSystemAce.IdentityReference.Value & "$AllowNI", permission)
                            Else
                                Dim valueDictionary As String = String.Empty
                                Dim sb As New System.Text.StringBuilder
                                discretionaryaceList.TryGetValue(fileSystemAce.IdentityReference.Value & "$AllowNI", valueDictionary)
                                sb.Append(permission).Append(valueDictionary)
                                discretionaryaceList(fileSystemAce.IdentityReference.Value & "$AllowNI") = sb.ToString
                                sb = Nothing
                                valueDictionary = Nothing
                            End If
                        End If
                        ' For user
                    ElseIf accountType = "User" Then
                        ' User rules go to exclDeniedAcls. Their key and merge handling is the
                        ' same as for the group bucket above.
                        If userListDictionary.ContainsKey(fileSystemAce.IdentityReference.Value) = False Then
                            userListDictionary.Add(fileSystemAce.IdentityReference.Value, fileSystemAce.IdentityReference.Value)
                        End If
                        If fileSystemAce.IsInherited = True Then
                            If exclDeniedAcls.ContainsKey(fileSystemAce.IdentityReference.Value & ALLOW) = False Then
                                exclDeniedAcls.Add(fileSystemAce.IdentityReference.Value & ALLOW, permission)
                            Else
                                Dim valueDictionary As String = String.Empty
                                Dim sb As New System.Text.StringBuilder
                                exclDeniedAcls.TryGetValue(fileSystemAce.IdentityReference.Value & ALLOW, valueDictionary)
                                sb.Append(permission).Append(valueDictionary)
                                exclDeniedAcls(fileSystemAce.IdentityReference.Value & ALLOW) = sb.ToString
                                sb = Nothing
                                valueDictionary = Nothing
                            End If
                        Else
                            If exclDeniedAcls.ContainsKey(fileSystemAce.IdentityReference.Value & "$AllowNI") = False Then
                                exclDeniedAcls.Add(fileSystemAce.IdentityReference.Value & "$AllowNI", permission)
                            Else
                                Dim valueDictionary As String = String.Empty
                                Dim sb As New System.Text.StringBuilder
                                exclDeniedAcls.TryGetValue(fileSystemAce.IdentityReference.Value & "$AllowNI", valueDictionary)
                                sb.Append(permission).Append(valueDictionary)
                                exclDeniedAcls(fileSystemAce.IdentityReference.Value & "$AllowNI") = sb.ToString
                                sb = Nothing
                                valueDictionary = Nothing
                            End If
                        End If
                    ElseIf accountType = "Well Known Sid" Then
                        ' The SID is listed even when IsPermissionAppllicable rejects every one of
                        ' its rules. In that case it is still reported later, but with no rights
                        ' found in wellKnownSidAcls.
                        If wellKnowSidDictionary.ContainsKey(fileSystemAce.IdentityReference.Value) = False Then
                            wellKnowSidDictionary.Add(fileSystemAce.IdentityReference.Value, fileSystemAce.IdentityReference.Value)
                        End If
                        If fileSystemAce.IsInherited = True Then
                            ' A well-known SID rule is recorded only if IsPermissionAppllicable
                            ' accepts it. The user and group buckets have no such filter.
                            If IsPermissionAppllicable(fileSystemAce) = True Then
                                If wellKnownSidAcls.ContainsKey(fileSystemAce.IdentityReference.Value & ALLOW) = False Then
                                    wellKnownSidAcls.Add(fileSystemAce.IdentityReference.Value & ALLOW, permission)
                                Else
                                    Dim valueDictionary As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    wellKnownSidAcls.TryGetValue(fileSystemAce.IdentityReference.Value & ALLOW, valueDictionary)
                                    sb.Append(permission).Append(valueDictionary)
                                    wellKnownSidAcls(fileSystemAce.IdentityReference.Value & ALLOW) = sb.ToString
                                    sb = Nothing
                                    valueDictionary = Nothing
                                End If
                            End If
                        Else
                            If IsPermissionAppllicable(fileSystemAce) = True Then
                                If wellKnownSidAcls.ContainsKey(fileSystemAce.IdentityReference.Value & "$AllowNI") = False Then
                                    wellKnownSidAcls.Add(fileSystemAce.IdentityReference.Value & "$AllowNI", permission)
                                Else
                                    Dim valueDictionary As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    wellKnownSidAcls.TryGetValue(fileSystemAce.IdentityReference.Value & "$AllowNI", valueDictionary)
                                    sb.Append(permission).Append(valueDictionary)
                                    wellKnownSidAcls(fileSystemAce.IdentityReference.Value & "$AllowNI") = sb.ToString
                                    sb = Nothing
                                    valueDictionary = Nothing
                                End If
                            End If
                        End If
                    End If
                Else
                    ' if it has Access control Type = Deny

                    If accountType = "Alias" Or accountType = "Group" Then
                        ' The deny branch mirrors the allow branch. The only difference is that it
                        ' files rights under the DENY or "$DenyNI" suffix, so allow and deny
                        ' rights for one SID never share a key.
                        If groupListDictionary.ContainsKey(fileSystemAce.IdentityReference.Value) = False Then
                            groupListDictionary.Add(fileSystemAce.IdentityReference.Value, fileSystemAce.IdentityReference.Value)
                        End If
                        If fileSystemAce.IsInherited = True Then
                            If discretionaryaceList.ContainsKey(fileSystemAce.IdentityReference.Value & DENY) = False Then
                                discretionaryaceList.Add(fileSystemAce.IdentityReference.Value & DENY, permission)
                            Else
                                'if the key is already present in the dictonary means it need to be merged
                                Dim ValueDictionary As String = String.Empty
                                Dim sb As New System.Text.StringBuilder
                                discretionaryaceList.TryGetValue(fileSystemAce.IdentityReference.Value & DENY, ValueDictionary)
                                sb.Append(permission).Append(ValueDictionary)
                                discretionaryaceList(fileSystemAce.IdentityReference.Value & DENY) = sb.ToString
                                sb = Nothing
                                ValueDictionary = Nothing
                            End If
                        Else
                            'if not Inheted rights then check whether the key is 
                            'exist in the dictonary and add it on to dictonary
                            If discretionaryaceList.ContainsKey(fileSystemAce.IdentityReference.Value & "$DenyNI") = False Then
                                discretionaryaceList.Add(fileSystemAce.IdentityReference.Value & "$DenyNI", permission)
                            Else
                                Dim valueDictionary As String = String.Empty
                                Dim sb As New System.Text.StringBuilder
                                discretionaryaceList.TryGetValue(fileSystemAce.IdentityReference.Value & "$DenyNI", valueDictionary)
                                sb.Append(permission).Append(valueDictionary)
                                discretionaryaceList(fileSystemAce.IdentityReference.Value & "$DenyNI") = sb.ToString
                                sb = Nothing
                                valueDictionary = Nothing
                            End If
                        End If
                        ' For user
                    ElseIf accountType = "User" Then
                        If userListDictionary.ContainsKey(fileSystemAce.IdentityReference.Value) = False Then
                            userListDictionary.Add(fileSystemAce.IdentityReference.Value, fileSystemAce.IdentityReference.Value)
                        End If
                        If fileSystemAce.IsInherited = True Then
                            If exclDeniedAcls.ContainsKey(fileSystemAce.IdentityReference.Value & DENY) = False Then
                                exclDeniedAcls.Add(fileSystemAce.IdentityReference.Value & DENY, permission)
                            Else
                                Dim valueDictionary As String = String.Empty
                                Dim sb As New System.Text.StringBuilder
                                exclDeniedAcls.TryGetValue(fileSystemAce.IdentityReference.Value & DENY, valueDictionary)
                                sb.Append(permission).Append(valueDictionary)
                                exclDeniedAcls(fileSystemAce.IdentityReference.Value & DENY) = sb.ToString
                                sb = Nothing
                                valueDictionary = Nothing
                            End If
                        Else
                            If exclDeniedAcls.ContainsKey(fileSystemAce.IdentityReference.Value & "$DenyNI") = False Then
                                exclDeniedAcls.Add(fileSystemAce.IdentityReference.Value & "$DenyNI", permission)
                            Else
                                Dim valueDictionary As String = String.Empty
                                Dim sb As New System.Text.StringBuilder
                                exclDeniedAcls.TryGetValue(fileSystemAce.IdentityReference.Value & "$DenyNI", valueDictionary)
                                sb.Append(permission).Append(valueDictionary)
                                exclDeniedAcls(fileSystemAce.IdentityReference.Value & "$DenyNI") = sb.ToString
                                sb = Nothing
                                valueDictionary = Nothing
                            End If
                        End If
                    ElseIf accountType = "Well Known Sid" Then
                        If wellKnowSidDictionary.ContainsKey(fileSystemAce.IdentityReference.Value) = False Then
                            wellKnowSidDictionary.Add(fileSystemAce.IdentityReference.Value, fileSystemAce.IdentityReference.Value)
                        End If
                        If fileSystemAce.IsInherited = True Then
                            If IsPermissionAppllicable(fileSystemAce) = True Then
                                If wellKnownSidAcls.ContainsKey(fileSystemAce.IdentityReference.Value & DENY) = False Then
                                    wellKnownSidAcls.Add(fileSystemAce.IdentityReference.Value & DENY, permission)
                                Else
                                    Dim valueDictionary As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    wellKnownSidAcls.TryGetValue(fileSystemAce.IdentityReference.Value & DENY, valueDictionary)
                                    sb.Append(permission).Append(valueDictionary)
                                    wellKnownSidAcls(fileSystemAce.IdentityReference.Value & DENY) = sb.ToString
                                    sb = Nothing
                                    valueDictionary = Nothing
                                End If
                            End If
                        Else
                            If IsPermissionAppllicable(fileSystemAce) = True Then
                                If wellKnownSidAcls.ContainsKey(fileSystemAce.IdentityReference.Value & "$DenyNI") = False Then
                                    wellKnownSidAcls.Add(fileSystemAce.IdentityReference.Value & "$DenyNI", permission)
                                Else
                                    Dim valueDictionary As String = String.Empty
                                    Dim sb As New System.Text.StringBuilder
                                    wellKnownSidAcls.TryGetValue(fileSystemAce.IdentityReference.Value & "$DenyNI", valueDictionary)
                                    sb.Append(permission).Append(valueDictionary)
                                    wellKnownSidAcls(fileSystemAce.IdentityReference.Value & "$DenyNI") = sb.ToString
                                    sb = Nothing
                                    valueDictionary = Nothing
                                End If
                            End If
                        End If
                    End If
                End If

            Next
            ' Every report except "Report224" computes permissions for the accounts found on the
            ' ACL. "Report224" instead computes them for the accounts named in _permissionGroups.
            If ReportId <> "Report224" Then
                GetUserEffectivePermissionFromDictionary(userListDictionary, exclDeniedAcls, groupListDictionary, discretionaryaceList, wellKnowSidDictionary, wellKnownSidAcls, ServerName, Domain, Directory, AccountName, DomainName)
            Else
                ' Each key of _permissionGroups is an account name. Its list's first item, when
                ' present and not empty, is tried first as the second argument to GetAccountSid.
                ' AccountName is the fallback.
                For Each users As String In _permissionGroups.Keys
                    Dim UserSid As String = String.Empty
                    Dim NtAcntName As String = String.Empty
                    Dim sidBasedConnACntType As String = String.Empty
                    Dim acntDomName As String = String.Empty
                    Dim ConnAcntValue As New List(Of String)
                    Dim recipentName As String = String.Empty
                    recipentName = users
                    _permissionGroups.TryGetValue(users, ConnAcntValue)
                    ' Both branches of this IsInteractive test perform the same lookups. Either
                    ' way, an entry with an empty list never gets a SID and is logged as
                    ' untranslatable below.
                    If IsInteractive <> "Y" Then
                        If ConnAcntValue.Count > 0 Then
                            If String.IsNullOrEmpty(ConnAcntValue.Item(0).ToString()) = False Then
                                ' Example: for an entry "alice" whose list begins with "SRV1",
                                ' GetAccountSid("alice", "SRV1") is tried first. If it returns an
                                ' empty string, GetAccountSid("alice", AccountName) is tried next.
                                UserSid = GetAccountSid(users, ConnAcntValue.Item(0).ToString())
                            End If
                            If String.IsNullOrEmpty(UserSid) = True Then
                                UserSid = GetAccountSid(users, AccountName)
                            End If
                        End If
                    ElseIf ConnAcntValue.Count > 0 Then
                        If String.IsNullOrEmpty(ConnAcntValue.Item(0).ToString()) = False Then
                            UserSid = GetAccountSid(users, ConnAcntValue.Item(0).ToString())
                        End If
                        If String.IsNullOrEmpty(UserSid) = True Then
                            UserSid = GetAccountSid(users, AccountName)
                        End If
                    End If
                    If String.IsNullOrEmpty(UserSid) = False Then
                        ' The SecurityIdentifier constructor throws on text that is not a valid
                        ' SID. That exception reaches the outer Catch, so the remaining recipients
                        ' are not processed. AccountName is passed in the server position of
                        ' TranslateAccountSid here.
                        Dim sid As New System.Security.Principal.SecurityIdentifier(UserSid)
                        TranslateAccountSid(sid, AccountName, NtAcntName, sidBasedConnACntType)
                        ' A SID that resolves but translates to UNKNOWN_ACCOUNT is logged.
                        ' Processing of that entry still continues to the name comparison below.
                        If String.Equals(NtAcntName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                            Dim errorValue1 As Int32 = Err.Number
                            NTFSManagerCommon.mGlob.WriteToLog(errorValue1, "Unable to translate the account" & Space(1) & recipentName & Space(1) & "on" & Space(1) & AccountName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionary")
                        End If
                    Else
                        Dim errorValue1 As Int32 = Err.Number
                        NTFSManagerCommon.mGlob.WriteToLog(errorValue1, "Unable to translate the account" & Space(1) & recipentName & Space(1) & "on" & Space(1) & AccountName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionary")
                    End If
                    ' The recipient is used only if its translated name equals the requested name,
                    ' ignoring case. When no SID was found, NtAcntName stays empty and a non-empty
                    ' recipient name never matches.
                    If String.Compare(recipentName, NtAcntName, True) = 0 Then
                        Select Case sidBasedConnACntType
                            Case "User"
                                If userPermissionReportDictionary.ContainsKey(UserSid) = False Then
                                    userPermissionReportDictionary.Add(UserSid, UserSid)
                                End If
                                If userListDictionary.ContainsKey(UserSid) = False Then
                                    ' A recipient with no rule on the directory is added with the
                                    ' value "NEXP" and an empty "$AllowNI" entry. This lets the
                                    ' store step find the SID and emit a row with blank rights.
                                    ' Recipients already on the ACL keep their existing entries.
                                    userListDictionary.Add(UserSid, "NEXP")
                                    exclDeniedAcls.Add(UserSid & "$AllowNI", "")
                                End If
                            Case "Group", "Alias"
                                If userPermissionReportDictionary.ContainsKey(UserSid) = False Then
                                    userPermissionReportDictionary.Add(UserSid, UserSid)
                                End If
                                If groupListDictionary.ContainsKey(UserSid) = False Then
                                    groupListDictionary.Add(UserSid, "NEXP")
                                    discretionaryaceList.Add(UserSid & "$AllowNI", "")
                                End If
                            Case "Well Known Sid"
                                If userPermissionReportDictionary.ContainsKey(UserSid) = False Then
                                    userPermissionReportDictionary.Add(UserSid, UserSid)
                                End If
                                If wellKnowSidDictionary.ContainsKey(UserSid) = False Then
                                    wellKnowSidDictionary.Add(UserSid, "NEXP")
                                    wellKnownSidAcls.Add(UserSid & "$AllowNI", "")
                                End If
                        End Select

                    End If
                Next users
                ' The extra userPermissionReportDictionary argument carries the matched recipient
                ' SIDs. This lets only those accounts be reported, not every account on the ACL.
                GetSpecificUsersEffectivePermissionFromDictionary(userListDictionary, exclDeniedAcls, groupListDictionary, discretionaryaceList, wellKnowSidDictionary, wellKnownSidAcls, ServerName, Domain, Directory, AccountName, DomainName, userPermissionReportDictionary)
            End If
        Catch exp As Exception
            ' Exceptions are logged using the legacy Err object values, not exp. No rethrow
            ' happens, so the caller cannot tell that the directory was skipped.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionary")
        Finally
            wellKnownSidAcls = Nothing
            wellKnowSidDictionary = Nothing
            exclDeniedAcls = Nothing
            userListDictionary = Nothing
            discretionaryaceList = Nothing
            groupListDictionary = Nothing
            directorySecurity = Nothing
            aceCollection = Nothing
            accountType = Nothing
            selServer = Nothing
            localServerName = Nothing
            permission = Nothing
            effectiveAcePermissionName = Nothing
            ntAcntDom = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Computes each user's effective rights by folding in the rights of groups the user belongs
    ''' to, plus the Authenticated Users and Everyone well-known SIDs. Each user is stored with an
    ''' "Inherited from" description. Groups and well-known SIDs are then stored as accounts of
    ''' their own. AddPermissionToList receives the user's ACE dictionary, and the user's totals are
    ''' read back from that dictionary afterwards. Any rights gathered for a user must therefore
    ''' land there. Computer and DomainName are accepted here but not used in this method.
    ''' </summary>
    Private Sub GetUserEffectivePermissionFromDictionary(ByRef explicitUserList As Dictionary(Of String, String), _
                                                         ByRef userAllowDenyList As Dictionary(Of String, String), _
                                                         ByRef explicitGroupList As Dictionary(Of String, String), _
                                                         ByRef groupAllowDenyList As Dictionary(Of String, String), _
                                                         ByRef explicitWellKnownSidList As Dictionary(Of String, String), _
                                                         ByRef wellKnownSidAllowDenyList As Dictionary(Of String, String), _
                                                         ByRef ServerName As String, _
                                                         ByRef Domain As String, _
                                                         ByVal Directory As String, _
                                                         ByVal Computer As String, _
                                                         ByVal DomainName As String)
        Dim selServer As String = String.Empty
        Dim mDirectory As String = String.Empty
        Dim assignedTo As String = String.Empty
        Dim ExplicitPermission As String = String.Empty
        Dim mAccount As String = String.Empty
        Dim inheritedFromNames As New List(Of String)
        Dim inheritedList As New List(Of String)
        Dim sb As New StringBuilder
        Try
            ' With no user on the ACL, the per-user step is skipped, but groups and well-known
            ' SIDs are still stored below.
            If explicitUserList.Count > 0 Then
                For Each UserId As String In explicitUserList.Keys
                    If explicitGroupList.Count > 0 Then
                        For Each groupId As String In explicitGroupList.Keys
                            'mAccount is set as empty at the entry of the for-each loop 
                            mAccount = String.Empty
                            ' Every group SID on the ACL is checked against every user SID. So
                            ' work grows with users times groups, and each membership check that
                            ' succeeds adds one line to the inherited-from text.
                            If CheckNestedGroupMembership(UserId, groupId, mAccount) = True Then
                                inheritedFromNames.Add(mAccount)
                                AddPermissionToList(groupId, UserId, groupAllowDenyList, userAllowDenyList)
                            End If
                        Next groupId
                        For Each wellKnownSid As String In explicitWellKnownSidList.Keys
                            ' "S-1-5-11" is counted only for users that IsGuestAccount rejects. It
                            ' also adds an "Authenticated Users" line to the inherited-from text.
                            If IsGuestAccount(UserId) = False AndAlso wellKnownSid = "S-1-5-11" Then
                                inheritedFromNames.Add("Authenticated Users")
                                'ACE for well known sid authenticated user exist. We need to calculate for that too.
                                AddPermissionToList(wellKnownSid, UserId, wellKnownSidAllowDenyList, userAllowDenyList)
                            End If
                            ' "S-1-1-0" is folded into every user, but unlike Authenticated Users
                            ' it adds no line to the inherited-from text.
                            If wellKnownSid = "S-1-1-0" Then
                                'ACE for well known sid "Everyone" exist. We need to calculate for that too.
                                AddPermissionToList(wellKnownSid, UserId, wellKnownSidAllowDenyList, userAllowDenyList)
                            End If
                        Next wellKnownSid
                    Else
                        ' This branch repeats the well-known SID handling from above for
                        ' directories whose ACL has no group entries.
                        For Each wellKnownSid As String In explicitWellKnownSidList.Keys
                            If IsGuestAccount(UserId) = False AndAlso wellKnownSid = "S-1-5-11" Then
                                inheritedFromNames.Add("Authenticated Users")
                                AddPermissionToList(wellKnownSid, UserId, wellKnownSidAllowDenyList, userAllowDenyList)
                            End If
                            If wellKnownSid = "S-1-1-0" Then
                                AddPermissionToList(wellKnownSid, UserId, wellKnownSidAllowDenyList, userAllowDenyList)
                            End If
                        Next wellKnownSid
                    End If

                    ' Write the inheritedFromNames value after calculating the values
                    For Each grpMem As String In inheritedFromNames
                        ' Both branches append the same line. Example: a user who matched group
                        ' name "Staff" and Authenticated Users gets "Inherited from: Staff", a new
                        ' line, "Inherited from: Authenticated Users", a new line, then
                        ' "Explicitly assigned".
                        If sb.ToString() <> "" Then
                            sb.Append("Inherited from:").Append(Space(1)).Append(grpMem).Append(vbNewLine)
                        Else
                            sb.Append("Inherited from:").Append(Space(1)).Append(grpMem).Append(vbNewLine)
                        End If
                    Next
                    sb.Append("Explicitly assigned")
                    ' The user's rights are read from userAllowDenyList under the user's own SID
                    ' keys, after all group and well-known SID contributions were added.
                    StoreEffectivePermissionForUser2(userAllowDenyList, UserId, ServerName, Domain, Directory, sb.ToString())
                    ' The name list and the text buffer are shared across users. Resetting them
                    ' here stops one user's inherited-from lines from carrying into the next
                    ' user's row.
                    inheritedFromNames.Clear()
                    sb.Length = 0
                Next UserId
            End If
            ' Groups and well-known SIDs are stored with only their own ACE entries, using the
            ' fixed label "Explicitly assigned group".
            StoreEffectivePermission(groupAllowDenyList, explicitGroupList, ServerName, Domain, Directory)
            StoreEffectivePermission(wellKnownSidAllowDenyList, explicitWellKnownSidList, ServerName, Domain, Directory)
        Catch exp As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUsersEffectivePermissionFromDictionary")
        Finally
            selServer = Nothing
            mDirectory = Nothing
            ExplicitPermission = Nothing
            assignedTo = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reduces one user's four ACE strings to a single net permission list and writes it to
    ''' _secondTableName. For the MDB back end, each row is written directly. For SQL, rows are
    ''' collected and sent in one bulk insert. The account name stored is the translated name from
    ''' TranslateAccountSid, not the SID. userSid must be a valid SID string, or the
    ''' SecurityIdentifier constructor throws and the Catch logs it.
    ''' </summary>
    Private Sub StoreEffectivePermissionForUser2(ByVal userDiscretionaryAce As Dictionary(Of String, String), _
                                                 ByRef userSid As String, _
                                                 ByRef serverName As String, _
                                                 ByRef Domain As String, _
                                                 ByRef directory As String, _
                                                 ByRef inheritedFrom As String)
        Dim permission() As String
        Dim userAllowAce As String = String.Empty
        Dim userDeniedAce As String = String.Empty
        Dim effectiveAce As String = String.Empty
        Dim sb As New StringBuilder
        Dim explicitAllowAce As String = String.Empty
        Dim explicitDeniedAce As String = String.Empty
        Dim netAce As String = String.Empty
        Dim List1 As New List(Of String)
        Try
            userAllowAce = String.Empty
            userDeniedAce = String.Empty
            effectiveAce = String.Empty
            ' TryGetValue sets the target to Nothing when the key is missing. So a user with, for
            ' example, no inherited deny rule passes Nothing to
            ' RemoveRepeatedPermissionsFromString.
            userDiscretionaryAce.TryGetValue(userSid & ALLOW, userAllowAce)
            userDiscretionaryAce.TryGetValue(userSid & DENY, userDeniedAce)
            userDiscretionaryAce.TryGetValue(userSid & "$AllowNI", explicitAllowAce)
            userDiscretionaryAce.TryGetValue(userSid & "$DenyNI", explicitDeniedAce)

            ' The order matters. First, inherited allow is combined with inherited deny through
            ' InterSectGrouprights. That result is appended to the explicit allow string. The
            ' combined string is then passed to InterSectGrouprights again together with the
            ' explicit deny. So explicit deny is applied last, to both explicit and inherited
            ' allow.
            userAllowAce = RemoveRepeatedPermissionsFromString(userAllowAce)
            userDeniedAce = RemoveRepeatedPermissionsFromString(userDeniedAce)
            explicitAllowAce = RemoveRepeatedPermissionsFromString(explicitAllowAce)
            explicitDeniedAce = RemoveRepeatedPermissionsFromString(explicitDeniedAce)

            'calculte  user alloow Ace Inherted 
            InterSectGrouprights(userAllowAce, userDeniedAce, effectiveAce)

            'calculate user allowAce Explicit
            explicitAllowAce = explicitAllowAce + effectiveAce

            'calculate user allow net ace
            InterSectGrouprights(explicitAllowAce, explicitDeniedAce, netAce)
            ' Concatenating the explicit allow and the inherited result can repeat a permission
            ' name, so duplicates are removed once more here.
            netAce = RemoveRepeatedPermissionsFromString(netAce)
            'Assigining the allow Ace value to effective Ace
            effectiveAce = ""
            ' After the reset, effectiveAce is just a copy of netAce.
            effectiveAce = effectiveAce + netAce

            effectiveAce = RemoveRepeatedPermissionsFromString(effectiveAce)

            ' To Check if the user is the Admin
            Dim AccountSid As New System.Security.Principal.SecurityIdentifier(userSid)
            Dim myAccount As String = String.Empty
            Dim selUserType As String = String.Empty
            ' The SID is resolved against AssignedServerName. This was set by
            ' SeparateUserAndGroupsFromAceList and must still hold the current directory's server.
            TranslateAccountSid(AccountSid, AssignedServerName, myAccount, selUserType)
            If selUserType = "User" Then
                ' Accounts that IsMemberOfAdminstrator accepts always get "Read Permissions" and
                ' "Change Permissions" added. If those are already present, the duplicates are
                ' removed on the next line.
                If IsMemberOfAdminstrator(myAccount) = True Then
                    effectiveAce += "Read Permissions#Change Permissions#"
                End If
            End If

            effectiveAce = RemoveRepeatedPermissionsFromString(effectiveAce)
            ' Splitting a "#"-terminated string leaves an empty last element. Example:
            ' "Read#Write#" becomes {"Read", "Write", ""}. This is why the loops below skip empty
            ' entries.
            permission = Split(effectiveAce, "#")
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' When IsEmptyList accepts the array, one row with a blank permission is written
                ' so the account still appears. This is the only place a blank row comes from,
                ' because the loop below skips empty entries.
                If IsEmptyList(permission) Then
                    StoreFolderSecurity(_secondTableName, AssignedServerName, serverName, Domain, directory, myAccount, "", "", "", inheritedFrom)
                End If
                ' When HasFullControl accepts the array, a single "Full control" row replaces the
                ' individual permission rows.
                If HasFullControl(permission) Then
                    StoreFolderSecurity(_secondTableName, AssignedServerName, serverName, Domain, directory, myAccount, "Full control", "", "", inheritedFrom)
                Else
                    ' Otherwise, one row is written per non-empty permission name.
                    For count As Integer = 0 To permission.Length - 1
                        If permission(count) <> "" Then
                            StoreFolderSecurity(_secondTableName, AssignedServerName, serverName, Domain, directory, myAccount, permission(count), "", "", inheritedFrom)
                        End If
                    Next count
                End If

            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' The SQL path mirrors the MDB rules, but CreateFolderBulkInsertQuery adds each
                ' row to List1 instead of writing it.
                If IsEmptyList(permission) Then
                    CreateFolderBulkInsertQuery(_secondTableName, AssignedServerName, serverName, Domain, directory, myAccount, "", "", "", inheritedFrom, List1)
                End If
                If HasFullControl(permission) Then
                    CreateFolderBulkInsertQuery(_secondTableName, AssignedServerName, serverName, Domain, directory, myAccount, "Full control", "", "", inheritedFrom, List1)
                Else
                    For Countl As Integer = 0 To permission.Length - 1
                        If String.IsNullOrEmpty(permission(Countl)) = False Then
                            CreateFolderBulkInsertQuery(_secondTableName, AssignedServerName, serverName, Domain, directory, myAccount, permission(Countl), "", "", inheritedFrom, List1)
                        End If
                    Next Countl
                End If
            End If
            ' The queued rows are joined with ";" and sent in one InsertBulkFolderSecuritySQL
            ' call. This method makes that call even when List1 is empty, in which case AppndAccnt
            ' stays an empty string.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Dim AppndAccnt As String = String.Empty
                If List1.Count > 0 Then
                    AppndAccnt = String.Join(";", List1.ToArray())
                End If
                InsertBulkFolderSecuritySQL(_secondTableName, AppndAccnt)
            End If
        Catch exp As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectivePermissionForUser")
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same net-permission reduction as StoreEffectivePermissionForUser2 to every SID
    ''' in explicitSidList, labelling each row "Explicitly assigned group". For SQL, rows for all
    ''' SIDs go into one List1 and one bulk insert after the loop.
    ''' </summary>
    Private Sub StoreEffectivePermission(ByVal allowDenyList As Dictionary(Of String, String), _
                                         ByRef explicitSidList As Dictionary(Of String, String), _
                                         ByRef serverName As String, _
                                         ByRef Domain As String, _
                                         ByRef directory As String)
        Dim permission() As String
        Dim userAllowAce As String = String.Empty
        Dim userDeniedAce As String = String.Empty
        Dim effectiveAce As String = String.Empty
        Dim explicitAllowAce As String = String.Empty
        Dim explicitDeniedAce As String = String.Empty
        Dim netAce As String = String.Empty
        Dim List1 As New List(Of String)
        Try
            ' Only SIDs present in explicitSidList are stored. Entries in allowDenyList without a
            ' matching list key are ignored.
            For Each groupSid As String In explicitSidList.Keys
                userAllowAce = String.Empty
                userDeniedAce = String.Empty
                effectiveAce = String.Empty
                ' Each TryGetValue overwrites its target, setting it to Nothing when the key is
                ' absent. So explicitAllowAce and explicitDeniedAce carry no value over from the
                ' previous SID, even though they are not reset above.
                allowDenyList.TryGetValue(groupSid & ALLOW, userAllowAce)
                allowDenyList.TryGetValue(groupSid & DENY, userDeniedAce)
                allowDenyList.TryGetValue(groupSid & "$AllowNI", explicitAllowAce)
                allowDenyList.TryGetValue(groupSid & "$DenyNI", explicitDeniedAce)

                userAllowAce = RemoveRepeatedPermissionsFromString(userAllowAce)
                userDeniedAce = RemoveRepeatedPermissionsFromString(userDeniedAce)
                explicitAllowAce = RemoveRepeatedPermissionsFromString(explicitAllowAce)
                explicitDeniedAce = RemoveRepeatedPermissionsFromString(explicitDeniedAce)

                'calculte  user alloow Ace Inherted 
                InterSectGrouprights(userAllowAce, userDeniedAce, effectiveAce)

                'calculate user allowAce Explicit
                explicitAllowAce = explicitAllowAce + effectiveAce

                'calculate user allow net ace
                InterSectGrouprights(explicitAllowAce, explicitDeniedAce, netAce)
                netAce = RemoveRepeatedPermissionsFromString(netAce)
                'Assigining the allow Ace value to effective Ace
                effectiveAce = ""
                effectiveAce = effectiveAce + netAce

                effectiveAce = RemoveRepeatedPermissionsFromString(effectiveAce)

                ' To Check if the user is the Admin
                Dim AccountSid As New System.Security.Principal.SecurityIdentifier(groupSid)
                Dim myAccount As String = String.Empty
                Dim selUserType As String = String.Empty
                ' A SID that translates as "User" can reach this method if it is one of the
                ' well-known SIDs. Such a SID also gets the administrator additions.
                TranslateAccountSid(AccountSid, AssignedServerName, myAccount, selUserType)
                If selUserType = "User" Then
                    If IsMemberOfAdminstrator(myAccount) = True Then
                        effectiveAce += "Read Permissions#Change Permissions#"
                    End If
                End If

                effectiveAce = RemoveRepeatedPermissionsFromString(effectiveAce)
                permission = Split(effectiveAce, "#")
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    If IsEmptyList(permission) Then
                        ' For MDB, rows are written immediately per SID, using the same blank,
                        ' "Full control" and per-permission rules as the user path.
                        StoreFolderSecurity(_secondTableName, AssignedServerName, serverName, Domain, directory, myAccount, "", "", "", "Explicitly assigned group")
                    End If
                    If HasFullControl(permission) Then
                        StoreFolderSecurity(_secondTableName, AssignedServerName, serverName, Domain, directory, myAccount, "Full control", "", "", "Explicitly assigned group")
                    Else
                        For count As Integer = 0 To permission.Length - 1
                            If String.IsNullOrEmpty(permission(count)) = False Then
                                StoreFolderSecurity(_secondTableName, AssignedServerName, serverName, Domain, directory, myAccount, permission(count), "", "", "Explicitly assigned group")
                            End If
                        Next count
                    End If

                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    If IsEmptyList(permission) Then
                        CreateFolderBulkInsertQuery(_secondTableName, AssignedServerName, serverName, Domain, directory, myAccount, "", "", "", "Explicitly assigned group", List1)
                    End If
                    If HasFullControl(permission) Then
                        CreateFolderBulkInsertQuery(_secondTableName, AssignedServerName, serverName, Domain, directory, myAccount, "Full control", "", "", "Explicitly assigned group", List1)
                    Else
                        For Countl As Integer = 0 To permission.Length - 1
                            If String.IsNullOrEmpty(permission(Countl)) = False Then
                                CreateFolderBulkInsertQuery(_secondTableName, AssignedServerName, serverName, Domain, directory, myAccount, permission(Countl), "", "", "Explicitly assigned group", List1)
                            End If
                        Next Countl
                    End If
                End If
            Next groupSid
            ' Unlike the user path, the bulk insert here runs only when at least one row was
            ' queued. An empty List1 sends nothing.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Dim AppndAccnt As String = String.Empty
                If List1.Count > 0 Then
                    AppndAccnt = String.Join(";", List1.ToArray())
                    InsertBulkFolderSecuritySQL(_secondTableName, AppndAccnt)
                End If
            End If
        Catch exp As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectivePermission")
        End Try
    End Sub

End Class
