' Builds report rows of basic and advanced permissions for a principal from dictionaries keyed by
' a SID plus an allow or deny, inherited or not-inherited suffix. The two entry methods loop over
' the requested ACE types and split each stored basic-permission string into a list with no
' duplicate names. They then pass those lists to an advanced-permission search, either
' SearchForAllAdvancedPermissions or SearchAllItemsForAllAdvancedPermissions, and afterwards to
' SearchAllItemsForAllFullControlPermissions1. The two advanced methods shown read the class-level
' InheritanceMode to choose inherited rows, not-inherited rows or both, combine the basic lists
' with advanced entries found through SearchForAllEqualityPermissions1, and write each row with
' StoreCompactedPermissions. Every method catches exceptions and logs them with WriteToLog instead
' of raising them.
Imports NTFSManagerCommon

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Collects the basic permissions of one principal for each ACE type in Acetypes and passes
    ''' them on to build rows. ALLOW_ONLY reads the SID &amp; ALLOW and SID &amp; "$AllowNI"
    ''' entries, and DENY_ONLY reads the SID &amp; DENY and SID &amp; "$DenyNI" entries. Any other
    ''' ACE type string matches no Case and is skipped. The dictionaries are only read here and
    ''' handed to the callees. The user, path, share, server and item-type values are not used here;
    ''' they go unchanged into every later call, so each stored row carries them.
    ''' </summary>
    Public Function SearchEntriesForAllPrincipalPermissions1(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal Acetypes As List(Of String), ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal PrincipalobjectType As String, ByVal strFoldername As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObjectType As String, ByVal IsBasic As Boolean) As Boolean
        Dim ExistingAdvancedPermsList As String = String.Empty
        Dim ExistingBasicPermDist As New List(Of String)
        ' The collected lists are declared outside the Acetypes loop. If an ACE type appears twice
        ' in Acetypes, the second pass adds to what the first one collected. The Contains checks
        ' below keep each permission name only once.
        Dim ExistingBasicBasePermList As New List(Of String)
        Dim ExistingBasicPermBasealloweddeniedNotInheritPerms As New List(Of String)
        Dim ExistingBasicBaseDeniedPermList As New List(Of String)
        Dim ExistingBasicPermBaseDeniedNotInherit As New List(Of String)
        ' These four lists are passed as the extra-permission arguments of the advanced search.
        ' They start empty, and nothing in this method adds to them.
        Dim ExistingBasicbaseallowdeniedInheritPerms As New List(Of String)
        Dim ExistingBasicbaseallowdeniedNotInheritPerms As New List(Of String)
        Dim ExistingBasicPermbasedAlloweDeniedInheritPerms As New List(Of String)
        Dim ExistingBasicPermBasedAlloweDeniedNotInheritPerms As New List(Of String)
        ' These hold the list that GetSeperatedBasicPermissions returns for one dictionary value.
        ' Each is read only right after it is assigned.
        Dim ExistingBasicBaseAllowInheritedPerms As List(Of String)
        Dim ExistingBasicBaseAllowNotInheritedPerms As List(Of String)
        Dim PresentBasedeniedInheritedPerms As List(Of String)
        Dim PresentBasedeniedNotInheritedPerms As List(Of String)
        Try
            ' Each requested ACE type is handled on its own, so the order of Acetypes sets the
            ' order of the downstream calls and therefore of the stored rows.
            For Each Acetype As String In Acetypes
                ' Reset on each pass so a value read for an earlier ACE type cannot carry into
                ' this one.
                Dim ExistingBasicPermsList As String = String.Empty

                ' An empty or Nothing SID means the principal could not be resolved. Nothing is
                ' collected, and a log entry is written for every ACE type in the list, so two ACE
                ' types produce two identical log lines.
                If String.IsNullOrEmpty(SearchObjectSID) = False Then
                    'Search objectSID
                    Select Case Acetype
                        Case ALLOW_ONLY
                            ' ContainsKey is checked first, and TryGetValue then fills
                            ' ExistingBasicPermsList. A key that is present but holds an empty
                            ' string is treated the same as a missing key.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW, ExistingBasicPermsList)
                                If String.IsNullOrEmpty(ExistingBasicPermsList) = False Then
                                    ExistingBasicBaseAllowInheritedPerms = New List(Of String)
                                    ' GetSeperatedBasicPermissions turns the single stored string
                                    ' into separate permission names.
                                    ExistingBasicBaseAllowInheritedPerms = GetSeperatedBasicPermissions(ExistingBasicPermsList)
                                    ' Only lists that IsBasicPermission1 accepts are merged. A
                                    ' rejected list adds nothing, and the advanced search below is
                                    ' still called with whatever the lists hold, possibly nothing.
                                    If IsBasicPermission1(ExistingBasicBaseAllowInheritedPerms) Then
                                        For Each EacBasicPermission As String In ExistingBasicBaseAllowInheritedPerms
                                            ' The merge skips names already in the target list.
                                            ' For example, a split result of A, B, A adds only two
                                            ' entries.
                                            If Not ExistingBasicBasePermList.Contains(EacBasicPermission) Then
                                                ExistingBasicBasePermList.Add(EacBasicPermission)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' Cleared so the inherited value read above cannot be taken as the
                            ' not-inherited value when the "$AllowNI" key is missing.
                            ExistingBasicPermsList = String.Empty
                            ' Emptying the not-inherited allow list here means a repeated
                            ' ALLOW_ONLY entry in Acetypes rebuilds it from scratch, while the
                            ' inherited list keeps growing across passes.
                            ExistingBasicPermBasealloweddeniedNotInheritPerms.Clear()
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$AllowNI") Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$AllowNI", ExistingBasicPermsList)
                                If String.IsNullOrEmpty(ExistingBasicPermsList) = False Then
                                    ExistingBasicBaseAllowNotInheritedPerms = New List(Of String)
                                    ExistingBasicBaseAllowNotInheritedPerms = GetSeperatedBasicPermissions(ExistingBasicPermsList)
                                    If IsBasicPermission1(ExistingBasicBaseAllowNotInheritedPerms) Then
                                        For Each EacBasicPermission As String In ExistingBasicBaseAllowNotInheritedPerms
                                            If Not ExistingBasicPermBasealloweddeniedNotInheritPerms.Contains(EacBasicPermission) Then
                                                ExistingBasicPermBasealloweddeniedNotInheritPerms.Add(EacBasicPermission)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' Both allow lists go to SearchForAllAdvancedPermissions together with
                            ' the advanced dictionary and ALLOW_ONLY, so they can be combined with
                            ' advanced entries stored under the same SID.
                            SearchForAllAdvancedPermissions(ExistingBasicBasePermList, ExistingBasicPermBasealloweddeniedNotInheritPerms,
                                                                ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID,
                                                                ALLOW_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, ExistingBasicbaseallowdeniedInheritPerms,
                                                                ExistingBasicbaseallowdeniedNotInheritPerms, IsBasic)
                            ' Runs after the advanced search for the same ACE type. It receives
                            ' the complete dictionaries rather than the collected lists, so it
                            ' does its own lookups by SID.
                            SearchAllItemsForAllFullControlPermissions1(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY,
                                                                      strFoldername, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                        ' Mirrors the allow branch but uses the deny keys and the separate deny
                        ' lists, so allow and deny names never end up in the same list.
                        Case DENY_ONLY
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY, ExistingBasicPermsList)
                                If String.IsNullOrEmpty(ExistingBasicPermsList) = False Then
                                    PresentBasedeniedInheritedPerms = New List(Of String)
                                    PresentBasedeniedInheritedPerms = GetSeperatedBasicPermissions(ExistingBasicPermsList)
                                    If IsBasicPermission1(PresentBasedeniedInheritedPerms) Then
                                        For Each EacBasicPermission As String In PresentBasedeniedInheritedPerms
                                            If Not ExistingBasicBaseDeniedPermList.Contains(EacBasicPermission) Then
                                                ExistingBasicBaseDeniedPermList.Add(EacBasicPermission)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' Reset before the not-inherited deny lookup. Unlike its allow
                            ' counterpart, the not-inherited deny list is not cleared first, so it
                            ' keeps entries from an earlier DENY_ONLY pass.
                            ExistingBasicPermsList = String.Empty
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$DenyNI") Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$DenyNI", ExistingBasicPermsList)
                                If String.IsNullOrEmpty(ExistingBasicPermsList) = False Then
                                    PresentBasedeniedNotInheritedPerms = New List(Of String)
                                    PresentBasedeniedNotInheritedPerms = GetSeperatedBasicPermissions(ExistingBasicPermsList)
                                    If IsBasicPermission1(PresentBasedeniedNotInheritedPerms) Then
                                        For Each EacBasicPermission As String In PresentBasedeniedNotInheritedPerms
                                            If Not ExistingBasicPermBaseDeniedNotInherit.Contains(EacBasicPermission) Then
                                                ExistingBasicPermBaseDeniedNotInherit.Add(EacBasicPermission)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' The deny lists are sent with DENY_ONLY, which tells the advanced
                            ' search to work on deny entries.
                            SearchForAllAdvancedPermissions(ExistingBasicBaseDeniedPermList, ExistingBasicPermBaseDeniedNotInherit, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, ExistingBasicPermbasedAlloweDeniedInheritPerms,
                                                                ExistingBasicPermBasedAlloweDeniedNotInheritPerms, IsBasic)
                            ' Same follow-up as in the allow branch, here with DENY_ONLY.
                            SearchAllItemsForAllFullControlPermissions1(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY,
                                                                      strFoldername, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                    End Select
                Else
                    ' The log entry uses the source label "SearchEntriesForPrincipalPermissions",
                    ' which differs from this method's name; search the log by that label.
                    WriteToLog(Err().Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")
                End If
            Next
        Catch ex As Exception
            ' Any exception ends the whole loop, so ACE types after the failing one are not
            ' processed. The error goes to the log and does not reach the caller.
            WriteToLog(Err().Number, Err().Description, "Built-in Reports", "SearchEntriesForAllPrincipalPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Writes report rows for one principal and one ACE type from its basic permission lists and
    ''' from any advanced permissions stored under the matching key. InheritanceMode picks which
    ''' halves are written: 0 for inherited only, 1 for both, 2 for not-inherited only. Any other
    ''' value writes nothing. When IsBasic is False, each half first tries a row built from advanced
    ''' data and may then write a basic-only row; a flag stops that second row if the advanced path
    ''' already wrote one.
    ''' </summary>
    Public Function SearchForAllAdvancedPermissions1(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String),
                                                  ByRef HoldingAdvancePerms As Dictionary(Of String, String),
                                                  ByVal strUsername As String, ByVal strFolderPath As String, ByVal strCurrentSID As String,
                                                  ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String,
                                                  ByVal strServerName As String, ByVal ItemObejectType As String,
                                                  ByVal PresentBaseInheritedExtraPermisions As List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As List(Of String),
                                                  ByVal IsBasic As Boolean) As Boolean
        ' SearchForAllEqualityPermissions1 fills these with advanced and special entries. Both are
        ' cleared between the inherited half and the not-inherited half.
        Dim TempListOfAdvancedPermission As List(Of String) = New List(Of String)
        Dim TempListOfSpecialPermission As List(Of String) = New List(Of String)
        Dim strExistingAdvancedPerms As String = String.Empty
        ' Set after an inherited row is stored from advanced data, so the basic-only inherited row
        ' is then skipped. IsNotInheritedHeader does the same for the not-inherited half.
        Dim IsHeader As Boolean = False
        Dim IsNotInheritedHeader As Boolean = False
        Dim ResolvedHeedr As Boolean = False
        Dim AllSelected As Boolean = False
        Dim ResolvedNoheader As Boolean = False
        Try

            ' Worked case: mode 2 sets only ResolvedNoheader. Both inherited blocks are then
            ' skipped, and only rows tagged NO and NOTINHERITED can be written. Mode 1 sets
            ' AllSelected, which every block accepts.
            If InheritanceMode = 0 Then
                ResolvedHeedr = True
            ElseIf InheritanceMode = 1 Then
                AllSelected = True
            ElseIf InheritanceMode = 2 Then
                ResolvedNoheader = True
            End If
            ' An InheritanceType other than ALLOW_ONLY or DENY_ONLY matches no Case, and the
            ' method writes nothing.
            Select Case InheritanceType
                Case ALLOW_ONLY
                    'search for existing advanced permissions in current folder
                    If IsBasic = False Then
                        ' Advanced permissions are looked up only when IsBasic is False. When
                        ' IsBasic is True, the temp lists stay empty and only basic rows can be
                        ' written.
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) Then
                            'check whether holding advanced permissions are have basic permissions

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, strExistingAdvancedPerms)
                            If String.IsNullOrEmpty(strExistingAdvancedPerms) = False Then

                                ' Compares the stored advanced string with AdvancedPermissions for
                                ' this SID and fills the two temp lists, which then feed the row
                                ' below.
                                SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, strExistingAdvancedPerms, TempListOfAdvancedPermission, TempListOfSpecialPermission)
                                If ResolvedHeedr = True Or AllSelected = True Then
                                    ' A row is written when either source has content. For
                                    ' example, zero basic inherited permissions plus one advanced
                                    ' entry still produce a row.
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse TempListOfAdvancedPermission.Count > 0 Then
                                        ' Inherited rows are tagged YES and "I". Every
                                        ' StoreCompactedPermissions call in this file passes False
                                        ' as the last argument.
                                        StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName,
                                                         TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID,
                                                         ALLOW_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        ' Marks the inherited half as done, so the block below
                                        ' does not store a second inherited allow row.
                                        IsHeader = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Basic-only row for the inherited allow half. It is reached when IsBasic is
                    ' True, or when IsBasic is False and no advanced row was written. It needs at
                    ' least one basic inherited permission, so an empty list writes nothing.
                    If ResolvedHeedr = True Or AllSelected = True Then
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If IsHeader = False Then
                                StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName,
                                                  TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID,
                                                  ALLOW_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)

                            End If
                        End If
                    End If
                    ' Clearing here keeps advanced entries read from the inherited key out of the
                    ' not-inherited row; without it, that row would repeat them.
                    TempListOfAdvancedPermission.Clear()
                    TempListOfSpecialPermission.Clear()
                    strExistingAdvancedPerms = String.Empty
                    If IsBasic = False Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$AllowNI") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$AllowNI", strExistingAdvancedPerms)
                            If String.IsNullOrEmpty(strExistingAdvancedPerms) = False Then
                                'check whether holding advanced permissions are have basic permissions

                                SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, strExistingAdvancedPerms, TempListOfAdvancedPermission, TempListOfSpecialPermission)
                                ' Not-inherited rows need mode 2 or 1 and are tagged NO and
                                ' NOTINHERITED.
                                If ResolvedNoheader = True Or AllSelected = True Then
                                    ' As in the inherited half, advanced entries alone are enough
                                    ' to write the row.
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse TempListOfAdvancedPermission.Count > 0 Then
                                        StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName,
                                                        TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID,
                                                        ALLOW_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        IsNotInheritedHeader = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Basic-only row for the not-inherited allow half. It is skipped when the
                    ' advanced path above already wrote that row.
                    If ResolvedNoheader = True Or AllSelected = True Then
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If IsNotInheritedHeader = False Then
                                StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName,
                                                    TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID,
                                                    ALLOW_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If
                Case DENY_ONLY
                    ' Deny rows from advanced data follow the allow pattern, but the basic-only
                    ' deny rows below are written only when IsBasic is True.
                    If IsBasic = False Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, strExistingAdvancedPerms)
                            If String.IsNullOrEmpty(strExistingAdvancedPerms) = False Then

                                SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, strExistingAdvancedPerms, TempListOfAdvancedPermission, TempListOfSpecialPermission)
                                ' An inherited deny row from advanced data needs mode 0 or 1.
                                If ResolvedHeedr = True Or AllSelected = True Then
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse TempListOfAdvancedPermission.Count > 0 Then
                                        StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName,
                                                        TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID,
                                                        DENY_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        IsHeader = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' With IsBasic True the advanced lookups were skipped, so IsHeader is still
                    ' False and the inherited deny row depends only on the mode and the list
                    ' count. With IsBasic False, no basic-only deny row is written, even when no
                    ' advanced deny key exists.
                    If IsBasic = True Then
                        If ResolvedHeedr = True Or AllSelected = True Then
                            If PresentBaseInheritedPermissions.Count > 0 Then
                                If IsHeader = False Then
                                    StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName,
                                                       TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID,
                                                       DENY_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                End If
                            End If
                        End If
                    End If
                    ' Reset between the inherited and not-inherited deny halves, for the same
                    ' reason as in the allow branch.
                    TempListOfAdvancedPermission.Clear()
                    TempListOfSpecialPermission.Clear()
                    strExistingAdvancedPerms = String.Empty
                    If IsBasic = False Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$DenyNI") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$DenyNI", strExistingAdvancedPerms)
                            If String.IsNullOrEmpty(strExistingAdvancedPerms) = False Then

                                SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, strExistingAdvancedPerms, TempListOfAdvancedPermission, TempListOfSpecialPermission)
                                If ResolvedNoheader = True Or AllSelected = True Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse TempListOfAdvancedPermission.Count > 0 Then

                                        StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName,
                                                           TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID,
                                                           DENY_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        IsNotInheritedHeader = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Not-inherited deny row from basic data only. The IsHeader it tests is always
                    ' False on this IsBasic True path, so only the mode and the list count decide.
                    If IsBasic = True Then
                        If ResolvedNoheader = True Or AllSelected = True Then
                            If PresentBaseNotInheritedPermissions.Count > 0 Then
                                If IsHeader = False Then
                                    StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName,
                                                      TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID,
                                                      DENY_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                End If
                            End If
                        End If
                    End If
            End Select
        Catch ex As Exception
            ' Failures are logged with the source label "SearchForEmptyAdvancedPermissions". Rows
            ' stored before the exception stay stored.
            WriteToLog(Err().Number, Err().Description, "Built-in Reports", "SearchForEmptyAdvancedPermissions")
        End Try

    End Function

