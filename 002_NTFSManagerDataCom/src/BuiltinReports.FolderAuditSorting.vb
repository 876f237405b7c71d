Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon.CommonUtilities
Imports System.IO
Imports System.Text
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSManagerCommon.CommonGUI
Imports NTFSManagerCommon.BasePermission
Imports NTFSManagerCommon.SpecialPermissionsUtilities
Imports NTFSManagerDataCom.GlobalStructures
Imports NTFSManagerCommon.ErrorDescriptionUtilities
Imports NTFSManagerCommon.CommonFolderUtilities

Partial Public Class BuiltinReports

#Region "Function and Methods for Report generation Using Reporting module - 5.0"

    ''' <summary>
    ''' Reads the audit rules of srFolderPath and files each one by account kind, outcome (success,
    ''' failure or both) and inheritance. All nine dictionaries are then handed to one report
    ''' routine. The ByRef parameters are not assigned here; they are only passed on. Any exception
    ''' is logged and not rethrown, so the caller gets no sign of failure. A folder with no audit
    ''' rules still reaches the report routine, with empty dictionaries.
    ''' </summary>
    Private Sub SeparateAuditPermissionsForFolder(ByRef Session_number As String, ByRef sr_EmailAddress As String, ByRef srFolderPath As String, ByRef srDestFolderPath As String, ByRef sr_AttachType As String)
        ' Declared before the Try with Nothing so the Finally block can clear them on every path,
        ' including when GetServerNameFromUNCPath or GetAccessControl throws before either is
        ' assigned.
        Dim self_directorySecurity As DirectorySecurity = Nothing
        ' Holds the rules read from the audit section. The loop below walks it once and never
        ' changes it, so it only needs to live until the report routine has been called.
        Dim self_auditRules As AuthorizationRuleCollection = Nothing

        ' Each account kind has three dictionaries. The list is keyed and valued by the SID
        ' string, so it acts as a set of accounts seen. The basic perms and special perms are both
        ' keyed by SID plus suffix. An account enters its list before, and regardless of, any
        ' perms key being written for it.
        Dim srUsersList As New Dictionary(Of String, String)
        ' Basic audit rights per user key. The value for a key is the GetSpecialRightsCategory
        ' text of every matching rule, joined newest first, so it grows with the number of rules
        ' that share that SID, outcome and inheritance state.
        Dim srUserPerms As New Dictionary(Of String, String)
        ' Special audit rights per user key, filled in the same pass as srUserPerms and under the
        ' same key. Anyone adding a key to one of the pair must add it to the other to keep the
        ' two key sets equal.
        Dim srUserSpecialPerms As New Dictionary(Of String, String)

        ' One entry per SID that TranslateAccountSid classes as Alias or Group. The two kinds are
        ' not told apart after this point, so nothing passed to the report routine records which
        ' of the two a SID was.
        Dim srGroupsList As New Dictionary(Of String, String)
        ' Basic rights for Alias and Group SIDs, keyed the same way as srUserPerms. Keys here come
        ' only from rules whose account kind was Alias or Group.
        Dim srGroupPerms As New Dictionary(Of String, String)
        ' Special rights for the same group keys. Each special merge runs right after the basic
        ' merge for the same rule, so the two values for one key gather their fragments in the
        ' same order.
        Dim srGroupSpecialPerms As New Dictionary(Of String, String)

        ' The third account kind. These three dictionaries are the only ones whose rights writes
        ' also depend on IsPermissionAppllicableAudit, which is called with the whole rule.
        Dim srWellKnownSIDs As New Dictionary(Of String, String)
        ' Basic rights for well-known SIDs, keyed by SID plus outcome suffix, with the same six
        ' possible suffixes per SID as for users and groups.
        Dim srWellKnownSIDPerms As New Dictionary(Of String, String)
        ' Special rights for well-known SIDs, written under the same keys and in the same rule
        ' order as srWellKnownSIDPerms.
        Dim srWellKnownSIDSpecialPerms As New Dictionary(Of String, String)

        ' Receives the account kind for the current rule. Because it starts empty, a first rule
        ' that leaves it empty matches none of the kind tests and is skipped.
        Dim sr_StartListMember As String = String.Empty
        Dim sr_UserName As String = String.Empty
        ' Filled from the folder path once, before the loop, and reused for every rule's SID
        ' translation; it is not recomputed per rule.
        Dim sr_ServerName As String = String.Empty
        ' Basic rights text for the current rule. It is reassigned at the top of each iteration
        ' before any branch reads it, so no text leaks from one rule into the next.
        Dim PermittedStr As String = String.Empty
        ' Holds the InterpretEffectiveRightsWithGeneric text of the current rule. It is copied
        ' into Permission_string, which is what the special-rights dictionaries receive.
        Dim sr_permissionString As String = String.Empty
        Dim sr_PermittedStr As String = String.Empty

        ' The Try also covers the loop and the report call. An exception from any of them,
        ' including one thrown inside the report routine, ends the method through the single catch
        ' below.
        Try
            ' Passed to TranslateAccountSid for every rule on this folder.
            sr_ServerName = GetServerNameFromUNCPath(srFolderPath)

            ' This is set before the security read. The class-level value therefore reflects this
            ' folder even when reading the audit section throws.
            AssignedServerName = sr_ServerName

            ' Only the audit section is requested. Reading it needs the security privilege on the
            ' process token. Without that privilege this call throws, the catch logs it, and
            ' nothing is filed or reported.
            self_directorySecurity = Directory.GetAccessControl(srFolderPath, AccessControlSections.Audit)
            ' Both explicit and inherited rules are returned, with identities as
            ' SecurityIdentifier. The cast to SecurityIdentifier in the loop depends on this type
            ' argument. With NTAccount, the cast would throw on the first rule.
            self_auditRules = self_directorySecurity.GetAuditRules(True, True, GetType(SecurityIdentifier))

            ' Rules are processed in the order the collection yields them. Because each merge puts
            ' the newer text first, this order shapes every merged value.
            For Each validatorSecurityFlagAudit As FileSystemAuditRule In self_auditRules

                ' This call is expected to leave the account kind in sr_StartListMember. Only
                ' "Alias", "Group", "User" and "Well Known Sid" are filed. Any other value skips
                ' the entry completely, and no list entry is made for it. The variable is declared
                ' outside the loop, so it is not reset between rules.
                TranslateAccountSid(CType(validatorSecurityFlagAudit.IdentityReference, SecurityIdentifier), sr_ServerName, sr_UserName, sr_StartListMember)

                ' Declared inside the loop, so each rule starts with String.Empty here, unlike the
                ' outer variables that carry their values across iterations.
                Dim Permission_string As String = String.Empty
                ' Reset to False for every rule because it is declared in the loop body, so
                ' GetSpecialRightsCategory sees a fresh value each time.
                Dim isPermitted As Boolean = False

                ' The return value is the basic rights text stored in the perms dictionaries.
                ' isPermitted is passed in but not read afterwards in this method.
                PermittedStr = GetSpecialRightsCategory(validatorSecurityFlagAudit.FileSystemRights, isPermitted, Permission_string)
                ' Computed from the same FileSystemRights as the basic text above.
                sr_permissionString = InterpretEffectiveRightsWithGeneric(validatorSecurityFlagAudit.FileSystemRights)
                sr_PermittedStr = PermittedStr

                ' This replaces whatever GetSpecialRightsCategory left in Permission_string. As a
                ' result, the special-perms dictionaries always hold the
                ' InterpretEffectiveRightsWithGeneric text.
                Permission_string = sr_permissionString

                'SUCCESS

                If validatorSecurityFlagAudit.AuditFlags = AuditFlags.Success Then

                    ' AuditFlags is compared with =, not tested bit by bit. So this branch takes
                    ' only rules flagged Success alone. A rule flagged None matches none of the
                    ' three branches and is skipped. "Alias" and "Group" both go to the group
                    ' dictionaries.
                    If sr_StartListMember = "Alias" Or sr_StartListMember = "Group" Then

                        ' Many rules can name the same account. The check keeps Add from throwing
                        ' on the second rule for one SID.
                        If Not srGroupsList.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value) Then
                            ' The account enters the list on its first Success rule here. Later
                            ' rules for the same SID, under any outcome, only add or extend rights
                            ' keys.
                            srGroupsList.Add(validatorSecurityFlagAudit.IdentityReference.Value, validatorSecurityFlagAudit.IdentityReference.Value)
                        End If

                        ' Inherited rules go under the plain suffix and explicit ones under the NI
                        ' suffix. So one account can have up to six keys in each perms dictionary:
                        ' three outcomes times two inheritance states.
                        If validatorSecurityFlagAudit.IsInherited Then

                            ' Without this test, a second inherited Success rule for the same
                            ' group would make Add throw ArgumentException. The catch would log
                            ' it, and the report for this whole folder would be skipped.
                            If Not srGroupPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS) Then
                                ' The first rule for this key stores its text as it is.
                                srGroupPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS, PermittedStr)
                            Else
                                ' Fresh for each merge and scoped to this Else block, so no text
                                ' from an earlier key can be appended by mistake.
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                ' ContainsKey has just returned True, so this lookup always finds
                                ' the value.
                                srGroupPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS, PermFromList)

                                ' The new text goes in front of the stored text, and no separator
                                ' is added. If the stored value is "A" and this rule gives "B",
                                ' the key ends up holding "BA". Any separator has to be part of
                                ' the strings themselves, and the order in which rules arrive
                                ' decides the final text.
                                strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                ' Assigning through the indexer replaces the value of the existing
                                ' key, so the dictionary keeps one entry per key however many
                                ' rules merge into it. For example, three inherited Success rules
                                ' giving P1, P2 and P3 in that order leave one key holding P3P2P1.
                                srGroupPerms(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS) = strbBuild_Perms.ToString

                                ' Clearing these locals has no effect on the stored value, because
                                ' ToString has already produced a separate string that the
                                ' dictionary now holds.
                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                            ' Special rights use the same key as the basic rights. For groups and
                            ' users, the two dictionaries therefore always hold the same set of
                            ' keys.
                            If Not srGroupSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS) Then
                                ' This Add runs in the same rule pass as the basic Add or merge
                                ' above, so after this rule both group dictionaries contain the
                                ' key.
                                srGroupSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS, Permission_string)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                ' If the stored special text is Nothing, StringBuilder.Append adds
                                ' nothing for it, so the merge result is just the new text.
                                srGroupSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS, PermFromList)

                                ' Prepending here mirrors the basic merge, so the nth fragment in
                                ' the special value and the nth fragment in the basic value come
                                ' from the same rule.
                                strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                srGroupSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS) = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                        Else

                            ' For explicit rules the same insert-or-merge rule applies, under
                            ' "$SuccessNI".
                            If Not srGroupPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI") Then
                                ' Explicit keys are built from a string literal, while inherited
                                ' ones use the SUCCESS constant. Dictionary(Of String) compares
                                ' keys ordinally and case-sensitively by default, so a reader must
                                ' use this exact text, case included, to find the entry.
                                srGroupPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI", PermittedStr)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srGroupPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI", PermFromList)

                                ' The merge order here is the same as for inherited rules: the
                                ' newest text comes first.
                                strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                ' Example: a group with one explicit Success rule and one
                                ' inherited Success rule ends with two keys, SID plus "$SuccessNI"
                                ' and SID plus SUCCESS. Each holds one rule's text, and the two
                                ' are never joined.
                                srGroupPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI") = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                            If Not srGroupSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI") Then
                                ' The first explicit Success rule for this group stores its
                                ' special text unchanged, paired with the basic text stored a few
                                ' lines above.
                                srGroupSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI", Permission_string)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srGroupSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI", PermFromList)

                                strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                srGroupSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI") = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                        End If

                    ElseIf sr_StartListMember = "User" Then

                        ' User accounts follow the group layout exactly, in the user dictionaries.
                        If Not srUsersList.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value) Then
                            ' Example: a user with one inherited Success rule and two explicit
                            ' Failure rules has one entry here, one SUCCESS key, and one
                            ' "$FailureNI" key that holds both failure texts.
                            srUsersList.Add(validatorSecurityFlagAudit.IdentityReference.Value, validatorSecurityFlagAudit.IdentityReference.Value)
                        End If

                        ' IsInherited splits the user's rules before any key is built, so an
                        ' inherited rule and an explicit rule for the same outcome never merge
                        ' into one value.
                        If validatorSecurityFlagAudit.IsInherited Then

                            If Not srUserPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS) Then
                                ' The first inherited Success rule for the user stores its basic
                                ' text as it stands; later ones are prepended.
                                srUserPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS, PermittedStr)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srUserPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS, PermFromList)

                                strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                srUserPerms(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS) = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                            If Not srUserSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS) Then
                                ' Stored beside the basic text under the identical key, so a
                                ' report routine can look up either dictionary with the one key it
                                ' built for the user.
                                srUserSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS, Permission_string)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srUserSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS, PermFromList)

                                strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                srUserSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS) = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                        Else

                            ' Explicit user Success rules collect under the "$SuccessNI" literal,
                            ' so this key never mixes with the inherited SUCCESS key for the same
                            ' SID.
                            If Not srUserPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI") Then
                                srUserPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI", PermittedStr)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srUserPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI", PermFromList)

                                strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                srUserPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI") = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                            If Not srUserSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI") Then
                                srUserSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI", Permission_string)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srUserSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI", PermFromList)

                                strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                ' After this assignment, the user's basic and special "$SuccessNI"
                                ' values have each been extended by this one rule.
                                srUserSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI") = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If
                        End If

                    ElseIf sr_StartListMember = "Well Known Sid" Then

                        'Well Known SID

                        If Not srWellKnownSIDs.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value) Then
                            ' Well-known SIDs are always added to their list. Their rights,
                            ' however, are written only when IsPermissionAppllicableAudit returns
                            ' True. So a SID can sit in srWellKnownSIDs with no key at all in
                            ' srWellKnownSIDPerms or srWellKnownSIDSpecialPerms.
                            srWellKnownSIDs.Add(validatorSecurityFlagAudit.IdentityReference.Value, validatorSecurityFlagAudit.IdentityReference.Value)
                        End If

                        ' The inheritance split comes before the applicability check, so each of
                        ' the two IsPermissionAppllicableAudit calls below decides only for the
                        ' inherited key.
                        If validatorSecurityFlagAudit.IsInherited Then

                            ' If this returns False, the SID stays listed but gets no rights under
                            ' this key.
                            If IsPermissionAppllicableAudit(validatorSecurityFlagAudit) Then

                                If Not srWellKnownSIDPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS) Then
                                    ' This is the first inherited Success rule that passes the
                                    ' check for this SID. An earlier rule that failed the check
                                    ' left no key, so it does not count as first.
                                    srWellKnownSIDPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS, PermittedStr)
                                Else
                                    Dim PermFromList As String = String.Empty
                                    Dim strbBuild_Perms As New System.Text.StringBuilder

                                    srWellKnownSIDPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS, PermFromList)

                                    strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                    ' Only rules that passed the check reach this merge, so the
                                    ' value lists applicable rules only, newest first.
                                    srWellKnownSIDPerms(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS) = strbBuild_Perms.ToString

                                    strbBuild_Perms = Nothing
                                    PermFromList = Nothing
                                End If

                            End If

                            ' The check runs again before the special rights are stored. As long
                            ' as it returns the same answer for the same rule, both well-known
                            ' dictionaries receive the same keys.
                            If IsPermissionAppllicableAudit(validatorSecurityFlagAudit) Then

                                If Not srWellKnownSIDSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS) Then
                                    ' Added only when this second call also returns True. The same
                                    ' rule object is passed to both calls.
                                    srWellKnownSIDSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS, Permission_string)
                                Else
                                    Dim PermFromList As String = String.Empty
                                    Dim strbBuild_Perms As New System.Text.StringBuilder

                                    srWellKnownSIDSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS, PermFromList)

                                    strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                    srWellKnownSIDSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & SUCCESS) = strbBuild_Perms.ToString

                                    strbBuild_Perms = Nothing
                                    PermFromList = Nothing
                                End If

                            End If

                        Else

                            ' The check runs once for the basic key and again for the special key,
                            ' so each explicit Success rule for a well-known SID calls
                            ' IsPermissionAppllicableAudit twice.
                            If IsPermissionAppllicableAudit(validatorSecurityFlagAudit) Then
                                If Not srWellKnownSIDPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI") Then
                                    srWellKnownSIDPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI", PermittedStr)
                                Else
                                    Dim PermFromList As String = String.Empty
                                    Dim strbBuild_Perms As New System.Text.StringBuilder

                                    srWellKnownSIDPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI", PermFromList)

                                    strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                    ' Example: for one SID with explicit Success rules W1, W2 and
                                    ' W3, where only W1 and W3 pass the check, this key ends up
                                    ' holding W3's text followed by W1's.
                                    srWellKnownSIDPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI") = strbBuild_Perms.ToString

                                    strbBuild_Perms = Nothing
                                    PermFromList = Nothing
                                End If
                            End If

                            If IsPermissionAppllicableAudit(validatorSecurityFlagAudit) Then
                                If Not srWellKnownSIDSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI") Then
                                    srWellKnownSIDSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI", Permission_string)
                                Else
                                    Dim PermFromList As String = String.Empty
                                    Dim strbBuild_Perms As New System.Text.StringBuilder

                                    srWellKnownSIDSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI", PermFromList)

                                    strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                    ' Merged in the same order as the basic value above, provided
                                    ' both checks agreed for every rule.
                                    srWellKnownSIDSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$SuccessNI") = strbBuild_Perms.ToString

                                    strbBuild_Perms = Nothing
                                    PermFromList = Nothing
                                End If
                            End If

                        End If
                    End If

                    'FAILURE

                ElseIf validatorSecurityFlagAudit.AuditFlags = AuditFlags.Failure Then

                    ' Failure alone. The layout matches the success branch, with FAILURE and
                    ' "$FailureNI" as suffixes.
                    If sr_StartListMember = "Alias" Or sr_StartListMember = "Group" Then

                        ' Group list entries come from any outcome branch, so a group whose only
                        ' rules are Failure rules is still listed once here.
                        If Not srGroupsList.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value) Then
                            srGroupsList.Add(validatorSecurityFlagAudit.IdentityReference.Value, validatorSecurityFlagAudit.IdentityReference.Value)
                        End If

                        If validatorSecurityFlagAudit.IsInherited Then

                            ' Inherited failure rules merge with earlier ones under SID & FAILURE.
                            If Not srGroupPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE) Then
                                ' First inherited Failure rule for this group. Its key differs
                                ' from any Success key for the same SID only by suffix, so the two
                                ' outcomes stay in separate entries.
                                srGroupPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE, PermittedStr)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srGroupPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE, PermFromList)

                                strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                ' Example: inherited Failure rules F1 then F2 for one group leave
                                ' SID plus FAILURE holding F2 followed by F1, while any Success
                                ' text for that group is untouched.
                                srGroupPerms(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE) = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                            If Not srGroupSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE) Then
                                srGroupSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE, Permission_string)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srGroupSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE, PermFromList)

                                strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                ' Paired with the basic merge above: both FAILURE values grow by
                                ' one fragment for this rule.
                                srGroupSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE) = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                        Else

                            ' Explicit failure rules are kept apart from inherited ones under
                            ' "$FailureNI".
                            If Not srGroupPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI") Then
                                ' Explicit Failure rules for a group use the "$FailureNI" literal,
                                ' while the inherited branch above uses the FAILURE constant.
                                srGroupPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI", PermittedStr)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srGroupPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI", PermFromList)

                                strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                srGroupPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI") = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                            If Not srGroupSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI") Then
                                srGroupSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI", Permission_string)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srGroupSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI", PermFromList)

                                strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                ' After this, the group's "$FailureNI" basic and special values
                                ' have each gained this rule's text at the front.
                                srGroupSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI") = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If
                        End If

                    ElseIf sr_StartListMember = "User" Then

                        ' Users appear once in srUsersList, however many outcomes they have rules
                        ' for.
                        If Not srUsersList.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value) Then
                            srUsersList.Add(validatorSecurityFlagAudit.IdentityReference.Value, validatorSecurityFlagAudit.IdentityReference.Value)
                        End If

                        ' As in the Success branch, inheritance decides between the FAILURE
                        ' constant and the "$FailureNI" literal before any lookup.
                        If validatorSecurityFlagAudit.IsInherited Then

                            If Not srUserPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE) Then
                                ' First inherited Failure rule for this user. No check is made
                                ' across outcomes, so a Success key for the same SID does not
                                ' affect it.
                                srUserPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE, PermittedStr)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srUserPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE, PermFromList)

                                strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                ' Later inherited Failure rules for the same user prepend their
                                ' text here, so the newest rule's text comes first.
                                srUserPerms(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE) = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                            If Not srUserSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE) Then
                                ' Added under the same FAILURE key as the basic text, so the two
                                ' user dictionaries gain the key in the same pass.
                                srUserSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE, Permission_string)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srUserSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE, PermFromList)

                                strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                srUserSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE) = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                        Else

                            If Not srUserPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI") Then
                                ' First explicit Failure rule for this user. It is stored apart
                                ' from both the inherited FAILURE key and every Success key.
                                srUserPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI", PermittedStr)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srUserPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI", PermFromList)

                                strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                srUserPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI") = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                            If Not srUserSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI") Then
                                srUserSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI", Permission_string)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srUserSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI", PermFromList)

                                strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                ' The special value for explicit Failure rules grows in step with
                                ' the basic value just above.
                                srUserSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI") = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If
                        End If

                    ElseIf sr_StartListMember = "Well Known Sid" Then

                        ' Listed before the applicability check, so a well-known SID whose Failure
                        ' rules all fail the check is still passed to the report routine in this
                        ' dictionary.
                        If Not srWellKnownSIDs.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value) Then
                            srWellKnownSIDs.Add(validatorSecurityFlagAudit.IdentityReference.Value, validatorSecurityFlagAudit.IdentityReference.Value)
                        End If

                        If validatorSecurityFlagAudit.IsInherited Then

                            ' The same applicability check decides whether failure rights are
                            ' stored for a well-known SID.
                            If IsPermissionAppllicableAudit(validatorSecurityFlagAudit) Then
                                If Not srWellKnownSIDPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE) Then
                                    ' Stored only for an inherited Failure rule that passed the
                                    ' check. A SID with several such rules keeps one key that
                                    ' grows by prepending.
                                    srWellKnownSIDPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE, PermittedStr)
                                Else
                                    Dim PermFromList As String = String.Empty
                                    Dim strbBuild_Perms As New System.Text.StringBuilder

                                    srWellKnownSIDPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE, PermFromList)

                                    strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                    srWellKnownSIDPerms(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE) = strbBuild_Perms.ToString

                                    strbBuild_Perms = Nothing
                                    PermFromList = Nothing
                                End If
                            End If

                            If IsPermissionAppllicableAudit(validatorSecurityFlagAudit) Then
                                If Not srWellKnownSIDSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE) Then
                                    ' Second call for the same rule; the special FAILURE key is
                                    ' written only when this call also returns True.
                                    srWellKnownSIDSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE, Permission_string)
                                Else
                                    Dim PermFromList As String = String.Empty
                                    Dim strbBuild_Perms As New System.Text.StringBuilder

                                    srWellKnownSIDSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE, PermFromList)

                                    strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                    srWellKnownSIDSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & FAILURE) = strbBuild_Perms.ToString

                                    strbBuild_Perms = Nothing
                                    PermFromList = Nothing
                                End If
                            End If

                        Else

                            ' Explicit failure rules for well-known SIDs also depend on the
                            ' applicability check.
                            If IsPermissionAppllicableAudit(validatorSecurityFlagAudit) Then
                                If Not srWellKnownSIDPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI") Then
                                    ' First explicit Failure rule for this SID that passed the
                                    ' check. Earlier explicit Failure rules that failed it did not
                                    ' create the key.
                                    srWellKnownSIDPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI", PermittedStr)
                                Else
                                    Dim PermFromList As String = String.Empty
                                    Dim strbBuild_Perms As New System.Text.StringBuilder

                                    srWellKnownSIDPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI", PermFromList)

                                    strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                    srWellKnownSIDPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI") = strbBuild_Perms.ToString

                                    strbBuild_Perms = Nothing
                                    PermFromList = Nothing
                                End If
                            End If

                            If IsPermissionAppllicableAudit(validatorSecurityFlagAudit) Then
                                If Not srWellKnownSIDSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI") Then
                                    ' Explicit Failure special rights for the well-known SID,
                                    ' written under the same literal key as the basic text above.
                                    srWellKnownSIDSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI", Permission_string)
                                Else
                                    Dim PermFromList As String = String.Empty
                                    Dim strbBuild_Perms As New System.Text.StringBuilder

                                    srWellKnownSIDSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI", PermFromList)

                                    strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                    srWellKnownSIDSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$FailureNI") = strbBuild_Perms.ToString

                                    strbBuild_Perms = Nothing
                                    PermFromList = Nothing
                                End If
                            End If

                        End If
                    End If

                    'ALL - FAILURE | SUCCESS

                ElseIf validatorSecurityFlagAudit.AuditFlags = (AuditFlags.Success Or AuditFlags.Failure) Then

                    ' A rule carrying both outcomes is filed only under the ALL suffixes. It is
                    ' never added to the SUCCESS or FAILURE keys as well. A report that shows
                    ' success and failure per account has to read these keys alongside the
                    ' single-outcome ones.
                    If sr_StartListMember = "Alias" Or sr_StartListMember = "Group" Then

                        ' Group list entry for a rule with both outcomes. If the group already
                        ' appeared under Success or Failure, nothing is added.
                        If Not srGroupsList.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value) Then
                            srGroupsList.Add(validatorSecurityFlagAudit.IdentityReference.Value, validatorSecurityFlagAudit.IdentityReference.Value)
                        End If

                        If validatorSecurityFlagAudit.IsInherited Then

                            ' For example, an inherited rule with both outcomes is stored under
                            ' "S-1-5-32-544$ALL".
                            If Not srGroupPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & ALL) Then
                                ' First inherited rule with both outcomes for this group. A later
                                ' inherited Success-only rule for the same group goes to SID plus
                                ' SUCCESS instead and never joins this value.
                                srGroupPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & ALL, PermittedStr)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srGroupPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & ALL, PermFromList)

                                strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                ' Example: inherited rules for one group flagged Success, then
                                ' both, then Success again leave SID plus SUCCESS holding the
                                ' third and first texts, and SID plus ALL holding the second
                                ' alone.
                                srGroupPerms(validatorSecurityFlagAudit.IdentityReference.Value & ALL) = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                            If Not srGroupSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & ALL) Then
                                srGroupSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & ALL, Permission_string)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srGroupSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & ALL, PermFromList)

                                strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                ' The special ALL value is extended in the same pass, which keeps
                                ' its fragments aligned with the basic ALL value.
                                srGroupSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & ALL) = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                        Else

                            ' Explicit rules with both outcomes go under "$ALLNI".
                            If Not srGroupPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI") Then
                                ' Explicit rules with both outcomes start a "$ALLNI" key here. It
                                ' is separate from the inherited ALL key and from the
                                ' single-outcome keys.
                                srGroupPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI", PermittedStr)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srGroupPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI", PermFromList)

                                strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                srGroupPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI") = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                            If Not srGroupSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI") Then
                                srGroupSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI", Permission_string)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srGroupSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI", PermFromList)

                                strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                ' Last write for an explicit combined rule on a group. After it,
                                ' both group dictionaries hold the same "$ALLNI" key.
                                srGroupSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI") = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                        End If

                    ElseIf sr_StartListMember = "User" Then

                        ' The list entry is shared with the other outcome branches, so a user seen
                        ' under any outcome is listed only once.
                        If Not srUsersList.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value) Then
                            srUsersList.Add(validatorSecurityFlagAudit.IdentityReference.Value, validatorSecurityFlagAudit.IdentityReference.Value)
                        End If

                        ' Inherited user rules with both outcomes use the ALL constant; explicit
                        ' ones use the "$ALLNI" literal below.
                        If validatorSecurityFlagAudit.IsInherited Then

                            If Not srUserPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & ALL) Then
                                ' First inherited combined rule for this user, stored as it
                                ' stands; later ones are prepended.
                                srUserPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & ALL, PermittedStr)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srUserPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & ALL, PermFromList)

                                strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                srUserPerms(validatorSecurityFlagAudit.IdentityReference.Value & ALL) = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                            If Not srUserSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & ALL) Then
                                ' Stored under the user's ALL key beside the basic text. Both were
                                ' computed from the same FileSystemRights value.
                                srUserSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & ALL, Permission_string)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srUserSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & ALL, PermFromList)

                                strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                srUserSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & ALL) = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                        Else

                            If Not srUserPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI") Then
                                ' First explicit combined rule for this user. No other outcome
                                ' branch writes a "$ALLNI" key, so this key holds only rules
                                ' flagged with both outcomes.
                                srUserPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI", PermittedStr)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srUserPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI", PermFromList)

                                strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                srUserPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI") = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If

                            If Not srUserSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI") Then
                                srUserSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI", Permission_string)
                            Else
                                Dim PermFromList As String = String.Empty
                                Dim strbBuild_Perms As New System.Text.StringBuilder

                                srUserSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI", PermFromList)

                                strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                ' The user's special "$ALLNI" value now starts with this rule's
                                ' text, as the basic value does.
                                srUserSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI") = strbBuild_Perms.ToString

                                strbBuild_Perms = Nothing
                                PermFromList = Nothing
                            End If
                        End If

                    ElseIf sr_StartListMember = "Well Known Sid" Then

                        'Well Known SID

                        If Not srWellKnownSIDs.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value) Then
                            ' A SID is listed on its first rule of any outcome. The ALL branch
                            ' adds it only if neither the Success branch nor the Failure branch
                            ' has already done so.
                            srWellKnownSIDs.Add(validatorSecurityFlagAudit.IdentityReference.Value, validatorSecurityFlagAudit.IdentityReference.Value)
                        End If

                        If validatorSecurityFlagAudit.IsInherited Then

                            ' Rights are stored only for rules that pass the check; the list entry
                            ' above is kept either way.
                            If IsPermissionAppllicableAudit(validatorSecurityFlagAudit) Then
                                ' Inherited combined rights for a well-known SID are written only
                                ' for rules that pass the check. The key uses the same ALL
                                ' constant as for users and groups.
                                If Not srWellKnownSIDPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & ALL) Then
                                    srWellKnownSIDPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & ALL, PermittedStr)
                                Else
                                    Dim PermFromList As String = String.Empty
                                    Dim strbBuild_Perms As New System.Text.StringBuilder

                                    srWellKnownSIDPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & ALL, PermFromList)

                                    strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                    srWellKnownSIDPerms(validatorSecurityFlagAudit.IdentityReference.Value & ALL) = strbBuild_Perms.ToString

                                    strbBuild_Perms = Nothing
                                    PermFromList = Nothing
                                End If
                            End If

                            If IsPermissionAppllicableAudit(validatorSecurityFlagAudit) Then
                                If Not srWellKnownSIDSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & ALL) Then
                                    ' Second check for the same rule before the special ALL key is
                                    ' written or extended.
                                    srWellKnownSIDSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & ALL, Permission_string)
                                Else
                                    Dim PermFromList As String = String.Empty
                                    Dim strbBuild_Perms As New System.Text.StringBuilder

                                    srWellKnownSIDSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & ALL, PermFromList)

                                    strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                    srWellKnownSIDSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & ALL) = strbBuild_Perms.ToString

                                    strbBuild_Perms = Nothing
                                    PermFromList = Nothing
                                End If
                            End If

                        Else

                            ' Explicit rules with both outcomes for well-known SIDs follow the
                            ' same check.
                            If IsPermissionAppllicableAudit(validatorSecurityFlagAudit) Then
                                If Not srWellKnownSIDPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI") Then
                                    srWellKnownSIDPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI", PermittedStr)
                                Else
                                    Dim PermFromList As String = String.Empty
                                    Dim strbBuild_Perms As New System.Text.StringBuilder

                                    srWellKnownSIDPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI", PermFromList)

                                    strbBuild_Perms.Append(PermittedStr).Append(PermFromList)
                                    ' Example: two explicit combined rules for one SID that both
                                    ' pass the check leave this key holding the second rule's text
                                    ' followed by the first's.
                                    srWellKnownSIDPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI") = strbBuild_Perms.ToString

                                    strbBuild_Perms = Nothing
                                    PermFromList = Nothing
                                End If
                            End If

                            If IsPermissionAppllicableAudit(validatorSecurityFlagAudit) Then
                                If Not srWellKnownSIDSpecialPerms.ContainsKey(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI") Then
                                    srWellKnownSIDSpecialPerms.Add(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI", Permission_string)
                                Else
                                    Dim PermFromList As String = String.Empty
                                    Dim strbBuild_Perms As New System.Text.StringBuilder

                                    srWellKnownSIDSpecialPerms.TryGetValue(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI", PermFromList)

                                    strbBuild_Perms.Append(Permission_string).Append(PermFromList)
                                    ' This is the final write for the rule. Control then moves to
                                    ' the next rule in the collection.
                                    srWellKnownSIDSpecialPerms(validatorSecurityFlagAudit.IdentityReference.Value & "$ALLNI") = strbBuild_Perms.ToString

                                    strbBuild_Perms = Nothing
                                    PermFromList = Nothing
                                End If
                            End If
                        End If
                    End If

                End If

            Next validatorSecurityFlagAudit

            ' Both routines get the same arguments and differ only in which one runs. If no rule
            ' was filed, the chosen routine still runs with empty dictionaries.
            If _permissionGroups.Count > 0 Then
                ' Taken when the class-level _permissionGroups holds at least one entry; the
                ' choice does not depend on anything filed in this method. The ByRef parameters
                ' are passed on as received, so if the routine also takes them ByRef, any change
                ' it makes reaches this method's caller.
                SearchDictionaryForAccountPermissions(srUsersList, srUserPerms, srUserSpecialPerms, srGroupsList, srGroupPerms, srGroupSpecialPerms, srWellKnownSIDs, srWellKnownSIDPerms, srWellKnownSIDSpecialPerms, Session_number, sr_EmailAddress, srFolderPath, srDestFolderPath, sr_AttachType, TYPE_FOLDER)
            Else
                ' Taken when _permissionGroups is empty. TYPE_FOLDER is passed in both calls, and
                ' both receive the nine dictionaries in the same order: users, groups, then
                ' well-known SIDs, each as list, basic and special.
                SearchAllItemsPermissionFromDictionary2(srUsersList, srUserPerms, srUserSpecialPerms, srGroupsList, srGroupPerms, srGroupSpecialPerms, srWellKnownSIDs, srWellKnownSIDPerms, srWellKnownSIDSpecialPerms, Session_number, sr_EmailAddress, srFolderPath, srDestFolderPath, sr_AttachType, TYPE_FOLDER)
            End If

            ' Finally still runs after Exit Sub.
            Exit Sub
        Catch ex As Exception
            ' Err is filled from the caught exception, so its number and description match ex.
            ' Entries from this method appear in the log under the label given here.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateBasicandSpecialPermFromAceListForFolder")
        Finally
            ' Runs on every exit: after Exit Sub, after the catch has logged, and at a normal end.
            ' Setting locals to Nothing removes only this method's references, so any reference
            ' the report routine kept to a dictionary stays valid.
            srWellKnownSIDPerms = Nothing
            srWellKnownSIDs = Nothing
            srUserPerms = Nothing
            srUsersList = Nothing
            srGroupPerms = Nothing
            srGroupsList = Nothing
            self_directorySecurity = Nothing
            self_auditRules = Nothing
            ' Clearing these strings and the security objects has no effect outside this method,
            ' since each variable is local.
            sr_StartListMember = Nothing
            sr_UserName = Nothing
            sr_ServerName = Nothing
            PermittedStr = Nothing
            sr_PermittedStr = Nothing
        End Try

    End Sub

#End Region

End Class
