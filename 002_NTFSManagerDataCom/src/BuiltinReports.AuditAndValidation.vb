' Builds audit-report rows for one principal and checks that share folders can have their security
' read. On the audit side, basic audit permission strings are looked up by SID plus an outcome
' suffix and split into names recognised as basic permissions and extra names. Both the inherited
' and not-inherited sets then go to SearchForAuditAdvancedAllPermissions, which adds advanced
' matches and calls StoreCompactedPermissions once per inheritance half. On the validation side,
' each share path is either walked recursively or expanded level by level, and each folder is
' probed with GetAccessControl. Failures are written to ValidatorInfo.OpenValidatorStream and
' raise the shared ByRef ValidationStatus flag, while the _cancelRequested field carries
' cancellation from the directory walk up to the share loop.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Windows.Forms
Imports NTFSManagerCommon
Partial Public Class BuiltinReports
    ''' <summary>
    ''' Runs up to three independent passes, one each for IsSuccess, IsFailure and IsAll, so one
    ''' call can store success, failure and all-outcome rows. Each pass reads two entries from
    ''' ExistingBasicPermDict: the SID joined with the outcome suffix for inherited permissions, and
    ''' the SID joined with an NI suffix for not-inherited ones. The results then go to the advanced
    ''' search with the outcome tag. Both dictionaries are only read here, never written.
    ''' </summary>
    Public Function SearchAuditEntriesForPrincipalAllPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal IsSuccess As Boolean, ByVal IsFailure As Boolean, ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal PrincipalobjectType As String, ByVal strFoldername As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObjectType As String, ByVal IsAll As Boolean) As Boolean
        ' Reused for every lookup; each TryGetValue runs only after ContainsKey confirms the key,
        ' so it is overwritten before any parse and an old value is never split again.
        Dim StrExistingPermStrings As String = String.Empty
        ' Four matched/extra pairs follow, split by inherited and not-inherited; the failure-named
        ' pairs also carry the all-outcome pass once they have been re-created at its start.
        Dim listSuccessMatchedPermissions As New List(Of String)
        Dim listSuccessMatchedPermissionsNI As New List(Of String)
        Dim listFailureMatchedPermissions As New List(Of String)
        Dim listFailureMatchedPermissionsNI As New List(Of String)
        Dim ListSuccessExtraPermissions As New List(Of String)
        Dim ListSuccessExtraPermissionsNI As New List(Of String)
        Dim ListFailureExtraPermissions As New List(Of String)
        Dim ListFailureExtraPermissionsNI As New List(Of String)
        Try
            ' An empty SID would produce keys made of suffixes alone, so the whole search is
            ' skipped and only a log entry is written.
            If Not String.IsNullOrEmpty(SearchObjectSID) Then
                If IsSuccess Then
                    ' Inherited success entries sit under the SID followed by the SUCCESS suffix;
                    ' an empty stored string counts the same as a missing key and leaves both
                    ' lists empty.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.SUCCESS) Then
                        Call ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.SUCCESS, StrExistingPermStrings)
                        If Not String.IsNullOrEmpty(StrExistingPermStrings) Then
                            Dim listExistingpermssions As New List(Of String)
                            ' The stored string is split into separate permission names, and the
                            ' pass goes on only when IsBasicPermission1 accepts the split list;
                            ' otherwise nothing from this key is collected.
                            listExistingpermssions = GetSeperatedBasicPermissions(StrExistingPermStrings)
                            If IsBasicPermission1(listExistingpermssions) Then
                                ' Partitions each name: names found in BasicPermissions go to the
                                ' matched list and all others to the extra list, with the Contains
                                ' checks keeping each name once. For example, a split of Read,
                                ' Read, Custom where only Read is in BasicPermissions gives
                                ' matched = [Read] and extra = [Custom].
                                For Each strExistingPerm As String In listExistingpermssions
                                    If Me.BasicPermissions.Contains(strExistingPerm) Then
                                        If Not listSuccessMatchedPermissions.Contains(strExistingPerm) Then
                                            listSuccessMatchedPermissions.Add(strExistingPerm)
                                        End If
                                    Else
                                        If Not Me.BasicPermissions.Contains(strExistingPerm) Then
                                            If Not ListSuccessExtraPermissions.Contains(strExistingPerm) Then
                                                ListSuccessExtraPermissions.Add(strExistingPerm)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If


                    'success NI
                    StrExistingPermStrings = String.Empty
                    listSuccessMatchedPermissionsNI.Clear()
                    ' Not-inherited success entries use a literal NI suffix in the basic
                    ' dictionary, while the advanced search uses the NOTINHERITED constant on its
                    ' own dictionary, so whatever fills the two dictionaries has to use these same
                    ' suffixes.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$SuccessNI") Then
                        Call ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$SuccessNI", StrExistingPermStrings)
                        If Not String.IsNullOrEmpty(StrExistingPermStrings) Then
                            Dim listExistingpermssions As New List(Of String)
                            listExistingpermssions = GetSeperatedBasicPermissions(StrExistingPermStrings)
                            If IsBasicPermission1(listExistingpermssions) Then
                                ' Same partition as the inherited loop, writing into the NI lists.
                                For Each strExistingPerm As String In listExistingpermssions
                                    If Me.BasicPermissions.Contains(strExistingPerm) Then
                                        If Not listSuccessMatchedPermissionsNI.Contains(strExistingPerm) Then
                                            listSuccessMatchedPermissionsNI.Add(strExistingPerm)
                                        End If
                                    Else
                                        If Not Me.BasicPermissions.Contains(strExistingPerm) Then
                                            If Not ListSuccessExtraPermissionsNI.Contains(strExistingPerm) Then
                                                ListSuccessExtraPermissionsNI.Add(strExistingPerm)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Sends both basic sets and both extra sets with the SUCCESS tag, which picks
                    ' the SUCCESS Case in the advanced search and the SUCCESS_ONLY label on stored
                    ' rows.
                    SearchForAuditAdvancedAllPermissions(listSuccessMatchedPermissions, listSuccessMatchedPermissionsNI, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.SUCCESS, strFoldername, strShareFolderName, strServerName, ItemObjectType, ListSuccessExtraPermissions, ListSuccessExtraPermissionsNI)
                End If
                ' The failure pass mirrors the success pass with FAILURE and the $FailureNI key;
                ' its lists start empty because nothing before this point writes to them.
                If IsFailure Then
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.FAILURE) Then
                        ' Fires only when the failure key exists, so the value left over from the
                        ' success pass is replaced before it is split.
                        Call ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.FAILURE, StrExistingPermStrings)
                        If Not String.IsNullOrEmpty(StrExistingPermStrings) Then
                            Dim listExistingpermssions As New List(Of String)
                            listExistingpermssions = GetSeperatedBasicPermissions(StrExistingPermStrings)
                            If IsBasicPermission1(listExistingpermssions) Then
                                For Each strExistingPerm As String In listExistingpermssions
                                    If Me.BasicPermissions.Contains(strExistingPerm) Then
                                        If Not listFailureMatchedPermissions.Contains(strExistingPerm) Then
                                            listFailureMatchedPermissions.Add(strExistingPerm)
                                        End If
                                    Else
                                        If Not Me.BasicPermissions.Contains(strExistingPerm) Then
                                            If Not ListFailureExtraPermissions.Contains(strExistingPerm) Then
                                                ListFailureExtraPermissions.Add(strExistingPerm)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If


                    'failure NI
                    StrExistingPermStrings = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$FailureNI") Then
                        Call ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$FailureNI", StrExistingPermStrings)
                        If Not String.IsNullOrEmpty(StrExistingPermStrings) Then
                            Dim listExistingpermssions As New List(Of String)
                            listExistingpermssions = GetSeperatedBasicPermissions(StrExistingPermStrings)
                            If IsBasicPermission1(listExistingpermssions) Then
                                For Each strExistingPerm As String In listExistingpermssions
                                    If Me.BasicPermissions.Contains(strExistingPerm) Then
                                        If Not listFailureMatchedPermissionsNI.Contains(strExistingPerm) Then
                                            listFailureMatchedPermissionsNI.Add(strExistingPerm)
                                        End If
                                    Else
                                        If Not Me.BasicPermissions.Contains(strExistingPerm) Then
                                            If Not ListFailureExtraPermissionsNI.Contains(strExistingPerm) Then
                                                ListFailureExtraPermissionsNI.Add(strExistingPerm)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If

                    ' Tagged FAILURE, so the advanced search reads the FAILURE keys and labels
                    ' rows FAILURE_ONLY.
                    SearchForAuditAdvancedAllPermissions(listFailureMatchedPermissions, listFailureMatchedPermissionsNI, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.FAILURE, strFoldername, strShareFolderName, strServerName, ItemObjectType, ListFailureExtraPermissions, ListFailureExtraPermissionsNI)
                End If
                ' The all-outcome pass borrows the failure lists. Fresh instances are created
                ' first so names gathered by the failure pass cannot leak into the ALL rows; the
                ' earlier call received the old instances, and reassigning the variables leaves
                ' those untouched.
                If IsAll Then
                    listFailureMatchedPermissions = New List(Of String)
                    listFailureMatchedPermissionsNI = New List(Of String)
                    ListFailureExtraPermissions = New List(Of String)
                    ListFailureExtraPermissionsNI = New List(Of String)
                    ' Keys for this pass are the SID with the ALL suffix for inherited entries and
                    ' with $ALLNI for not-inherited ones.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.ALL) Then
                        Call ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.ALL, StrExistingPermStrings)
                        If Not String.IsNullOrEmpty(StrExistingPermStrings) Then
                            Dim listExistingpermssions As New List(Of String)
                            listExistingpermssions = GetSeperatedBasicPermissions(StrExistingPermStrings)
                            If IsBasicPermission1(listExistingpermssions) Then
                                For Each strExistingPerm As String In listExistingpermssions
                                    If Me.BasicPermissions.Contains(strExistingPerm) Then
                                        If Not listFailureMatchedPermissions.Contains(strExistingPerm) Then
                                            listFailureMatchedPermissions.Add(strExistingPerm)
                                        End If
                                    Else
                                        If Not Me.BasicPermissions.Contains(strExistingPerm) Then
                                            If Not ListFailureExtraPermissions.Contains(strExistingPerm) Then
                                                ListFailureExtraPermissions.Add(strExistingPerm)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If

                    ' Cleared before the NI lookup, although the ContainsKey guard already keeps
                    ' an old value from being parsed.
                    StrExistingPermStrings = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$ALLNI") Then
                        Call ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$ALLNI", StrExistingPermStrings)
                        If Not String.IsNullOrEmpty(StrExistingPermStrings) Then
                            Dim listExistingpermssions As New List(Of String)
                            listExistingpermssions = GetSeperatedBasicPermissions(StrExistingPermStrings)
                            If IsBasicPermission1(listExistingpermssions) Then
                                For Each strExistingPerm As String In listExistingpermssions
                                    If Me.BasicPermissions.Contains(strExistingPerm) Then
                                        If Not listFailureMatchedPermissionsNI.Contains(strExistingPerm) Then
                                            listFailureMatchedPermissionsNI.Add(strExistingPerm)
                                        End If
                                    Else
                                        If Not Me.BasicPermissions.Contains(strExistingPerm) Then
                                            If Not ListFailureExtraPermissionsNI.Contains(strExistingPerm) Then
                                                ListFailureExtraPermissionsNI.Add(strExistingPerm)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If

                    ' Tagged ALL, so the advanced search reads the ALL keys and rows are stored
                    ' with the ALL_ONLY label.
                    SearchForAuditAdvancedAllPermissions(listFailureMatchedPermissions, listFailureMatchedPermissionsNI, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.ALL, strFoldername, strShareFolderName, strServerName, ItemObjectType, ListFailureExtraPermissions, ListFailureExtraPermissionsNI)

                End If
            Else
                ' Reached only when the SID is null or empty; nothing is searched or stored for
                ' this principal.
                Call mGlob.WriteToLog(Err.Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")
            End If
        Catch ex As Exception
            ' An exception here stops the remaining passes, but passes that already finished have
            ' already called the store routine, so a partial set of rows can exist.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditEntriesForPrincipalPermissions")
        End Try
    End Function

    'search for AVDANCE all success/All/Failure Permission
    Public Function SearchForAuditAdvancedAllPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObejectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean
        Dim listMatchedAdvancedPerms As New List(Of String)
        Dim listExtraAdvancedPerms As New List(Of String)
        Dim StrHoldingPerms As String = String.Empty
        ' These flags record whether a half was already stored through the advanced path, so the
        ' basic-only fallback that follows does not store it a second time.
        Dim isInheritedStored As Boolean = False
        Dim isNotInheritedStored As Boolean = False
        Dim isAllMode As Boolean = False
        Dim isInheritedMode As Boolean = False
        Dim isNotInheritedMode As Boolean = False
        Try
            ' InheritanceMode 0 reports both halves, 1 only the inherited half and 2 only the
            ' not-inherited half. Any other value leaves all three flags False, so no half passes
            ' its mode test and nothing is stored.
            If AuditReportInfoSelection.InheritanceMode = 0 Then
                isAllMode = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 1 Then
                isInheritedMode = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 2 Then
                isNotInheritedMode = True
            End If
            ' An InheritanceType other than the three outcome constants matches no Case, and the
            ' method stores nothing.
            Select Case InheritanceType
                Case BuiltinReports.SUCCESS
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.SUCCESS) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.SUCCESS, StrHoldingPerms)
                        If Not String.IsNullOrEmpty(StrHoldingPerms) Then
                            ' Splits the advanced string against AdvancedPermissions; the matched
                            ' and extra results are filled through the two list arguments.
                            SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, StrHoldingPerms, listMatchedAdvancedPerms, listExtraAdvancedPerms)
                            If isAllMode Or isInheritedMode Then
                                ' Stores when either the basic inherited set or the advanced
                                ' matches are non-empty, so a principal that has only advanced
                                ' audit entries still gets a row.
                                If PresentBaseInheritedPermissions.Count > 0 OrElse listMatchedAdvancedPerms.Count > 0 Then
                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, listMatchedAdvancedPerms, listExtraAdvancedPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    isInheritedStored = True
                                End If
                            End If
                        End If
                    End If
                    ' Basic-only fallback with empty advanced lists. Tracing the conditions, it
                    ' can fire only when the advanced key is missing or empty: whenever the
                    ' advanced string was present, the mode allowed this half and the basic set
                    ' was non-empty, the store above already ran.
                    If (isAllMode Or isInheritedMode) AndAlso PresentBaseInheritedPermissions.Count > 0 Then
                        If Not isInheritedStored Then
                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, listMatchedAdvancedPerms, listExtraAdvancedPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If
                    ' Clearing before the not-inherited half keeps inherited advanced matches out
                    ' of the not-inherited row; without it the lists would pile up across both
                    ' halves.
                    listMatchedAdvancedPerms.Clear()
                    listExtraAdvancedPerms.Clear()
                    StrHoldingPerms = String.Empty
                    ' Not-inherited advanced entries use the SID, the outcome and NOTINHERITED
                    ' joined into one key.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.SUCCESS & BuiltinReports.NOTINHERITED) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.SUCCESS & BuiltinReports.NOTINHERITED, StrHoldingPerms)
                        If Not String.IsNullOrEmpty(StrHoldingPerms) Then
                            SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, StrHoldingPerms, listMatchedAdvancedPerms, listExtraAdvancedPerms)
                            If isAllMode Or isNotInheritedMode Then
                                ' Same rule as the inherited half, applied to the not-inherited
                                ' basic set.
                                If PresentBaseNotInheritedPermissions.Count > 0 OrElse listMatchedAdvancedPerms.Count > 0 Then
                                    ' Not-inherited row: NO and the NOTINHERITED marker flag it.
                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, listMatchedAdvancedPerms, listExtraAdvancedPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.NO, ItemObejectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    isNotInheritedStored = True
                                End If
                            End If
                        End If
                    End If
                    ' Basic-only fallback for the not-inherited half; isNotInheritedStored keeps
                    ' it from adding a second row.
                    If (isAllMode Or isNotInheritedMode) AndAlso PresentBaseNotInheritedPermissions.Count > 0 Then
                        If Not isNotInheritedStored Then
                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, listMatchedAdvancedPerms, listExtraAdvancedPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.NO, ItemObejectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If
                ' The FAILURE and ALL cases repeat the SUCCESS logic exactly and differ only in
                ' the key suffix and in the FAILURE_ONLY or ALL_ONLY label passed to the store.
                Case BuiltinReports.FAILURE
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.FAILURE) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.FAILURE, StrHoldingPerms)
                        If Not String.IsNullOrEmpty(StrHoldingPerms) Then
                            SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, StrHoldingPerms, listMatchedAdvancedPerms, listExtraAdvancedPerms)
                            If isAllMode Or isInheritedMode Then
                                If PresentBaseInheritedPermissions.Count > 0 OrElse listMatchedAdvancedPerms.Count > 0 Then
                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, listMatchedAdvancedPerms, listExtraAdvancedPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    isInheritedStored = True
                                End If
                            End If
                        End If
                    End If
                    If (isAllMode Or isInheritedMode) AndAlso PresentBaseInheritedPermissions.Count > 0 Then
                        If Not isInheritedStored Then
                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, listMatchedAdvancedPerms, listExtraAdvancedPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If
                    ' Reset between halves for the same reason as in the SUCCESS case.
                    listMatchedAdvancedPerms.Clear()
                    listExtraAdvancedPerms.Clear()
                    StrHoldingPerms = String.Empty
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.FAILURE & BuiltinReports.NOTINHERITED) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.FAILURE & BuiltinReports.NOTINHERITED, StrHoldingPerms)
                        If Not String.IsNullOrEmpty(StrHoldingPerms) Then
                            SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, StrHoldingPerms, listMatchedAdvancedPerms, listExtraAdvancedPerms)
                            If isAllMode Or isNotInheritedMode Then
                                If PresentBaseNotInheritedPermissions.Count > 0 OrElse listMatchedAdvancedPerms.Count > 0 Then
                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, listMatchedAdvancedPerms, listExtraAdvancedPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.NO, ItemObejectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    isNotInheritedStored = True
                                End If
                            End If
                        End If
                    End If
                    If (isAllMode Or isNotInheritedMode) AndAlso PresentBaseNotInheritedPermissions.Count > 0 Then
                        If Not isNotInheritedStored Then
                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, listMatchedAdvancedPerms, listExtraAdvancedPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.NO, ItemObejectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If
                Case BuiltinReports.ALL
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.ALL) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.ALL, StrHoldingPerms)
                        If Not String.IsNullOrEmpty(StrHoldingPerms) Then
                            SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, StrHoldingPerms, listMatchedAdvancedPerms, listExtraAdvancedPerms)
                            If isAllMode Or isInheritedMode Then
                                If PresentBaseInheritedPermissions.Count > 0 OrElse listMatchedAdvancedPerms.Count > 0 Then
                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, listMatchedAdvancedPerms, listExtraAdvancedPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    isInheritedStored = True
                                End If
                            End If
                        End If
                    End If
                    If (isAllMode Or isInheritedMode) AndAlso PresentBaseInheritedPermissions.Count > 0 Then
                        If Not isInheritedStored Then
                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, listMatchedAdvancedPerms, listExtraAdvancedPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If
                    ' Reset between halves for the same reason as in the SUCCESS case.
                    listMatchedAdvancedPerms.Clear()
                    listExtraAdvancedPerms.Clear()
                    StrHoldingPerms = String.Empty
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.ALL & BuiltinReports.NOTINHERITED) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.ALL & BuiltinReports.NOTINHERITED, StrHoldingPerms)
                        If Not String.IsNullOrEmpty(StrHoldingPerms) Then
                            SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, StrHoldingPerms, listMatchedAdvancedPerms, listExtraAdvancedPerms)
                            If isAllMode Or isNotInheritedMode Then
                                If PresentBaseNotInheritedPermissions.Count > 0 OrElse listMatchedAdvancedPerms.Count > 0 Then
                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, listMatchedAdvancedPerms, listExtraAdvancedPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.NO, ItemObejectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    isNotInheritedStored = True
                                End If
                            End If
                        End If
                    End If
                    If (isAllMode Or isNotInheritedMode) AndAlso PresentBaseNotInheritedPermissions.Count > 0 Then
                        If Not isNotInheritedStored Then
                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, listMatchedAdvancedPerms, listExtraAdvancedPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.NO, ItemObejectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If

            End Select
        Catch ex As Exception
            ' An exception from the split or store routines is logged, and any half not yet
            ' processed is skipped.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditAllAdvancedallPermissions")
        End Try
    End Function

    'validate the folder permissions
    Public Sub ValidateShareFolderPermissions(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList As Object(), ByRef ValidationStatus As Boolean)
        ' Walks the share list, takes the server name from each UNC path and validates that
        ' share's folders. The four arrays are parallel, so one index gives the path, the recurse
        ' flag, the depth and the domain, and each array needs an element at every visited index.
        ' A CStr, CBool or CLng conversion that fails throws, and the Catch logs it and ends the
        ' loop for the remaining shares.
        Dim strServerName As String = String.Empty
        Try
            Cursor.Current = Cursors.Arrow
            ' Table names are kept in fields for use elsewhere in the class; this method only
            ' records them.
            _firstTableName = strTableName1
            _secondTableName = strTableName2
            For counter As Integer = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ' Checked before each share, so a cancel raised during the previous share's walk
                ' stops the loop before the next share starts.
                If _cancelRequested = True Then Exit For
                strServerName = GetServerNameFromUNCPath(CStr(varShareFoldersList(counter)))
                ' ValidationStatus is passed ByRef through every level, so a failure anywhere
                ' below reaches the caller.
                ValidateSubFolders(strServerName, CStr(varShareFoldersList(counter)), CBool(varEnumShareFolderslevel(counter)), CLng(varSubFolderlevelList(counter)), blnHideIdenticalPermissons, CStr(varShareDomainList(counter)), ValidationStatus)
            Next
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ValidateShareFoldersPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Picks the walk by depth. A level of 0 uses the recursive walk, which probes the share's
    ''' subfolders (all levels when bEnumSubFolder is set, one level otherwise) but not the share
    ''' root itself. Any other level collects folders breadth-first to that depth, starting from a
    ''' list that holds the root, and probes each one. The level-based path does not read
    ''' _cancelRequested.
    ''' </summary>
    Public Function ValidateSubFolders(ByVal strServerName As String, ByVal strFolderPath As String, ByVal bEnumSubFolder As Boolean, ByVal lSubFolderLevel As Long, ByVal bhidesameperm As Boolean, ByVal DomainName As String, ByRef ValidationStatus As Boolean) As Boolean
        Dim foldersList As New List(Of String)
        If lSubFolderLevel = 0 Then
            Call ProcessDirectoryForValidation(bEnumSubFolder, strFolderPath, strServerName, bhidesameperm, ValidationStatus)
        Else
            Call CollectSubFolders(strFolderPath, lSubFolderLevel, foldersList, ValidationStatus)
            For Each Folder As String In foldersList
                ' Shows the folder's last path segment in the status display before probing it.
                SetStausText(_statusText, Path.GetFileName(Folder), "")
                If Not String.Equals(Folder, _statusText) Then
                    Call ValidateFolderPathPermissions(Folder, ValidationStatus, True)
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Recursive walk used when the depth is 0. It probes each immediate subfolder of
    ''' targetDirectory and, when blnEnumSubFolder is set, descends into it. StrServerName and
    ''' lbhidesamperm are handed down unchanged to each recursive call.
    ''' </summary>
    Public Sub ProcessDirectoryForValidation(blnEnumSubFolder As Boolean, targetDirectory As String, StrServerName As String, lbhidesamperm As Boolean, ByRef ValidationStatus As Boolean)
        Dim subDirectory As String
        Try
            ' Lists the immediate subfolders first; an unreadable directory throws here and is
            ' reported by the Catch against this directory's path.
            Dim fileEntries As String() = Directory.GetDirectories(targetDirectory)
            ' Non-empty cancel text is the cancel signal. It raises _cancelRequested, which also
            ' stops the loops of callers higher in the recursion and the share loop, and returns
            ' before any subfolder at this level is probed.
            If Not _cancelTextBox Is Nothing Then
                If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then
                    _cancelRequested = True
                    Exit Sub
                End If
            End If
            If Not fileEntries Is Nothing Then
                For Each subDirectory In fileEntries
                    If Not String.IsNullOrEmpty(subDirectory) Then
                        ' Checked for each subfolder, so a cancel raised deeper in the recursion
                        ' also ends this level.
                        If _cancelRequested = True Then Exit For
                        SetStausText(_statusText, Path.GetFileName(subDirectory), String.Empty)
                        ' Each subfolder is probed before the walk descends into it, so a parent's
                        ' access failure is reported ahead of its children's.
                        Call ValidateFolderPathPermissions(subDirectory, ValidationStatus, True)
                        'Get information about sub Folders present.
                        If blnEnumSubFolder = True Then
                            ' Recursion has no depth limit; a failure to list a nested folder is
                            ' caught inside that call and does not stop the siblings at this
                            ' level.
                            ProcessDirectoryForValidation(blnEnumSubFolder, subDirectory, StrServerName, lbhidesamperm, ValidationStatus)
                        End If
                    End If
                    ' When Err holds a non-zero number after a subfolder, that subfolder's path
                    ' and the error description go to the validator stream and the status flag is
                    ' raised.
                    If Err.Number <> 0 Then
                        ValidatorInfo.OpenValidatorStream.WriteLine("Processing folder path: " & subDirectory & " resulted in error " & Err.Description)
                        ValidationStatus = True
                    End If

                Next subDirectory
            End If
        Catch ex As Exception
            ' Any exception in the listing or in the loop lands here and is reported against
            ' targetDirectory, and the remaining subfolders of this directory are not visited.
            If Err.Number <> 0 Then
                ValidatorInfo.OpenValidatorStream.WriteLine("Processing folder path: " & targetDirectory & " resulted in error " & Err.Description)
                ValidationStatus = True
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Probes readability by fetching the access control of the directory or file and dropping it;
    ''' the ACL content itself is never examined. Returns True when the read succeeds. On any
    ''' exception it returns False, writes the path and error to the validator stream and raises
    ''' ValidatioStatus. No code here sets that flag back to False, so it ends True if any probe in
    ''' the run failed.
    ''' </summary>
    Public Function ValidateFolderPathPermissions(ByVal SharepathToValidate As String, ByRef ValidatioStatus As Boolean, ByVal IsFolder As Boolean) As Boolean
        ValidateFolderPathPermissions = False
        Dim dSecurity As DirectorySecurity
        Dim fSecurity As FileSecurity
        Dim IsAccessible As Boolean = False
        Try
            If IsFolder Then
                ' Only whether this call succeeds matters; the returned security object is
                ' discarded straight away.
                dSecurity = Directory.GetAccessControl(SharepathToValidate)
                IsAccessible = True
                dSecurity = Nothing
            Else
                fSecurity = File.GetAccessControl(SharepathToValidate)
                IsAccessible = True
                fSecurity = Nothing
            End If
        Catch ex As Exception
            ValidatioStatus = True
            ValidatorInfo.OpenValidatorStream.WriteLine("Accessing path " & SharepathToValidate & " resulted in error :" & Err.Description)
            IsAccessible = False
        End Try
        ' This Return replaces the function-name assignment at the top and is what callers
        ' receive.
        Return IsAccessible
    End Function
    ''' <summary>
    ''' Expands the root level by level, each iteration listing only the children of the previous
    ''' generation, so lSubFolderLevel iterations reach exactly that depth. For level 2 with root R,
    ''' whose children are A and B and where A holds A1, the first pass produces A and B and the
    ''' second produces A1. Each generation goes to AppendItems together with tempList, which starts
    ''' as [R]. A level of 0 or less never enters the loop.
    ''' </summary>
    Private Sub CollectSubFolders(ByVal strFolderPath As String, ByVal lSubFolderLevel As Long, ByRef foldersList As List(Of String), ByRef ValidationStatus As Boolean)
        'we are generating child based on parent list directions
        Dim tempList As New List(Of String)
        Dim tempChildList As New List(Of String)
        Dim childList As List(Of String)
        Try
            tempList.Add(strFolderPath)
            ' tempChildList first points at the same list as tempList. This is harmless because
            ' the For Each over it finishes before AppendItems touches tempList, and the variable
            ' is repointed to childList right afterwards.
            tempChildList = tempList
            For i As Integer = 0 To lSubFolderLevel - 1
                childList = New List(Of String)
                For Each s As String In tempChildList
                    ' Per-folder failures are handled inside AddChildDirectories, so one
                    ' unreadable folder does not keep its siblings' children out of the next
                    ' generation.
                    AddChildDirectories(s, childList, ValidationStatus)
                Next
                'set parent list
                AppendItems(childList, tempList)
                tempChildList = childList
            Next

            ' Assigned only on success; if an exception escapes the loop, foldersList keeps what
            ' the caller passed, which from ValidateSubFolders is an empty list.
            foldersList = tempList
        Catch ex As Exception
            ValidationStatus = True
            ValidatorInfo.OpenValidatorStream.WriteLine("Accessing path " & strFolderPath & " resulted in error :" & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Appends the immediate subfolders of one path to the shared childList. On failure nothing is
    ''' added for that path, the error is written to the validator stream and the status flag is
    ''' raised.
    ''' </summary>
    Private Sub AddChildDirectories(strFolderPath As String, ByRef childList As List(Of String), ByRef ValidationStatus As Boolean)
        Dim entry As String
        Try
            Dim Children As String() = Directory.GetDirectories(strFolderPath)
            For Each entry In Children
                childList.Add(entry)
            Next
        Catch ex As Exception
            ValidationStatus = True
            ValidatorInfo.OpenValidatorStream.WriteLine("Accessing path " & strFolderPath & " resulted in error :" & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' File-level counterpart of the folder walk. It uses the same parallel arrays and table-name
    ''' fields but has no cursor change and no cancel check between shares, and each share goes to
    ''' ValidateSubFilePermissions.
    ''' </summary>
    Public Sub ValidateShareFilePermissions(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList As Object(), ByRef ValidiationStatus As Boolean)
        Dim strServerName As String = String.Empty
        Try
            _firstTableName = strTableName1
            _secondTableName = strTableName2
            For counter As Integer = 0 To varShareFoldersList.GetUpperBound(0) - 1
                strServerName = GetServerNameFromUNCPath(CStr(varShareFoldersList(counter)))
                ValidateSubFilePermissions(strServerName, CStr(varShareFoldersList(counter)), CBool(varEnumShareFolderslevel(counter)), CLng(varSubFolderlevelList(counter)), blnHideIdenticalPermissons, CStr(varShareDomainList(counter)), ValidiationStatus)
            Next
        Catch ex As Exception
            ' A conversion or validation exception ends the loop for the remaining shares and is
            ' only logged; ValidiationStatus is not raised here.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ValidateShareFilePermissions")
        End Try
    End Sub
End Class
