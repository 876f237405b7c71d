#Region "Namespaces"
Imports System.Collections.Generic
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text
Imports System.IO
Imports NTFSManagerCommon
#End Region

Partial Public Class BuiltinReports

#Region "Folder"

    ''' <summary>
    ''' Collects the audit entries of one file and sorts them by account kind, audit outcome and
    ''' inherited versus explicit. The result goes to one of two reporting methods. None of the
    ''' ByRef parameters is reassigned here, so the caller's values come back unchanged.
    ''' </summary>
    Private Sub SeparateBasicAndSpecialPermsForFile2(ByRef searchName As String, _
                   ByRef searchType As String, _
                   ByRef filePath As String, _
                   ByRef reportOption As String, _
                   ByRef reportFilter As String)

        ' Declared without New here and assigned just below, before the Try, so no branch in the
        ' rule loop can meet a Nothing dictionary. The group pair takes the rules whose
        ' accountType is Alias or Group.
        Dim groupBasicPerms, groupSpecialPerms As Dictionary(Of String, String)
        ' Assigned only by GetAuditRules inside the Try. If the ACL read throws first, this stays
        ' Nothing and the For Each is never reached.
        Dim auditRules As AuthorizationRuleCollection
        ' Starting at Nothing lets the Finally block clear it on every path, including the one
        ' where GetAccessControl throws before returning a value.
        Dim fileSec As FileSecurity = Nothing
        auditRules = Nothing
        ' The three list dictionaries record which SIDs were met for each account kind, kept apart
        ' from the rights keys. A SID is listed once, however many of its rules are read.
        Dim groupList, userList, wellKnownList As Dictionary(Of String, String)
        ' For each rule, rightsCategory receives the GetSpecialRightsCategory result and
        ' effectiveRights receives the InterpretEffectiveRightsWithGeneric result. categoryCopy is
        ' set to the same text as rightsCategory each time.
        Dim categoryCopy, effectiveRights, rightsCategory As String

        ' TranslateAccountSid fills this for each rule. The branches compare it with the strings
        ' "Alias", "Group", "User" and "Well Known Sid" using the = operator.
        Dim accountType As String = String.Empty
        ' TranslateAccountSid is handed this variable, but every dictionary key below is built
        ' from the SID string in rule.IdentityReference.Value, not from a translated name.
        Dim accountName As String = String.Empty
        ' Replaced at the top of the Try by the value GetServerNameFromUNCPath derives from
        ' filePath. Until then it is empty.
        Dim serverName As String = String.Empty
        ' Overwritten by the first rule's GetSpecialRightsCategory call, so its starting value is
        ' never stored in a dictionary.
        rightsCategory = String.Empty
        ' Overwritten on each rule before it is copied into rightsText.
        effectiveRights = String.Empty
        categoryCopy = String.Empty
        Dim tempText As String = String.Empty
        ' Each account kind gets its own list, basic and special dictionary. All are created fresh
        ' on each call, so nothing carries over between files.
        Dim userBasicPerms As New Dictionary(Of String, String)
        ' In the group basic dictionary each key is a SID string with an outcome suffix, and each
        ' value is the joined rightsCategory text of every rule that mapped to that key. The group
        ' special dictionary uses the same keys for effective-rights text.
        groupBasicPerms = New Dictionary(Of String, String)
        ' Declared here and given its instance a few lines down. It has to exist before the Try
        ' because the loop writes to it for every user rule.
        Dim userSpecialPerms As Dictionary(Of String, String)
        ' The well-known basic dictionary uses the same key scheme as the user and group ones.
        ' Whether a rule writes to it is decided per rule inside the loop.
        Dim wellKnownBasicPerms As New Dictionary(Of String, String)
        ' Each rule is routed by its own accountType, so membership in these three lists is
        ' decided one rule at a time.
        userList = New Dictionary(Of String, String)
        groupList = New Dictionary(Of String, String)
        wellKnownList = New Dictionary(Of String, String)
        ' Pairs with userBasicPerms. For user rules both dictionaries are written under the same
        ' key on every rule.
        userSpecialPerms = New Dictionary(Of String, String)
        ' Pairs with groupBasicPerms and gets the InterpretEffectiveRightsWithGeneric text for the
        ' same keys.
        groupSpecialPerms = New Dictionary(Of String, String)

        ' The last of the nine dictionaries. It exists only for this call and is handed to the
        ' reporting method after the loop.
        Dim wellKnownSpecialPerms As New Dictionary(Of String, String)

        ' The server lookup, the ACL read, the per-rule sorting and the reporting call share this
        ' one Try. If sorting throws, the reporting call never runs for this file.
        Try
            ' serverName is passed to TranslateAccountSid for every rule on this file.
            serverName = GetServerNameFromUNCPath(filePath)
            ' This is set before the ACL is read, so it holds this file's server even when the
            ' read below fails.
            AssignedServerName = serverName
            ' Reading the audit section needs the security privilege in the calling process.
            ' Without it, or for a path that does not exist, this call throws. The Catch then logs
            ' the error and nothing is reported for this file.
            fileSec = IO.File.GetAccessControl(filePath, AccessControlSections.Audit Or _
                              AccessControlSections.Owner)

            ' Both explicit and inherited rules are requested, and IsInherited separates them
            ' below. Asking for SecurityIdentifier returns raw SIDs, so the keys do not depend on
            ' name translation succeeding.
            auditRules = fileSec.GetAuditRules(True, True, GetType(SecurityIdentifier))
            ' The For Each converts each element of the collection to FileSystemAuditRule, the
            ' type FileSecurity returns for audit rules. That type gives access to
            ' FileSystemRights, AuditFlags and IsInherited.
            Dim rule As FileSystemAuditRule
            ' Rules are visited in ACL order. Because the merges below prepend, later rules end up
            ' at the front of each stored string.
            For Each rule In auditRules

                ' accountType is not reset between rules, so the branch taken depends on whatever
                ' TranslateAccountSid leaves in it for this SID. The cast holds because
                ' GetAuditRules was asked for SecurityIdentifier references.
                TranslateAccountSid(CType(rule.IdentityReference, SecurityIdentifier), serverName, accountName, accountType)
                ' Declared inside the loop, so each rule starts with an empty rightsText before
                ' GetSpecialRightsCategory is given it.
                Dim rightsText As String = String.Empty
                ' Likewise reset to False for each rule before it is passed to
                ' GetSpecialRightsCategory.
                Dim isSpecial As Boolean = False
                ' rightsCategory is computed from the rule's FileSystemRights and becomes the
                ' basic-rights text for this rule.
                rightsCategory = GetSpecialRightsCategory(rule.FileSystemRights, isSpecial, rightsText)
                ' Both rights strings come from this rule's FileSystemRights. The basic and
                ' special texts stored under one key for a group or user therefore describe the
                ' same rules, in the same order.
                effectiveRights = InterpretEffectiveRightsWithGeneric(rule.FileSystemRights)
                ' categoryCopy is refreshed on every rule and cleared again in Finally.
                categoryCopy = rightsCategory
                ' The special-rights dictionaries are filled from this text, which
                ' InterpretEffectiveRightsWithGeneric produced. They do not get whatever
                ' GetSpecialRightsCategory left in rightsText. The basic dictionaries get
                ' rightsCategory instead.
                rightsText = effectiveRights

                ' AuditFlags is compared with equality, not tested bit by bit. A rule auditing
                ' both success and failure does not land here. It goes to the combined branch
                ' further down and is stored under "$ALL", not under both "$Success" and
                ' "$Failure".
                If rule.AuditFlags = AuditFlags.Success Then
                    ' Alias and Group accounts share the group dictionaries. If accountType is
                    ' none of the four strings tested here, the rule is skipped entirely and its
                    ' account appears in no list.
                    If (accountType = "Alias" Or accountType = "Group") Then
                        ' The list dictionaries act as sets, with the SID string as both key and
                        ' value. The ContainsKey guard matters because Dictionary.Add throws on a
                        ' duplicate key. That exception would end the whole loop in the Catch
                        ' block.
                        If Not groupList.ContainsKey(rule.IdentityReference.Value) Then
                            ' Keying by the SID string rather than accountName means two SIDs that
                            ' translate to the same display name still get separate list and
                            ' rights entries.
                            groupList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        ' IsInherited picks the key suffix: inherited rules use the plain suffix
                        ' and explicit ones the "NI" form. The two kinds are never merged into one
                        ' string.
                        If rule.IsInherited = True Then
                            ' Each key is the SID string plus a suffix. Inherited rules use
                            ' "$Success", "$Failure" or "$ALL", and explicit rules use the same
                            ' suffix with "NI" appended. One account can therefore hold up to six
                            ' keys per dictionary, such as "<sid>$Success" and "<sid>$SuccessNI".
                            ' For any one rule, the basic and special dictionaries always use the
                            ' same key.
                            If Not groupBasicPerms.ContainsKey(rule.IdentityReference.Value & SUCCESS) Then
                                ' This is the first rule seen for this SID, outcome and
                                ' inheritance, so the category text is stored as it stands. Any
                                ' later rule with the same key goes through the Else merge.
                                groupBasicPerms.Add(rule.IdentityReference.Value & SUCCESS, rightsCategory)
                            Else
                                ' ContainsKey was just true for this key, so TryGetValue always
                                ' finds it here.
                                Dim s As String = String.Empty
                                ' A new StringBuilder is made for each merge. It receives the new
                                ' rule's text first and the stored text second.
                                Dim sBuilder As New StringBuilder
                                groupBasicPerms.TryGetValue(rule.IdentityReference.Value & SUCCESS, s)
                                ' New text goes in front of the stored text with no separator, so
                                ' the final value lists the rules in reverse ACL order. For
                                ' example, if a first rule gives "A" and a second gives "B" for
                                ' the same key, the stored value is "BA". Every merge branch below
                                ' uses this same order.
                                sBuilder.Append(rightsCategory).Append(s)
                                ' Assigning through the indexer replaces the value of the existing
                                ' key, which Add would refuse.
                                groupBasicPerms(rule.IdentityReference.Value & SUCCESS) = sBuilder.ToString
                                ' Dropping the builder and s affects only these locals. The joined
                                ' string now lives in the dictionary.
                                sBuilder = Nothing
                                s = Nothing
                            End If
                            ' The special dictionary runs its own ContainsKey test instead of
                            ' reusing the basic one. For group and user rules both dictionaries
                            ' are written on every rule, so they end up with the same set of keys.
                            If Not groupSpecialPerms.ContainsKey(rule.IdentityReference.Value & SUCCESS) Then
                                ' rightsText here holds the InterpretEffectiveRightsWithGeneric
                                ' output that was copied in just before the AuditFlags test.
                                groupSpecialPerms.Add(rule.IdentityReference.Value & SUCCESS, rightsText)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                groupSpecialPerms.TryGetValue(rule.IdentityReference.Value & SUCCESS, s)
                                ' Joined in the same prepend order as the basic value, so the
                                ' basic and special strings list their rules' contributions in the
                                ' same reverse order.
                                sBuilder.Append(rightsText).Append(s)
                                groupSpecialPerms(rule.IdentityReference.Value & SUCCESS) = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                        Else
                            ' For an explicit success rule, the "$SuccessNI" suffix is written as
                            ' a literal here, while the inherited keys use the SUCCESS constant.
                            ' Changing that constant would leave the explicit keys as they are.
                            If Not groupBasicPerms.ContainsKey(rule.IdentityReference.Value & "$SuccessNI") Then
                                ' Example: for a group SID G whose explicit success rule yields
                                ' category "X", the basic entry becomes G$SuccessNI mapped to "X".
                                ' An inherited success rule for G would add a separate key, built
                                ' from G and the SUCCESS suffix.
                                groupBasicPerms.Add(rule.IdentityReference.Value & "$SuccessNI", rightsCategory)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                groupBasicPerms.TryGetValue(rule.IdentityReference.Value & "$SuccessNI", s)
                                sBuilder.Append(rightsCategory).Append(s)
                                groupBasicPerms(rule.IdentityReference.Value & "$SuccessNI") = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                            If Not groupSpecialPerms.ContainsKey(rule.IdentityReference.Value & "$SuccessNI") Then
                                ' The explicit special text for the group goes under the same
                                ' "$SuccessNI" key as its basic text.
                                groupSpecialPerms.Add(rule.IdentityReference.Value & "$SuccessNI", rightsText)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                groupSpecialPerms.TryGetValue(rule.IdentityReference.Value & "$SuccessNI", s)
                                sBuilder.Append(rightsText).Append(s)
                                groupSpecialPerms(rule.IdentityReference.Value & "$SuccessNI") = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                        End If
                    ElseIf accountType = "User" Then
                        ' A SID routed here enters userList only. The same rule touches no group
                        ' or well-known dictionary.
                        If Not userList.ContainsKey(rule.IdentityReference.Value) Then
                            userList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        ' The user branch uses the same suffixes and the same prepend merge as the
                        ' group branch, only with the user dictionaries.
                        If rule.IsInherited = True Then
                            If Not userBasicPerms.ContainsKey(rule.IdentityReference.Value & SUCCESS) Then
                                ' Example: user U with one inherited success rule whose category
                                ' is "C" gets the key built from U and the SUCCESS suffix, mapped
                                ' to "C". The same key in userSpecialPerms maps to that rule's
                                ' effective-rights text.
                                userBasicPerms.Add(rule.IdentityReference.Value & SUCCESS, rightsCategory)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                userBasicPerms.TryGetValue(rule.IdentityReference.Value & SUCCESS, s)
                                ' Same reverse-order join: the value stored earlier stays at the
                                ' end of the string.
                                sBuilder.Append(rightsCategory).Append(s)
                                userBasicPerms(rule.IdentityReference.Value & SUCCESS) = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                            If Not userSpecialPerms.ContainsKey(rule.IdentityReference.Value & SUCCESS) Then
                                userSpecialPerms.Add(rule.IdentityReference.Value & SUCCESS, rightsText)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                userSpecialPerms.TryGetValue(rule.IdentityReference.Value & SUCCESS, s)
                                sBuilder.Append(rightsText).Append(s)
                                userSpecialPerms(rule.IdentityReference.Value & SUCCESS) = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                        Else
                            ' Example: an explicit rule giving "E" and an inherited rule giving
                            ' "I" for user U leave U$SuccessNI mapped to "E" and the inherited key
                            ' mapped to "I". Swapping the order of those two rules in the ACL
                            ' changes neither value.
                            If Not userBasicPerms.ContainsKey(rule.IdentityReference.Value & "$SuccessNI") Then
                                userBasicPerms.Add(rule.IdentityReference.Value & "$SuccessNI", rightsCategory)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                userBasicPerms.TryGetValue(rule.IdentityReference.Value & "$SuccessNI", s)
                                sBuilder.Append(rightsCategory).Append(s)
                                userBasicPerms(rule.IdentityReference.Value & "$SuccessNI") = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                            If Not userSpecialPerms.ContainsKey(rule.IdentityReference.Value & "$SuccessNI") Then
                                ' The explicit user special entry shares the "$SuccessNI" key with
                                ' the basic entry just written.
                                userSpecialPerms.Add(rule.IdentityReference.Value & "$SuccessNI", rightsText)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                userSpecialPerms.TryGetValue(rule.IdentityReference.Value & "$SuccessNI", s)
                                sBuilder.Append(rightsText).Append(s)
                                userSpecialPerms(rule.IdentityReference.Value & "$SuccessNI") = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                        End If
                    ElseIf accountType = "Well Known Sid" Then
                        ' A well-known account is listed before IsPermissionAppllicableAudit is
                        ' checked. The reporting step can therefore receive a listed well-known
                        ' SID that has no rights keys at all.
                        If Not wellKnownList.ContainsKey(rule.IdentityReference.Value) Then
                            ' wellKnownList only receives SIDs for which TranslateAccountSid
                            ' leaves "Well Known Sid". The inheritance split below mirrors the
                            ' other account kinds.
                            wellKnownList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited = True Then
                            ' Only well-known SIDs go through IsPermissionAppllicableAudit; group
                            ' and user rules are always stored. The check runs once for the basic
                            ' entry and again for the special entry. The two stay in step only
                            ' while it gives the same answer for the same rule.
                            If IsPermissionAppllicableAudit(rule) = True Then
                                ' Reached only after the applicability check passes. Key choice
                                ' and merging then match the group and user branches.
                                If Not wellKnownBasicPerms.ContainsKey(rule.IdentityReference.Value & SUCCESS) Then
                                    wellKnownBasicPerms.Add(rule.IdentityReference.Value & SUCCESS, rightsCategory)
                                Else
                                    Dim s As String = String.Empty
                                    Dim sBuilder As New StringBuilder
                                    wellKnownBasicPerms.TryGetValue(rule.IdentityReference.Value & SUCCESS, s)
                                    sBuilder.Append(rightsCategory).Append(s)
                                    wellKnownBasicPerms(rule.IdentityReference.Value & SUCCESS) = sBuilder.ToString
                                    sBuilder = Nothing
                                    s = Nothing
                                End If
                            End If
                            ' The check is evaluated again on the same rule rather than reusing
                            ' the earlier result.
                            If IsPermissionAppllicableAudit(rule) = True Then
                                If Not wellKnownSpecialPerms.ContainsKey(rule.IdentityReference.Value & SUCCESS) Then
                                    wellKnownSpecialPerms.Add(rule.IdentityReference.Value & SUCCESS, rightsText)
                                Else
                                    Dim s As String = String.Empty
                                    Dim sBuilder As New StringBuilder
                                    ' The merge for a well-known key prepends exactly as in the
                                    ' other branches, once the rule has passed the check.
                                    wellKnownSpecialPerms.TryGetValue(rule.IdentityReference.Value & SUCCESS, s)
                                    sBuilder.Append(rightsText).Append(s)
                                    wellKnownSpecialPerms(rule.IdentityReference.Value & SUCCESS) = sBuilder.ToString
                                    sBuilder = Nothing
                                    s = Nothing
                                End If
                            End If

                        Else
                            ' Explicit well-known success rules are gated by the same check and
                            ' stored under "$SuccessNI".
                            If IsPermissionAppllicableAudit(rule) = True Then
                                If Not wellKnownBasicPerms.ContainsKey(rule.IdentityReference.Value & "$SuccessNI") Then
                                    wellKnownBasicPerms.Add(rule.IdentityReference.Value & "$SuccessNI", rightsCategory)
                                Else
                                    Dim s As String = String.Empty
                                    Dim sBuilder As New StringBuilder
                                    wellKnownBasicPerms.TryGetValue(rule.IdentityReference.Value & "$SuccessNI", s)
                                    sBuilder.Append(rightsCategory).Append(s)
                                    wellKnownBasicPerms(rule.IdentityReference.Value & "$SuccessNI") = sBuilder.ToString
                                    sBuilder = Nothing
                                    s = Nothing
                                End If
                            End If
                            ' For explicit well-known rules as well, the special entry depends on
                            ' its own call to the check.
                            If IsPermissionAppllicableAudit(rule) = True Then
                                If Not wellKnownSpecialPerms.ContainsKey(rule.IdentityReference.Value & "$SuccessNI") Then
                                    wellKnownSpecialPerms.Add(rule.IdentityReference.Value & "$SuccessNI", rightsText)
                                Else
                                    Dim s As String = String.Empty
                                    Dim sBuilder As New StringBuilder
                                    wellKnownSpecialPerms.TryGetValue(rule.IdentityReference.Value & "$SuccessNI", s)
                                    sBuilder.Append(rightsText).Append(s)
                                    wellKnownSpecialPerms(rule.IdentityReference.Value & "$SuccessNI") = sBuilder.ToString
                                    sBuilder = Nothing
                                    s = Nothing
                                End If
                            End If

                        End If
                    End If
                ElseIf rule.AuditFlags = AuditFlags.Failure Then
                    ' A failure-only rule is routed by account kind in the same way. Only the
                    ' suffixes change, to the FAILURE constant and the literal "$FailureNI".
                    If (accountType = "Alias" Or accountType = "Group") Then
                        If Not groupList.ContainsKey(rule.IdentityReference.Value) Then
                            groupList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited = True Then
                            ' Success and failure rules for the same SID land under different
                            ' keys. A group with one inherited success rule and one inherited
                            ' failure rule ends with two basic keys, one per suffix, each holding
                            ' a single rule's text.
                            If Not groupBasicPerms.ContainsKey(rule.IdentityReference.Value & FAILURE) Then
                                groupBasicPerms.Add(rule.IdentityReference.Value & FAILURE, rightsCategory)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                groupBasicPerms.TryGetValue(rule.IdentityReference.Value & FAILURE, s)
                                ' Only rules for the same SID, outcome and inheritance reach this
                                ' join. A success rule for the same SID never changes this value.
                                sBuilder.Append(rightsCategory).Append(s)
                                groupBasicPerms(rule.IdentityReference.Value & FAILURE) = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                            If Not groupSpecialPerms.ContainsKey(rule.IdentityReference.Value & FAILURE) Then
                                ' The first inherited failure rule for this group sets the special
                                ' value directly, with no join.
                                groupSpecialPerms.Add(rule.IdentityReference.Value & FAILURE, rightsText)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                groupSpecialPerms.TryGetValue(rule.IdentityReference.Value & FAILURE, s)
                                sBuilder.Append(rightsText).Append(s)
                                groupSpecialPerms(rule.IdentityReference.Value & FAILURE) = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                        Else
                            ' "$FailureNI" is a literal, as "$SuccessNI" was, and does not follow
                            ' the FAILURE constant.
                            If Not groupBasicPerms.ContainsKey(rule.IdentityReference.Value & "$FailureNI") Then
                                groupBasicPerms.Add(rule.IdentityReference.Value & "$FailureNI", rightsCategory)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                groupBasicPerms.TryGetValue(rule.IdentityReference.Value & "$FailureNI", s)
                                sBuilder.Append(rightsCategory).Append(s)
                                groupBasicPerms(rule.IdentityReference.Value & "$FailureNI") = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                            If Not groupSpecialPerms.ContainsKey(rule.IdentityReference.Value & "$FailureNI") Then
                                groupSpecialPerms.Add(rule.IdentityReference.Value & "$FailureNI", rightsText)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                groupSpecialPerms.TryGetValue(rule.IdentityReference.Value & "$FailureNI", s)
                                ' An explicit failure merge for a group prepends the new
                                ' effective-rights text to what earlier explicit failure rules
                                ' left.
                                sBuilder.Append(rightsText).Append(s)
                                groupSpecialPerms(rule.IdentityReference.Value & "$FailureNI") = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                        End If
                    ElseIf accountType = "User" Then
                        ' User failure rules mark the SID in userList just as success rules do.
                        ' The ContainsKey test keeps a user met in both branches from being added
                        ' twice.
                        If Not userList.ContainsKey(rule.IdentityReference.Value) Then
                            userList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited = True Then
                            ' An inherited user failure rule is keyed by the FAILURE constant, and
                            ' its special entry below uses the same key.
                            If Not userBasicPerms.ContainsKey(rule.IdentityReference.Value & FAILURE) Then
                                userBasicPerms.Add(rule.IdentityReference.Value & FAILURE, rightsCategory)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                userBasicPerms.TryGetValue(rule.IdentityReference.Value & FAILURE, s)
                                sBuilder.Append(rightsCategory).Append(s)
                                userBasicPerms(rule.IdentityReference.Value & FAILURE) = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                            If Not userSpecialPerms.ContainsKey(rule.IdentityReference.Value & FAILURE) Then
                                ' The user special value for the FAILURE key starts as this rule's
                                ' effective-rights text.
                                userSpecialPerms.Add(rule.IdentityReference.Value & FAILURE, rightsText)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                userSpecialPerms.TryGetValue(rule.IdentityReference.Value & FAILURE, s)
                                sBuilder.Append(rightsText).Append(s)
                                userSpecialPerms(rule.IdentityReference.Value & FAILURE) = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                        Else
                            If Not userBasicPerms.ContainsKey(rule.IdentityReference.Value & "$FailureNI") Then
                                ' An explicit user failure rule is stored under "$FailureNI",
                                ' apart from any inherited failure text for the same user.
                                userBasicPerms.Add(rule.IdentityReference.Value & "$FailureNI", rightsCategory)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                userBasicPerms.TryGetValue(rule.IdentityReference.Value & "$FailureNI", s)
                                sBuilder.Append(rightsCategory).Append(s)
                                userBasicPerms(rule.IdentityReference.Value & "$FailureNI") = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                            If Not userSpecialPerms.ContainsKey(rule.IdentityReference.Value & "$FailureNI") Then
                                userSpecialPerms.Add(rule.IdentityReference.Value & "$FailureNI", rightsText)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                userSpecialPerms.TryGetValue(rule.IdentityReference.Value & "$FailureNI", s)
                                ' Later explicit failure rules for the same user are placed in
                                ' front of the stored special text.
                                sBuilder.Append(rightsText).Append(s)
                                userSpecialPerms(rule.IdentityReference.Value & "$FailureNI") = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                        End If
                    ElseIf accountType = "Well Known Sid" Then
                        ' A well-known SID already listed from a success rule is not added again
                        ' here.
                        If Not wellKnownList.ContainsKey(rule.IdentityReference.Value) Then
                            wellKnownList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited = True Then
                            ' Same applicability check as in the success branch. A well-known rule
                            ' that fails it is still listed but adds no failure keys.
                            If IsPermissionAppllicableAudit(rule) = True Then
                                ' Only rules that pass the check write a failure key for a
                                ' well-known SID.
                                If Not wellKnownBasicPerms.ContainsKey(rule.IdentityReference.Value & FAILURE) Then
                                    wellKnownBasicPerms.Add(rule.IdentityReference.Value & FAILURE, rightsCategory)
                                Else
                                    Dim s As String = String.Empty
                                    Dim sBuilder As New StringBuilder
                                    wellKnownBasicPerms.TryGetValue(rule.IdentityReference.Value & FAILURE, s)
                                    sBuilder.Append(rightsCategory).Append(s)
                                    wellKnownBasicPerms(rule.IdentityReference.Value & FAILURE) = sBuilder.ToString
                                    sBuilder = Nothing
                                    s = Nothing
                                End If
                            End If
                            If IsPermissionAppllicableAudit(rule) = True Then
                                If Not wellKnownSpecialPerms.ContainsKey(rule.IdentityReference.Value & FAILURE) Then
                                    ' The well-known special failure entry is created only when
                                    ' the second evaluation of the check also passes.
                                    wellKnownSpecialPerms.Add(rule.IdentityReference.Value & FAILURE, rightsText)
                                Else
                                    Dim s As String = String.Empty
                                    Dim sBuilder As New StringBuilder
                                    wellKnownSpecialPerms.TryGetValue(rule.IdentityReference.Value & FAILURE, s)
                                    sBuilder.Append(rightsText).Append(s)
                                    wellKnownSpecialPerms(rule.IdentityReference.Value & FAILURE) = sBuilder.ToString
                                    sBuilder = Nothing
                                    s = Nothing
                                End If
                            End If

                        Else
                            ' For explicit failure rules on well-known SIDs, the check gates the
                            ' "$FailureNI" basic entry here and the special entry separately
                            ' below.
                            If IsPermissionAppllicableAudit(rule) = True Then
                                If Not wellKnownBasicPerms.ContainsKey(rule.IdentityReference.Value & "$FailureNI") Then
                                    wellKnownBasicPerms.Add(rule.IdentityReference.Value & "$FailureNI", rightsCategory)
                                Else
                                    Dim s As String = String.Empty
                                    Dim sBuilder As New StringBuilder
                                    wellKnownBasicPerms.TryGetValue(rule.IdentityReference.Value & "$FailureNI", s)
                                    sBuilder.Append(rightsCategory).Append(s)
                                    wellKnownBasicPerms(rule.IdentityReference.Value & "$FailureNI") = sBuilder.ToString
                                    sBuilder = Nothing
                                    s = Nothing
                                End If
                            End If
                            If IsPermissionAppllicableAudit(rule) = True Then
                                If Not wellKnownSpecialPerms.ContainsKey(rule.IdentityReference.Value & "$FailureNI") Then
                                    wellKnownSpecialPerms.Add(rule.IdentityReference.Value & "$FailureNI", rightsText)
                                Else
                                    Dim s As String = String.Empty
                                    ' This joins explicit failure effective-rights text for a
                                    ' well-known SID in reverse rule order.
                                    Dim sBuilder As New StringBuilder
                                    wellKnownSpecialPerms.TryGetValue(rule.IdentityReference.Value & "$FailureNI", s)
                                    sBuilder.Append(rightsText).Append(s)
                                    wellKnownSpecialPerms(rule.IdentityReference.Value & "$FailureNI") = sBuilder.ToString
                                    sBuilder = Nothing
                                    s = Nothing
                                End If
                            End If
                        End If
                    End If
                ElseIf rule.AuditFlags = (AuditFlags.Success Or AuditFlags.Failure) Then
                    ' Reached only when AuditFlags equals Success Or Failure exactly. A rule whose
                    ' AuditFlags is None matches none of the three branches and leaves no trace,
                    ' not even a list entry.
                    If (accountType = "Alias" Or accountType = "Group") Then
                        If Not groupList.ContainsKey(rule.IdentityReference.Value) Then
                            groupList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited = True Then
                            ' Inherited combined rules use the ALL constant as their suffix. Their
                            ' text is never copied into the success or failure keys.
                            If Not groupBasicPerms.ContainsKey(rule.IdentityReference.Value & ALL) Then
                                groupBasicPerms.Add(rule.IdentityReference.Value & ALL, rightsCategory)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                groupBasicPerms.TryGetValue(rule.IdentityReference.Value & ALL, s)
                                ' The category texts of several inherited combined rules for one
                                ' group are joined under the single ALL key.
                                sBuilder.Append(rightsCategory).Append(s)
                                groupBasicPerms(rule.IdentityReference.Value & ALL) = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                            If Not groupSpecialPerms.ContainsKey(rule.IdentityReference.Value & ALL) Then
                                groupSpecialPerms.Add(rule.IdentityReference.Value & ALL, rightsText)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                groupSpecialPerms.TryGetValue(rule.IdentityReference.Value & ALL, s)
                                sBuilder.Append(rightsText).Append(s)
                                ' The combined special text is joined in the same order as the
                                ' combined basic text above.
                                groupSpecialPerms(rule.IdentityReference.Value & ALL) = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                        Else
                            ' Explicit combined rules use the literal "$ALLNI", which does not
                            ' depend on the ALL constant.
                            If Not groupBasicPerms.ContainsKey(rule.IdentityReference.Value & "$ALLNI") Then
                                groupBasicPerms.Add(rule.IdentityReference.Value & "$ALLNI", rightsCategory)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                groupBasicPerms.TryGetValue(rule.IdentityReference.Value & "$ALLNI", s)
                                sBuilder.Append(rightsCategory).Append(s)
                                groupBasicPerms(rule.IdentityReference.Value & "$ALLNI") = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                            If Not groupSpecialPerms.ContainsKey(rule.IdentityReference.Value & "$ALLNI") Then
                                groupSpecialPerms.Add(rule.IdentityReference.Value & "$ALLNI", rightsText)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                groupSpecialPerms.TryGetValue(rule.IdentityReference.Value & "$ALLNI", s)
                                sBuilder.Append(rightsText).Append(s)
                                groupSpecialPerms(rule.IdentityReference.Value & "$ALLNI") = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                        End If
                    ElseIf accountType = "User" Then
                        ' User combined rules go into the same userList set as user success and
                        ' failure rules.
                        If Not userList.ContainsKey(rule.IdentityReference.Value) Then
                            userList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited = True Then
                            If Not userBasicPerms.ContainsKey(rule.IdentityReference.Value & ALL) Then
                                userBasicPerms.Add(rule.IdentityReference.Value & ALL, rightsCategory)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                userBasicPerms.TryGetValue(rule.IdentityReference.Value & ALL, s)
                                ' Inherited combined rules for a user share one key and are joined
                                ' newest-first.
                                sBuilder.Append(rightsCategory).Append(s)
                                userBasicPerms(rule.IdentityReference.Value & ALL) = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                            If Not userSpecialPerms.ContainsKey(rule.IdentityReference.Value & ALL) Then
                                userSpecialPerms.Add(rule.IdentityReference.Value & ALL, rightsText)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                userSpecialPerms.TryGetValue(rule.IdentityReference.Value & ALL, s)
                                sBuilder.Append(rightsText).Append(s)
                                userSpecialPerms(rule.IdentityReference.Value & ALL) = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                        Else
                            ' Explicit combined user rules are kept under "$ALLNI", apart from the
                            ' inherited ALL key.
                            If Not userBasicPerms.ContainsKey(rule.IdentityReference.Value & "$ALLNI") Then
                                userBasicPerms.Add(rule.IdentityReference.Value & "$ALLNI", rightsCategory)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                userBasicPerms.TryGetValue(rule.IdentityReference.Value & "$ALLNI", s)
                                sBuilder.Append(rightsCategory).Append(s)
                                userBasicPerms(rule.IdentityReference.Value & "$ALLNI") = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                            If Not userSpecialPerms.ContainsKey(rule.IdentityReference.Value & "$ALLNI") Then
                                userSpecialPerms.Add(rule.IdentityReference.Value & "$ALLNI", rightsText)
                            Else
                                Dim s As String = String.Empty
                                Dim sBuilder As New StringBuilder
                                userSpecialPerms.TryGetValue(rule.IdentityReference.Value & "$ALLNI", s)
                                sBuilder.Append(rightsText).Append(s)
                                userSpecialPerms(rule.IdentityReference.Value & "$ALLNI") = sBuilder.ToString
                                sBuilder = Nothing
                                s = Nothing
                            End If
                        End If
                    ElseIf accountType = "Well Known Sid" Then
                        ' A well-known SID already listed from a success or failure rule is
                        ' skipped here.
                        If Not wellKnownList.ContainsKey(rule.IdentityReference.Value) Then
                            wellKnownList.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited = True Then
                            ' Same applicability check for combined rules. Basic and special
                            ' entries are gated separately.
                            If IsPermissionAppllicableAudit(rule) = True Then
                                ' An inherited combined well-known rule is stored under the ALL
                                ' suffix only when the check passes.
                                If Not wellKnownBasicPerms.ContainsKey(rule.IdentityReference.Value & ALL) Then
                                    wellKnownBasicPerms.Add(rule.IdentityReference.Value & ALL, rightsCategory)
                                Else
                                    Dim s As String = String.Empty
                                    Dim sBuilder As New StringBuilder
                                    wellKnownBasicPerms.TryGetValue(rule.IdentityReference.Value & ALL, s)
                                    sBuilder.Append(rightsCategory).Append(s)
                                    wellKnownBasicPerms(rule.IdentityReference.Value & ALL) = sBuilder.ToString
                                    sBuilder = Nothing
                                    s = Nothing
                                End If
                            End If
                            If IsPermissionAppllicableAudit(rule) = True Then
                                If Not wellKnownSpecialPerms.ContainsKey(rule.IdentityReference.Value & ALL) Then
                                    wellKnownSpecialPerms.Add(rule.IdentityReference.Value & ALL, rightsText)
                                Else
                                    Dim s As String = String.Empty
                                    Dim sBuilder As New StringBuilder
                                    wellKnownSpecialPerms.TryGetValue(rule.IdentityReference.Value & ALL, s)
                                    sBuilder.Append(rightsText).Append(s)
                                    wellKnownSpecialPerms(rule.IdentityReference.Value & ALL) = sBuilder.ToString
                                    sBuilder = Nothing
                                    s = Nothing
                                End If
                            End If
                        Else
                            ' Explicit combined well-known rules need the check to pass before the
                            ' "$ALLNI" basic entry is written.
                            If IsPermissionAppllicableAudit(rule) = True Then
                                If Not wellKnownBasicPerms.ContainsKey(rule.IdentityReference.Value & "$ALLNI") Then
                                    wellKnownBasicPerms.Add(rule.IdentityReference.Value & "$ALLNI", rightsCategory)
                                Else
                                    Dim s As String = String.Empty
                                    Dim sBuilder As New StringBuilder
                                    wellKnownBasicPerms.TryGetValue(rule.IdentityReference.Value & "$ALLNI", s)
                                    sBuilder.Append(rightsCategory).Append(s)
                                    wellKnownBasicPerms(rule.IdentityReference.Value & "$ALLNI") = sBuilder.ToString
                                    sBuilder = Nothing
                                    s = Nothing
                                End If
                            End If
                            ' The "$ALLNI" special entry for a well-known SID is gated by its own
                            ' evaluation of the check.
                            If IsPermissionAppllicableAudit(rule) = True Then
                                If Not wellKnownSpecialPerms.ContainsKey(rule.IdentityReference.Value & "$ALLNI") Then
                                    wellKnownSpecialPerms.Add(rule.IdentityReference.Value & "$ALLNI", rightsText)
                                Else
                                    Dim s As String = String.Empty
                                    Dim sBuilder As New StringBuilder
                                    wellKnownSpecialPerms.TryGetValue(rule.IdentityReference.Value & "$ALLNI", s)
                                    sBuilder.Append(rightsText).Append(s)
                                    wellKnownSpecialPerms(rule.IdentityReference.Value & "$ALLNI") = sBuilder.ToString
                                    sBuilder = Nothing
                                    s = Nothing
                                End If
                            End If
                        End If
                    End If
                End If

            Next
            ' _permissionGroups must be assigned before this method runs. If it is Nothing, this
            ' line throws after the loop has finished, and the collected entries are lost with
            ' only a log line. When it holds entries, the results go to
            ' SearchDictionaryForAccountPermissions. When it is empty, they go to
            ' SearchAllItemsPermissionFromDictionary2.
            If _permissionGroups.Count > 0 Then

                ' Both reporting paths take the same nine dictionaries in this order: users,
                ' groups, well-known, each as list, basic and special. These are followed by the
                ' caller's search arguments and TYPE_FILE.
                SearchDictionaryForAccountPermissions(userList, userBasicPerms, userSpecialPerms, groupList, groupBasicPerms, groupSpecialPerms, wellKnownList, wellKnownBasicPerms, wellKnownSpecialPerms, searchName, searchType, filePath, reportOption, reportFilter, TYPE_FILE)
            Else

                ' This path runs when _permissionGroups holds no entries. It receives every
                ' dictionary built above, in the same argument order as the other path.
                SearchAllItemsPermissionFromDictionary2(userList, userBasicPerms, userSpecialPerms, groupList, groupBasicPerms, groupSpecialPerms, wellKnownList, wellKnownBasicPerms, wellKnownSpecialPerms, searchName, searchType, filePath, reportOption, reportFilter, TYPE_FILE)
            End If

        Catch ex As Exception
            ' Inside a Catch block the VB Err object reflects the caught exception, so Err.Number
            ' and Err.Description describe it. Every failure in this method ends here, including a
            ' failed ACL read. The caller is not told.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateBasicandSpecialPermFromAceFileListForFile")
        Finally

            ' Setting these locals to Nothing only drops this method's references. The
            ' dictionaries themselves are not emptied.
            wellKnownBasicPerms = Nothing
            ' These assignments run on success and on failure alike. Nothing reads the variables
            ' afterwards, since the Sub ends right after the Try.
            wellKnownList = Nothing
            userBasicPerms = Nothing
            userList = Nothing
            groupBasicPerms = Nothing
            groupList = Nothing
            ' fileSec and auditRules may already be Nothing when the ACL read threw, and setting
            ' them to Nothing again changes nothing.
            fileSec = Nothing
            auditRules = Nothing
            ' The string locals are set to Nothing, not String.Empty. No code reads them after
            ' this point.
            accountType = Nothing
            accountName = Nothing
            serverName = Nothing
            rightsCategory = Nothing
            categoryCopy = Nothing
            tempText = Nothing
        End Try

    End Sub

#End Region
End Class
