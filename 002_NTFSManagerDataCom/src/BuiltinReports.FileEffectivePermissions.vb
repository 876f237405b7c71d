' Builds effective-permission report rows for one file by reading its access rules and sorting
' each rule by trustee kind (user, group or alias, well-known SID), by allow or deny, and by
' inherited or explicit. SeparateUserAndGroupsFromAceList2 fills six dictionaries that are passed
' by reference to a second step. For most reports that step is GetUsersEffectivePermissions, which
' folds group and well-known SID rights into each user's rights before storing them. For
' "Report225" it first adds the accounts listed in _permissionGroups and then hands off to a
' different storing routine. StoreFileSecurity2 and StoreFileProperties each insert one row,
' either into an Access database through recordsets or through the SQL variants.
' AssignedServerName and DatabaseName are instance state that these methods change as side
' effects.
Imports System.Text
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports NTFSManagerCommon
Imports AppConstants

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Fills three pairs of dictionaries from the ACL of strCurrResource. In each pair, a "temp"
    ''' dictionary holds every trustee SID once, mapped to itself or to "NEXP" for accounts added
    ''' later. The matching permissions dictionary is keyed by SID plus a suffix that marks allow or
    ''' deny and inherited or explicit. resource and intAceCount are only passed through to the
    ''' storing step. strAccountName matters only on the Report225 path.
    ''' </summary>
    Private Sub SeparateUserAndGroupsFromAceList2(ByRef resource As String, ByRef intAceCount As String, ByRef strCurrResource As String, ByVal strAccountName As String)
        Dim owner As System.Security.AccessControl.FileSecurity = Nothing
        Dim aclList As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
        Dim strAccountType As String = String.Empty
        Dim strAceAccountName As String = String.Empty
        Dim strServername As String = String.Empty
        Dim strRights As String = String.Empty
        Dim strPermissions As String = String.Empty
        Dim strEffPermissions As String = String.Empty

        ' Rights text per trustee, keyed as SID + ALLOW, "$AllowNI", DENY or "$DenyNI", split by
        ' trustee kind.
        Dim strUserPermissions As New Dictionary(Of String, String)
        Dim strGroupPermissions As New Dictionary(Of String, String)
        Dim strWellKnownSidPermissions As New Dictionary(Of String, String)

        ' One entry per trustee SID seen on the ACL. Later code loops over these keys to decide
        ' whose effective rights are computed.
        Dim strTempUsers As New Dictionary(Of String, String)
        Dim strTempGroups As New Dictionary(Of String, String)
        Dim strTempWellknownSid As New Dictionary(Of String, String)
        ' Filled only on the Report225 path with SIDs that translated back to the requested
        ' account name.
        Dim resolvedSids As New Dictionary(Of String, String)
        Try
            ' The server taken from the UNC path is kept on the instance as AssignedServerName and
            ' is also the machine the ACE loop translates SIDs against.
            strServername = GetServerNameFromUNCPath(strCurrResource)
            Me.AssignedServerName = strServername

            owner = System.IO.File.GetAccessControl(strCurrResource)
            ' Asks for both explicit and inherited rules, with identities as SecurityIdentifier,
            ' so IdentityReference.Value is a SID string. This lets keys match the literal
            ' "S-1-5-11" and "S-1-1-0" tests in GetUsersEffectivePermissions.
            aclList = owner.GetAccessRules(True, True, GetType(SecurityIdentifier))
            For Each fileRule As FileSystemAccessRule In aclList
                ' TranslateAccountSid fills the account type by reference. A rule whose type is
                ' none of "Alias", "Group", "User" or "Well Known Sid" falls through every branch
                ' below and is dropped.
                TranslateAccountSid(fileRule.IdentityReference, strServername, strAceAccountName, strAccountType)
                strRights = InterpretAccessMaskEffectiveRights(fileRule.FileSystemRights)
                strPermissions = strRights

                ' Allow rules are filed under ALLOW or "$AllowNI". Every other rule type is filed
                ' under DENY or "$DenyNI".
                If fileRule.AccessControlType = AccessControlType.Allow Then
                    ' Aliases and groups share one dictionary pair and are treated identically
                    ' from here on.
                    If strAccountType = "Alias" Or strAccountType = "Group" Then
                        ' The temp entry is added once per trustee, however many rules that
                        ' trustee has.
                        If Not strTempGroups.ContainsKey(fileRule.IdentityReference.Value) Then
                            strTempGroups.Add(fileRule.IdentityReference.Value, fileRule.IdentityReference.Value)
                        End If

                        If fileRule.IsInherited Then
                            ' Inherited and explicit rules for the same trustee land under
                            ' different keys, ALLOW versus "$AllowNI", so they stay separate
                            ' entries.
                            If Not strGroupPermissions.ContainsKey(fileRule.IdentityReference.Value + ALLOW) Then
                                strGroupPermissions.Add(fileRule.IdentityReference.Value + ALLOW, strPermissions)
                            Else
                                ' A repeat key puts the new rights text in front of the stored
                                ' text with no separator added. A first rule giving "A" and a
                                ' second giving "B" leave "BA" under the key.
                                Dim CurrTrusteeAccessAdded As String = String.Empty ' Grab some memory
                                Dim PermBuilder As New StringBuilder
                                strGroupPermissions.TryGetValue(fileRule.IdentityReference.Value + ALLOW, CurrTrusteeAccessAdded)
                                PermBuilder.Append(strPermissions).Append(CurrTrusteeAccessAdded)
                                strGroupPermissions.Item(fileRule.IdentityReference.Value + ALLOW) = PermBuilder.ToString
                                PermBuilder = Nothing
                                CurrTrusteeAccessAdded = Nothing
                            End If

                        Else
                            ' Explicit, non-inherited allow rules for groups accumulate here by
                            ' the same prepend rule.
                            If Not strGroupPermissions.ContainsKey(fileRule.IdentityReference.Value + "$AllowNI") Then
                                strGroupPermissions.Add(fileRule.IdentityReference.Value + "$AllowNI", strPermissions)
                            Else
                                Dim CurrTrusteeAccessAdded As String = String.Empty ' Grab some memory
                                Dim PermBuilder As New StringBuilder
                                strGroupPermissions.TryGetValue(fileRule.IdentityReference.Value + "$AllowNI", CurrTrusteeAccessAdded)
                                PermBuilder.Append(strPermissions).Append(CurrTrusteeAccessAdded)
                                strGroupPermissions.Item(fileRule.IdentityReference.Value + "$AllowNI") = PermBuilder.ToString
                                PermBuilder = Nothing
                                CurrTrusteeAccessAdded = Nothing
                            End If

                        End If

                    ElseIf strAccountType = "User" Then

                        ' Users follow exactly the same filing scheme as groups, but into
                        ' strTempUsers and strUserPermissions.
                        If Not strTempUsers.ContainsKey(fileRule.IdentityReference.Value) Then
                            strTempUsers.Add(fileRule.IdentityReference.Value, fileRule.IdentityReference.Value)
                        End If

                        ' Inherited user allow rules go under SID + ALLOW. Explicit ones go under
                        ' SID + "$AllowNI".
                        If fileRule.IsInherited Then

                            If Not strUserPermissions.ContainsKey(fileRule.IdentityReference.Value + ALLOW) Then
                                strUserPermissions.Add(fileRule.IdentityReference.Value + ALLOW, strPermissions)
                            Else
                                Dim CurrTrusteeAccessAdded As String = String.Empty ' Grab some memory
                                Dim PermBuilder As New StringBuilder
                                strUserPermissions.TryGetValue(fileRule.IdentityReference.Value + ALLOW, CurrTrusteeAccessAdded)
                                PermBuilder.Append(strPermissions).Append(CurrTrusteeAccessAdded)
                                strUserPermissions.Item(fileRule.IdentityReference.Value + ALLOW) = PermBuilder.ToString
                                PermBuilder = Nothing
                                CurrTrusteeAccessAdded = Nothing
                            End If

                        Else
                            If Not strUserPermissions.ContainsKey(fileRule.IdentityReference.Value + "$AllowNI") Then
                                strUserPermissions.Add(fileRule.IdentityReference.Value + "$AllowNI", strPermissions)
                            Else
                                Dim CurrTrusteeAccessAdded As String = String.Empty ' Grab some memory
                                Dim PermBuilder As New StringBuilder
                                strUserPermissions.TryGetValue(fileRule.IdentityReference.Value + "$AllowNI", CurrTrusteeAccessAdded)
                                PermBuilder.Append(strPermissions).Append(CurrTrusteeAccessAdded)
                                strUserPermissions.Item(fileRule.IdentityReference.Value + "$AllowNI") = PermBuilder.ToString
                                PermBuilder = Nothing
                                CurrTrusteeAccessAdded = Nothing
                            End If

                        End If

                    ElseIf strAccountType = "Well Known Sid" Then


                        ' Well-known SIDs such as Everyone or Authenticated Users get their own
                        ' pair, because the effective-permission step treats them by SID value
                        ' rather than by membership check.
                        If Not strTempWellknownSid.ContainsKey(fileRule.IdentityReference.Value) Then
                            strTempWellknownSid.Add(fileRule.IdentityReference.Value, fileRule.IdentityReference.Value)
                        End If

                        If fileRule.IsInherited Then
                            If Not strWellKnownSidPermissions.ContainsKey(fileRule.IdentityReference.Value + ALLOW) Then
                                strWellKnownSidPermissions.Add(fileRule.IdentityReference.Value + ALLOW, strPermissions)
                            Else
                                Dim CurrTrusteeAccessAdded As String = String.Empty ' Grab some memory
                                Dim PermBuilder As New StringBuilder
                                strWellKnownSidPermissions.TryGetValue(fileRule.IdentityReference.Value + ALLOW, CurrTrusteeAccessAdded)
                                PermBuilder.Append(strPermissions).Append(CurrTrusteeAccessAdded)
                                strWellKnownSidPermissions.Item(fileRule.IdentityReference.Value + ALLOW) = PermBuilder.ToString
                                PermBuilder = Nothing
                                CurrTrusteeAccessAdded = Nothing
                            End If

                        Else
                            If Not strWellKnownSidPermissions.ContainsKey(fileRule.IdentityReference.Value + "$AllowNI") Then
                                strWellKnownSidPermissions.Add(fileRule.IdentityReference.Value + "$AllowNI", strPermissions)
                            Else
                                Dim CurrTrusteeAccessAdded As String = String.Empty ' Grab some memory
                                Dim PermBuilder As New StringBuilder
                                strWellKnownSidPermissions.TryGetValue(fileRule.IdentityReference.Value + "$AllowNI", CurrTrusteeAccessAdded)
                                PermBuilder.Append(strPermissions).Append(CurrTrusteeAccessAdded)
                                strWellKnownSidPermissions.Item(fileRule.IdentityReference.Value + "$AllowNI") = PermBuilder.ToString
                                PermBuilder = Nothing
                                CurrTrusteeAccessAdded = Nothing
                            End If


                        End If

                    End If

                Else
                    ' The deny side mirrors the allow side key for key: DENY for inherited rules
                    ' and "$DenyNI" for explicit ones, per trustee kind.
                    If strAccountType = "Alias" Or strAccountType = "Group" Then
                        If Not strTempGroups.ContainsKey(fileRule.IdentityReference.Value) Then
                            strTempGroups.Add(fileRule.IdentityReference.Value, fileRule.IdentityReference.Value)
                        End If

                        If fileRule.IsInherited Then
                            If Not strGroupPermissions.ContainsKey(fileRule.IdentityReference.Value + DENY) Then
                                strGroupPermissions.Add(fileRule.IdentityReference.Value + DENY, strPermissions)
                            Else
                                Dim CurrTrusteeAccessAdded As String = String.Empty ' Grab some memory
                                Dim PermBuilder As New StringBuilder
                                strGroupPermissions.TryGetValue(fileRule.IdentityReference.Value + DENY, CurrTrusteeAccessAdded)
                                PermBuilder.Append(strPermissions).Append(CurrTrusteeAccessAdded)
                                strGroupPermissions.Item(fileRule.IdentityReference.Value + DENY) = PermBuilder.ToString
                                PermBuilder = Nothing
                                CurrTrusteeAccessAdded = Nothing
                            End If

                        Else
                            ' Explicit group deny rules; repeats are prepended just as on the
                            ' allow side.
                            If Not strGroupPermissions.ContainsKey(fileRule.IdentityReference.Value + "$DenyNI") Then
                                strGroupPermissions.Add(fileRule.IdentityReference.Value + "$DenyNI", strPermissions)
                            Else
                                Dim CurrTrusteeAccessAdded As String = String.Empty ' Grab some memory
                                Dim PermBuilder As New StringBuilder
                                strGroupPermissions.TryGetValue(fileRule.IdentityReference.Value + "$DenyNI", CurrTrusteeAccessAdded)
                                PermBuilder.Append(strPermissions).Append(CurrTrusteeAccessAdded)
                                strGroupPermissions.Item(fileRule.IdentityReference.Value + "$DenyNI") = PermBuilder.ToString
                                PermBuilder = Nothing
                                CurrTrusteeAccessAdded = Nothing
                            End If

                        End If
                    ElseIf strAccountType = "User" Then

                        ' A trustee with both allow and deny rules still has just one temp entry
                        ' but separate allow and deny permission keys.
                        If Not strTempUsers.ContainsKey(fileRule.IdentityReference.Value) Then
                            strTempUsers.Add(fileRule.IdentityReference.Value, fileRule.IdentityReference.Value)
                        End If
                        If fileRule.IsInherited Then
                            If Not strUserPermissions.ContainsKey(fileRule.IdentityReference.Value + DENY) Then
                                strUserPermissions.Add(fileRule.IdentityReference.Value + DENY, strPermissions)
                            Else
                                Dim CurrTrusteeAccessAdded As String = String.Empty ' Grab some memory
                                Dim PermBuilder As New StringBuilder
                                strUserPermissions.TryGetValue(fileRule.IdentityReference.Value + DENY, CurrTrusteeAccessAdded)
                                PermBuilder.Append(strPermissions).Append(CurrTrusteeAccessAdded)
                                strUserPermissions.Item(fileRule.IdentityReference.Value + DENY) = PermBuilder.ToString
                                PermBuilder = Nothing
                                CurrTrusteeAccessAdded = Nothing
                            End If

                        Else
                            If Not strUserPermissions.ContainsKey(fileRule.IdentityReference.Value + "$DenyNI") Then
                                strUserPermissions.Add(fileRule.IdentityReference.Value + "$DenyNI", strPermissions)
                            Else
                                Dim CurrTrusteeAccessAdded As String = String.Empty ' Grab some memory
                                Dim PermBuilder As New StringBuilder
                                strUserPermissions.TryGetValue(fileRule.IdentityReference.Value + "$DenyNI", CurrTrusteeAccessAdded)
                                PermBuilder.Append(strPermissions).Append(CurrTrusteeAccessAdded)
                                strUserPermissions.Item(fileRule.IdentityReference.Value + "$DenyNI") = PermBuilder.ToString
                                PermBuilder = Nothing
                                CurrTrusteeAccessAdded = Nothing
                            End If

                        End If

                    ElseIf strAccountType = "Well Known Sid" Then

                        If Not strTempWellknownSid.ContainsKey(fileRule.IdentityReference.Value) Then
                            strTempWellknownSid.Add(fileRule.IdentityReference.Value, fileRule.IdentityReference.Value)
                        End If
                        ' Inherited deny rules for well-known SIDs go under DENY; explicit ones go
                        ' under "$DenyNI".
                        If fileRule.IsInherited Then
                            If Not strWellKnownSidPermissions.ContainsKey(fileRule.IdentityReference.Value + DENY) Then
                                strWellKnownSidPermissions.Add(fileRule.IdentityReference.Value + DENY, strPermissions)
                            Else
                                Dim CurrTrusteeAccessAdded As String = String.Empty ' Grab some memory
                                Dim PermBuilder As New StringBuilder
                                strWellKnownSidPermissions.TryGetValue(fileRule.IdentityReference.Value + DENY, CurrTrusteeAccessAdded)
                                PermBuilder.Append(strPermissions).Append(CurrTrusteeAccessAdded)
                                strWellKnownSidPermissions.Item(fileRule.IdentityReference.Value + DENY) = PermBuilder.ToString
                                PermBuilder = Nothing
                                CurrTrusteeAccessAdded = Nothing
                            End If

                        Else
                            If Not strWellKnownSidPermissions.ContainsKey(fileRule.IdentityReference.Value + "$DenyNI") Then
                                strWellKnownSidPermissions.Add(fileRule.IdentityReference.Value + "$DenyNI", strPermissions)
                            Else
                                Dim CurrTrusteeAccessAdded As String = String.Empty ' Grab some memory
                                Dim PermBuilder As New StringBuilder
                                strWellKnownSidPermissions.TryGetValue(fileRule.IdentityReference.Value + "$DenyNI", CurrTrusteeAccessAdded)
                                PermBuilder.Append(strPermissions).Append(CurrTrusteeAccessAdded)
                                strWellKnownSidPermissions.Item(fileRule.IdentityReference.Value + "$DenyNI") = PermBuilder.ToString
                                PermBuilder = Nothing
                                CurrTrusteeAccessAdded = Nothing
                            End If
                        End If

                    End If

                End If


            Next

            ' Every report id except "Report225" computes rights only for trustees found on the
            ' ACL. "Report225" also brings in the accounts named in _permissionGroups.
            If ReportId <> "Report225" Then

                GetUsersEffectivePermissions(strTempUsers, strUserPermissions, strTempGroups, strGroupPermissions, strTempWellknownSid, strWellKnownSidPermissions, resource, intAceCount, strCurrResource)
            Else
                Dim AccountName As String
                Dim ACL As List(Of String)
                Dim TempSidToName As String = String.Empty
                Dim Translateacnt As String = String.Empty
                Dim actSID As String
                Dim Unknownacnt As String

                ' Each key of _permissionGroups is an account name. Its list's first entry is
                ' tried first as the place to look the SID up, and strAccountName is the fallback
                ' when that gives nothing.
                For Each key As String In _permissionGroups.Keys
                    actSID = String.Empty
                    TempSidToName = String.Empty
                    Translateacnt = String.Empty
                    Unknownacnt = String.Empty
                    ' ACL is reset each pass, then replaced by the stored list from TryGetValue.
                    ACL = New List(Of String)
                    AccountName = String.Empty
                    AccountName = key
                    _permissionGroups.TryGetValue(key, ACL)
                    If Not IsInteractive = "Y" Then
                        ' An empty list leaves actSID empty, so the account is only logged below
                        ' and never added.
                        If ACL.Count > 0 Then
                            If Not String.IsNullOrEmpty(ACL(0).ToString) Then
                                actSID = GetAccountSid(key, ACL(0).ToString)
                            End If
                            If String.IsNullOrEmpty(actSID) Then

                                actSID = GetAccountSid(key, strAccountName)
                            End If


                        End If
                    Else
                        If ACL.Count > 0 Then
                            If Not String.IsNullOrEmpty(ACL(0).ToString) Then
                                actSID = GetAccountSid(key, ACL(0).ToString)
                            End If
                            If String.IsNullOrEmpty(actSID) Then

                                actSID = GetAccountSid(key, strAccountName)
                            End If


                        End If

                    End If
                    ' Only a non-empty SID is translated back to a name. The round trip decides
                    ' whether the account is added.
                    If Not String.IsNullOrEmpty(actSID) Then
                        Dim accountSIDObject As New SecurityIdentifier(actSID)

                        ' strAccountName is passed here in the position where the ACE loop passes
                        ' the server name.
                        TranslateAccountSid(accountSIDObject, strAccountName, TempSidToName, Translateacnt)
                        ' A SID that translates to UNKNOWN_ACCOUNT is logged. The name comparison
                        ' below then fails unless the key itself equals that text.
                        If String.Equals(TempSidToName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then

                            mGlob.WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & AccountName & Space(1) & "on" & Space(1) & strAccountName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFile")

                        End If
                    Else

                        ' No SID was found. TempSidToName and Translateacnt stay empty, so the
                        ' Select below takes Case Else and adds nothing.
                        mGlob.WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & AccountName & Space(1) & "on" & Space(1) & strAccountName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFile")
                    End If
                    ' The account is used only when its SID translates back to the same name,
                    ' compared ignoring case. For example, key "Sales" whose SID comes back as
                    ' "sales" passes.
                    If String.Compare(AccountName, TempSidToName, True) = 0 Then


                        ' The translated type picks the dictionary pair. Any other type adds
                        ' nothing, not even to resolvedSids.
                        Select Case Translateacnt
                            Case "User"
                                ' resolvedSids collects every requested SID that resolved, whether
                                ' or not it appears on the ACL.
                                If Not resolvedSids.ContainsKey(actSID) Then
                                    resolvedSids.Add(actSID, actSID)
                                End If

                                ' An account already on the ACL keeps its real entries. One that
                                ' is not gets the value "NEXP" and an empty "$AllowNI" entry. Add
                                ' cannot hit a duplicate key because permission keys for a SID are
                                ' created only together with its temp entry.
                                If Not strTempUsers.ContainsKey(actSID) Then
                                    'IF NUll is passed- empty string has to be paased
                                    strTempUsers.Add(actSID, "NEXP")
                                    strUserPermissions.Add(actSID + "$AllowNI", "")
                                End If

                            Case "Group", "Alias"
                                If Not resolvedSids.ContainsKey(actSID) Then
                                    resolvedSids.Add(actSID, actSID)
                                End If

                                ' Same treatment for groups and aliases, which share one
                                ' dictionary pair.
                                If Not strTempGroups.ContainsKey(actSID) Then
                                    'IF NUll is passed- empty string has to be paased
                                    strTempGroups.Add(actSID, "NEXP")
                                    strGroupPermissions.Add(actSID + "$AllowNI", "")
                                End If

                            Case "Well Known Sid"
                                If Not resolvedSids.ContainsKey(actSID) Then
                                    resolvedSids.Add(actSID, actSID)
                                End If

                                ' Same treatment for well-known SIDs.
                                If Not strTempWellknownSid.ContainsKey(actSID) Then
                                    'IF NUll is passed- empty string has to be paased
                                    strTempWellknownSid.Add(actSID, "NEXP")
                                    strWellKnownSidPermissions.Add(actSID + "$AllowNI", "")
                                End If
                            Case Else

                        End Select


                    End If

                Next
                ' Unlike the other path, this call also receives resolvedSids. The dictionaries
                ' still hold every ACL trustee as well as the added accounts.
                GetUsersSpecificEffectivePermissionFromDictionary(strTempUsers, strUserPermissions, strTempGroups, strGroupPermissions, strTempWellknownSid, strWellKnownSidPermissions, resource, intAceCount, strCurrResource, resolvedSids)

            End If
        Catch ex As Exception
            ' An exception before the final call, such as a failure reading the file's ACL, leaves
            ' nothing stored for this file. It is logged and the method returns normally.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionary_FILE")
        End Try

    End Sub
    ''' <summary>
    ''' For each user trustee, combines the rights of groups the user belongs to and of applicable
    ''' well-known SIDs via AddPermissionToList, builds a text naming where rights came from, and
    ''' stores the result. Groups and well-known SIDs are then stored as trustees in their own
    ''' right. Exceptions are logged and swallowed.
    ''' </summary>
    Private Sub GetUsersEffectivePermissions(ByRef strTempUsers As Dictionary(Of String, String), ByRef strUserPermissions As Dictionary(Of String, String), ByRef strTempGroups As Dictionary(Of String, String), ByRef strGroupPermissions As Dictionary(Of String, String), ByRef strTempWellknownSid As Dictionary(Of String, String), ByRef strWellKnownSidPermissions As Dictionary(Of String, String), ByRef resource As String, ByRef intAceCount As String, ByVal strCurrResource As String)
        Dim strPermission As String = String.Empty
        Dim strTmpPermission As String = String.Empty
        Dim strPermissionType As String = String.Empty
        Dim strACEEnrty As String = String.Empty
        Dim strGroupName As String = String.Empty
        Dim alstPermission As New List(Of String)
        Dim sbAce As New StringBuilder
        Try
            ' With no user trustees the per-user loop is skipped, but group and well-known SID
            ' rows are still stored.
            If strTempUsers.Count > 0 Then
                For Each strUserKey As String In strTempUsers.Keys

                    If strTempGroups.Count > 0 Then
                        For Each strgroupSidKey As String In strTempGroups.Keys
                            strGroupName = String.Empty
                            ' Membership is decided by CheckNestedGroupMembership, which fills
                            ' strGroupName. On a match the group name becomes an inheritance
                            ' source, and AddPermissionToList is given the group SID, user SID and
                            ' both permission dictionaries.
                            If CheckNestedGroupMembership(strUserKey, strgroupSidKey, strGroupName) Then
                                alstPermission.Add(strGroupName)
                                AddPermissionToList(strgroupSidKey, strUserKey, strGroupPermissions, strUserPermissions)
                            End If
                        Next

                        ' "S-1-5-11" (Authenticated Users) applies only when IsGuestAccount is
                        ' false and is listed as a source. "S-1-1-0" (Everyone) applies to every
                        ' user but is not listed.
                        For Each strwellKnownSidKey As String In strTempWellknownSid.Keys
                            If Not IsGuestAccount(strUserKey) AndAlso strwellKnownSidKey = "S-1-5-11" Then
                                alstPermission.Add("Authenticated Users")
                                AddPermissionToList(strwellKnownSidKey, strUserKey, strWellKnownSidPermissions, strUserPermissions)
                            End If
                            If strwellKnownSidKey = "S-1-1-0" Then
                                AddPermissionToList(strwellKnownSidKey, strUserKey, strWellKnownSidPermissions, strUserPermissions)
                            End If
                        Next
                    Else
                        ' The same well-known SID handling runs when the ACL has no group
                        ' trustees.
                        For Each strwellKnownSidKey As String In strTempWellknownSid.Keys
                            If Not IsGuestAccount(strUserKey) AndAlso strwellKnownSidKey = "S-1-5-11" Then
                                alstPermission.Add("Authenticated Users")
                                AddPermissionToList(strwellKnownSidKey, strUserKey, strWellKnownSidPermissions, strUserPermissions)
                            End If
                            If strwellKnownSidKey = "S-1-1-0" Then
                                AddPermissionToList(strwellKnownSidKey, strUserKey, strWellKnownSidPermissions, strUserPermissions)
                            End If
                        Next
                    End If

                    ' Each source becomes one "Inherited from: name" line ending in CRLF, and
                    ' "Explicitly assigned" always closes the text. A member of "Staff" on an ACL
                    ' with Authenticated Users gets three lines: "Inherited from: Staff",
                    ' "Inherited from: Authenticated Users", "Explicitly assigned".
                    For Each strInheritedFrom As String In alstPermission
                        If sbAce.ToString <> "" Then
                            sbAce.Append("Inherited from:").Append(Space(1)).Append(strInheritedFrom).Append(vbCrLf)
                        Else
                            sbAce.Append("Inherited from:").Append(Space(1)).Append(strInheritedFrom).Append(vbCrLf)
                        End If
                    Next
                    sbAce.Append("Explicitly assigned")
                    ' The user's permission entries, now including folded-in group and well-known
                    ' rights, are stored with the source text built above.
                    StoreEffectivePermissionForUser(strUserPermissions, strUserKey, resource, intAceCount, strCurrResource, sbAce.ToString)
                    ' Both the list and the builder are cleared per user so sources never carry
                    ' over to the next user.
                    alstPermission.Clear()
                    sbAce.Length = 0
                Next
            End If
            ' Groups and well-known SIDs are stored with their own dictionaries, whether or not
            ' any user was processed.
            StoreEffectivePermissionForAssignedGroups(strGroupPermissions, strTempGroups, resource, intAceCount, strCurrResource)
            StoreEffectivePermissionForAssignedGroups(strWellKnownSidPermissions, strTempWellknownSid, resource, intAceCount, strCurrResource)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUsersEffectivePermissionFromDictionary_File")
        Finally

            strPermission = Nothing
            strTmpPermission = Nothing
            strACEEnrty = Nothing
            strPermissionType = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Inserts one effective-permission row for a file. For the MDB back end it writes the row
    ''' through a recordset. Otherwise it delegates to StoreFileSecuritySQL. Returns True only when
    ''' the MDB update ran or the SQL variant reported success.
    ''' </summary>
    Private Function StoreFileSecurity2(ByVal strReportName As String, ByVal strServer As String, ByVal shareName As String, ByVal filename As String, ByVal strunsharefolderpath As String, ByVal usergroupname As String, ByVal effectivepermissions As String, ByVal permissiontype As String, ByVal accounttype As String, ByVal typevalue As String) As Boolean
        Dim RecordAdd As Boolean = False
        Dim Conn As Object = Nothing
        Dim rsStoreData As Object = Nothing
        Dim strSQL As String = String.Empty
        Dim FilePath As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' The unshared folder path is converted by GetSharePathForStoring into the
                ' FilePath value written to the row.
                GetSharePathForStoring(strunsharefolderpath, FilePath)

                If DataAccessHelpers.OpenConnection(Conn, Me.CurrentPath(DatabaseName)) Then

                    ' "Where 1=2" matches no rows, so the recordset only supplies the columns of
                    ' the strReportName table for AddNew.
                    strSQL = "SELECT * FROM " & strReportName & " Where 1=2"
                    If DataAccessHelpers.OpenRecordSet(rsStoreData, strSQL, Conn, AppDefinitions.CursorType.adOpenForwardOnly, AppDefinitions.RecordLockType.adLockOptimistic, AppDefinitions.CursorLocation.adUseServer) Then
                        rsStoreData.AddNew()

                        rsStoreData("Host Name") = strServer
                        rsStoreData("SecShareName") = shareName
                        rsStoreData("SecFolder/FileName") = filename
                        rsStoreData("SecFolder/FilePath") = FilePath
                        rsStoreData("User/Group Name") = usergroupname
                        rsStoreData("Effective Permissions") = effectivepermissions
                        rsStoreData("Type (Inherited & Explicit)") = typevalue
                        ' If Err reports an error after the fields are set, the pending row is
                        ' cancelled rather than saved and the result stays False.
                        If Not Err.Number = 0 Then
                            RecordAdd = False
                            rsStoreData.CancelUpdate()
                            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecuirty(Storedata)")

                        Else
                            rsStoreData.Update()
                            RecordAdd = True
                        End If

                    End If

                    ' The recordset is closed whether or not the insert happened. The connection
                    ' is closed at the next step even when OpenConnection returned False.
                    DataAccessHelpers.CloseRecordset(rsStoreData, True)


                End If
                DataAccessHelpers.CloseConnection(Conn)
            Else

                ' permissiontype and accounttype reach storage only on this path; the MDB row has
                ' no column set from them.
                RecordAdd = StoreFileSecuritySQL(strReportName, strServer, shareName, filename, strunsharefolderpath, usergroupname, effectivepermissions, permissiontype, accounttype, typevalue)

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecuirty")
            ' On an exception any open recordset and connection are closed. The returned value is
            ' whatever RecordAdd held when the exception occurred.
            If rsStoreData IsNot Nothing Then DataAccessHelpers.CloseRecordset(rsStoreData, True)
            If Conn IsNot Nothing Then DataAccessHelpers.CloseConnection(Conn)
        Finally
            Conn = Nothing
            rsStoreData = Nothing
            strSQL = Nothing
            FilePath = Nothing

        End Try
        Return RecordAdd
    End Function
    ''' <summary>
    ''' Inserts one file-properties row (host, share, name, type, path, owner) into strReportName,
    ''' through a recordset for the MDB back end or through StoreFilePropertiesSQL otherwise. The
    ''' result is set by assigning the function name. If the recordset never opens it is never
    ''' assigned, and the Boolean default False is returned.
    ''' </summary>
    Private Function StoreFileProperties(ByVal strReportName As String, ByVal strServer As String, ByVal shareName As String, ByVal filename As String, ByVal filetype As String, ByVal folderpath As String, ByVal owner As String) As Boolean
        Dim Conn As Object = Nothing
        Dim rsStoreData As Object = Nothing
        Dim strSQL As String = String.Empty
        Dim FilePath As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                GetSharePathForStoring(folderpath, FilePath)

                ' When IsValidFileSize rejects the current database file, SwapDatabase picks
                ' another and DatabaseName changes on the instance. Every later store, including
                ' StoreFileSecurity2, which makes no such check, then uses the new file.
                If Not IsValidFileSize(Me.CurrentPath(DatabaseName)) Then
                    DatabaseName = SwapDatabase(DatabaseName)
                End If

                If DataAccessHelpers.OpenConnection(Conn, Me.CurrentPath(DatabaseName)) Then
                    ' As in StoreFileSecurity2, the empty query only provides the table layout for
                    ' adding a row.
                    strSQL = "SELECT * FROM " & strReportName & " Where 1=2"
                    If DataAccessHelpers.OpenRecordSet(rsStoreData, strSQL, Conn, AppDefinitions.CursorType.adOpenForwardOnly, AppDefinitions.RecordLockType.adLockOptimistic, AppDefinitions.CursorLocation.adUseServer) Then
                        rsStoreData.AddNew()
                        rsStoreData("Host Name") = strServer
                        rsStoreData("Share Name") = shareName
                        rsStoreData("Folder/File Name") = filename
                        rsStoreData("Folder/File Type") = filetype
                        rsStoreData("Folder/File Path") = FilePath
                        rsStoreData("Owner") = owner
                        ' A nonzero Err cancels the new row and returns False. Otherwise the row
                        ' is committed with Update.
                        If Not Err.Number = 0 Then
                            rsStoreData.CancelUpdate()
                            StoreFileProperties = False
                            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileProperties-RecorStore")

                        Else
                            rsStoreData.Update()
                            StoreFileProperties = True
                        End If


                    End If
                    DataAccessHelpers.CloseRecordset(rsStoreData, True)

                End If
                DataAccessHelpers.CloseConnection(Conn)
            Else
                ' For non-MDB back ends the SQL variant does the whole insert, including path
                ' conversion.
                StoreFileProperties = StoreFilePropertiesSQL(strReportName, strServer, shareName, filename, filetype, folderpath, owner)


            End If

        Catch ex As Exception
            ' Any exception yields False after logging, and open recordset or connection objects
            ' are closed.
            StoreFileProperties = False
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileProperties")
            If rsStoreData IsNot Nothing Then DataAccessHelpers.CloseRecordset(rsStoreData, True)
            If Conn IsNot Nothing Then DataAccessHelpers.CloseConnection(Conn)

        Finally
            Conn = Nothing
            rsStoreData = Nothing
            FilePath = Nothing

        End Try
    End Function

End Class
