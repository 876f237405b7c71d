' Reads one file's NTFS access rules and sorts each rule by account kind, allow or deny, inherited
' or not, and basic or advanced rights. The resulting permission text goes into dictionaries keyed
' by SID plus a suffix. The private method then passes all nine collections to a
' specific-principal search or an all-items search, chosen by whether _permissionGroups has
' entries. The public function reads such dictionaries back for one SID, splits the stored text on
' "#", and records the first entry that CommonPermissions contains, filtered by InheritanceMode.
Imports System.Security.AccessControl
Imports System.Text
Imports System.Security.Principal
Imports System.IO

Partial Public Class BuiltinReports

#Region "Private Methods"
    ''' <summary>
    ''' Builds the nine dictionaries for the file at strFilePath and then calls one search routine,
    ''' passing the share, folder, path, user name and SID straight through along with TYPE_FILE.
    ''' The method returns nothing itself, so its results exist only in whatever the search routines
    ''' record. Any exception is logged and the search step is skipped for this file.
    ''' </summary>
    Private Sub SeparatePrincipalsFromAceList3(ByRef strShareName As String, ByRef strShareFolderName As String, ByRef strFilePath As String, ByRef strUsername As String, ByRef strUserSID As String)
        Dim groupBasicPermissions As Dictionary(Of String, String)
        Dim groupAdvancedPermissions As Dictionary(Of String, String)
        Dim accessRules As AuthorizationRuleCollection
        Dim securityDescriptor As FileSecurity = Nothing
        accessRules = Nothing
        ' The three List dictionaries act as sets of SID strings, with each key stored as its own
        ' value, one set per account kind. The six permission dictionaries map a SID plus a suffix
        ' to the permission text collected for that combination.
        Dim groupList As Dictionary(Of String, String)
        Dim userList As Dictionary(Of String, String)
        Dim wellKnownList As Dictionary(Of String, String)
        Dim basicPermissions As String
        Dim accountType As String = String.Empty
        Dim accountName As String = String.Empty
        Dim serverName As String = String.Empty
        basicPermissions = String.Empty
        Dim userBasicPermissions As New Dictionary(Of String, String)
        groupBasicPermissions = New Dictionary(Of String, String)
        Dim userAdvancedPermissions As Dictionary(Of String, String)
        Dim wellKnownBasicPermissions As New Dictionary(Of String, String)
        userList = New Dictionary(Of String, String)
        groupList = New Dictionary(Of String, String)
        wellKnownList = New Dictionary(Of String, String)
        userAdvancedPermissions = New Dictionary(Of String, String)
        groupAdvancedPermissions = New Dictionary(Of String, String)
        Dim wellKnownAdvancedPermissions As New Dictionary(Of String, String)
        Dim rule As FileSystemAccessRule
        Dim isAdvanced As Boolean
        Dim advancedPermissions As String
        Dim existingPermissions As String
        Dim permissionBuilder As StringBuilder

        Try
            ' The server name is taken from the UNC path and stored in AssignedServerName, where
            ' other members of the class can read it. It is also passed to TranslateAccountSid
            ' below, so SIDs are resolved against the machine that hosts the file.
            serverName = GetServerNameFromUNCPath(strFilePath)
            AssignedServerName = serverName
            ' File.GetAccessControl reads the file's security descriptor. It throws if the path
            ' does not exist or cannot be read, and the Catch block handles that, so no search
            ' runs for this file.
            securityDescriptor = File.GetAccessControl(strFilePath)
            ' Passing True twice returns both explicit and inherited rules. Asking for
            ' SecurityIdentifier makes every IdentityReference a SID, which is why the cast in the
            ' loop is valid and why the dictionary keys are SID strings rather than account names.
            accessRules = securityDescriptor.GetAccessRules(True, True, GetType(SecurityIdentifier))

            For Each rule In accessRules
                ' TranslateAccountSid resolves the SID against serverName and fills accountName
                ' and accountType. Only the accountType values "Alias", "Group", "User" and "Well
                ' Known Sid" are handled below. Any other value matches no branch, so the rule is
                ' dropped without a trace.
                TranslateAccountSid(CType(rule.IdentityReference, SecurityIdentifier), serverName, accountName, accountType)
                ' Both outputs are reset for each rule, so text from the previous rule cannot leak
                ' into this one before InterpretAccessMask fills them.
                advancedPermissions = String.Empty
                isAdvanced = False
                ' InterpretAccessMask returns the basic permission text for the rights mask.
                ' Through its ByRef arguments it sets isAdvanced and advancedPermissions, and
                ' isAdvanced then picks which of the two texts is stored.
                basicPermissions = InterpretAccessMask(rule.FileSystemRights, isAdvanced, advancedPermissions)

                ' AccessControlType has only Allow and Deny. The Allow branch here and the ElseIf
                ' chain further down therefore cover every rule, and only the key suffix differs
                ' between them.
                If rule.AccessControlType = AccessControlType.Allow Then

                    If accountType = "Alias" Or accountType = "Group" Then
                        ' The SID is recorded in groupList only once, however many rules mention
                        ' it, so the search routine sees each group a single time.
                        If Not groupList.ContainsKey(rule.IdentityReference.Value) Then
                            groupList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        ' Inherited rules are keyed with the ALLOW suffix and explicit rules with
                        ' "$AllowNI". This keeps the two apart so the search step can report them
                        ' separately and filter them by InheritanceMode.
                        If rule.IsInherited Then
                            ' A rule goes to the basic dictionary or the advanced dictionary,
                            ' never both, depending on the isAdvanced flag set by
                            ' InterpretAccessMask.
                            If Not isAdvanced Then
                                ' The first rule for this SID and suffix creates the entry. Any
                                ' later rule with the same SID and suffix takes the Else path and
                                ' merges into it.
                                If Not groupBasicPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                                    groupBasicPermissions.Add(rule.IdentityReference.Value & ALLOW, basicPermissions)
                                Else
                                    ' Merging puts the new rule's text in front of the text
                                    ' already stored. For example, if "X" is stored and the new
                                    ' rule gives "Y", the entry becomes "YX". No separator is
                                    ' added here, so the "#" split in
                                    ' SearchAllItemsForFullControlPermissions relies on the
                                    ' strings themselves containing it.
                                    existingPermissions = String.Empty
                                    permissionBuilder = New StringBuilder()
                                    groupBasicPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, existingPermissions)
                                    permissionBuilder.Append(basicPermissions).Append(existingPermissions)
                                    groupBasicPermissions(rule.IdentityReference.Value & ALLOW) = permissionBuilder.ToString()
                                    ' Releasing the builder and the text after each merge only
                                    ' drops references. The next merge creates fresh ones.
                                    permissionBuilder = Nothing
                                    existingPermissions = Nothing
                                End If
                            Else
                                If Not groupAdvancedPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                                    groupAdvancedPermissions.Add(rule.IdentityReference.Value & ALLOW, advancedPermissions)
                                Else
                                    existingPermissions = String.Empty
                                    permissionBuilder = New StringBuilder()
                                    groupAdvancedPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, existingPermissions)
                                    permissionBuilder.Append(advancedPermissions).Append(existingPermissions)
                                    groupAdvancedPermissions(rule.IdentityReference.Value & ALLOW) = permissionBuilder.ToString()
                                    permissionBuilder = Nothing
                                    existingPermissions = Nothing
                                End If
                            End If
                        Else
                            ' Explicit (non-inherited) group rules follow the same
                            ' basic-or-advanced choice and prepend merge as the inherited case,
                            ' keyed with "$AllowNI".
                            If Not isAdvanced Then
                                If Not groupBasicPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                                    groupBasicPermissions.Add(rule.IdentityReference.Value & "$AllowNI", basicPermissions)
                                Else
                                    existingPermissions = String.Empty
                                    permissionBuilder = New StringBuilder()
                                    groupBasicPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", existingPermissions)
                                    permissionBuilder.Append(basicPermissions).Append(existingPermissions)
                                    groupBasicPermissions(rule.IdentityReference.Value & "$AllowNI") = permissionBuilder.ToString()
                                    permissionBuilder = Nothing
                                    existingPermissions = Nothing
                                End If
                            Else
                                If Not groupAdvancedPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                                    groupAdvancedPermissions.Add(rule.IdentityReference.Value & "$AllowNI", advancedPermissions)
                                Else
                                    existingPermissions = String.Empty
                                    permissionBuilder = New StringBuilder()
                                    groupAdvancedPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", existingPermissions)
                                    permissionBuilder.Append(advancedPermissions).Append(existingPermissions)
                                    groupAdvancedPermissions(rule.IdentityReference.Value & "$AllowNI") = permissionBuilder.ToString()
                                    permissionBuilder = Nothing
                                    existingPermissions = Nothing
                                End If
                            End If
                        End If

                    ElseIf accountType = "User" Then
                        ' User accounts go through the same scheme as groups, but into userList
                        ' and the two user permission dictionaries.
                        If Not userList.ContainsKey(rule.IdentityReference.Value) Then
                            userList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then
                            If Not isAdvanced Then
                                If Not userBasicPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                                    userBasicPermissions.Add(rule.IdentityReference.Value & ALLOW, basicPermissions)
                                Else
                                    existingPermissions = String.Empty
                                    permissionBuilder = New StringBuilder()
                                    userBasicPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, existingPermissions)
                                    permissionBuilder.Append(basicPermissions).Append(existingPermissions)
                                    userBasicPermissions(rule.IdentityReference.Value & ALLOW) = permissionBuilder.ToString()
                                    permissionBuilder = Nothing
                                    existingPermissions = Nothing
                                End If
                            Else
                                If Not userAdvancedPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                                    userAdvancedPermissions.Add(rule.IdentityReference.Value & ALLOW, advancedPermissions)
                                Else
                                    existingPermissions = String.Empty
                                    permissionBuilder = New StringBuilder()
                                    userAdvancedPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, existingPermissions)
                                    permissionBuilder.Append(advancedPermissions).Append(existingPermissions)
                                    userAdvancedPermissions(rule.IdentityReference.Value & ALLOW) = permissionBuilder.ToString()
                                    permissionBuilder = Nothing
                                    existingPermissions = Nothing
                                End If
                            End If
                        Else
                            ' Explicit user allow rules are keyed with "$AllowNI", so a user can
                            ' have both an inherited and an explicit entry at the same time.
                            If Not isAdvanced Then
                                If Not userBasicPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                                    userBasicPermissions.Add(rule.IdentityReference.Value & "$AllowNI", basicPermissions)
                                Else
                                    existingPermissions = String.Empty
                                    permissionBuilder = New StringBuilder()
                                    userBasicPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", existingPermissions)
                                    permissionBuilder.Append(basicPermissions).Append(existingPermissions)
                                    userBasicPermissions(rule.IdentityReference.Value & "$AllowNI") = permissionBuilder.ToString()
                                    permissionBuilder = Nothing
                                    existingPermissions = Nothing
                                End If
                            Else
                                If Not userAdvancedPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                                    userAdvancedPermissions.Add(rule.IdentityReference.Value & "$AllowNI", advancedPermissions)
                                Else
                                    existingPermissions = String.Empty
                                    permissionBuilder = New StringBuilder()
                                    userAdvancedPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", existingPermissions)
                                    permissionBuilder.Append(advancedPermissions).Append(existingPermissions)
                                    userAdvancedPermissions(rule.IdentityReference.Value & "$AllowNI") = permissionBuilder.ToString()
                                    permissionBuilder = Nothing
                                    existingPermissions = Nothing
                                End If
                            End If
                        End If

                    ElseIf accountType = "Well Known Sid" Then
                        ' A well-known SID is added to wellKnownList before
                        ' IsPermissionAppllicable is checked. The SID can therefore appear in the
                        ' list even when none of its permissions are stored.
                        If Not wellKnownList.ContainsKey(rule.IdentityReference.Value) Then
                            wellKnownList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then
                            If Not isAdvanced Then
                                ' Only well-known SIDs pass through IsPermissionAppllicable. Rules
                                ' it rejects store no permission text, while group and user rules
                                ' are never filtered this way.
                                If IsPermissionAppllicable(rule) Then
                                    If Not wellKnownBasicPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                                        wellKnownBasicPermissions.Add(rule.IdentityReference.Value & ALLOW, basicPermissions)
                                    Else
                                        existingPermissions = String.Empty
                                        permissionBuilder = New StringBuilder()
                                        wellKnownBasicPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, existingPermissions)
                                        permissionBuilder.Append(basicPermissions).Append(existingPermissions)
                                        wellKnownBasicPermissions(rule.IdentityReference.Value & ALLOW) = permissionBuilder.ToString()
                                        permissionBuilder = Nothing
                                        existingPermissions = Nothing
                                    End If
                                End If
                            ElseIf IsPermissionAppllicable(rule) Then
                                If Not wellKnownAdvancedPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                                    wellKnownAdvancedPermissions.Add(rule.IdentityReference.Value & ALLOW, advancedPermissions)
                                Else
                                    existingPermissions = String.Empty
                                    permissionBuilder = New StringBuilder()
                                    wellKnownAdvancedPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, existingPermissions)
                                    permissionBuilder.Append(advancedPermissions).Append(existingPermissions)
                                    wellKnownAdvancedPermissions(rule.IdentityReference.Value & ALLOW) = permissionBuilder.ToString()
                                    permissionBuilder = Nothing
                                    existingPermissions = Nothing
                                End If
                            End If
                        Else
                            ' Explicit well-known allow rules are filtered by the same test and
                            ' keyed with "$AllowNI".
                            If Not isAdvanced Then
                                If IsPermissionAppllicable(rule) Then
                                    If Not wellKnownBasicPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                                        wellKnownBasicPermissions.Add(rule.IdentityReference.Value & "$AllowNI", basicPermissions)
                                    Else
                                        existingPermissions = String.Empty
                                        permissionBuilder = New StringBuilder()
                                        wellKnownBasicPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", existingPermissions)
                                        permissionBuilder.Append(basicPermissions).Append(existingPermissions)
                                        wellKnownBasicPermissions(rule.IdentityReference.Value & "$AllowNI") = permissionBuilder.ToString()
                                        permissionBuilder = Nothing
                                        existingPermissions = Nothing
                                    End If
                                End If
                            ElseIf IsPermissionAppllicable(rule) Then
                                If Not wellKnownAdvancedPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                                    wellKnownAdvancedPermissions.Add(rule.IdentityReference.Value & "$AllowNI", advancedPermissions)
                                Else
                                    existingPermissions = String.Empty
                                    permissionBuilder = New StringBuilder()
                                    wellKnownAdvancedPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", existingPermissions)
                                    permissionBuilder.Append(advancedPermissions).Append(existingPermissions)
                                    wellKnownAdvancedPermissions(rule.IdentityReference.Value & "$AllowNI") = permissionBuilder.ToString()
                                    permissionBuilder = Nothing
                                    existingPermissions = Nothing
                                End If
                            End If
                        End If
                    End If

                ElseIf accountType = "Alias" Or accountType = "Group" Then
                    If Not groupList.ContainsKey(rule.IdentityReference.Value) Then
                        groupList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                    End If
                    If rule.IsInherited Then
                        If Not isAdvanced Then
                            ' Inherited deny rules for groups use the DENY suffix. Their text is
                            ' merged the same way as allow text, with the newest rule first.
                            If Not groupBasicPermissions.ContainsKey(rule.IdentityReference.Value & DENY) Then
                                groupBasicPermissions.Add(rule.IdentityReference.Value & DENY, basicPermissions)
                            Else
                                existingPermissions = String.Empty
                                permissionBuilder = New StringBuilder()
                                groupBasicPermissions.TryGetValue(rule.IdentityReference.Value & DENY, existingPermissions)
                                permissionBuilder.Append(basicPermissions).Append(existingPermissions)
                                groupBasicPermissions(rule.IdentityReference.Value & DENY) = permissionBuilder.ToString()
                                permissionBuilder = Nothing
                                existingPermissions = Nothing
                            End If
                        Else
                            If Not groupAdvancedPermissions.ContainsKey(rule.IdentityReference.Value & DENY) Then
                                groupAdvancedPermissions.Add(rule.IdentityReference.Value & DENY, advancedPermissions)
                            Else
                                existingPermissions = String.Empty
                                permissionBuilder = New StringBuilder()
                                groupAdvancedPermissions.TryGetValue(rule.IdentityReference.Value & DENY, existingPermissions)
                                permissionBuilder.Append(advancedPermissions).Append(existingPermissions)
                                groupAdvancedPermissions(rule.IdentityReference.Value & DENY) = permissionBuilder.ToString()
                                permissionBuilder = Nothing
                                existingPermissions = Nothing
                            End If
                        End If
                    Else
                        ' Explicit deny rules for groups are keyed with "$DenyNI" and split into
                        ' basic or advanced by isAdvanced.
                        If Not isAdvanced Then
                            If Not groupBasicPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                                groupBasicPermissions.Add(rule.IdentityReference.Value & "$DenyNI", basicPermissions)
                            Else
                                existingPermissions = String.Empty
                                permissionBuilder = New StringBuilder()
                                groupBasicPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", existingPermissions)
                                permissionBuilder.Append(basicPermissions).Append(existingPermissions)
                                groupBasicPermissions(rule.IdentityReference.Value & "$DenyNI") = permissionBuilder.ToString()
                                permissionBuilder = Nothing
                                existingPermissions = Nothing
                            End If
                        Else
                            If Not groupAdvancedPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                                groupAdvancedPermissions.Add(rule.IdentityReference.Value & "$DenyNI", advancedPermissions)
                            Else
                                existingPermissions = String.Empty
                                permissionBuilder = New StringBuilder()
                                groupAdvancedPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", existingPermissions)
                                permissionBuilder.Append(advancedPermissions).Append(existingPermissions)
                                groupAdvancedPermissions(rule.IdentityReference.Value & "$DenyNI") = permissionBuilder.ToString()
                                permissionBuilder = Nothing
                                existingPermissions = Nothing
                            End If
                        End If
                    End If

                ElseIf accountType = "User" Then
                    ' User deny rules mirror the group deny handling, but use userList and the
                    ' user permission dictionaries.
                    If Not userList.ContainsKey(rule.IdentityReference.Value) Then
                        userList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                    End If
                    If rule.IsInherited Then
                        If Not isAdvanced Then
                            If Not userBasicPermissions.ContainsKey(rule.IdentityReference.Value & DENY) Then
                                userBasicPermissions.Add(rule.IdentityReference.Value & DENY, basicPermissions)
                            Else
                                existingPermissions = String.Empty
                                permissionBuilder = New StringBuilder()
                                userBasicPermissions.TryGetValue(rule.IdentityReference.Value & DENY, existingPermissions)
                                permissionBuilder.Append(basicPermissions).Append(existingPermissions)
                                userBasicPermissions(rule.IdentityReference.Value & DENY) = permissionBuilder.ToString()
                                permissionBuilder = Nothing
                                existingPermissions = Nothing
                            End If
                        Else
                            If Not userAdvancedPermissions.ContainsKey(rule.IdentityReference.Value & DENY) Then
                                userAdvancedPermissions.Add(rule.IdentityReference.Value & DENY, advancedPermissions)
                            Else
                                existingPermissions = String.Empty
                                permissionBuilder = New StringBuilder()
                                userAdvancedPermissions.TryGetValue(rule.IdentityReference.Value & DENY, existingPermissions)
                                permissionBuilder.Append(advancedPermissions).Append(existingPermissions)
                                userAdvancedPermissions(rule.IdentityReference.Value & DENY) = permissionBuilder.ToString()
                                permissionBuilder = Nothing
                                existingPermissions = Nothing
                            End If
                        End If
                    Else
                        ' Explicit user deny rules are keyed with "$DenyNI".
                        If Not isAdvanced Then
                            If Not userBasicPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                                userBasicPermissions.Add(rule.IdentityReference.Value & "$DenyNI", basicPermissions)
                            Else
                                existingPermissions = String.Empty
                                permissionBuilder = New StringBuilder()
                                userBasicPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", existingPermissions)
                                permissionBuilder.Append(basicPermissions).Append(existingPermissions)
                                userBasicPermissions(rule.IdentityReference.Value & "$DenyNI") = permissionBuilder.ToString()
                                permissionBuilder = Nothing
                                existingPermissions = Nothing
                            End If
                        Else
                            If Not userAdvancedPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                                userAdvancedPermissions.Add(rule.IdentityReference.Value & "$DenyNI", advancedPermissions)
                            Else
                                existingPermissions = String.Empty
                                permissionBuilder = New StringBuilder()
                                userAdvancedPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", existingPermissions)
                                permissionBuilder.Append(advancedPermissions).Append(existingPermissions)
                                userAdvancedPermissions(rule.IdentityReference.Value & "$DenyNI") = permissionBuilder.ToString()
                                permissionBuilder = Nothing
                                existingPermissions = Nothing
                            End If
                        End If
                    End If

                ElseIf accountType = "Well Known Sid" Then
                    ' Well-known deny rules are added to the list first and then filtered by
                    ' IsPermissionAppllicable, as in the allow case.
                    If Not wellKnownList.ContainsKey(rule.IdentityReference.Value) Then
                        wellKnownList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                    End If
                    If rule.IsInherited Then
                        If Not isAdvanced Then
                            If IsPermissionAppllicable(rule) Then
                                If Not wellKnownBasicPermissions.ContainsKey(rule.IdentityReference.Value & DENY) Then
                                    wellKnownBasicPermissions.Add(rule.IdentityReference.Value & DENY, basicPermissions)
                                Else
                                    existingPermissions = String.Empty
                                    permissionBuilder = New StringBuilder()
                                    wellKnownBasicPermissions.TryGetValue(rule.IdentityReference.Value & DENY, existingPermissions)
                                    permissionBuilder.Append(basicPermissions).Append(existingPermissions)
                                    wellKnownBasicPermissions(rule.IdentityReference.Value & DENY) = permissionBuilder.ToString()
                                    permissionBuilder = Nothing
                                    existingPermissions = Nothing
                                End If
                            End If
                        ElseIf IsPermissionAppllicable(rule) Then
                            If Not wellKnownAdvancedPermissions.ContainsKey(rule.IdentityReference.Value & DENY) Then
                                wellKnownAdvancedPermissions.Add(rule.IdentityReference.Value & DENY, advancedPermissions)
                            Else
                                existingPermissions = String.Empty
                                permissionBuilder = New StringBuilder()
                                wellKnownAdvancedPermissions.TryGetValue(rule.IdentityReference.Value & DENY, existingPermissions)
                                permissionBuilder.Append(advancedPermissions).Append(existingPermissions)
                                wellKnownAdvancedPermissions(rule.IdentityReference.Value & DENY) = permissionBuilder.ToString()
                                permissionBuilder = Nothing
                                existingPermissions = Nothing
                            End If
                        End If
                    Else
                        ' Explicit well-known deny rules are stored under "$DenyNI" only if they
                        ' pass the applicability test.
                        If Not isAdvanced Then
                            If IsPermissionAppllicable(rule) Then
                                If Not wellKnownBasicPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                                    wellKnownBasicPermissions.Add(rule.IdentityReference.Value & "$DenyNI", basicPermissions)
                                Else
                                    existingPermissions = String.Empty
                                    permissionBuilder = New StringBuilder()
                                    wellKnownBasicPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", existingPermissions)
                                    permissionBuilder.Append(basicPermissions).Append(existingPermissions)
                                    wellKnownBasicPermissions(rule.IdentityReference.Value & "$DenyNI") = permissionBuilder.ToString()
                                    permissionBuilder = Nothing
                                    existingPermissions = Nothing
                                End If
                            End If
                        ElseIf IsPermissionAppllicable(rule) Then
                            If Not wellKnownAdvancedPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                                wellKnownAdvancedPermissions.Add(rule.IdentityReference.Value & "$DenyNI", advancedPermissions)
                            Else
                                existingPermissions = String.Empty
                                permissionBuilder = New StringBuilder()
                                wellKnownAdvancedPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", existingPermissions)
                                permissionBuilder.Append(advancedPermissions).Append(existingPermissions)
                                wellKnownAdvancedPermissions(rule.IdentityReference.Value & "$DenyNI") = permissionBuilder.ToString()
                                permissionBuilder = Nothing
                                existingPermissions = Nothing
                            End If
                        End If
                    End If
                End If
            Next

            ' The choice of search routine rests only on whether _permissionGroups has entries.
            ' Both routines receive the same nine collections in the same order, plus TYPE_FILE to
            ' mark the item as a file.
            If _permissionGroups.Count > 0 Then
                SearchSpecificUserPermissionsFromDictionary(userList, userBasicPermissions, userAdvancedPermissions, groupList, groupBasicPermissions, groupAdvancedPermissions, wellKnownList, wellKnownBasicPermissions, wellKnownAdvancedPermissions, strShareName, strShareFolderName, strFilePath, strUsername, strUserSID, TYPE_FILE)
            Else
                SearchAllItemsPermissionFromDictionary(userList, userBasicPermissions, userAdvancedPermissions, groupList, groupBasicPermissions, groupAdvancedPermissions, wellKnownList, wellKnownBasicPermissions, wellKnownAdvancedPermissions, strShareName, strShareFolderName, strFilePath, strUsername, strUserSID, TYPE_FILE)
            End If
        Catch ex As Exception
            ' The error is written to the log and then swallowed, so a caller looping over many
            ' files keeps going. Rules collected before the failure are discarded without being
            ' searched.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperatePrincipalsFromAceListUsingDictionary_FILE")
        Finally
            ' Clearing these locals only drops references. The dictionaries have already been
            ' handed to the search routine, which has returned by this point.
            wellKnownBasicPermissions = Nothing
            wellKnownList = Nothing
            userBasicPermissions = Nothing
            userList = Nothing
            groupBasicPermissions = Nothing
            groupList = Nothing
            securityDescriptor = Nothing
            accessRules = Nothing
            accountType = Nothing
            accountName = Nothing
            serverName = Nothing
            basicPermissions = Nothing
        End Try
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Depends on InheritanceMode property
    ''' </summary>
    Public Function SearchAllItemsForFullControlPermissions(ByRef HoldingBasicPermssions As Generic.Dictionary(Of String, String), ByRef HoldingAdvancedPermissions As Generic.Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ObjectType As String) As Boolean
        ' For one SID, this looks up the four keys for the requested InheritanceType: plain and
        ' "NI" suffixes in both the basic and advanced dictionaries. For each key present, it
        ' records the first entry found in CommonPermissions through StoreSearchBasicPermissions,
        ' so each call records at most four items. Results leave only through that call. blnResult
        ' keeps its initial False, and that is the value returned.
        Dim IsFolderInheritanceOn As Boolean
        Dim IsExplicitPermissionOn As Boolean
        Dim IsSubFolderInheritanceOn As Boolean
        Dim blnResult As Boolean = False
        Dim SplitSeparator() As String
        Dim holderadvancedpermissions As String = String.Empty
        Dim SplitColon() As String
        Dim SplitColonAdvanced() As String
        Dim basicAllowPermission As String
        Dim advancedAllowPermission As String
        Dim basicAllowNIPermission As String
        Dim advancedAllowNIPermission As String
        Dim basicDenyPermission As String
        Dim advancedDenyPermission As String
        Dim basicDenyNIPermission As String
        Dim advancedDenyNIPermission As String

        ' Stored permission text is treated as a "#"-separated list. For example, "A#B#" splits
        ' into "A" and "B".
        SplitSeparator = New String() {"#"}

        IsFolderInheritanceOn = False
        IsSubFolderInheritanceOn = False
        IsExplicitPermissionOn = False

        Try
            ' InheritanceMode 0 turns on both the inherited and the explicit checks below. Mode 1
            ' allows only the inherited keys ("$Allow", "$Deny"), and mode 2 allows only the
            ' explicit keys ("$AllowNI", "$DenyNI"). Any other value leaves all three flags False,
            ' so nothing is stored.
            Select Case InheritanceMode
                Case 0
                    IsFolderInheritanceOn = True
                Case 1
                    IsSubFolderInheritanceOn = True
                Case 2
                    IsExplicitPermissionOn = True
            End Select

            ' InheritanceType must be exactly "Allow" or "Deny". Any other string matches no Case,
            ' and the method returns without recording anything.
            Select Case InheritanceType

                Case "Allow"

                    ' ContainsKey guards TryGetValue, so holderadvancedpermissions is only split
                    ' when an entry exists for this SID and suffix.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & "$Allow") Then

                        HoldingBasicPermssions.TryGetValue(strCurrentSID & "$Allow", holderadvancedpermissions)

                        ' RemoveEmptyEntries drops the blanks produced by leading, trailing or
                        ' doubled separators. For example, "A##B#" yields only "A" and "B", and an
                        ' empty stored string yields no items.
                        SplitColon = holderadvancedpermissions.Split(SplitSeparator, StringSplitOptions.RemoveEmptyEntries)

                        For Each basicAllowPermission In SplitColon
                            ' Only entries that CommonPermissions contains are recorded. Other
                            ' permission names in the stored text are passed over.
                            If CommonPermissions.Contains(basicAllowPermission) Then
                                ' Inherited entries are recorded in modes 0 and 1. In mode 2,
                                ' IsExplicitPermissionOn is not part of this test, so the loop
                                ' runs but stores nothing.
                                If IsFolderInheritanceOn = True Or IsSubFolderInheritanceOn = True Then
                                    ' ALLOW_ONLY marks the result as an allow permission, and YES
                                    ' marks it as coming from an inherited key. Basic and advanced
                                    ' results both go through the same StoreSearchBasicPermissions
                                    ' call.
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, basicAllowPermission, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.YES, ObjectType)
                                    ' Exit For stops after the first match, so at most one entry
                                    ' is recorded per key even when the text holds several
                                    ' matching permissions.
                                    Exit For
                                End If
                            End If
                        Next basicAllowPermission

                    End If

                    ' The holder is reset between lookups. It is only refilled inside the
                    ' ContainsKey guard, so this keeps one lookup's value from standing in for the
                    ' next.
                    holderadvancedpermissions = String.Empty

                    ' The advanced dictionary is searched the same way under the same key. A SID
                    ' can therefore yield one basic and one advanced record for inherited allow.
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & "$Allow") Then

                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & "$Allow", holderadvancedpermissions)

                        SplitColonAdvanced = holderadvancedpermissions.Split(SplitSeparator, StringSplitOptions.RemoveEmptyEntries)

                        For Each advancedAllowPermission In SplitColonAdvanced
                            If CommonPermissions.Contains(advancedAllowPermission) Then
                                If IsFolderInheritanceOn = True Or IsSubFolderInheritanceOn = True Then
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, advancedAllowPermission, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.YES, ObjectType)
                                    Exit For
                                End If
                            End If
                        Next advancedAllowPermission


                    End If

                    SplitColon = Nothing
                    SplitColonAdvanced = Nothing

                    ' The explicit allow key is checked next. The holder is not reset first, but
                    ' TryGetValue overwrites it, because this code runs only when the key exists.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & "$AllowNI") Then

                        HoldingBasicPermssions.TryGetValue(strCurrentSID & "$AllowNI", holderadvancedpermissions)
                        SplitColon = holderadvancedpermissions.Split(SplitSeparator, StringSplitOptions.RemoveEmptyEntries)

                        For Each basicAllowNIPermission In SplitColon
                            If CommonPermissions.Contains(basicAllowNIPermission) Then
                                ' Explicit entries are recorded in modes 0 and 2. Mode 1 sets only
                                ' IsSubFolderInheritanceOn, which is not part of this test.
                                If IsFolderInheritanceOn = True Or IsExplicitPermissionOn = True Then
                                    ' NO marks the result as coming from an explicit ("NI") key,
                                    ' in contrast to the YES used for inherited keys.
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, basicAllowNIPermission, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.NO, ObjectType)
                                    Exit For
                                End If
                            End If
                        Next basicAllowNIPermission
                    End If

                    holderadvancedpermissions = String.Empty

                    ' The advanced explicit allow text is split and filtered in the same way,
                    ' again stopping at the first match.
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & "$AllowNI") Then

                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & "$AllowNI", holderadvancedpermissions)
                        SplitColonAdvanced = holderadvancedpermissions.Split(SplitSeparator, StringSplitOptions.RemoveEmptyEntries)

                        For Each advancedAllowNIPermission In SplitColonAdvanced
                            If CommonPermissions.Contains(advancedAllowNIPermission) Then
                                If IsFolderInheritanceOn = True Or IsExplicitPermissionOn = True Then
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, advancedAllowNIPermission, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.NO, ObjectType)
                                    Exit For
                                End If
                            End If
                        Next advancedAllowNIPermission
                    End If

                'Report Processing for Deny Permissions
                Case "Deny"

                    ' The Deny case mirrors Allow, using the "$Deny" and "$DenyNI" keys and
                    ' passing DENY_ONLY instead of ALLOW_ONLY.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & "$Deny") Then
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & "$Deny", holderadvancedpermissions)
                        SplitColon = holderadvancedpermissions.Split(SplitSeparator, StringSplitOptions.RemoveEmptyEntries)

                        For Each basicDenyPermission In SplitColon
                            If CommonPermissions.Contains(basicDenyPermission) Then
                                ' As with allow, inherited deny entries need mode 0 or 1.
                                If IsFolderInheritanceOn = True Or IsSubFolderInheritanceOn = True Then
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, basicDenyPermission, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.YES, ObjectType)
                                    Exit For
                                End If
                            End If
                        Next basicDenyPermission

                    End If

                    holderadvancedpermissions = String.Empty

                    ' The advanced inherited deny text is searched with the same separator and the
                    ' same first-match rule as the basic text.
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & "$Deny") Then
                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & "$Deny", holderadvancedpermissions)
                        SplitColonAdvanced = holderadvancedpermissions.Split(SplitSeparator, StringSplitOptions.RemoveEmptyEntries)

                        For Each advancedDenyPermission In SplitColonAdvanced

                            If CommonPermissions.Contains(advancedDenyPermission) Then
                                If IsFolderInheritanceOn = True Or IsSubFolderInheritanceOn = True Then
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, advancedDenyPermission, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.YES, ObjectType)
                                    Exit For
                                End If
                            End If

                        Next advancedDenyPermission

                    End If

                    SplitColon = Nothing
                    SplitColonAdvanced = Nothing

                    ' The explicit deny lookups follow. As in the allow case, SplitColon and
                    ' SplitColonAdvanced were cleared just before, and each is reassigned only
                    ' when its key exists.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & "$DenyNI") Then
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & "$DenyNI", holderadvancedpermissions)
                        SplitColon = holderadvancedpermissions.Split(SplitSeparator, StringSplitOptions.RemoveEmptyEntries)

                        For Each basicDenyNIPermission In SplitColon
                            If CommonPermissions.Contains(basicDenyNIPermission) Then
                                ' Explicit deny entries need mode 0 or 2 and are recorded with NO.
                                If IsFolderInheritanceOn = True Or IsExplicitPermissionOn = True Then
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, basicDenyNIPermission, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.NO, ObjectType)
                                    Exit For
                                End If
                            End If
                        Next basicDenyNIPermission

                    End If

                    holderadvancedpermissions = String.Empty

                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & "$DenyNI") Then
                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & "$DenyNI", holderadvancedpermissions)
                        SplitColonAdvanced = holderadvancedpermissions.Split(SplitSeparator, StringSplitOptions.RemoveEmptyEntries)

                        For Each advancedDenyNIPermission In SplitColonAdvanced
                            If CommonPermissions.Contains(advancedDenyNIPermission) Then
                                If IsFolderInheritanceOn = True Or IsExplicitPermissionOn = True Then
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, advancedDenyNIPermission, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.NO, ObjectType)
                                    Exit For
                                End If
                            End If
                        Next advancedDenyNIPermission
                    End If
            End Select
        Catch ex As Exception
            ' An exception is logged and swallowed. Any records already stored for earlier keys in
            ' this call stay stored, and the function still returns blnResult.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForFullControlPermissions")
        End Try
        ' The returned value is False on every path, including after a logged exception. Callers
        ' get their findings from whatever StoreSearchBasicPermissions recorded.
        Return blnResult
    End Function
#End Region

End Class
