' Reads one folder's access control list, sorts each rule by principal kind, by allow or deny, and
' by inherited or explicit, and then passes the sorted results to a report routine. For each rule,
' class helpers turn the SID into a principal kind and the rights mask into two permission texts.
' Those texts are filed under keys made from the SID string plus a suffix. Groups and aliases,
' users, and well known SIDs each get two text dictionaries, one basic and one special, plus a
' dictionary that acts as a set of the SIDs seen. One of two search routines is called only after
' the whole rule list has been walked, so a failure part way through the loop skips both search
' calls for that folder.
Imports NTFSManagerCommon

Partial Public Class BuiltinReports


    ''' <summary>
    ''' This method never assigns the five ByRef strings; it only forwards them, with the nine
    ''' dictionaries, to the search routine at the end. strFolderName has two uses: it is the source
    ''' of the server name, and it is the path handed to Directory.GetAccessControl, so it must be a
    ''' path that call accepts.
    ''' </summary>
    Private Sub SeparateBasicAndSpecialPermissionsForFolder(ByRef strMainHeader As String, ByRef strSubHeader As String, ByRef strFolderName As String, ByRef strFolderOwner As String, ByRef strFolderCreationTime As String)
        Dim odir As System.Security.AccessControl.DirectorySecurity = Nothing
        Dim ocol As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
        Dim strAceType As String = String.Empty
        Dim strPrincipalName As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim strBasicPerm As String = String.Empty
        Dim strSpecialPerm As String = String.Empty
        Dim strAppliedto As String = String.Empty
        Dim strTemp As String = String.Empty
        ' Group and alias rules go here. Each key is a SID string plus a suffix, and each value
        ' joins the texts of every rule that produced the same key.
        Dim strCollectionBasic As New Dictionary(Of String, String)
        ' Rules whose principal kind is User go into this pair. Inherited rules use the ALLOW or
        ' DENY suffix and explicit rules use "$AllowNI" or "$DenyNI", matching the group
        ' dictionaries.
        Dim paramoColNI As New Dictionary(Of String, String)
        Dim strCollectionSpecial As New Dictionary(Of String, String)
        Dim paramoColSpecialNI As New Dictionary(Of String, String)
        ' These three dictionaries map a SID string to itself, so each works as a set of
        ' principals seen for one kind. The ContainsKey checks before each Add stop a second rule
        ' for the same SID from throwing.
        Dim paramoclnAlias As New Dictionary(Of String, String)
        Dim paramoclnUser As New Dictionary(Of String, String)
        Dim paramoclnOthers As New Dictionary(Of String, String)
        ' This pair holds well known SID rules. Only rules for which IsPermissionAppllicable
        ' returns True are stored here.
        Dim paramoBasicPermOthers As Dictionary(Of String, String)
        Dim paramoSpePermOthers As Dictionary(Of String, String)
        paramoBasicPermOthers = New Dictionary(Of String, String)
        paramoSpePermOthers = New Dictionary(Of String, String)
        Dim arg As System.Security.AccessControl.FileSystemAccessRule
        Try
            ' The server name comes from the UNC path and is also the domain passed to every SID
            ' translation in the loop. It is stored in AssignedServerName before the folder's
            ' security is read, so it is already assigned if GetAccessControl then fails.
            strDomainName = GetServerNameFromUNCPath(strFolderName)
            AssignedServerName = strDomainName
            ' Reading the security descriptor can throw, for example when the path does not exist
            ' or access is refused. In that case the Catch below logs the error and no search call
            ' is made for this folder.
            odir = System.IO.Directory.GetAccessControl(strFolderName)
            ' Passing True for both flags returns explicit and inherited rules. Asking for
            ' SecurityIdentifier makes IdentityReference.Value the SID string, so every dictionary
            ' key is SID based and does not depend on how names resolve.
            ocol = odir.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            ' Rules are visited in access list order. Because the merges below prepend, this order
            ' decides the order of fragments inside each joined text.
            For Each arg In ocol
                ' The branches below are chosen on strAceType after this call. If it holds none of
                ' "Alias", "Group", "User" or "Well Known Sid", the rule is added to no dictionary
                ' and the loop moves on.
                TranslateAccountSid(arg.IdentityReference, strDomainName, strPrincipalName, strAceType)
                Dim strAcctype As String = String.Empty
                Dim blnBasic As Boolean = False
                ' This rights text is the value stored in the basic dictionary of whichever kind
                ' matches.
                strBasicPerm = GetSpecialRightsCategory(arg.FileSystemRights, blnBasic, strAcctype)
                strSpecialPerm = InterpretEffectiveRightsWithGeneric(arg.FileSystemRights)
                strAppliedto = strBasicPerm
                ' strAcctype is overwritten here. The special dictionaries therefore receive the
                ' InterpretEffectiveRightsWithGeneric text, not anything GetSpecialRightsCategory
                ' wrote into strAcctype.
                strAcctype = strSpecialPerm
                ' AccessControlType is either Allow or Deny, so every deny rule takes the Else
                ' branch further down.
                If arg.AccessControlType = System.Security.AccessControl.AccessControlType.Allow Then
                    ' Groups and aliases share one pair of dictionaries, so rules for the same SID
                    ' under either kind merge into the same keys.
                    If strAceType = "Alias" Or strAceType = "Group" Then
                        'no need to check based on inherited or explicit
                        If Not paramoclnAlias.ContainsKey(arg.IdentityReference.Value) Then
                            paramoclnAlias.Add(arg.IdentityReference.Value, arg.IdentityReference.Value)
                        End If
                        ' Inherited rules are keyed with the ALLOW suffix and explicit ones with
                        ' "$AllowNI". One group can therefore hold an inherited entry and an
                        ' explicit entry side by side.
                        If arg.IsInherited = True Then
                            ' The first rule for this key is stored as it is.
                            If Not strCollectionBasic.ContainsKey(arg.IdentityReference.Value & ALLOW) Then
                                strCollectionBasic.Add(arg.IdentityReference.Value & ALLOW, strBasicPerm)
                            Else
                                ' Later rules are merged by placing the new text before the old
                                ' one, with no separator. Example: an earlier rule stored "R" and
                                ' this rule yields "W", so the key becomes "WR"; a third rule
                                ' yielding "X" makes it "XWR".
                                Dim strOldAllow As String = String.Empty
                                Dim strNewcollectionBasic As New System.Text.StringBuilder
                                strCollectionBasic.TryGetValue((arg.IdentityReference.Value & ALLOW), strOldAllow)
                                strNewcollectionBasic.Append(strBasicPerm).Append(strOldAllow)
                                ' Assigning through Item replaces the value of a key that already
                                ' exists, where Add would throw on the duplicate.
                                strCollectionBasic.Item((arg.IdentityReference.Value & ALLOW)) = strNewcollectionBasic.ToString
                                strNewcollectionBasic = Nothing
                                strOldAllow = Nothing
                            End If
                            ' The special text is merged the same way, separately from the basic
                            ' one. Both dictionaries are updated for every group rule, so the two
                            ' always end up with the same key set.
                            If Not strCollectionSpecial.ContainsKey(arg.IdentityReference.Value & ALLOW) Then
                                strCollectionSpecial.Add(arg.IdentityReference.Value & ALLOW, strAcctype)
                            Else
                                Dim strOldAllow As String = String.Empty
                                Dim strNewcollectionSpecial As New System.Text.StringBuilder
                                strCollectionSpecial.TryGetValue((arg.IdentityReference.Value & ALLOW), strOldAllow)
                                strNewcollectionSpecial.Append(strAcctype).Append(strOldAllow)
                                strCollectionSpecial.Item((arg.IdentityReference.Value & ALLOW)) = strNewcollectionSpecial.ToString
                                strNewcollectionSpecial = Nothing
                                strOldAllow = Nothing
                            End If
                        Else
                            ' An explicit group allow rule follows the same add-or-prepend steps
                            ' under the "$AllowNI" key.
                            If Not strCollectionBasic.ContainsKey(arg.IdentityReference.Value & "$AllowNI") Then
                                strCollectionBasic.Add(arg.IdentityReference.Value & "$AllowNI", strBasicPerm)
                            Else
                                Dim strOldAllow As String = String.Empty
                                Dim strNewcollectionBasic As New System.Text.StringBuilder
                                strCollectionBasic.TryGetValue((arg.IdentityReference.Value & "$AllowNI"), strOldAllow)
                                strNewcollectionBasic.Append(strBasicPerm).Append(strOldAllow)
                                strCollectionBasic.Item((arg.IdentityReference.Value & "$AllowNI")) = strNewcollectionBasic.ToString
                                strNewcollectionBasic = Nothing
                                strOldAllow = Nothing
                            End If
                            ' This is the special-text counterpart for an explicit group allow
                            ' rule, using the same key as the basic entry above.
                            If Not strCollectionSpecial.ContainsKey(arg.IdentityReference.Value & "$AllowNI") Then
                                strCollectionSpecial.Add(arg.IdentityReference.Value & "$AllowNI", strAcctype)
                            Else
                                Dim strOldAllow As String = String.Empty
                                Dim strNewcollectionSpecial As New System.Text.StringBuilder
                                strCollectionSpecial.TryGetValue((arg.IdentityReference.Value & "$AllowNI"), strOldAllow)
                                strNewcollectionSpecial.Append(strAcctype).Append(strOldAllow)
                                strCollectionSpecial.Item((arg.IdentityReference.Value & "$AllowNI")) = strNewcollectionSpecial.ToString
                                strNewcollectionSpecial = Nothing
                                strOldAllow = Nothing
                            End If
                        End If
                    ElseIf strAceType = "User" Then
                        'no need to check based on inherited or explicit
                        If Not paramoclnUser.ContainsKey(arg.IdentityReference.Value) Then
                            ' Users are recorded in their own set, and their texts go to
                            ' paramoColNI and paramoColSpecialNI. This keeps them apart from group
                            ' entries that have the same suffixes.
                            paramoclnUser.Add(arg.IdentityReference.Value, arg.IdentityReference.Value)
                        End If
                        ' Users use the same inherited versus explicit split as groups: ALLOW for
                        ' inherited rules, "$AllowNI" for explicit ones.
                        If arg.IsInherited = True Then
                            ' The first inherited allow text for this user is stored as it is;
                            ' later ones are prepended to it.
                            If Not paramoColNI.ContainsKey(arg.IdentityReference.Value & ALLOW) Then
                                paramoColNI.Add(arg.IdentityReference.Value & ALLOW, strBasicPerm)
                            Else
                                Dim strOldAllow As String = String.Empty
                                Dim strNewcollectionBasic As New System.Text.StringBuilder
                                paramoColNI.TryGetValue((arg.IdentityReference.Value & ALLOW), strOldAllow)
                                strNewcollectionBasic.Append(strBasicPerm).Append(strOldAllow)
                                paramoColNI.Item((arg.IdentityReference.Value & ALLOW)) = strNewcollectionBasic.ToString
                                strNewcollectionBasic = Nothing
                                strOldAllow = Nothing
                            End If
                            ' The special text for the same user key is merged independently of
                            ' the basic text.
                            If Not paramoColSpecialNI.ContainsKey(arg.IdentityReference.Value & ALLOW) Then
                                paramoColSpecialNI.Add(arg.IdentityReference.Value & ALLOW, strAcctype)
                            Else
                                Dim strOldAllow As String = String.Empty
                                Dim strNewcollectionSpecial As New System.Text.StringBuilder
                                paramoColSpecialNI.TryGetValue((arg.IdentityReference.Value & ALLOW), strOldAllow)
                                strNewcollectionSpecial.Append(strAcctype).Append(strOldAllow)
                                paramoColSpecialNI.Item((arg.IdentityReference.Value & ALLOW)) = strNewcollectionSpecial.ToString
                                strNewcollectionSpecial = Nothing
                                strOldAllow = Nothing
                            End If
                        Else
                            ' An explicit user allow rule follows the same add-or-prepend steps
                            ' under "$AllowNI".
                            If Not paramoColNI.ContainsKey(arg.IdentityReference.Value & "$AllowNI") Then
                                paramoColNI.Add(arg.IdentityReference.Value & "$AllowNI", strBasicPerm)
                            Else
                                Dim strOldAllow As String = String.Empty
                                Dim strNewcollectionBasic As New System.Text.StringBuilder
                                paramoColNI.TryGetValue((arg.IdentityReference.Value & "$AllowNI"), strOldAllow)
                                strNewcollectionBasic.Append(strBasicPerm).Append(strOldAllow)
                                paramoColNI.Item((arg.IdentityReference.Value & "$AllowNI")) = strNewcollectionBasic.ToString
                                strNewcollectionBasic = Nothing
                                strOldAllow = Nothing
                            End If
                            ' This is the special-text counterpart for the explicit user key.
                            If Not paramoColSpecialNI.ContainsKey(arg.IdentityReference.Value & "$AllowNI") Then
                                paramoColSpecialNI.Add(arg.IdentityReference.Value & "$AllowNI", strAcctype)
                            Else
                                Dim strOldAllow As String = String.Empty
                                Dim strNewcollectionSpecial As New System.Text.StringBuilder
                                paramoColSpecialNI.TryGetValue((arg.IdentityReference.Value & "$AllowNI"), strOldAllow)
                                strNewcollectionSpecial.Append(strAcctype).Append(strOldAllow)
                                paramoColSpecialNI.Item((arg.IdentityReference.Value & "$AllowNI")) = strNewcollectionSpecial.ToString
                                strNewcollectionSpecial = Nothing
                                strOldAllow = Nothing
                            End If
                        End If
                    ElseIf strAceType = "Well Known Sid" Then
                        'no need to check based on inherited or explicit
                        If Not paramoclnOthers.ContainsKey(arg.IdentityReference.Value) Then
                            ' A well known SID is added to this set before IsPermissionAppllicable
                            ' is checked. The set can therefore hold SIDs that have no entry in
                            ' either text dictionary.
                            paramoclnOthers.Add(arg.IdentityReference.Value, arg.IdentityReference.Value)
                        End If
                        If arg.IsInherited = True Then
                            ' IsPermissionAppllicable filters only well known SID rules. It is
                            ' called separately for the basic and the special dictionary, so the
                            ' two match only when it gives the same answer for the same rule.
                            If IsPermissionAppllicable(arg) Then
                                If Not paramoBasicPermOthers.ContainsKey(arg.IdentityReference.Value & ALLOW) Then
                                    paramoBasicPermOthers.Add(arg.IdentityReference.Value & ALLOW, strBasicPerm)
                                Else
                                    Dim strOldAllow As String = String.Empty
                                    Dim strNewcollectionBasic As New System.Text.StringBuilder
                                    paramoBasicPermOthers.TryGetValue((arg.IdentityReference.Value & ALLOW), strOldAllow)
                                    strNewcollectionBasic.Append(strBasicPerm).Append(strOldAllow)
                                    paramoBasicPermOthers.Item((arg.IdentityReference.Value & ALLOW)) = strNewcollectionBasic.ToString
                                    strNewcollectionBasic = Nothing
                                    strOldAllow = Nothing
                                End If
                            End If
                            ' This second filtered check decides whether the special text for this
                            ' inherited rule is stored.
                            If IsPermissionAppllicable(arg) Then
                                If Not paramoSpePermOthers.ContainsKey(arg.IdentityReference.Value & ALLOW) Then
                                    paramoSpePermOthers.Add(arg.IdentityReference.Value & ALLOW, strAcctype)
                                Else
                                    Dim strOldAllow As String = String.Empty
                                    Dim strNewcollectionSpecial As New System.Text.StringBuilder
                                    paramoSpePermOthers.TryGetValue((arg.IdentityReference.Value & ALLOW), strOldAllow)
                                    strNewcollectionSpecial.Append(strAcctype).Append(strOldAllow)
                                    paramoSpePermOthers.Item((arg.IdentityReference.Value & ALLOW)) = strNewcollectionSpecial.ToString
                                    strNewcollectionSpecial = Nothing
                                    strOldAllow = Nothing
                                End If
                            End If
                        Else
                            ' Explicit well known SID allow rules pass the same filter and are
                            ' stored under "$AllowNI".
                            If IsPermissionAppllicable(arg) Then
                                If Not paramoBasicPermOthers.ContainsKey(arg.IdentityReference.Value & "$AllowNI") Then
                                    paramoBasicPermOthers.Add(arg.IdentityReference.Value & "$AllowNI", strBasicPerm)
                                Else
                                    Dim strOldAllow As String = String.Empty
                                    Dim strNewcollectionBasic As New System.Text.StringBuilder
                                    paramoBasicPermOthers.TryGetValue((arg.IdentityReference.Value & "$AllowNI"), strOldAllow)
                                    strNewcollectionBasic.Append(strBasicPerm).Append(strOldAllow)
                                    paramoBasicPermOthers.Item((arg.IdentityReference.Value & "$AllowNI")) = strNewcollectionBasic.ToString
                                    strNewcollectionBasic = Nothing
                                    strOldAllow = Nothing
                                End If
                            End If
                            ' This is the special-text counterpart for the explicit well known SID
                            ' key, with the filter checked again.
                            If IsPermissionAppllicable(arg) Then
                                If Not paramoSpePermOthers.ContainsKey(arg.IdentityReference.Value & "$AllowNI") Then
                                    paramoSpePermOthers.Add(arg.IdentityReference.Value & "$AllowNI", strAcctype)
                                Else
                                    Dim strOldAllow As String = String.Empty
                                    Dim strNewcollectionSpecial As New System.Text.StringBuilder
                                    paramoSpePermOthers.TryGetValue((arg.IdentityReference.Value & "$AllowNI"), strOldAllow)
                                    strNewcollectionSpecial.Append(strAcctype).Append(strOldAllow)
                                    paramoSpePermOthers.Item((arg.IdentityReference.Value & "$AllowNI")) = strNewcollectionSpecial.ToString
                                    strNewcollectionSpecial = Nothing
                                    strOldAllow = Nothing
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Deny rules mirror the allow branch, using DENY for inherited keys and
                    ' "$DenyNI" for explicit ones. Allow and deny texts for one SID therefore
                    ' never merge with each other.
                    If strAceType = "Alias" Or strAceType = "Group" Then
                        'No need to check based on inherited or not
                        If Not paramoclnAlias.ContainsKey(arg.IdentityReference.Value) Then
                            paramoclnAlias.Add(arg.IdentityReference.Value, arg.IdentityReference.Value)
                        End If
                        ' For groups, inherited deny rules are keyed with DENY and explicit deny
                        ' rules with "$DenyNI".
                        If arg.IsInherited = True Then
                            If Not strCollectionBasic.ContainsKey(arg.IdentityReference.Value & DENY) Then
                                strCollectionBasic.Add(arg.IdentityReference.Value & DENY, strBasicPerm)
                            Else
                                ' The same prepend merge applies: the new deny text comes first,
                                ' then the earlier one.
                                Dim strOldDeny As String = String.Empty
                                Dim strNewcollectionBasic As New System.Text.StringBuilder
                                strCollectionBasic.TryGetValue((arg.IdentityReference.Value & DENY), strOldDeny)
                                strNewcollectionBasic.Append(strBasicPerm).Append(strOldDeny)
                                strCollectionBasic.Item((arg.IdentityReference.Value & DENY)) = strNewcollectionBasic.ToString
                                strNewcollectionBasic = Nothing
                                strOldDeny = Nothing
                            End If

                            ' The special deny text for the same group key is merged separately
                            ' from the basic one.
                            If Not strCollectionSpecial.ContainsKey(arg.IdentityReference.Value & DENY) Then
                                strCollectionSpecial.Add(arg.IdentityReference.Value & DENY, strAcctype)
                            Else
                                Dim strOldDeny As String = String.Empty
                                Dim strNewcollectionSpecial As New System.Text.StringBuilder
                                strCollectionSpecial.TryGetValue((arg.IdentityReference.Value & DENY), strOldDeny)
                                strNewcollectionSpecial.Append(strAcctype).Append(strOldDeny)
                                strCollectionSpecial.Item((arg.IdentityReference.Value & DENY)) = strNewcollectionSpecial.ToString
                                strNewcollectionSpecial = Nothing
                                strOldDeny = Nothing
                            End If
                        Else
                            ' An explicit group deny rule follows the same add-or-prepend steps
                            ' under "$DenyNI".
                            If Not strCollectionBasic.ContainsKey(arg.IdentityReference.Value & "$DenyNI") Then
                                strCollectionBasic.Add(arg.IdentityReference.Value & "$DenyNI", strBasicPerm)
                            Else
                                Dim strOldDeny As String = String.Empty
                                Dim strNewcollectionBasic As New System.Text.StringBuilder
                                strCollectionBasic.TryGetValue((arg.IdentityReference.Value & "$DenyNI"), strOldDeny)
                                strNewcollectionBasic.Append(strBasicPerm).Append(strOldDeny)
                                strCollectionBasic.Item((arg.IdentityReference.Value & "$DenyNI")) = strNewcollectionBasic.ToString
                                strNewcollectionBasic = Nothing
                                strOldDeny = Nothing
                            End If

                            ' This is the special-text counterpart for the explicit group deny
                            ' key.
                            If Not strCollectionSpecial.ContainsKey(arg.IdentityReference.Value & "$DenyNI") Then
                                strCollectionSpecial.Add(arg.IdentityReference.Value & "$DenyNI", strAcctype)
                            Else
                                Dim strOldDeny As String = String.Empty
                                Dim strNewcollectionSpecial As New System.Text.StringBuilder
                                strCollectionSpecial.TryGetValue((arg.IdentityReference.Value & "$DenyNI"), strOldDeny)
                                strNewcollectionSpecial.Append(strAcctype).Append(strOldDeny)
                                strCollectionSpecial.Item((arg.IdentityReference.Value & "$DenyNI")) = strNewcollectionSpecial.ToString
                                strNewcollectionSpecial = Nothing
                                strOldDeny = Nothing
                            End If
                        End If
                    ElseIf strAceType = "User" Then
                        'No need to check based on inherited or not
                        If Not paramoclnUser.ContainsKey(arg.IdentityReference.Value) Then
                            ' A user with only deny rules still enters paramoclnUser, so the user
                            ' set covers both allow and deny principals.
                            paramoclnUser.Add(arg.IdentityReference.Value, arg.IdentityReference.Value)
                        End If
                        ' User deny texts go to the same two user dictionaries as allow texts,
                        ' separated only by the key suffix.
                        If arg.IsInherited = True Then
                            If Not paramoColNI.ContainsKey(arg.IdentityReference.Value & DENY) Then
                                paramoColNI.Add(arg.IdentityReference.Value & DENY, strBasicPerm)
                            Else
                                Dim strOldDeny As String = String.Empty
                                Dim strNewcollectionBasic As New System.Text.StringBuilder
                                paramoColNI.TryGetValue((arg.IdentityReference.Value & DENY), strOldDeny)
                                strNewcollectionBasic.Append(strBasicPerm).Append(strOldDeny)
                                paramoColNI.Item((arg.IdentityReference.Value & DENY)) = strNewcollectionBasic.ToString
                                strNewcollectionBasic = Nothing
                                strOldDeny = Nothing
                            End If

                            ' The special deny text for an inherited user rule is merged under the
                            ' same DENY key.
                            If Not paramoColSpecialNI.ContainsKey(arg.IdentityReference.Value & DENY) Then
                                paramoColSpecialNI.Add(arg.IdentityReference.Value & DENY, strAcctype)
                            Else
                                Dim strOldDeny As String = String.Empty
                                Dim strNewcollectionSpecial As New System.Text.StringBuilder
                                paramoColSpecialNI.TryGetValue((arg.IdentityReference.Value & DENY), strOldDeny)
                                strNewcollectionSpecial.Append(strAcctype).Append(strOldDeny)
                                paramoColSpecialNI.Item((arg.IdentityReference.Value & DENY)) = strNewcollectionSpecial.ToString
                                strNewcollectionSpecial = Nothing
                                strOldDeny = Nothing
                            End If
                        Else
                            ' An explicit user deny rule uses the "$DenyNI" key in both user
                            ' dictionaries.
                            If Not paramoColNI.ContainsKey(arg.IdentityReference.Value & "$DenyNI") Then
                                paramoColNI.Add(arg.IdentityReference.Value & "$DenyNI", strBasicPerm)
                            Else
                                Dim strOldDeny As String = String.Empty
                                Dim strNewcollectionBasic As New System.Text.StringBuilder
                                paramoColNI.TryGetValue((arg.IdentityReference.Value & "$DenyNI"), strOldDeny)
                                strNewcollectionBasic.Append(strBasicPerm).Append(strOldDeny)
                                paramoColNI.Item((arg.IdentityReference.Value & "$DenyNI")) = strNewcollectionBasic.ToString
                                strNewcollectionBasic = Nothing
                                strOldDeny = Nothing
                            End If

                            ' This is the special-text counterpart for the explicit user deny key.
                            If Not paramoColSpecialNI.ContainsKey(arg.IdentityReference.Value & "$DenyNI") Then
                                paramoColSpecialNI.Add(arg.IdentityReference.Value & "$DenyNI", strAcctype)
                            Else
                                Dim strOldDeny As String = String.Empty
                                Dim strNewcollectionSpecial As New System.Text.StringBuilder
                                paramoColSpecialNI.TryGetValue((arg.IdentityReference.Value & "$DenyNI"), strOldDeny)
                                strNewcollectionSpecial.Append(strAcctype).Append(strOldDeny)
                                paramoColSpecialNI.Item((arg.IdentityReference.Value & "$DenyNI")) = strNewcollectionSpecial.ToString
                                strNewcollectionSpecial = Nothing
                                strOldDeny = Nothing
                            End If
                        End If
                    ElseIf strAceType = "Well Known Sid" Then
                        'No need to check based on inherited or not
                        If Not paramoclnOthers.ContainsKey(arg.IdentityReference.Value) Then
                            ' As on the allow side, the SID is added to the set before any filter
                            ' is checked.
                            paramoclnOthers.Add(arg.IdentityReference.Value, arg.IdentityReference.Value)
                        End If
                        If arg.IsInherited = True Then
                            ' Inherited well known SID deny rules are stored only when
                            ' IsPermissionAppllicable returns True.
                            If IsPermissionAppllicable(arg) Then
                                If Not paramoBasicPermOthers.ContainsKey(arg.IdentityReference.Value & DENY) Then
                                    paramoBasicPermOthers.Add(arg.IdentityReference.Value & DENY, strBasicPerm)
                                Else
                                    Dim strOldDeny As String = String.Empty
                                    Dim strNewcollectionBasic As New System.Text.StringBuilder
                                    paramoBasicPermOthers.TryGetValue((arg.IdentityReference.Value & DENY), strOldDeny)
                                    strNewcollectionBasic.Append(strBasicPerm).Append(strOldDeny)
                                    paramoBasicPermOthers.Item((arg.IdentityReference.Value & DENY)) = strNewcollectionBasic.ToString
                                    strNewcollectionBasic = Nothing
                                    strOldDeny = Nothing
                                End If
                            End If

                            ' The filter is checked again before the special deny text is stored.
                            If IsPermissionAppllicable(arg) Then
                                If Not paramoSpePermOthers.ContainsKey(arg.IdentityReference.Value & DENY) Then
                                    paramoSpePermOthers.Add(arg.IdentityReference.Value & DENY, strAcctype)
                                Else
                                    Dim strOldDeny As String = String.Empty
                                    Dim strNewcollectionSpecial As New System.Text.StringBuilder
                                    paramoSpePermOthers.TryGetValue((arg.IdentityReference.Value & DENY), strOldDeny)
                                    strNewcollectionSpecial.Append(strAcctype).Append(strOldDeny)
                                    paramoSpePermOthers.Item((arg.IdentityReference.Value & DENY)) = strNewcollectionSpecial.ToString
                                    strNewcollectionSpecial = Nothing
                                    strOldDeny = Nothing
                                End If
                            End If
                        Else
                            ' Explicit well known SID deny rules pass the same filter and are
                            ' stored under "$DenyNI".
                            If IsPermissionAppllicable(arg) Then
                                If Not paramoBasicPermOthers.ContainsKey(arg.IdentityReference.Value & "$DenyNI") Then
                                    paramoBasicPermOthers.Add(arg.IdentityReference.Value & "$DenyNI", strBasicPerm)
                                Else
                                    Dim strOldDeny As String = String.Empty
                                    Dim strNewcollectionBasic As New System.Text.StringBuilder
                                    paramoBasicPermOthers.TryGetValue((arg.IdentityReference.Value & "$DenyNI"), strOldDeny)
                                    strNewcollectionBasic.Append(strBasicPerm).Append(strOldDeny)
                                    paramoBasicPermOthers.Item((arg.IdentityReference.Value & "$DenyNI")) = strNewcollectionBasic.ToString
                                    strNewcollectionBasic = Nothing
                                    strOldDeny = Nothing
                                End If
                            End If

                            ' This is the special-text counterpart for the explicit well known SID
                            ' deny key.
                            If IsPermissionAppllicable(arg) Then
                                If Not paramoSpePermOthers.ContainsKey(arg.IdentityReference.Value & "$DenyNI") Then
                                    paramoSpePermOthers.Add(arg.IdentityReference.Value & "$DenyNI", strAcctype)
                                Else
                                    Dim strOldDeny As String = String.Empty
                                    Dim strNewcollectionSpecial As New System.Text.StringBuilder
                                    paramoSpePermOthers.TryGetValue((arg.IdentityReference.Value & "$DenyNI"), strOldDeny)
                                    strNewcollectionSpecial.Append(strAcctype).Append(strOldDeny)
                                    paramoSpePermOthers.Item((arg.IdentityReference.Value & "$DenyNI")) = strNewcollectionSpecial.ToString
                                    strNewcollectionSpecial = Nothing
                                    strOldDeny = Nothing
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' The collected rules leave this method only through this call or the one in the Else
            ' branch. Both receive the same nine dictionaries, the caller's strings and
            ' TYPE_FOLDER. Which one runs depends only on whether _permissionGroups has any
            ' entries.
            If _permissionGroups.Count > 0 Then
                'Get the permission from dictionary
                SearchSpecificUserPermissionsFromDictionary(paramoclnUser, paramoColNI, paramoColSpecialNI, paramoclnAlias, strCollectionBasic, strCollectionSpecial, paramoclnOthers, paramoBasicPermOthers, paramoSpePermOthers, strMainHeader, strSubHeader, strFolderName, strFolderOwner, strFolderCreationTime, TYPE_FOLDER)
            Else
                ' With _permissionGroups empty, every collected entry is passed to the routine
                ' that handles all items.
                SearchAllItemsPermissionFromDictionary(paramoclnUser, paramoColNI, paramoColSpecialNI, paramoclnAlias, strCollectionBasic, strCollectionSpecial, paramoclnOthers, paramoBasicPermOthers, paramoSpePermOthers, strMainHeader, strSubHeader, strFolderName, strFolderOwner, strFolderCreationTime, TYPE_FOLDER)
            End If
        Catch ex As Exception
            ' Any exception ends up here, whether from reading the descriptor, the helpers in the
            ' loop or either search call. It is logged with Err.Number and Err.Description and not
            ' rethrown, so the caller sees no exception from this method.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateBasicandSpecialPermFromAceListForFolder")
        Finally
            ' The Finally block only drops local references; the caller's ByRef strings are left
            ' exactly as they were passed in.
            paramoBasicPermOthers = Nothing
            paramoclnOthers = Nothing
            paramoColNI = Nothing
            paramoclnUser = Nothing
            strCollectionBasic = Nothing
            paramoclnAlias = Nothing
            odir = Nothing
            ocol = Nothing
            strAceType = Nothing
            strPrincipalName = Nothing
            strDomainName = Nothing
            strBasicPerm = Nothing
            strAppliedto = Nothing
            strTemp = Nothing
        End Try
    End Sub

End Class