#Region "Search all items for all permissions"

    ''' <summary>
    ''' Follows the same collection pattern as SearchEntriesForAllPrincipalPermissions1, with three
    ''' differences. It takes strShareName and objectType, it uses
    ''' SearchAllItemsForAllAdvancedPermissions as the advanced step, and it writes no log entry
    ''' when the SID is empty. Lists declared before the loop build up across repeated ACE types,
    ''' and Contains checks keep names from repeating.
    ''' </summary>
    Public Function SearchAllItemsForAllPrincipalPermissions1(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal Acetypes As List(Of String), ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal objectType As String, ByVal IsBasic As Boolean) As Boolean
        Dim ExistingAdvancedPermsList As String = String.Empty
        Dim ExistingBasicPermDist As New List(Of String)
        Dim ExistingBasicBasePermList As New List(Of String)
        Dim ExistingBasicPermBasealloweddeniedNotInheritPerms As New List(Of String)
        ' Extra-permission lists for the advanced search. They are created empty and are not
        ' filled in this method.
        Dim ExistingBasicbaseallowdeniedInheritPerms As New List(Of String)
        Dim ExistingBasicbaseallowdeniedNotInheritPerms As New List(Of String)
        Dim ExistingBasicBaseDeniedPermList As New List(Of String)
        Dim ExistingBasicPermBaseDeniedNotInherit As New List(Of String)
        Dim ExistingBasicPermbasedAlloweDeniedInheritPerms As New List(Of String)
        Dim ExistingBasicPermBasedAlloweDeniedNotInheritPerms As New List(Of String)
        Dim ExistingBasicBaseAllowInheritedPerms As List(Of String)
        Dim ExistingBasicBaseAllowNotInheritedPerms As List(Of String)
        Dim PresentBasedeniedInheritedPerms As List(Of String)
        Dim PresentBasedeniedNotInheritedPerms As List(Of String)

        Try
            For Each Acetype As String In Acetypes
                Dim ExistingBasicPermsList As String = String.Empty
                ' An empty or Nothing SID skips the ACE type without any log entry.
                If String.IsNullOrEmpty(SearchObjectSID) = False Then
                    'Search objectSID
                    Select Case Acetype
                        Case ALLOW_ONLY
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW, ExistingBasicPermsList)
                                If String.IsNullOrEmpty(ExistingBasicPermsList) = False Then
                                    ExistingBasicBaseAllowInheritedPerms = New List(Of String)
                                    ExistingBasicBaseAllowInheritedPerms = GetSeperatedBasicPermissions(ExistingBasicPermsList)
                                    If IsBasicPermission1(ExistingBasicBaseAllowInheritedPerms) Then
                                        For Each EacBasicPermission As String In ExistingBasicBaseAllowInheritedPerms
                                            If Not ExistingBasicBasePermList.Contains(EacBasicPermission) Then
                                                ExistingBasicBasePermList.Add(EacBasicPermission)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' Reset before reading the not-inherited allow value. The
                            ' not-inherited list itself is not cleared in this method, so it keeps
                            ' entries from an earlier ALLOW_ONLY pass.
                            ExistingBasicPermsList = String.Empty
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$AllowNI") Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$AllowNI", ExistingBasicPermsList)
                                If String.IsNullOrEmpty(ExistingBasicPermsList) = False Then
                                    ExistingBasicBaseAllowNotInheritedPerms = New List(Of String)
                                    ExistingBasicBaseAllowNotInheritedPerms = GetSeperatedBasicPermissions(ExistingBasicPermsList)
                                    If IsBasicPermission1(ExistingBasicBaseAllowNotInheritedPerms) Then
                                        For Each EacBasicPermission As String In ExistingBasicBaseAllowNotInheritedPerms
                                            If Not ExistingBasicPermBasealloweddeniedNotInheritPerms.Contains(EacBasicPermission) Then
                                                ExistingBasicPermBasealloweddeniedNotInheritPerms.Add(EacBasicPermission)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' Hands both allow lists to SearchAllItemsForAllAdvancedPermissions,
                            ' which uses InheritanceMode to decide which rows to store.
                            SearchAllItemsForAllAdvancedPermissions(ExistingBasicBasePermList, ExistingBasicPermBasealloweddeniedNotInheritPerms, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType, ExistingBasicbaseallowdeniedInheritPerms, ExistingBasicbaseallowdeniedNotInheritPerms, IsBasic)
                            ' Follow-up call with the full dictionaries for the same SID and ACE
                            ' type.
                            SearchAllItemsForAllFullControlPermissions1(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType, IsBasic)
                        Case DENY_ONLY
                            ' Here the value is split as soon as the key exists; an empty stored
                            ' string goes to GetSeperatedBasicPermissions as it is.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY, ExistingBasicPermsList)
                                PresentBasedeniedInheritedPerms = New List(Of String)
                                PresentBasedeniedInheritedPerms = GetSeperatedBasicPermissions(ExistingBasicPermsList)
                                If IsBasicPermission1(PresentBasedeniedInheritedPerms) Then
                                    For Each EacBasicPermission As String In PresentBasedeniedInheritedPerms
                                        If Not ExistingBasicBaseDeniedPermList.Contains(EacBasicPermission) Then
                                            ExistingBasicBaseDeniedPermList.Add(EacBasicPermission)
                                        End If
                                    Next
                                End If
                            End If
                            ExistingBasicPermsList = String.Empty
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$DenyNI") Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$DenyNI", ExistingBasicPermsList)
                                If String.IsNullOrEmpty(ExistingBasicPermsList) = False Then
                                    PresentBasedeniedNotInheritedPerms = New List(Of String)
                                    PresentBasedeniedNotInheritedPerms = GetSeperatedBasicPermissions(ExistingBasicPermsList)
                                    If IsBasicPermission1(PresentBasedeniedNotInheritedPerms) Then
                                        For Each EacBasicPermission As String In PresentBasedeniedNotInheritedPerms
                                            If Not ExistingBasicPermBaseDeniedNotInherit.Contains(EacBasicPermission) Then
                                                ExistingBasicPermBaseDeniedNotInherit.Add(EacBasicPermission)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' The deny lists go with DENY_ONLY, so the advanced search reads the
                            ' deny keys.
                            SearchAllItemsForAllAdvancedPermissions(ExistingBasicBaseDeniedPermList, ExistingBasicPermBaseDeniedNotInherit, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, objectType, ExistingBasicPermbasedAlloweDeniedInheritPerms, ExistingBasicPermBasedAlloweDeniedNotInheritPerms, IsBasic)
                            SearchAllItemsForAllFullControlPermissions1(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, objectType, IsBasic)
                    End Select
                End If
            Next
        Catch ex As Exception
            ' An exception stops the remaining ACE types and is logged, not rethrown.
            WriteToLog(Err().Number, Err().Description, "Built-in Reports", "SearchAllItemsForAllPrincipalPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Handles the allow and deny halves the same way. When IsBasic is False, each half can write a
    ''' row built from advanced data. A basic-only row follows when the basic list is not empty and
    ''' no row was written for that half. InheritanceMode chooses inherited rows (0), both (1) or
    ''' not-inherited rows (2).
    ''' </summary>
    Public Function SearchAllItemsForAllAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String),
                                                  ByRef HoldingAdvancePerms As Dictionary(Of String, String),
                                                  ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String,
                                                  ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String,
                                                  ByVal strServerName As String, ByVal ObjectType As String,
                                                  ByVal PresentBaseInheritedExtraPermisions As List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As List(Of String),
                                                  ByVal IsBasic As Boolean) As Boolean
        ' The temp lists play the same roles as in SearchForAllAdvancedPermissions1.
        Dim TempListOfAdvancedPermission As List(Of String) = New List(Of String)
        Dim TempListOfSpecialPermission As List(Of String) = New List(Of String)
        Dim strExistingAdvancedPerms As String = String.Empty
        ' ResolvedBasic marks that the inherited row was written from advanced data, and
        ' ResolvedBasicNotInherited does the same for the not-inherited row. Both flags are shared
        ' by the allow and deny branches, but only one branch runs per call.
        Dim ResolvedBasic As Boolean = False
        Dim ResolvedBasicNotInherited As Boolean = False
        Dim ResolvedHeedr As Boolean = False
        Dim ResolvedAll As Boolean = False
        Dim ResolvedNoheader As Boolean = False
        Try
            ' Worked case: mode 0, IsBasic True, one basic inherited allow permission and two
            ' not-inherited ones. This writes a single row tagged YES and "I", because the
            ' not-inherited blocks need mode 1 or 2.
            If InheritanceMode = 0 Then
                ResolvedHeedr = True
            ElseIf InheritanceMode = 1 Then
                ResolvedAll = True
            ElseIf InheritanceMode = 2 Then
                ResolvedNoheader = True

            End If
            Select Case InheritanceType
                Case ALLOW_ONLY
                    'search for existing advanced permissions in current folder
                    If IsBasic = False Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, strExistingAdvancedPerms)
                            If String.IsNullOrEmpty(strExistingAdvancedPerms) = False Then


                                ' Fills the temp lists by comparing the stored advanced string
                                ' with AdvancedPermissions. The row below combines them with the
                                ' basic lists.
                                SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, strExistingAdvancedPerms, TempListOfAdvancedPermission, TempListOfSpecialPermission)
                                If ResolvedHeedr = True Or ResolvedAll = True Then
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse TempListOfAdvancedPermission.Count > 0 Then
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES,
                                                      ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        ' Stops the basic-only inherited row below from repeating
                                        ' this one.
                                        ResolvedBasic = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Inherited row from basic data only. It runs when IsBasic is True, or when
                    ' IsBasic is False and no advanced row was stored, and it needs a non-empty
                    ' inherited list.
                    If ResolvedHeedr = True Or ResolvedAll = True Then
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If ResolvedBasic = False Then
                                StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If
                    ' Cleared so advanced entries from the inherited key do not flow into the
                    ' not-inherited row.
                    TempListOfAdvancedPermission.Clear()
                    TempListOfSpecialPermission.Clear()
                    strExistingAdvancedPerms = String.Empty
                    If IsBasic = False Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$AllowNI") Then
                            'check whether holding advanced permissions are have basic permissions

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$AllowNI", strExistingAdvancedPerms)
                            If String.IsNullOrEmpty(strExistingAdvancedPerms) = False Then


                                SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, strExistingAdvancedPerms, TempListOfAdvancedPermission, TempListOfSpecialPermission)
                                ' Not-inherited rows are written only in modes 2 and 1 and carry
                                ' NO and NOTINHERITED.
                                If ResolvedNoheader = True Or ResolvedAll = True Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse TempListOfAdvancedPermission.Count > 0 Then
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO,
                                                      ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        ResolvedBasicNotInherited = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Guarded by ResolvedBasicNotInherited, so the not-inherited half produces at
                    ' most one row.
                    If ResolvedNoheader = True Or ResolvedAll = True Then
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If ResolvedBasicNotInherited = False Then
                                StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO,
                                                  ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)

                            End If
                        End If
                    End If
                Case DENY_ONLY
                    ' The deny branch repeats the allow logic with the DENY and "$DenyNI" keys.
                    ' Unlike in SearchForAllAdvancedPermissions1, its basic-only rows are written
                    ' whatever the value of IsBasic.
                    If IsBasic = False Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, strExistingAdvancedPerms)
                            If String.IsNullOrEmpty(strExistingAdvancedPerms) = False Then

                                SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, strExistingAdvancedPerms, TempListOfAdvancedPermission, TempListOfSpecialPermission)
                                If ResolvedHeedr = True Or ResolvedAll = True Then
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse TempListOfAdvancedPermission.Count > 0 Then
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES,
                                                      ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        ResolvedBasic = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If ResolvedHeedr = True Or ResolvedAll = True Then
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If ResolvedBasic = False Then
                                StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES,
                                              ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If
                    ' Reset between the two deny halves so inherited advanced entries are not
                    ' reused.
                    TempListOfAdvancedPermission.Clear()
                    TempListOfSpecialPermission.Clear()
                    strExistingAdvancedPerms = String.Empty
                    If IsBasic = False Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$DenyNI") Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$DenyNI", strExistingAdvancedPerms)
                            If String.IsNullOrEmpty(strExistingAdvancedPerms) = False Then

                                SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, strExistingAdvancedPerms, TempListOfAdvancedPermission, TempListOfSpecialPermission)
                                If ResolvedNoheader = True Or ResolvedAll = True Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse TempListOfAdvancedPermission.Count > 0 Then
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO,
                                                      ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        ResolvedBasicNotInherited = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If ResolvedNoheader = True Or ResolvedAll = True Then
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If ResolvedBasicNotInherited = False Then
                                StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, TempListOfAdvancedPermission, TempListOfSpecialPermission, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO,
                                              ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If
            End Select

        Catch ex As Exception
            ' Logged with the label "SearchAlItemsForAdvancedPermissions". Rows already stored
            ' before the exception remain.
            WriteToLog(Err().Number, Err().Description, "Built-in Reports", "SearchAlItemsForAdvancedPermissions")
        End Try

    End Function

#End Region


End Class
