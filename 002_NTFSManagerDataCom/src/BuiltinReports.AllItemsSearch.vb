Imports NTFSManagerCommon

Partial Public Class BuiltinReports

#Region "Constants"
#End Region

#Region "All Items"
    ''' <summary>
    ''' Walks the principals of the three sets in a fixed order (Set1, then Set2, then Set3). For
    ''' each usable principal it runs either the selected-permission search or the all-permission
    ''' search against the basic and advanced dictionaries of that same set. Sets are never mixed: a
    ''' SID found in DictPrincipals_Set2 is looked up only in DictBasicPerms_Set2 and
    ''' DictAdvancedPerms_Set2. strShareName, strShareFolderName, strFolderPath and objectType are
    ''' handed on to the searches for every principal.
    ''' </summary>
    Private Sub SearchAllItemsPermissionFromDictionary(ByRef DictPrincipals_Set1 As Dictionary(Of String, String),
                                                       ByRef DictBasicPerms_Set1 As Dictionary(Of String, String),
                                                       ByRef DictAdvancedPerms_Set1 As Dictionary(Of String, String),
                                                       ByRef DictPrincipals_Set2 As Dictionary(Of String, String),
                                                       ByRef DictBasicPerms_Set2 As Dictionary(Of String, String),
                                                       ByRef DictAdvancedPerms_Set2 As Dictionary(Of String, String),
                                                       ByRef DictPrincipals_Set3 As Dictionary(Of String, String),
                                                       ByRef DictBasicPerms_Set3 As Dictionary(Of String, String),
                                                       ByRef DictAdvancedPerms_Set3 As Dictionary(Of String, String),
                                                       ByRef strShareName As String,
                                                       ByRef strShareFolderName As String,
                                                       ByVal strFolderPath As String,
                                                       ByVal strServerName As String,
                                                       ByVal strUserName As String,
                                                       ByVal objectType As String)
        Dim strFolderPath_temp As String = String.Empty
        Dim strFolderPath_Item As String = String.Empty
        Dim strFakeFullcontrolSID As String = String.Empty
        Dim strFullcontrolText As String = String.Empty

        Dim strAccountName As String

        Try
            ' Only the keys of the principal dictionary are read here, and they are used as SIDs;
            ' the values are not consulted. Empty keys are skipped because they cannot form a
            ' lookup key.
            For Each singleKey In DictPrincipals_Set1.Keys
                If Not String.IsNullOrEmpty(singleKey) Then
                    ' The name is reset for each key so that an account name resolved for the
                    ' previous SID cannot be carried over when translation of this SID produces
                    ' nothing.
                    strAccountName = String.Empty
                    ' TranslateAccountSidWithoutType writes the account name for singleKey on
                    ' strServerName into strAccountName. If strAccountName is still empty
                    ' afterwards, the principal is skipped entirely and produces no result.
                    TranslateAccountSidWithoutType(singleKey, strServerName, strAccountName)
                    If Not String.IsNullOrEmpty(strAccountName) Then
                        ' When the user selected any basic or advanced permission, only those are
                        ' searched for. With both selections empty,
                        ' SearchAllItemsForAllPrincipalPermissions reports whatever the principal
                        ' holds and also receives IsBasic. In both cases the resolved account name
                        ' is what the search receives as the user name.
                        If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Then
                            SearchAllItemsForPrincipalPermissions(DictBasicPerms_Set1, DictAdvancedPerms_Set1,
                                                                  SelectedAceTypes, singleKey, strAccountName, strFolderPath, strShareName,
                                                                  strShareFolderName, strServerName, objectType)
                        Else
                            SearchAllItemsForAllPrincipalPermissions(DictBasicPerms_Set1, DictAdvancedPerms_Set1,
                                                                  SelectedAceTypes, singleKey, strAccountName, strFolderPath, strShareName,
                                                                  strShareFolderName, strServerName, objectType, IsBasic)
                        End If
                    End If
                End If
            Next

            ' Second set, handled like the first; here strAccountName is reset before the
            ' empty-key check rather than inside it, which has the same effect.
            For Each singleKey In DictPrincipals_Set2.Keys
                strAccountName = String.Empty
                If Not String.IsNullOrEmpty(singleKey) Then
                    TranslateAccountSidWithoutType(singleKey, strServerName, strAccountName)
                    If Not String.IsNullOrEmpty(strAccountName) Then
                        If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Then
                            SearchAllItemsForPrincipalPermissions(DictBasicPerms_Set2, DictAdvancedPerms_Set2,
                                                               SelectedAceTypes, singleKey, strAccountName, strFolderPath, strShareName, strShareFolderName, strServerName, objectType)
                        Else
                            SearchAllItemsForAllPrincipalPermissions(DictBasicPerms_Set2, DictAdvancedPerms_Set2,
                                                              SelectedAceTypes, singleKey, strAccountName, strFolderPath, strShareName, strShareFolderName, strServerName, objectType, IsBasic)
                        End If
                    End If
                End If

            Next

            ' Third set, handled the same way with its own dictionaries.
            For Each singleKey In DictPrincipals_Set3.Keys
                strAccountName = String.Empty

                If Not String.IsNullOrEmpty(singleKey) Then
                    TranslateAccountSidWithoutType(singleKey, strServerName, strAccountName)
                    If Not String.IsNullOrEmpty(strAccountName) Then
                        If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Then
                            SearchAllItemsForPrincipalPermissions(DictBasicPerms_Set3, DictAdvancedPerms_Set3,
                                                              SelectedAceTypes, singleKey, strAccountName, strFolderPath, strShareName, strShareFolderName, strServerName, objectType)
                        Else
                            SearchAllItemsForAllPrincipalPermissions(DictBasicPerms_Set3, DictAdvancedPerms_Set3,
                                                          SelectedAceTypes, singleKey, strAccountName, strFolderPath, strShareName, strShareFolderName, strServerName, objectType, IsBasic)
                        End If
                    End If
                End If

            Next

        Catch ex As Exception
            ' One exception stops the whole walk, so principals and sets after the failing one are
            ' not searched; the error is logged and not rethrown.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsPermissionFromDictionary")
        Finally
            strFolderPath_temp = Nothing
            strFolderPath_Item = Nothing
            strFakeFullcontrolSID = Nothing
            strFullcontrolText = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' For one principal, collects the basic permissions stored under its allow and deny keys,
    ''' sorts them into names the user selected and extra names, and then runs the advanced search
    ''' and the full-control search for that ACE type. Only ALLOW_ONLY and DENY_ONLY in Acetypes
    ''' lead to any work; other values fall through the Select Case. The lists are created once,
    ''' outside the loop, so if an ACE type appears twice in Acetypes its names accumulate, with the
    ''' Contains checks keeping each name once.
    ''' </summary>
    Public Function SearchAllItemsForPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String),
                                                          ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String),
                                                          ByVal Acetypes As List(Of String),
                                                          ByVal SearchObjectSID As String,
                                                          ByVal strUserName As String,
                                                          ByVal strFolderpath As String,
                                                          ByVal strShareName As String,
                                                          ByVal strShareFolderName As String,
                                                          ByVal strServerName As String,
                                                          ByVal objectType As String) As Boolean
        ' Holds the stored permission string of whichever key is being read; it is reused for all
        ' four lookups.
        Dim HoldingPermissions_Allowed As String
        Dim lstPresentAllowedPermissions As List(Of String)
        Dim lstPresentNotAllowedPermissions As List(Of String)

        ' Selected basic permissions found under the inherited allow key (SID followed by ALLOW,
        ' with no NOTINHERITED suffix).
        Dim lstPresentAllowOnlyInheritedBasicPerms As New List(Of String)
        ' Selected basic permissions found under the not-inherited allow key (SID, ALLOW,
        ' NOTINHERITED).
        Dim lstPresentAllowOnlyNotInheritedBasicPerms As New List(Of String)

        ' Deny counterparts of the two allow lists above, kept apart so that allow and deny
        ' results never mix.
        Dim lstPresentDenyOnlyInheritedBasicPerms As New List(Of String)
        Dim lstPresentDenyOnlyNotInheritedBasicPerms As New List(Of String)

        ' Stored basic permissions that are not part of BasicPermissions; they travel with the
        ' selected ones as extras, split by allow or deny and by inherited or not inherited like
        ' the lists above.
        Dim lstExtraPresentAllowOnlyInheritedBasicPerms As New List(Of String)
        Dim lstExtraPresentAllowOnlyNotInheritedBasicPerms As New List(Of String)

        Dim lstExtraPresentDenyOnlyInheritedBasicPerms As New List(Of String)
        Dim lstExtraPresentDenyOnlyNotInheritedBasicPerms As New List(Of String)

        Try

            For Each singleCheckAceType In Acetypes

                HoldingPermissions_Allowed = String.Empty

                ' An empty SID cannot form a valid key, so a principal without one yields nothing
                ' for any ACE type.
                If Not String.IsNullOrEmpty(SearchObjectSID) Then

                    Select Case singleCheckAceType

                        Case ALLOW_ONLY
                            ' The absence of the NOTINHERITED suffix is what marks these as
                            ' inherited allow entries.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW) Then                             'basic inher perms

                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW, HoldingPermissions_Allowed)

                                If Not String.IsNullOrEmpty(HoldingPermissions_Allowed) Then
                                    lstPresentAllowedPermissions = New List(Of String)
                                    ' GetSeperatedBasicPermissions turns the stored string into
                                    ' individual permission names; the list is only used when
                                    ' IsBasicPermission1 accepts it.
                                    lstPresentAllowedPermissions = (GetSeperatedBasicPermissions(HoldingPermissions_Allowed))
                                    If IsBasicPermission1(lstPresentAllowedPermissions) Then
                                        ' Partitions the stored names: with BasicPermissions =
                                        ' {"Read", "Write"} and a stored list {"Read", "Modify"},
                                        ' "Read" goes to the selected list and "Modify" to the
                                        ' extra list.
                                        For Each singlePermission In lstPresentAllowedPermissions

                                            If BasicPermissions.Contains(singlePermission) Then
                                                If Not lstPresentAllowOnlyInheritedBasicPerms.Contains(singlePermission) Then
                                                    lstPresentAllowOnlyInheritedBasicPerms.Add(singlePermission)
                                                End If
                                            Else
                                                If Not BasicPermissions.Contains(singlePermission) Then
                                                    If Not lstExtraPresentAllowOnlyInheritedBasicPerms.Contains(singlePermission) Then
                                                        lstExtraPresentAllowOnlyInheritedBasicPerms.Add(singlePermission)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If

                                End If
                            End If

                            'basic not inher perms
                            HoldingPermissions_Allowed = String.Empty
                            ' Not-inherited allow entries share the SID and marker but carry
                            ' NOTINHERITED, and they fill separate lists so the advanced search
                            ' can report them apart from inherited ones.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW & NOTINHERITED) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW & NOTINHERITED, HoldingPermissions_Allowed)
                                If Not String.IsNullOrEmpty(HoldingPermissions_Allowed) Then
                                    lstPresentAllowedPermissions = New List(Of String)
                                    lstPresentAllowedPermissions = (GetSeperatedBasicPermissions(HoldingPermissions_Allowed))

                                    If IsBasicPermission1(lstPresentAllowedPermissions) Then
                                        For Each singlePermission In lstPresentAllowedPermissions

                                            If BasicPermissions.Contains(singlePermission) Then
                                                If Not lstPresentAllowOnlyNotInheritedBasicPerms.Contains(singlePermission) Then
                                                    lstPresentAllowOnlyNotInheritedBasicPerms.Add(singlePermission)
                                                End If
                                            Else
                                                If Not BasicPermissions.Contains(singlePermission) Then
                                                    If Not lstExtraPresentAllowOnlyNotInheritedBasicPerms.Contains(singlePermission) Then
                                                        lstExtraPresentAllowOnlyNotInheritedBasicPerms.Add(singlePermission)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ' The advanced search runs even when both basic lists are empty,
                            ' because the principal may hold only advanced permissions. It also
                            ' decides, by InheritanceMode, which results are stored.
                            SearchAllItemsForAdvancedPermissions(lstPresentAllowOnlyInheritedBasicPerms, lstPresentAllowOnlyNotInheritedBasicPerms,
                                                                 ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName,
                                                                 strShareFolderName,
                                                                 strServerName, objectType, lstExtraPresentAllowOnlyInheritedBasicPerms,
                                                                 lstExtraPresentAllowOnlyNotInheritedBasicPerms)

                            ' The full-control search runs after the advanced one for the same ACE
                            ' type and reads the raw dictionaries, not the lists built above.
                            SearchAllItemsForFullControlPermissions(
                                ExistingBasicPermDict,
                                ExistingAdvancedPermsDict,
                                strUserName, strFolderpath,
                                SearchObjectSID, ALLOW_ONLY,
                                strShareName, strShareFolderName,
                                strServerName, objectType)

                        ' Deny handling mirrors the allow branch, using the DENY marker, its own
                        ' four lists and DENY_ONLY for the calls that follow.
                        Case DENY_ONLY

                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY) Then                             'basic inher perms

                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY, HoldingPermissions_Allowed)

                                lstPresentNotAllowedPermissions = New List(Of String)
                                lstPresentNotAllowedPermissions = (GetSeperatedBasicPermissions(HoldingPermissions_Allowed))

                                If IsBasicPermission1(lstPresentNotAllowedPermissions) Then

                                    For Each singlePermission In lstPresentNotAllowedPermissions
                                        If BasicPermissions.Contains(singlePermission) Then
                                            If Not lstPresentDenyOnlyInheritedBasicPerms.Contains(singlePermission) Then
                                                lstPresentDenyOnlyInheritedBasicPerms.Add(singlePermission)
                                            End If
                                        Else
                                            If Not BasicPermissions.Contains(singlePermission) Then
                                                If Not lstExtraPresentDenyOnlyInheritedBasicPerms.Contains(singlePermission) Then
                                                    lstExtraPresentDenyOnlyInheritedBasicPerms.Add(singlePermission)
                                                End If
                                            End If
                                        End If
                                    Next

                                End If
                            End If

                            'basic not inher perms
                            HoldingPermissions_Allowed = String.Empty
                            ' Not-inherited deny entries, keyed with DENY and NOTINHERITED
                            ' appended.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY & NOTINHERITED) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY & NOTINHERITED, HoldingPermissions_Allowed)
                                If Not String.IsNullOrEmpty(HoldingPermissions_Allowed) Then
                                    lstPresentNotAllowedPermissions = New List(Of String)
                                    lstPresentNotAllowedPermissions = (GetSeperatedBasicPermissions(HoldingPermissions_Allowed))

                                    If IsBasicPermission1(lstPresentNotAllowedPermissions) Then
                                        For Each singlePermission In lstPresentNotAllowedPermissions
                                            If BasicPermissions.Contains(singlePermission) Then
                                                If Not lstPresentDenyOnlyNotInheritedBasicPerms.Contains(singlePermission) Then
                                                    lstPresentDenyOnlyNotInheritedBasicPerms.Add(singlePermission)
                                                End If

                                            Else
                                                If Not BasicPermissions.Contains(singlePermission) Then
                                                    If Not lstExtraPresentDenyOnlyNotInheritedBasicPerms.Contains(singlePermission) Then
                                                        lstExtraPresentDenyOnlyNotInheritedBasicPerms.Add(singlePermission)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ' Same hand-off as for allow, but with the deny lists and DENY_ONLY.
                            SearchAllItemsForAdvancedPermissions(
                                lstPresentDenyOnlyInheritedBasicPerms,
                                lstPresentDenyOnlyNotInheritedBasicPerms,
                                ExistingAdvancedPermsDict,
                                strUserName, strFolderpath,
                                SearchObjectSID, DENY_ONLY,
                                strShareName, strShareFolderName,
                                strServerName, objectType,
                                lstExtraPresentDenyOnlyInheritedBasicPerms,
                                lstExtraPresentDenyOnlyNotInheritedBasicPerms)

                            SearchAllItemsForFullControlPermissions(
                                ExistingBasicPermDict,
                                ExistingAdvancedPermsDict,
                                strUserName, strFolderpath,
                                SearchObjectSID, DENY_ONLY,
                                strShareName, strShareFolderName,
                                strServerName, objectType)

                    End Select
                End If

            Next

        Catch ex As Exception
            ' An exception skips any ACE types still left in Acetypes for this principal.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForPrincipalPermissions")
        End Try

    End Function

    ''' <summary>
    ''' Compares the principal's stored advanced permissions with the user's advanced selection and
    ''' decides, separately for inherited and not-inherited entries, whether a result is passed to
    ''' StoreCompactedPermissions. Each inheritance kind is stored at most once per call: the first
    ''' store sets a found flag, and the fallback store only runs when that flag is still False.
    ''' </summary>
    Public Function SearchAllItemsForAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String),
                                                         ByVal PresentBaseNotInheritedPermissions As List(Of String),
                                                         ByRef HoldingAdvancePerms As Dictionary(Of String, String),
                                                         ByVal Username As String,
                                                         ByVal strFolderPath As String,
                                                         ByVal strCurrentSID As String,
                                                         ByVal InheritanceType As String,
                                                         ByVal strShareName As String,
                                                         ByVal strShareFolderName As String,
                                                         ByVal strServerName As String,
                                                         ByVal ObjectType As String,
                                                         ByVal PresentBaseInheritedExtraPermisions As List(Of String),
                                                         ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean

        ' Receives the advanced permissions that matched the selection;
        ' SearchForEqualityPermissions fills it.
        Dim ExistingPermissionList As New List(Of String)
        ' Receives stored advanced permissions outside the selection. Because
        ' SearchForEqualityPermissions takes it ByRef, this variable may be pointed at a different
        ' list object after that call.
        Dim ExtraPermissionsList As New List(Of String)
        Dim StoredPermissions As String = String.Empty
        ' Set once an inherited result has been stored, so that the fallback below does not store
        ' the same principal a second time; IsNotInheritedFound does the same for not-inherited
        ' entries.
        Dim IsInheritedFound As Boolean = False
        Dim IsNotInheritedFound As Boolean = False


        Dim NoInheritedFlag As Boolean = False
        Dim OnlyThisFolderFlag As Boolean = False
        Dim SubFoldersFlag As Boolean = False
        Try

            ' InheritanceMode is class state. 0 reports both inherited and not-inherited entries,
            ' 1 only entries under the inherited key, and 2 only entries under the NOTINHERITED
            ' key. Any other value sets no flag, so nothing is stored at all.
            If InheritanceMode = 0 Then
                NoInheritedFlag = True
            ElseIf InheritanceMode = 1 Then
                OnlyThisFolderFlag = True
            ElseIf InheritanceMode = 2 Then
                SubFoldersFlag = True
            End If


            '##inherited flags begin
            Select Case InheritanceType
                Case ALLOW_ONLY
                    ' Advanced matching only runs when advanced permissions were selected;
                    ' otherwise only the basic lists can lead to a store.
                    If AdvancedPermissions.Count > 0 Then

                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, StoredPermissions)
                            If Not String.IsNullOrEmpty(StoredPermissions) Then

                                ' ExistingPermissionList gets the whole selection when every
                                ' selected advanced permission is stored. It gets just "Full
                                ' Control" when the stored entry holds full control and that name
                                ' was selected.
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, StoredPermissions, ExistingPermissionList, ExtraPermissionsList)

                                If (NoInheritedFlag = True Or OnlyThisFolderFlag = True) Then
                                    ' A result is stored when either the basic search found
                                    ' selected inherited permissions or the advanced search
                                    ' matched. "I" together with YES marks it as inherited.
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse ExistingPermissionList.Count > 0 Then

                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingPermissionList, ExtraPermissionsList, _
                                                                       PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ObjectType, _
                                                                       "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)

                                        IsInheritedFound = True
                                    End If
                                End If

                            End If
                        End If
                    End If

                    ' Fallback for a principal with selected inherited basic permissions but no
                    ' stored or matching advanced entry. Whenever this branch runs the advanced
                    ' lists are still empty, so only the basic names are stored.
                    If (NoInheritedFlag = True Or OnlyThisFolderFlag = True) Then

                        If PresentBaseInheritedPermissions.Count > 0 AndAlso IsInheritedFound = False Then

                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingPermissionList, ExtraPermissionsList, _
                                                           PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ObjectType, _
                                                           "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)

                        End If
                    End If

                    'not inherited allow
                    ExistingPermissionList.Clear()
                    ' The not-inherited pass reuses the same lists and string. Without clearing
                    ' them, advanced matches from the inherited key would be stored again as not
                    ' inherited.
                    ExtraPermissionsList.Clear()
                    StoredPermissions = String.Empty

                    If AdvancedPermissions.Count > 0 Then
                        ' Not-inherited advanced allow entries carry the NOTINHERITED suffix on
                        ' the same SID and marker.
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW & NOTINHERITED) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW & NOTINHERITED, StoredPermissions)
                            If Not String.IsNullOrEmpty(StoredPermissions) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, StoredPermissions, ExistingPermissionList, ExtraPermissionsList)
                                ' Not-inherited results are reported in modes 0 and 2 only, stored
                                ' with NO and the NOTINHERITED tag.
                                If (NoInheritedFlag = True Or SubFoldersFlag = True) Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse ExistingPermissionList.Count > 0 Then

                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingPermissionList, ExtraPermissionsList, _
                                                                       PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ObjectType, _
                                                                       NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        IsNotInheritedFound = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Not-inherited fallback, mirroring the inherited one: basic names alone are
                    ' stored when no advanced result was stored.
                    If (NoInheritedFlag = True Or SubFoldersFlag = True) Then
                        If PresentBaseNotInheritedPermissions.Count > 0 AndAlso IsNotInheritedFound = False Then

                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingPermissionList, ExtraPermissionsList, _
                                                           PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ObjectType, _
                                                           NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)

                        End If
                    End If

                ' Deny entries follow the allow logic step for step, with the DENY marker and
                ' DENY_ONLY passed to every store.
                Case DENY_ONLY

                    If AdvancedPermissions.Count > 0 Then

                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, StoredPermissions)


                            If Not String.IsNullOrEmpty(StoredPermissions) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, StoredPermissions, ExistingPermissionList, ExtraPermissionsList)

                                If (NoInheritedFlag = True Or OnlyThisFolderFlag = True) Then
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse ExistingPermissionList.Count > 0 Then

                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingPermissionList, ExtraPermissionsList, _
                                                                       PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ObjectType, _
                                                                       "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        IsInheritedFound = True
                                    End If
                                End If

                            End If
                        End If
                    End If

                    If (NoInheritedFlag = True Or OnlyThisFolderFlag = True) Then

                        If PresentBaseInheritedPermissions.Count > 0 AndAlso IsInheritedFound = False Then

                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingPermissionList, ExtraPermissionsList, _
                                                           PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ObjectType, _
                                                           "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                        End If
                    End If

                    'not  inherited deny
                    ExistingPermissionList.Clear()
                    ' Cleared for the same reason as in the allow branch: inherited deny matches
                    ' must not leak into the not-inherited deny pass.
                    ExtraPermissionsList.Clear()
                    StoredPermissions = String.Empty

                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY & NOTINHERITED) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY & NOTINHERITED, StoredPermissions)
                            If Not String.IsNullOrEmpty(StoredPermissions) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, StoredPermissions, ExistingPermissionList, ExtraPermissionsList)
                                If (NoInheritedFlag = True Or SubFoldersFlag = True) Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse ExistingPermissionList.Count > 0 Then

                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingPermissionList, ExtraPermissionsList, _
                                                                       PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ObjectType, _
                                                                       NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        IsNotInheritedFound = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If (NoInheritedFlag = True Or SubFoldersFlag = True) Then
                        If PresentBaseNotInheritedPermissions.Count > 0 AndAlso IsNotInheritedFound = False Then
                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExistingPermissionList, ExtraPermissionsList, _
                                                           PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ObjectType, _
                                                           NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)

                        End If
                    End If

            End Select

        Catch ex As Exception
            ' A failure here loses the rest of this principal's results for this ACE type; it is
            ' only logged.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAlItemsForAdvancedPermissions")
        End Try
    End Function


    ''' <summary>
    ''' Matches one stored advanced permission string against the selection. For example, stored
    ''' "Read Data#Write Data#Delete" with selection {"Read Data", "Delete"} gives
    ''' PresentPermissions = {"Read Data", "Delete"} and Extrapermissions = {"Write Data"}. If the
    ''' selection also held "Take Ownership", which is not stored, neither output list is touched.
    ''' </summary>
    Public Function SearchForEqualityPermissions(ByRef SelectedPermissions As List(Of String),
                                                     ByVal ObjectSID As String,
                                                     ByVal StoredPermissions As String,
                                                     ByRef PresentPermissions As List(Of String),
                                                     ByRef Extrapermissions As List(Of String)) As Boolean
        Dim StoredList As New List(Of String)
        Dim ExtraList As New List(Of String)


        ' With RemoveEmptyEntries, leading, trailing or doubled "#" separators do not produce
        ' empty names.
        Dim SplitArray() As String = {"#"}
        Dim exactMatch As Boolean = False
        Try
            Dim splitStoredArray As String() = StoredPermissions.Split(SplitArray, StringSplitOptions.RemoveEmptyEntries)
            ' When HasFullControl finds full control in the stored entry, the individual names are
            ' not compared at all.
            If Not HasFullControl(splitStoredArray) Then
                For Each singleitem As String In splitStoredArray
                    If Not String.IsNullOrEmpty(singleitem) Then
                        ' Duplicate stored names are kept once, so they cannot show up twice among
                        ' the extras.
                        If Not StoredList.Contains(singleitem) Then
                            StoredList.Add(singleitem)
                        End If
                    End If

                Next

                ' Returns True when every selected permission is in StoredList. exactMatch comes
                ' back True only when StoredList also holds names outside the selection, which are
                ' collected in ExtraList.
                If IsListMatchesExactly(StoredList, SelectedPermissions, exactMatch, ExtraList) Then
                    ' Outputs are cleared only on a match; when there is no match, whatever the
                    ' caller passed in stays as it was.
                    PresentPermissions.Clear()
                    Extrapermissions.Clear()
                    For Each singlePerm In SelectedPermissions
                        PresentPermissions.Add(singlePerm) 'fullcontrol or other permissions
                    Next
                    If exactMatch Then
                        ' Extrapermissions is ByRef, so this points the caller's variable at
                        ' ExtraList rather than copying the names into the caller's list.
                        Extrapermissions = ExtraList
                    End If
                End If
            Else
                ' With full control stored, the only possible result is "Full Control", and only
                ' when that exact name is in the selection; PresentPermissions is appended to
                ' without being cleared.
                If SelectedPermissions.Contains("Full Control") Then
                    PresentPermissions.Add("Full Control")
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForEqualityPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Splits and de-duplicates like SearchForEqualityPermissions but compares nothing: every
    ''' stored permission is returned, and an entry holding full control collapses to the single
    ''' name "Full Control". For example, "Read Data#Read Data#Delete" gives {"Read Data",
    ''' "Delete"}.
    ''' </summary>
    Public Function SearchForAllEqualityPermissions1(ByRef SelectedPermissions As List(Of String),
                                                    ByVal ObjectSID As String,
                                                    ByVal StoredPermissions As String,
                                                    ByRef PresentPermissions As List(Of String),
                                                    ByRef Extrapermissions As List(Of String)) As Boolean
        Dim StoredList As New List(Of String)


        Dim SplitArray() As String = {"#"}
        Try
            Dim splitStoredArray As String() = StoredPermissions.Split(SplitArray, StringSplitOptions.RemoveEmptyEntries)
            If Not HasFullControl(splitStoredArray) Then
                For Each singleitem As String In splitStoredArray
                    If Not String.IsNullOrEmpty(singleitem) Then
                        If Not StoredList.Contains(singleitem) Then
                            StoredList.Add(singleitem)
                        End If
                    End If
                Next
            Else

                ' Full control replaces the individual names rather than being listed beside them.
                If Not StoredList.Contains("Full Control") Then
                    StoredList.Add("Full Control")
                End If
            End If
            ' The list object the caller passed is emptied first, and then the caller's ByRef
            ' variable is pointed at StoredList. Any other reference to the old list sees it
            ' empty.
            PresentPermissions.Clear()
            PresentPermissions = StoredList
        Catch ex As Exception
            ' Failures are logged under the label "SearchForEqualityPermissions", so log entries
            ' from this method and that one look the same.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForEqualityPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Works as a subset test: returns True when every entry of SelectedPermissionsList occurs in
    ''' PresentPermissionList, and collects the present entries outside the selection. With present
    ''' {"A", "B", "C"} and selected {"A", "C"} the result is True, the extras are {"B"} and
    ''' IsExtraPermissionsPresent is True. With selected {"A", "D"} the loop stops at "D", the
    ''' result is False and the extras are left untouched.
    ''' </summary>
    Public Function IsListMatchesExactly(ByVal PresentPermissionList As List(Of String),
                                          ByVal SelectedPermissionsList As List(Of String),
                                          ByRef IsExtraPermissionsPresent As Boolean,
                                          ByRef ExtraPermissionsList As List(Of String)) As Boolean
        Dim ExactMatch As Boolean = False
        Try
            IsExtraPermissionsPresent = False
            ' The loop stops at the first selected entry that is missing. An empty selection never
            ' enters the loop, so it yields False.
            For Each singleItem In SelectedPermissionsList
                If PresentPermissionList.Contains(singleItem) Then
                    ExactMatch = True
                Else
                    ExactMatch = False
                    Exit For
                End If
            Next

            If ExactMatch Then
                ' Extras are appended to ExtraPermissionsList without clearing it first, and the
                ' duplicate check also covers entries that were already there.
                For Each s In PresentPermissionList
                    If Not String.IsNullOrEmpty(s) Then
                        If Not SelectedPermissionsList.Contains(s) Then
                            If Not ExtraPermissionsList.Contains(s) Then
                                ExtraPermissionsList.Add(s)
                            End If
                        End If
                    End If
                Next
                ' The flag follows the list's total count, so entries already in the list before
                ' the call also set it.
                If ExtraPermissionsList.Count > 0 Then
                    IsExtraPermissionsPresent = True
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsListMatchesExactly")
        End Try
        Return ExactMatch
    End Function


    ''' <summary>
    ''' Same algorithm with the roles named the other way round: every ReferenceList entry must
    ''' occur in ToCompareList, and the extras are the ToCompareList entries outside ReferenceList.
    ''' Calling it with (a, b) gives the same results as IsListMatchesExactly(b, a).
    ''' </summary>
    Public Function IsListMatchesExactly_BACK(ByVal ReferenceList As List(Of String),
                                               ByVal ToCompareList As List(Of String),
                                               ByRef IsExtraPermissionsPresent As Boolean,
                                               ByRef ExtraPermissionsList As List(Of String)) As Boolean
        Dim ExactMatch As Boolean = False
        Try
            IsExtraPermissionsPresent = False
            ' An empty ReferenceList never enters the loop, so the result is False and no extras
            ' are collected.
            For Each singleItem In ReferenceList
                If ToCompareList.Contains(singleItem) Then
                    ExactMatch = True
                Else
                    ExactMatch = False
                    Exit For
                End If
            Next

            If ExactMatch Then
                For Each s In ToCompareList
                    If Not String.IsNullOrEmpty(s) Then
                        If Not ReferenceList.Contains(s) Then
                            If Not ExtraPermissionsList.Contains(s) Then
                                ' As in IsListMatchesExactly, extras are appended to the caller's
                                ' list and are checked against entries already present.
                                ExtraPermissionsList.Add(s)
                            End If
                        End If
                    End If
                Next
                If ExtraPermissionsList.Count > 0 Then
                    IsExtraPermissionsPresent = True
                End If
            End If

        Catch ex As Exception
            ' Logged under the label "IsListMatchesExactly", so errors from the two variants
            ' cannot be told apart in the log.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsListMatchesExactly")
        End Try
        Return ExactMatch
    End Function


#End Region


End Class
