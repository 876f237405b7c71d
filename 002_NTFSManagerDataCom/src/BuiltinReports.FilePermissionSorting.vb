' Reads the access-control list of a single file and sorts each of its access rules into nine
' per-call dictionaries, then hands all of them to one of two report searches. Each rule is
' resolved to an account type and turned into two permission strings. It is then filed by account
' kind (group or alias, user, well-known SID), by allow or deny, and by whether it was inherited.
' Three dictionaries only record which SIDs were seen. The other six hold permission text under a
' key made of the SID string plus a suffix. The server name taken from the path goes into instance
' state before the ACL is read, and the instance collection _permissionGroups decides which search
' consumes the dictionaries.
Imports NTFSManagerCommon
Imports System.Text

Partial Public Class BuiltinReports

#Region "Separate Sid's From Basic and Special Permission Ace List For File System"

    ''' <summary>
    ''' Path is only read here before being passed on, and the four result strings are not touched
    ''' in this method; they are handed ByRef to the final search call. If anything throws before
    ''' that call, the search is skipped and the strings come back as the caller passed them.
    ''' </summary>
    Private Sub SeparateBasicAndSpecialPermsForFile(ByRef user_Alllow As String _
                                                    , ByRef group_Allow As String _
                                                    , ByRef Path As String _
                                                    , ByRef user_Deny As String _
                                                    , ByRef group_Deny As String)
        ' fsecurty holds the file's security descriptor and authRulecollection the rules read from
        ' it; both are released in Finally.
        Dim fsecurty As System.Security.AccessControl.FileSecurity = Nothing
        Dim authRulecollection As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
        ' TranslateAccountSid refills identityType and IdentityName for every rule; only
        ' identityType is read afterwards, to choose the branch.
        Dim identityType As String = String.Empty
        Dim IdentityName As String = String.Empty
        Dim serverName As String = String.Empty
        ' accessType ends up holding the InterpretEffectiveRightsWithGeneric text for the current
        ' rule, and that is the value the "Special" dictionaries receive.
        Dim accessType As String = String.Empty
        ' permission holds the GetSpecialRightsCategory text for the current rule and feeds the
        ' "PermissionList" dictionaries.
        Dim permission As String = String.Empty
        Dim tempPerms As String = String.Empty
        Dim Perms As String = String.Empty

        'Prepare Hashtable
        Dim Dic_PermissionUserListAllowTrust As New Dictionary(Of String, String)
        ' Dictionaries come in three sets, one per account kind. In each set, a "BasicAllow" map
        ' is a seen-list of SIDs, a "PermissionList" map stores GetSpecialRightsCategory text, and
        ' a "SpecialAllow" map stores InterpretEffectiveRightsWithGeneric text under the same
        ' suffixed keys. Despite the Allow in their names, deny rules land in these same
        ' dictionaries and are told apart only by the key suffix.
        Dim Dic_PermissionListAllowTrust As New Dictionary(Of String, String)
        Dim Dic_PermissionWellKnownListAllowTrust As New Dictionary(Of String, String)
        ' In the three "BasicAllow" seen-lists, both key and value are the bare SID string. A SID
        ' is recorded here whether its rule allows or denies, so a deny-only account is still
        ' listed.
        Dim Dic_TrustUntrustUserPermBasicAllow As New Dictionary(Of String, String)
        Dim Dic_TrustUntrustPermBasicAllow As New Dictionary(Of String, String)
        Dim Dic_TrustUntrustWellKnownBasicAllow As New Dictionary(Of String, String)
        ' The three "SpecialAllow" maps use exactly the keys of the matching "PermissionList" map,
        ' because every branch below writes both maps with the same suffixed key.
        Dim Dic_TrustUntrustUserPermSpecialAllow As New Dictionary(Of String, String)
        Dim Dic_TrustUntrustPermSpecialAllow As New Dictionary(Of String, String)
        Dim Dic_TrustUntrustWellKnownSpecialAllow As New Dictionary(Of String, String)

        ' The Try covers reading the ACL as well as the sorting, so a missing file, a denied read
        ' or a failed SID translation is logged in Catch instead of reaching the caller.
        Try
            ' The server name comes from the UNC path and is given to TranslateAccountSid for
            ' every rule below.
            serverName = GetServerNameFromUNCPath(Path)
            ' The instance field is written before the ACL is read, so it changes even when the
            ' read that follows fails.
            AssignedServerName = serverName

            ' GetAccessControl reads the file's discretionary ACL; a failure here, such as the
            ' file being missing or access being denied, throws into the Catch block.
            fsecurty = System.IO.File.GetAccessControl(Path)
            ' The two True arguments include both explicit and inherited rules. Asking for
            ' SecurityIdentifier makes each IdentityReference a SID, which is why the cast on the
            ' next line succeeds and why every dictionary key starts with the SID string form.
            authRulecollection = fsecurty.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            ' Rules are visited in the collection's order. Because merged values below prepend the
            ' newer text, the last rule seen for a key appears first in its stored string.
            For Each fileSystemAccessRule As System.Security.AccessControl.FileSystemAccessRule In authRulecollection
                ' Only the identityType values "Alias", "Group", "User" and "Well Known Sid" have
                ' branches below. A rule whose account resolves to any other type matches none of
                ' them and leaves no trace in any dictionary.
                TranslateAccountSid(CType(fileSystemAccessRule.IdentityReference, System.Security.Principal.SecurityIdentifier), serverName, IdentityName, identityType)
                ' accessType and isSpecial are reset per rule so that GetSpecialRightsCategory
                ' starts from empty values each time.
                accessType = String.Empty
                Dim isSpecial As Boolean = False
                ' GetSpecialRightsCategory maps the rule's FileSystemRights mask to the text
                ' stored in the "PermissionList" dictionaries.
                permission = GetSpecialRightsCategory(fileSystemAccessRule.FileSystemRights, isSpecial, accessType)

                ' Perms is the generic-aware reading of the same rights mask.
                Perms = InterpretEffectiveRightsWithGeneric(fileSystemAccessRule.FileSystemRights)
                tempPerms = permission
                ' Whatever GetSpecialRightsCategory may have left in accessType is replaced here,
                ' so the "Special" dictionaries always get the InterpretEffectiveRightsWithGeneric
                ' text; tempPerms is not read again.
                accessType = Perms

                ' AccessControlType is either Allow or Deny, so the Else branch below handles
                ' every deny rule.
                If fileSystemAccessRule.AccessControlType = System.Security.AccessControl.AccessControlType.Allow Then
                    ' Aliases and groups share one set of dictionaries. "Or" evaluates both
                    ' comparisons, which only costs a second string compare.
                    If identityType = "Alias" Or identityType = "Group" Then
                        ' The ContainsKey guard is needed because Dictionary.Add throws on a
                        ' duplicate key, and one SID often has several rules on the same file.
                        If Not Dic_TrustUntrustPermBasicAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value) Then
                            Dic_TrustUntrustPermBasicAllow.Add(fileSystemAccessRule.IdentityReference.Value, fileSystemAccessRule.IdentityReference.Value)
                        End If

                        ' Inherited allow rules are keyed with the ALLOW suffix and explicit ones
                        ' with "$AllowNI", so inherited and explicit grants for one SID stay in
                        ' separate entries.
                        If fileSystemAccessRule.IsInherited Then
                            ' First rule for a key inserts its text. A later rule with the same
                            ' key prepends its text with no separator: "Read" stored, then "Write"
                            ' arrives, giving "WriteRead".
                            If Not Dic_PermissionListAllowTrust.ContainsKey(fileSystemAccessRule.IdentityReference.Value + ALLOW) Then
                                Dic_PermissionListAllowTrust.Add(fileSystemAccessRule.IdentityReference.Value + ALLOW, permission)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                ' TryGetValue always finds the key here, since ContainsKey has
                                ' just returned True for it.
                                Dic_PermissionListAllowTrust.TryGetValue(fileSystemAccessRule.IdentityReference.Value + ALLOW, ReturnedPerm)
                                stbPerms.Append(permission).Append(ReturnedPerm)
                                Dic_PermissionListAllowTrust(fileSystemAccessRule.IdentityReference.Value + ALLOW) = stbPerms.ToString
                                ' Clearing stbPerms and ReturnedPerm only drops references; it has
                                ' no effect on the stored value.
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If

                            ' The same suffixed key is written to the special map, keeping it
                            ' aligned entry for entry with Dic_PermissionListAllowTrust.
                            If Not Dic_TrustUntrustPermSpecialAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value + ALLOW) Then
                                Dic_TrustUntrustPermSpecialAllow.Add(fileSystemAccessRule.IdentityReference.Value + ALLOW, accessType)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_TrustUntrustPermSpecialAllow.TryGetValue(fileSystemAccessRule.IdentityReference.Value + ALLOW, ReturnedPerm)
                                stbPerms.Append(accessType).Append(ReturnedPerm)
                                Dic_TrustUntrustPermSpecialAllow(fileSystemAccessRule.IdentityReference.Value + ALLOW) = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If
                        Else
                            ' Explicit (non-inherited) group grants go under the SID plus
                            ' "$AllowNI", merged by the same prepend rule as inherited ones.
                            If Not Dic_PermissionListAllowTrust.ContainsKey(fileSystemAccessRule.IdentityReference.Value + "$AllowNI") Then
                                Dic_PermissionListAllowTrust.Add(fileSystemAccessRule.IdentityReference.Value + "$AllowNI", permission)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_PermissionListAllowTrust.TryGetValue(fileSystemAccessRule.IdentityReference.Value + "$AllowNI", ReturnedPerm)
                                stbPerms.Append(permission).Append(ReturnedPerm)
                                Dic_PermissionListAllowTrust(fileSystemAccessRule.IdentityReference.Value + "$AllowNI") = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If
                            ' The special map gets the explicit-grant entry under the identical
                            ' "$AllowNI" key.
                            If Not Dic_TrustUntrustPermSpecialAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value + "$AllowNI") Then
                                Dic_TrustUntrustPermSpecialAllow.Add(fileSystemAccessRule.IdentityReference.Value + "$AllowNI", accessType)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_TrustUntrustPermSpecialAllow.TryGetValue(fileSystemAccessRule.IdentityReference.Value + "$AllowNI", ReturnedPerm)
                                stbPerms.Append(accessType).Append(ReturnedPerm)
                                Dic_TrustUntrustPermSpecialAllow(fileSystemAccessRule.IdentityReference.Value + "$AllowNI") = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If
                        End If

                    ElseIf identityType = "User" Then
                        ' The user branch mirrors the group branch but writes only the user
                        ' dictionaries, so a report can separate user and group grants.
                        If Not Dic_TrustUntrustUserPermBasicAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value) Then
                            Dic_TrustUntrustUserPermBasicAllow.Add(fileSystemAccessRule.IdentityReference.Value, fileSystemAccessRule.IdentityReference.Value)
                        End If
                        ' Inherited user grants take the ALLOW suffix here; the Else part below
                        ' uses "$AllowNI".
                        If fileSystemAccessRule.IsInherited Then
                            If Not Dic_PermissionUserListAllowTrust.ContainsKey(fileSystemAccessRule.IdentityReference.Value + ALLOW) Then
                                Dic_PermissionUserListAllowTrust.Add(fileSystemAccessRule.IdentityReference.Value + ALLOW, permission)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_PermissionUserListAllowTrust.TryGetValue(fileSystemAccessRule.IdentityReference.Value + ALLOW, ReturnedPerm)
                                stbPerms.Append(permission).Append(ReturnedPerm)
                                Dic_PermissionUserListAllowTrust(fileSystemAccessRule.IdentityReference.Value + ALLOW) = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If
                            If Not Dic_TrustUntrustUserPermSpecialAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value + ALLOW) Then
                                Dic_TrustUntrustUserPermSpecialAllow.Add(fileSystemAccessRule.IdentityReference.Value + ALLOW, accessType)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_TrustUntrustUserPermSpecialAllow.TryGetValue(fileSystemAccessRule.IdentityReference.Value + ALLOW, ReturnedPerm)
                                stbPerms.Append(accessType).Append(ReturnedPerm)
                                Dic_TrustUntrustUserPermSpecialAllow(fileSystemAccessRule.IdentityReference.Value + ALLOW) = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If
                        Else
                            ' Explicit user grants merge under SID plus "$AllowNI"; two explicit
                            ' allow rules for one user become one concatenated string.
                            If Not Dic_PermissionUserListAllowTrust.ContainsKey(fileSystemAccessRule.IdentityReference.Value + "$AllowNI") Then
                                Dic_PermissionUserListAllowTrust.Add(fileSystemAccessRule.IdentityReference.Value + "$AllowNI", permission)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_PermissionUserListAllowTrust.TryGetValue(fileSystemAccessRule.IdentityReference.Value + "$AllowNI", ReturnedPerm)
                                stbPerms.Append(permission).Append(ReturnedPerm)
                                Dic_PermissionUserListAllowTrust(fileSystemAccessRule.IdentityReference.Value + "$AllowNI") = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If

                            If Not Dic_TrustUntrustUserPermSpecialAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value + "$AllowNI") Then
                                Dic_TrustUntrustUserPermSpecialAllow.Add(fileSystemAccessRule.IdentityReference.Value + "$AllowNI", accessType)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_TrustUntrustUserPermSpecialAllow.TryGetValue(fileSystemAccessRule.IdentityReference.Value + "$AllowNI", ReturnedPerm)
                                stbPerms.Append(accessType).Append(ReturnedPerm)
                                Dic_TrustUntrustUserPermSpecialAllow(fileSystemAccessRule.IdentityReference.Value + "$AllowNI") = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If
                        End If
                    ElseIf identityType = "Well Known Sid" Then
                        ' A well-known SID enters the seen-list before IsPermissionAppllicable is
                        ' checked. It can therefore appear in Dic_TrustUntrustWellKnownBasicAllow
                        ' with no permission entries at all.
                        If Not Dic_TrustUntrustWellKnownBasicAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value) Then
                            Dic_TrustUntrustWellKnownBasicAllow.Add(fileSystemAccessRule.IdentityReference.Value, fileSystemAccessRule.IdentityReference.Value)
                        End If
                        If fileSystemAccessRule.IsInherited Then
                            ' For well-known SIDs, permission text is stored only when
                            ' IsPermissionAppllicable accepts the rule. The check runs once for
                            ' each of the two maps, with the same rule each time.
                            If IsPermissionAppllicable(fileSystemAccessRule) Then
                                If Not Dic_PermissionWellKnownListAllowTrust.ContainsKey(fileSystemAccessRule.IdentityReference.Value + ALLOW) Then
                                    Dic_PermissionWellKnownListAllowTrust.Add(fileSystemAccessRule.IdentityReference.Value + ALLOW, permission)
                                Else
                                    Dim ReturnedPerm As String = String.Empty
                                    Dim stbPerms As New StringBuilder
                                    Dic_PermissionWellKnownListAllowTrust.TryGetValue(fileSystemAccessRule.IdentityReference.Value + ALLOW, ReturnedPerm)
                                    stbPerms.Append(permission).Append(ReturnedPerm)
                                    Dic_PermissionWellKnownListAllowTrust(fileSystemAccessRule.IdentityReference.Value + ALLOW) = stbPerms.ToString
                                    stbPerms = Nothing
                                    ReturnedPerm = Nothing
                                End If
                            End If
                            ' Same gate as above, applied before the special map is written, so
                            ' both well-known maps gain or skip an entry together.
                            If IsPermissionAppllicable(fileSystemAccessRule) Then
                                If Not Dic_TrustUntrustWellKnownSpecialAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value + ALLOW) Then
                                    Dic_TrustUntrustWellKnownSpecialAllow.Add(fileSystemAccessRule.IdentityReference.Value + ALLOW, accessType)
                                Else
                                    Dim ReturnedPerm As String = String.Empty
                                    Dim stbPerms As New StringBuilder
                                    Dic_TrustUntrustWellKnownSpecialAllow.TryGetValue(fileSystemAccessRule.IdentityReference.Value + ALLOW, ReturnedPerm)
                                    stbPerms.Append(accessType).Append(ReturnedPerm)
                                    Dic_TrustUntrustWellKnownSpecialAllow(fileSystemAccessRule.IdentityReference.Value + ALLOW) = stbPerms.ToString
                                    stbPerms = Nothing
                                    ReturnedPerm = Nothing
                                End If
                            End If
                        Else
                            ' Explicit well-known grants use the "$AllowNI" key, gated the same
                            ' way as inherited ones.
                            If IsPermissionAppllicable(fileSystemAccessRule) Then
                                If Not Dic_PermissionWellKnownListAllowTrust.ContainsKey(fileSystemAccessRule.IdentityReference.Value + "$AllowNI") Then
                                    Dic_PermissionWellKnownListAllowTrust.Add(fileSystemAccessRule.IdentityReference.Value + "$AllowNI", permission)
                                Else
                                    Dim ReturnedPerm As String = String.Empty
                                    Dim stbPerms As New StringBuilder
                                    Dic_PermissionWellKnownListAllowTrust.TryGetValue(fileSystemAccessRule.IdentityReference.Value + "$AllowNI", ReturnedPerm)
                                    stbPerms.Append(permission).Append(ReturnedPerm)
                                    Dic_PermissionWellKnownListAllowTrust(fileSystemAccessRule.IdentityReference.Value + "$AllowNI") = stbPerms.ToString
                                    stbPerms = Nothing
                                    ReturnedPerm = Nothing
                                End If
                            End If
                            ' Special-map counterpart of the explicit well-known entry, under the
                            ' same key and the same gate.
                            If IsPermissionAppllicable(fileSystemAccessRule) Then
                                If Not Dic_TrustUntrustWellKnownSpecialAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value + "$AllowNI") Then
                                    Dic_TrustUntrustWellKnownSpecialAllow.Add(fileSystemAccessRule.IdentityReference.Value + "$AllowNI", accessType)
                                Else
                                    Dim ReturnedPerm As String = String.Empty
                                    Dim stbPerms As New StringBuilder
                                    Dic_TrustUntrustWellKnownSpecialAllow.TryGetValue(fileSystemAccessRule.IdentityReference.Value + "$AllowNI", ReturnedPerm)
                                    stbPerms.Append(accessType).Append(ReturnedPerm)
                                    Dic_TrustUntrustWellKnownSpecialAllow(fileSystemAccessRule.IdentityReference.Value + "$AllowNI") = stbPerms.ToString
                                    stbPerms = Nothing
                                    ReturnedPerm = Nothing
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Deny rules follow the same account-kind split as allow rules. They are
                    ' written into the same Allow-named dictionaries, with DENY or "$DenyNI" as
                    ' the key suffix in place of the allow ones.
                    If identityType = "Alias" Or identityType = "Group" Then
                        ' A group that only denies is still added to the group seen-list, because
                        ' this branch adds the bare SID too.
                        If Not Dic_TrustUntrustPermBasicAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value) Then
                            Dic_TrustUntrustPermBasicAllow.Add(fileSystemAccessRule.IdentityReference.Value, fileSystemAccessRule.IdentityReference.Value)
                        End If
                        If fileSystemAccessRule.IsInherited Then
                            ' An inherited group deny is keyed SID plus DENY. An inherited allow
                            ' for the same SID sits under SID plus ALLOW, so the two never merge.
                            If Not Dic_PermissionListAllowTrust.ContainsKey(fileSystemAccessRule.IdentityReference.Value + DENY) Then
                                Dic_PermissionListAllowTrust.Add(fileSystemAccessRule.IdentityReference.Value + DENY, permission)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_PermissionListAllowTrust.TryGetValue(fileSystemAccessRule.IdentityReference.Value + DENY, ReturnedPerm)
                                stbPerms.Append(permission).Append(ReturnedPerm)
                                Dic_PermissionListAllowTrust(fileSystemAccessRule.IdentityReference.Value + DENY) = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If

                            ' The special map gets the inherited deny under the same SID plus DENY
                            ' key.
                            If Not Dic_TrustUntrustPermSpecialAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value + DENY) Then
                                Dic_TrustUntrustPermSpecialAllow.Add(fileSystemAccessRule.IdentityReference.Value + DENY, accessType)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_TrustUntrustPermSpecialAllow.TryGetValue(fileSystemAccessRule.IdentityReference.Value + DENY, ReturnedPerm)
                                stbPerms.Append(accessType).Append(ReturnedPerm)
                                Dic_TrustUntrustPermSpecialAllow(fileSystemAccessRule.IdentityReference.Value + DENY) = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If
                        Else
                            ' An explicit group deny is keyed SID plus "$DenyNI", completing the
                            ' four suffixes one SID can have in a map.
                            If Not Dic_PermissionListAllowTrust.ContainsKey(fileSystemAccessRule.IdentityReference.Value + "$DenyNI") Then
                                Dic_PermissionListAllowTrust.Add(fileSystemAccessRule.IdentityReference.Value + "$DenyNI", permission)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_PermissionListAllowTrust.TryGetValue(fileSystemAccessRule.IdentityReference.Value + "$DenyNI", ReturnedPerm)
                                stbPerms.Append(permission).Append(ReturnedPerm)
                                Dic_PermissionListAllowTrust(fileSystemAccessRule.IdentityReference.Value + "$DenyNI") = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If

                            ' The special-map entry for an explicit group deny, under the same
                            ' "$DenyNI" key.
                            If Not Dic_TrustUntrustPermSpecialAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value + "$DenyNI") Then
                                Dic_TrustUntrustPermSpecialAllow.Add(fileSystemAccessRule.IdentityReference.Value + "$DenyNI", accessType)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_TrustUntrustPermSpecialAllow.TryGetValue(fileSystemAccessRule.IdentityReference.Value + "$DenyNI", ReturnedPerm)
                                stbPerms.Append(accessType).Append(ReturnedPerm)
                                Dic_TrustUntrustPermSpecialAllow(fileSystemAccessRule.IdentityReference.Value + "$DenyNI") = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If
                        End If
                    ElseIf identityType = "User" Then
                        ' The user deny branch mirrors the group deny branch, writing the user
                        ' dictionaries with DENY or "$DenyNI" keys.
                        If Not Dic_TrustUntrustUserPermBasicAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value) Then
                            Dic_TrustUntrustUserPermBasicAllow.Add(fileSystemAccessRule.IdentityReference.Value, fileSystemAccessRule.IdentityReference.Value)
                        End If
                        If fileSystemAccessRule.IsInherited Then
                            ' An inherited user deny merges here by the same prepend rule, with no
                            ' separator between texts.
                            If Not Dic_PermissionUserListAllowTrust.ContainsKey(fileSystemAccessRule.IdentityReference.Value + DENY) Then
                                Dic_PermissionUserListAllowTrust.Add(fileSystemAccessRule.IdentityReference.Value + DENY, permission)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_PermissionUserListAllowTrust.TryGetValue(fileSystemAccessRule.IdentityReference.Value + DENY, ReturnedPerm)
                                stbPerms.Append(permission).Append(ReturnedPerm)
                                Dic_PermissionUserListAllowTrust(fileSystemAccessRule.IdentityReference.Value + DENY) = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If

                            If Not Dic_TrustUntrustUserPermSpecialAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value + DENY) Then
                                Dic_TrustUntrustUserPermSpecialAllow.Add(fileSystemAccessRule.IdentityReference.Value + DENY, accessType)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_TrustUntrustUserPermSpecialAllow.TryGetValue(fileSystemAccessRule.IdentityReference.Value + DENY, ReturnedPerm)
                                stbPerms.Append(accessType).Append(ReturnedPerm)
                                Dic_TrustUntrustUserPermSpecialAllow(fileSystemAccessRule.IdentityReference.Value + DENY) = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If
                        Else
                            ' An explicit user deny goes under SID plus "$DenyNI" in the user
                            ' permission map.
                            If Not Dic_PermissionUserListAllowTrust.ContainsKey(fileSystemAccessRule.IdentityReference.Value + "$DenyNI") Then
                                Dic_PermissionUserListAllowTrust.Add(fileSystemAccessRule.IdentityReference.Value + "$DenyNI", permission)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_PermissionUserListAllowTrust.TryGetValue(fileSystemAccessRule.IdentityReference.Value + "$DenyNI", ReturnedPerm)
                                stbPerms.Append(permission).Append(ReturnedPerm)
                                Dic_PermissionUserListAllowTrust(fileSystemAccessRule.IdentityReference.Value + "$DenyNI") = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If

                            ' The special-map counterpart of the explicit user deny, under the
                            ' same key.
                            If Not Dic_TrustUntrustUserPermSpecialAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value + "$DenyNI") Then
                                Dic_TrustUntrustUserPermSpecialAllow.Add(fileSystemAccessRule.IdentityReference.Value + "$DenyNI", accessType)
                            Else
                                Dim ReturnedPerm As String = String.Empty
                                Dim stbPerms As New StringBuilder
                                Dic_TrustUntrustUserPermSpecialAllow.TryGetValue(fileSystemAccessRule.IdentityReference.Value + "$DenyNI", ReturnedPerm)
                                stbPerms.Append(accessType).Append(ReturnedPerm)
                                Dic_TrustUntrustUserPermSpecialAllow(fileSystemAccessRule.IdentityReference.Value + "$DenyNI") = stbPerms.ToString
                                stbPerms = Nothing
                                ReturnedPerm = Nothing
                            End If
                        End If
                    ElseIf identityType = "Well Known Sid" Then
                        ' A well-known SID that only denies still enters the well-known seen-list
                        ' here, before any IsPermissionAppllicable check.
                        If Not Dic_TrustUntrustWellKnownBasicAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value) Then
                            Dic_TrustUntrustWellKnownBasicAllow.Add(fileSystemAccessRule.IdentityReference.Value, fileSystemAccessRule.IdentityReference.Value)
                        End If
                        If fileSystemAccessRule.IsInherited Then
                            ' Inherited well-known denies are kept only when
                            ' IsPermissionAppllicable accepts the rule, exactly as for allows.
                            If IsPermissionAppllicable(fileSystemAccessRule) Then
                                If Not Dic_PermissionWellKnownListAllowTrust.ContainsKey(fileSystemAccessRule.IdentityReference.Value + DENY) Then
                                    Dic_PermissionWellKnownListAllowTrust.Add(fileSystemAccessRule.IdentityReference.Value + DENY, permission)
                                Else
                                    Dim ReturnedPerm As String = String.Empty
                                    Dim stbPerms As New StringBuilder
                                    Dic_PermissionWellKnownListAllowTrust.TryGetValue(fileSystemAccessRule.IdentityReference.Value + DENY, ReturnedPerm)
                                    stbPerms.Append(permission).Append(ReturnedPerm)
                                    Dic_PermissionWellKnownListAllowTrust(fileSystemAccessRule.IdentityReference.Value + DENY) = stbPerms.ToString
                                    stbPerms = Nothing
                                    ReturnedPerm = Nothing
                                End If
                            End If

                            ' Same gate repeated before writing the special map, keeping it
                            ' aligned with the permission map.
                            If IsPermissionAppllicable(fileSystemAccessRule) Then
                                If Not Dic_TrustUntrustWellKnownSpecialAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value + DENY) Then
                                    Dic_TrustUntrustWellKnownSpecialAllow.Add(fileSystemAccessRule.IdentityReference.Value + DENY, accessType)
                                Else
                                    Dim ReturnedPerm As String = String.Empty
                                    Dim stbPerms As New StringBuilder
                                    Dic_TrustUntrustWellKnownSpecialAllow.TryGetValue(fileSystemAccessRule.IdentityReference.Value + DENY, ReturnedPerm)
                                    stbPerms.Append(accessType).Append(ReturnedPerm)
                                    Dic_TrustUntrustWellKnownSpecialAllow(fileSystemAccessRule.IdentityReference.Value + DENY) = stbPerms.ToString
                                    stbPerms = Nothing
                                    ReturnedPerm = Nothing
                                End If
                            End If
                        Else
                            ' Explicit well-known denies use the "$DenyNI" key under the same
                            ' gate.
                            If IsPermissionAppllicable(fileSystemAccessRule) Then
                                If Not Dic_PermissionWellKnownListAllowTrust.ContainsKey(fileSystemAccessRule.IdentityReference.Value + "$DenyNI") Then
                                    Dic_PermissionWellKnownListAllowTrust.Add(fileSystemAccessRule.IdentityReference.Value + "$DenyNI", permission)
                                Else
                                    Dim ReturnedPerm As String = String.Empty
                                    Dim stbPerms As New StringBuilder
                                    Dic_PermissionWellKnownListAllowTrust.TryGetValue(fileSystemAccessRule.IdentityReference.Value + "$DenyNI", ReturnedPerm)
                                    stbPerms.Append(permission).Append(ReturnedPerm)
                                    Dic_PermissionWellKnownListAllowTrust(fileSystemAccessRule.IdentityReference.Value + "$DenyNI") = stbPerms.ToString
                                    stbPerms = Nothing
                                    ReturnedPerm = Nothing
                                End If
                            End If

                            ' Special-map counterpart for explicit well-known denies.
                            If IsPermissionAppllicable(fileSystemAccessRule) Then
                                If Not Dic_TrustUntrustWellKnownSpecialAllow.ContainsKey(fileSystemAccessRule.IdentityReference.Value + "$DenyNI") Then
                                    Dic_TrustUntrustWellKnownSpecialAllow.Add(fileSystemAccessRule.IdentityReference.Value + "$DenyNI", accessType)
                                Else
                                    Dim ReturnedPerm As String = String.Empty
                                    Dim stbPerms As New StringBuilder
                                    Dic_TrustUntrustWellKnownSpecialAllow.TryGetValue(fileSystemAccessRule.IdentityReference.Value + "$DenyNI", ReturnedPerm)
                                    stbPerms.Append(accessType).Append(ReturnedPerm)
                                    Dic_TrustUntrustWellKnownSpecialAllow(fileSystemAccessRule.IdentityReference.Value + "$DenyNI") = stbPerms.ToString
                                    stbPerms = Nothing
                                    ReturnedPerm = Nothing
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' When _permissionGroups holds entries, the specific search is used; an empty
            ' collection selects the search over all items. The same nine dictionaries go to
            ' either one, in user, group and well-known order.
            If _permissionGroups.Count > 0 Then
                ' The nine dictionaries are passed with the ByRef result strings and TYPE_FILE, so
                ' whatever this search writes into those strings reaches this method's caller.
                SearchSpecificUserPermissionsFromDictionary(Dic_TrustUntrustUserPermBasicAllow, Dic_PermissionUserListAllowTrust, Dic_TrustUntrustUserPermSpecialAllow, Dic_TrustUntrustPermBasicAllow, Dic_PermissionListAllowTrust, Dic_TrustUntrustPermSpecialAllow, Dic_TrustUntrustWellKnownBasicAllow, Dic_PermissionWellKnownListAllowTrust, Dic_TrustUntrustWellKnownSpecialAllow, user_Alllow, group_Allow, Path, user_Deny, group_Deny, TYPE_FILE)
            Else
                ' Same arguments as the specific search, for the case where _permissionGroups is
                ' empty.
                SearchAllItemsPermissionFromDictionary(Dic_TrustUntrustUserPermBasicAllow, Dic_PermissionUserListAllowTrust, Dic_TrustUntrustUserPermSpecialAllow, Dic_TrustUntrustPermBasicAllow, Dic_PermissionListAllowTrust, Dic_TrustUntrustPermSpecialAllow, Dic_TrustUntrustWellKnownBasicAllow, Dic_PermissionWellKnownListAllowTrust, Dic_TrustUntrustWellKnownSpecialAllow, user_Alllow, group_Allow, Path, user_Deny, group_Deny, TYPE_FILE)
            End If
        Catch ex As Exception
            ' The error is logged through the VB Err object under a fixed label and not rethrown,
            ' so the caller sees a normal return with its result strings unchanged.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateBasicandSpecialPermFromAceFileListForFile")
        Finally
            ' Finally runs on success and on failure; setting these locals to Nothing only drops
            ' references and has no effect on the results already handed to the search.
            Dic_PermissionWellKnownListAllowTrust = Nothing
            Dic_TrustUntrustWellKnownBasicAllow = Nothing
            Dic_PermissionUserListAllowTrust = Nothing
            Dic_TrustUntrustUserPermBasicAllow = Nothing
            Dic_PermissionListAllowTrust = Nothing
            Dic_TrustUntrustPermBasicAllow = Nothing
            fsecurty = Nothing
            authRulecollection = Nothing
            identityType = Nothing
            IdentityName = Nothing
            serverName = Nothing
            permission = Nothing
            tempPerms = Nothing
            accessType = Nothing
        End Try
    End Sub

#End Region

End Class
