' Builds audit-report rows for accounts: each account name held in _permissionGroups is resolved
' to a SID, classified by account type, and, when that SID appears in the matching audit
' collection, its stored audit permission strings are split and recorded.
' SearchDictionaryForAccountPermissions drives the loop. SearchAuditEntriesForPrincipalPermissions
' parses the basic-permission dictionary into base and extra lists for success, failure and all,
' each split into inherited and not inherited. SearchForAuditAdvancedPermissions matches the
' advanced entries and hands each resulting row to StoreCompactedPermissions. Both dictionaries
' are keyed by the SID string followed by a suffix, and the shared members BasicPermissions,
' AdvancedPermissions and AuditReportInfoSelection steer which entries are parsed and which rows
' are stored. Errors are written with mGlob.WriteToLog instead of being thrown to the caller.
Imports System.Text.RegularExpressions
Imports System.Security.AccessControl
Imports System.DirectoryServices
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Security.Principal
Imports Microsoft.Win32.SafeHandles
Imports System.Data.SqlTypes
Imports System.Security.Cryptography
Imports System.Management.Automation
Imports System.Management.Automation.Runspaces
Imports NTFSManagerCommon
Imports NTFSManagerCommon.NTFSMGR
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports NTFSManagerDataCom.NTFSManagerBusinessCom
Imports System.Net.Mail
Imports System.Security

Partial Public Class BuiltinReports

#Region "Variable declaration for Audit"
#End Region

#Region "Built in reports Audit Permissions"
    ''' <summary>
    ''' Treats each _permissionGroups key as an account name and resolves it to a SID and account
    ''' type. It then sends the account to the search that fits its type, but only when the
    ''' translated name matches the key and the SID is present in that type's collection. The
    ''' collections are used only as membership checks; the parsing itself reads the per-type basic
    ''' and advanced dictionaries passed alongside them.
    ''' </summary>
    Private Sub SearchDictionaryForAccountPermissions(ByRef AuditReportCollection As Dictionary(Of String, String), ByRef SUserBasicPerm As Dictionary(Of String, String), ByRef SUserAdvPerm As Dictionary(Of String, String), ByRef AuditReportGroupCollection As Dictionary(Of String, String), ByRef SGroupBasicPerm As Dictionary(Of String, String), ByRef SGroupAdvPerm As Dictionary(Of String, String), ByRef AuditReportWellKnownCollection As Dictionary(Of String, String), ByRef SWellknownBasicPerm As Dictionary(Of String, String), ByRef SWellknownAdvPerm As Dictionary(Of String, String), ByRef strFoldername As String, ByRef strShareFolderName As String, ByVal strFolderpath As String, ByVal strServerName As String, ByVal strobjectType As String, ByVal ObjectType As String)
        ' The Try encloses the whole loop, so an exception for one account ends processing of
        ' every remaining account and is logged once.
        Try

            For Each strsid As String In _permissionGroups.Keys
                Dim strTranslatedSid As String = String.Empty
                Dim strTranslatedName As String = String.Empty
                Dim strAccountTypes As String = String.Empty
                ' The empty list is replaced by TryGetValue below; since the key comes from the
                ' same dictionary, the lookup finds the stored list.
                Dim lstPermission As List(Of String) = New List(Of String)
                Dim strAccountName As String = String.Empty
                ' The raw key is kept as the account name, both for the log messages and for the
                ' name comparison that decides whether the account is searched.
                strAccountName = strsid
                _permissionGroups.TryGetValue(strsid, lstPermission)
                ' Both branches resolve the SID the same way: first against the first stored item,
                ' then against strServerName.
                If Not IsInteractive = "Y" Then
                    If lstPermission.Count > 0 Then
                        If Not String.IsNullOrEmpty(lstPermission(0).ToString()) Then
                            ' First attempt: the first item of the account's list is passed to
                            ' GetAccountSid with the key. For key "K" whose list starts with "D",
                            ' the call is GetAccountSid("K", "D"), and only an empty result leads
                            ' to the second try with the server name.
                            strTranslatedSid = GetAccountSid(strsid, lstPermission(0).ToString())
                        End If
                        ' Also reached when the first item was empty, so an empty first item goes
                        ' straight to the server lookup. An empty list skips both attempts,
                        ' leaving the SID empty.
                        If String.IsNullOrEmpty(strTranslatedSid) Then
                            strTranslatedSid = GetAccountSid(strsid, strServerName)
                        End If
                    End If
                Else
                    If lstPermission.Count > 0 Then
                        If Not String.IsNullOrEmpty(lstPermission(0).ToString()) Then
                            strTranslatedSid = GetAccountSid(strsid, lstPermission(0).ToString())
                        End If
                        If String.IsNullOrEmpty(strTranslatedSid) Then
                            ' Fallback lookup against the server being reported on.
                            strTranslatedSid = GetAccountSid(strsid, strServerName)
                        End If
                    End If
                End If
                ' With no SID, the name and type are never filled in. They stay empty, so the
                ' comparison below fails for any non-empty key and the account is only logged.
                If Not String.IsNullOrEmpty(strTranslatedSid) Then
                    ' The SecurityIdentifier constructor rejects a malformed SID string by
                    ' throwing, which lands in the outer Catch and stops the loop.
                    Dim SearchObject As SecurityIdentifier = New SecurityIdentifier(strTranslatedSid)
                    ' strTranslatedName and strAccountTypes are assigned only through this call;
                    ' whatever it leaves in them decides the match and the type dispatch below.
                    TranslateAccountSid(SearchObject, strServerName, strTranslatedName, strAccountTypes)
                    ' An account that translates to UNKNOWN_ACCOUNT is logged but not dropped
                    ' here; it is searched only if its key equals that same text.
                    If (String.Equals(strTranslatedName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase)) Then
                        ' Err.Number is read outside any error handler, so the logged code is
                        ' whatever the Err object holds at this point.
                        Dim errCode As Integer = Err.Number
                        mGlob.WriteToLog(errCode, "Unable to translate the account" + Space(1) + strAccountName + Space(1) + "on" + Space(1) + strServerName, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")
                    End If
                Else
                    Dim errCode As Integer = Err.Number
                    mGlob.WriteToLog(errCode, "Unable to translate the account" + Space(1) + strAccountName + Space(1) + "on" + Space(1) + strServerName, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")
                End If
                ' Only accounts whose translated name equals the key, ignoring case, are searched.
                ' For example, key "ab" translating to "AB" passes, while a key translating to a
                ' different name is silently skipped without a log entry.
                If (String.Equals(strAccountName, strTranslatedName, StringComparison.InvariantCultureIgnoreCase)) Then
                    ' Any account type other than the strings below falls through the Select with
                    ' no search and no log.
                    Select Case strAccountTypes
                        Case "User"
                            ' Membership is tested on the SID, not the name, and the user
                            ' dictionaries SUserBasicPerm and SUserAdvPerm are what get parsed.
                            If AuditReportCollection.ContainsKey(strTranslatedSid) Then
                                ' A non-empty AdvancedPermissions selects the basic-plus-advanced
                                ' search. Otherwise SearchAuditEntriesForPrincipalAllPermissions
                                ' is used with the same arguments.
                                If AdvancedPermissions.Count > 0 Then
                                    SearchAuditEntriesForPrincipalPermissions(SUserBasicPerm, SUserAdvPerm, Me.AuditReportInfoSelection.IsSuccess, Me.AuditReportInfoSelection.IsFailure, strTranslatedSid, strTranslatedName, strFolderpath, strAccountTypes, strFoldername, strShareFolderName, strServerName, ObjectType, AuditReportInfoSelection.IsAll)
                                Else
                                    SearchAuditEntriesForPrincipalAllPermissions(SUserBasicPerm, SUserAdvPerm, Me.AuditReportInfoSelection.IsSuccess, Me.AuditReportInfoSelection.IsFailure, strTranslatedSid, strTranslatedName, strFolderpath, strAccountTypes, strFoldername, strShareFolderName, strServerName, ObjectType, AuditReportInfoSelection.IsAll)
                                End If
                            End If
                        ' Groups and aliases share the group collection and the group permission
                        ' dictionaries.
                        Case "Group", "Alias"
                            If AuditReportGroupCollection.ContainsKey(strTranslatedSid) Then
                                If AdvancedPermissions.Count > 0 Then
                                    SearchAuditEntriesForPrincipalPermissions(SGroupBasicPerm, SGroupAdvPerm, Me.AuditReportInfoSelection.IsSuccess, Me.AuditReportInfoSelection.IsFailure, strTranslatedSid, strTranslatedName, strFolderpath, strAccountTypes, strFoldername, strShareFolderName, strServerName, ObjectType, AuditReportInfoSelection.IsAll)
                                Else
                                    SearchAuditEntriesForPrincipalAllPermissions(SGroupBasicPerm, SGroupAdvPerm, Me.AuditReportInfoSelection.IsSuccess, Me.AuditReportInfoSelection.IsFailure, strTranslatedSid, strTranslatedName, strFolderpath, strAccountTypes, strFoldername, strShareFolderName, strServerName, ObjectType, AuditReportInfoSelection.IsAll)
                                End If
                            End If
                        ' Well-known SIDs use their own collection and dictionaries, with the same
                        ' advanced-versus-all choice as the other types.
                        Case "Well Known Sid"
                            If (AuditReportWellKnownCollection.ContainsKey(strTranslatedSid)) Then
                                If AdvancedPermissions.Count > 0 Then
                                    SearchAuditEntriesForPrincipalPermissions(SWellknownBasicPerm, SWellknownAdvPerm, Me.AuditReportInfoSelection.IsSuccess, Me.AuditReportInfoSelection.IsFailure, strTranslatedSid, strTranslatedName, strFolderpath, strAccountTypes, strFoldername, strShareFolderName, strServerName, ObjectType, AuditReportInfoSelection.IsAll)
                                Else
                                    SearchAuditEntriesForPrincipalAllPermissions(SWellknownBasicPerm, SWellknownAdvPerm, Me.AuditReportInfoSelection.IsSuccess, Me.AuditReportInfoSelection.IsFailure, strTranslatedSid, strTranslatedName, strFolderpath, strAccountTypes, strFoldername, strShareFolderName, strServerName, ObjectType, AuditReportInfoSelection.IsAll)
                                End If
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception
            ' The exception is logged and swallowed, so the caller gets no sign that part of the
            ' accounts were not processed.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditEntriesForPrincipalPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' For one SID, reads the success, failure and (when IsAll) all entries from
    ''' ExistingBasicPermDict, each under an inherited key and a not-inherited key. It splits every
    ''' value into base permissions (those in BasicPermissions) and extra ones, without duplicates.
    ''' It then calls SearchForAuditAdvancedPermissions once per selected outcome with the matching
    ''' label. IsSuccess, IsFailure and IsAll are independent, so any combination of the three calls
    ''' can run.
    ''' </summary>
    Public Function SearchAuditEntriesForPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal IsSuccess As Boolean, ByVal IsFailure As Boolean, ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal PrincipalobjectType As String, ByVal strFoldername As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObjectType As String, ByVal IsAll As Boolean) As Boolean
        ' Nothing assigns blnResult, so the function returns False on every path; the caller in
        ' this file ignores the result.
        Dim blnResult As Boolean = False
        ' Eight lists are built: base or extra, inherited or not, success or failure. The failure
        ' set is reused for the ALL pass after being recreated.
        Dim SuccessNotInheritedExtraPerms As List(Of String) = New List(Of String)
        Dim SuccessInheritedPerms As List(Of String) = New List(Of String)
        Dim SuccessNotInheritedPerms As List(Of String) = New List(Of String)
        Dim FailureInheritedPerms As List(Of String) = New List(Of String)
        Dim FailureNotInheritedPerms As List(Of String) = New List(Of String)
        Dim SuccessInheritedExtraPerms As List(Of String) = New List(Of String)
        Dim FailureInheritedExtraPerms As List(Of String) = New List(Of String)
        Dim FailureNotInheritedExtraPerms As List(Of String) = New List(Of String)
        Try
            Dim strBasicPerm As String = String.Empty
            ' An empty SID skips all parsing and only logs; no call to
            ' SearchForAuditAdvancedPermissions is made.
            If Not String.IsNullOrEmpty(SearchObjectSID) Then
                If IsSuccess Then
                    ' The plain SID+SUCCESS key feeds the inherited lists, which the callee stores
                    ' as inherited rows.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID + SUCCESS) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID + SUCCESS, strBasicPerm)
                        If Not String.IsNullOrEmpty(strBasicPerm) Then
                            Dim lstSeperatedPerms As List(Of String) = New List(Of String)
                            ' GetSeperatedBasicPermissions turns the stored string into individual
                            ' permission names for routing below.
                            lstSeperatedPerms = GetSeperatedBasicPermissions(strBasicPerm)
                            ' IsBasicPermission1 gates the whole entry: when it returns False,
                            ' none of its items reach either list, and the success call below gets
                            ' empty inherited lists.
                            If IsBasicPermission1(lstSeperatedPerms) Then
                                ' Each item goes to the base list when BasicPermissions contains
                                ' it, otherwise to the extra list, skipping duplicates. For items
                                ' A, B, A, C with BasicPermissions holding A and B, the base list
                                ' becomes A, B and the extra list C.
                                For Each strPerm As String In lstSeperatedPerms
                                    If BasicPermissions.Contains(strPerm) Then
                                        If Not SuccessInheritedPerms.Contains(strPerm) Then
                                            SuccessInheritedPerms.Add(strPerm)
                                        End If
                                    ElseIf Not BasicPermissions.Contains(strPerm) AndAlso Not SuccessInheritedExtraPerms.Contains(strPerm) Then
                                        SuccessInheritedExtraPerms.Add(strPerm)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Reset before the not-inherited lookup; the ContainsKey guard below decides
                    ' whether it is refilled.
                    strBasicPerm = String.Empty
                    SuccessNotInheritedPerms.Clear()
                    ' The "$SuccessNI" key feeds the not-inherited lists, which the callee stores
                    ' as not-inherited rows.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID + "$SuccessNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID + "$SuccessNI", strBasicPerm)
                        If Not String.IsNullOrEmpty(strBasicPerm) Then
                            Dim lstSeperatedPerms As List(Of String) = New List(Of String)
                            lstSeperatedPerms = GetSeperatedBasicPermissions(strBasicPerm)
                            If IsBasicPermission1(lstSeperatedPerms) Then
                                For Each strPerm As String In lstSeperatedPerms
                                    If BasicPermissions.Contains(strPerm) Then
                                        If Not SuccessNotInheritedPerms.Contains(strPerm) Then
                                            SuccessNotInheritedPerms.Add(strPerm)
                                        End If
                                    ElseIf Not BasicPermissions.Contains(strPerm) AndAlso Not SuccessNotInheritedExtraPerms.Contains(strPerm) Then
                                        SuccessNotInheritedExtraPerms.Add(strPerm)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Called even when all four success lists are empty. The callee may still
                    ' store a row from the advanced dictionary, and it decides whether anything is
                    ' recorded.
                    SearchForAuditAdvancedPermissions(SuccessInheritedPerms, SuccessNotInheritedPerms, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, SUCCESS, strFoldername, strShareFolderName, strServerName, ItemObjectType, SuccessInheritedExtraPerms, SuccessNotInheritedExtraPerms)
                End If
                ' The failure pass mirrors the success pass using the FAILURE key and the literal
                ' "$FailureNI" key.
                If IsFailure Then
                    ' Unlike the success pass, strBasicPerm is not reset first; it is only read
                    ' after TryGetValue refills it under the ContainsKey guard.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID + FAILURE) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID + FAILURE, strBasicPerm)
                        If Not String.IsNullOrEmpty(strBasicPerm) Then
                            Dim lstSeperatedPerms As List(Of String) = New List(Of String)
                            lstSeperatedPerms = GetSeperatedBasicPermissions(strBasicPerm)
                            If IsBasicPermission1(lstSeperatedPerms) Then
                                For Each strPerm As String In lstSeperatedPerms
                                    If BasicPermissions.Contains(strPerm) Then
                                        If Not FailureInheritedPerms.Contains(strPerm) Then
                                            FailureInheritedPerms.Add(strPerm)
                                        End If
                                    ElseIf Not BasicPermissions.Contains(strPerm) AndAlso Not FailureInheritedExtraPerms.Contains(strPerm) Then
                                        FailureInheritedExtraPerms.Add(strPerm)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Reset before the not-inherited failure lookup, as in the success pass.
                    strBasicPerm = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID + "$FailureNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID + "$FailureNI", strBasicPerm)
                        If Not String.IsNullOrEmpty(strBasicPerm) Then
                            Dim lstSeperatedPerms As List(Of String) = New List(Of String)
                            lstSeperatedPerms = GetSeperatedBasicPermissions(strBasicPerm)
                            If IsBasicPermission1(lstSeperatedPerms) Then
                                For Each strPerm As String In lstSeperatedPerms
                                    If BasicPermissions.Contains(strPerm) Then
                                        If Not FailureNotInheritedPerms.Contains(strPerm) Then
                                            FailureNotInheritedPerms.Add(strPerm)
                                        End If
                                    ElseIf Not BasicPermissions.Contains(strPerm) AndAlso Not FailureNotInheritedExtraPerms.Contains(strPerm) Then
                                        FailureNotInheritedExtraPerms.Add(strPerm)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' The FAILURE label makes the callee take its failure branch and store rows
                    ' marked FAILURE_ONLY.
                    SearchForAuditAdvancedPermissions(FailureInheritedPerms, FailureNotInheritedPerms, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, FAILURE, strFoldername, strShareFolderName, strServerName, ItemObjectType, FailureInheritedExtraPerms, FailureNotInheritedExtraPerms)
                End If
                ' The ALL entries are gathered into the Failure lists. Fresh lists are used
                ' here, so failure permissions gathered above are not carried into the ALL call.
                If IsAll Then
                    FailureInheritedPerms = New List(Of String)
                    FailureNotInheritedPerms = New List(Of String)
                    FailureInheritedExtraPerms = New List(Of String)
                    FailureNotInheritedExtraPerms = New List(Of String)
                    ' The ALL key and the literal "$ALLNI" key are parsed exactly like the success
                    ' and failure pairs.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID + ALL) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID + ALL, strBasicPerm)
                        If Not String.IsNullOrEmpty(strBasicPerm) Then
                            Dim lstSeperatedPerms As List(Of String) = New List(Of String)
                            lstSeperatedPerms = GetSeperatedBasicPermissions(strBasicPerm)
                            If IsBasicPermission1(lstSeperatedPerms) Then
                                For Each strPerm As String In lstSeperatedPerms
                                    If BasicPermissions.Contains(strPerm) Then
                                        If Not FailureInheritedPerms.Contains(strPerm) Then
                                            FailureInheritedPerms.Add(strPerm)
                                        End If
                                    ElseIf Not BasicPermissions.Contains(strPerm) AndAlso Not FailureInheritedExtraPerms.Contains(strPerm) Then
                                        FailureInheritedExtraPerms.Add(strPerm)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    strBasicPerm = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID + "$ALLNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID + "$ALLNI", strBasicPerm)
                        If Not String.IsNullOrEmpty(strBasicPerm) Then
                            Dim lstSeperatedPerms As List(Of String) = New List(Of String)
                            lstSeperatedPerms = GetSeperatedBasicPermissions(strBasicPerm)
                            If IsBasicPermission1(lstSeperatedPerms) Then
                                For Each strPerm As String In lstSeperatedPerms
                                    If BasicPermissions.Contains(strPerm) Then
                                        If Not FailureNotInheritedPerms.Contains(strPerm) Then
                                            FailureNotInheritedPerms.Add(strPerm)
                                        End If
                                    ElseIf Not BasicPermissions.Contains(strPerm) AndAlso Not FailureNotInheritedExtraPerms.Contains(strPerm) Then
                                        FailureNotInheritedExtraPerms.Add(strPerm)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' The ALL label makes the callee take its ALL branch and store rows marked
                    ' ALL_ONLY.
                    SearchForAuditAdvancedPermissions(FailureInheritedPerms, FailureNotInheritedPerms, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALL, strFoldername, strShareFolderName, strServerName, ItemObjectType, FailureInheritedExtraPerms, FailureNotInheritedExtraPerms)
                End If
            Else
                ' Reached only for an empty SID; Err.Number here is whatever the Err object
                ' currently holds.
                mGlob.WriteToLog(Err.Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")
            End If
        Catch ex As Exception
            ' Any exception inside the parsing ends the remaining passes for this SID and is
            ' logged under this method's name.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditEntriesForPrincipalPermissions")
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Handles one outcome label for one SID. For each of the inherited and not-inherited keys, it
    ''' optionally matches the advanced entry from HoldingAdvancePerms against AdvancedPermissions,
    ''' then calls StoreCompactedPermissions at most once. That call uses "I"/YES for inherited and
    ''' NOTINHERITED/NO for not inherited. Whether each half stores anything depends on
    ''' AuditReportInfoSelection.InheritanceMode and on the lists being non-empty.
    ''' </summary>
    Public Function SearchForAuditAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObejectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean
        ' Filled by SearchForEqualityPermissions from the advanced entry and cleared between the
        ' inherited and not-inherited halves of the chosen branch.
        Dim PresentAdvanceInheritedExtraPerm As List(Of String) = New List(Of String)
        Dim PresentAdvanceNotInheritedExtraPerm As List(Of String) = New List(Of String)
        Dim blnResult As Boolean = False
        Dim strAdvcdperm As String = String.Empty
        ' Records that the advanced path already stored the inherited row, so the fallback below
        ' does not store it a second time.
        Dim IsPresentForInherited As Boolean = False
        ' The same guard for the not-inherited row.
        Dim IsPresentForNotInherited As Boolean = False
        ' InheritanceMode picks which halves run: inherited rows need Dict_This or IsInherit,
        ' not-inherited rows need Dict_This or Dict_All. So mode 0 stores both, 1 only inherited,
        ' 2 only not inherited, and any other value stores nothing.
        Dim Dict_This As Boolean = False
        Dim IsInherit As Boolean = False
        Dim Dict_All As Boolean = False
        Try
            'for this function Advanced permissions is passed rather than basic permission
            If AuditReportInfoSelection.InheritanceMode = 0 Then
                'Dict_This Selected
                Dict_This = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 1 Then
                'IsInherit Selected
                IsInherit = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 2 Then
                'Dict_All Selected
                Dict_All = True
            End If
            ' Only the branch matching the label runs. A label that is not SUCCESS, FAILURE or ALL
            ' stores nothing, and the function returns False.
            Select Case InheritanceType
                Case SUCCESS


                    ' The advanced path runs only when AdvancedPermissions is non-empty and the
                    ' holding dictionary has a non-empty value for the inherited success key.
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + SUCCESS) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + SUCCESS, strAdvcdperm)
                            If Not String.IsNullOrEmpty(strAdvcdperm) Then
                                ' SearchForEqualityPermissions compares the stored advanced string
                                ' with AdvancedPermissions and fills the two advanced lists passed
                                ' in.
                                Me.SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvcdperm, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm)
                                If Dict_This = True Or IsInherit = True Then
                                    ' An inherited row is stored when either the base inherited
                                    ' list or the advanced inherited matches are non-empty. For
                                    ' example, no base permissions but one advanced match still
                                    ' yields a row.
                                    If (PresentBaseInheritedPermissions.Count > 0 Or PresentAdvanceInheritedExtraPerm.Count > 0) Then
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        IsPresentForInherited = True
                                    End If
                                End If

                            End If
                        End If
                    End If

                    ' Fallback for when the advanced path stored nothing. If the base inherited
                    ' list is non-empty, it stores a row from the base lists; the advanced lists
                    ' are still empty at this point, because a successful advanced lookup with a
                    ' non-empty base list would already have stored.
                    If (Dict_This = True Or IsInherit = True) And PresentBaseInheritedPermissions.Count > 0 Then
                        If Not IsPresentForInherited = True Then
                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If
                    ' Cleared so matches from the inherited key do not appear in the not-inherited
                    ' row.
                    PresentAdvanceInheritedExtraPerm.Clear()
                    PresentAdvanceNotInheritedExtraPerm.Clear()
                    strAdvcdperm = String.Empty
                    If AdvancedPermissions.Count > 0 Then
                        ' The literal "$SuccessNI" key holds the not-inherited advanced entry for
                        ' success.
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + "$SuccessNI") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + "$SuccessNI", strAdvcdperm)
                            If Not String.IsNullOrEmpty(strAdvcdperm) Then
                                Me.SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvcdperm, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm)
                                ' Not-inherited rows are stored only in modes 0 and 2.
                                If Dict_This = True Or Dict_All = True Then
                                    If (PresentBaseNotInheritedPermissions.Count > 0 Or PresentAdvanceInheritedExtraPerm.Count > 0) Then
                                        ' Marked NO and NOTINHERITED; the same base lists as the
                                        ' inherited row are passed, and these two markers tell the
                                        ' rows apart.
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        IsPresentForNotInherited = True
                                    End If
                                End If

                            End If
                        End If
                    End If

                    ' Fallback for the not-inherited success row, stored from the base lists when
                    ' the advanced path stored nothing.
                    If (Dict_This = True Or Dict_All = True) And PresentBaseNotInheritedPermissions.Count > 0 Then
                        If Not IsPresentForNotInherited = True Then
                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, SUCCESS_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If

                ' The failure branch repeats the success steps with the FAILURE and "$FailureNI"
                ' keys, labelling rows FAILURE_ONLY.
                Case FAILURE

                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + FAILURE) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + FAILURE, strAdvcdperm)
                            If Not String.IsNullOrEmpty(strAdvcdperm) Then
                                Me.SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvcdperm, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm)
                                ' Inherited failure rows are stored only in modes 0 and 1.
                                If Dict_This = True Or IsInherit = True Then
                                    If (PresentBaseInheritedPermissions.Count > 0 Or PresentAdvanceInheritedExtraPerm.Count > 0) Then
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        IsPresentForInherited = True
                                    End If
                                End If

                            End If
                        End If
                    End If

                    ' Fallback for the inherited failure row; it is skipped when the advanced path
                    ' already stored it.
                    If (Dict_This = True Or IsInherit = True) And PresentBaseInheritedPermissions.Count > 0 Then
                        If Not IsPresentForInherited = True Then
                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If

                    ' Cleared so the not-inherited failure row starts without the inherited
                    ' matches.
                    PresentAdvanceInheritedExtraPerm.Clear()
                    PresentAdvanceNotInheritedExtraPerm.Clear()
                    strAdvcdperm = String.Empty

                    If AdvancedPermissions.Count > 0 Then
                        ' The literal "$FailureNI" key holds the not-inherited advanced entry for
                        ' failure.
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + "$FailureNI") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + "$FailureNI", strAdvcdperm)
                            If Not String.IsNullOrEmpty(strAdvcdperm) Then
                                Me.SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvcdperm, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm)
                                If Dict_This = True Or Dict_All = True Then
                                    If ((PresentBaseNotInheritedPermissions.Count > 0) Or ((PresentAdvanceInheritedExtraPerm.Count > 0))) Then
                                        ' Stored at most once per call, guarded afterwards by
                                        ' IsPresentForNotInherited.
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        IsPresentForNotInherited = True
                                    End If
                                End If

                            End If
                        End If
                    End If

                    ' Fallback for the not-inherited failure row, using only the base lists.
                    If (Dict_This = True Or Dict_All = True) And PresentBaseNotInheritedPermissions.Count > 0 Then
                        If Not IsPresentForNotInherited = True Then
                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, FAILURE_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If

                ' Same sequence again, using the $ALL and $ALLNI keys and the ALL_ONLY label.
                Case ALL
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + ALL) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + ALL, strAdvcdperm)
                            If Not String.IsNullOrEmpty(strAdvcdperm) Then
                                Me.SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvcdperm, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm)
                                ' Inherited ALL rows follow the same mode rule: modes 0 and 1
                                ' only.
                                If Dict_This = True Or IsInherit = True Then
                                    If (PresentBaseInheritedPermissions.Count > 0 Or PresentAdvanceInheritedExtraPerm.Count > 0) Then
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        IsPresentForInherited = True
                                    End If
                                End If

                            End If
                        End If
                    End If

                    ' Fallback for the inherited ALL row when nothing was stored above.
                    If (Dict_This = True Or IsInherit = True) And PresentBaseInheritedPermissions.Count > 0 Then
                        If Not IsPresentForInherited = True Then
                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If

                    ' Cleared before the not-inherited ALL lookup so the two rows stay separate.
                    PresentAdvanceInheritedExtraPerm.Clear()
                    PresentAdvanceNotInheritedExtraPerm.Clear()
                    strAdvcdperm = String.Empty


                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + "$ALLNI") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + "$ALLNI", strAdvcdperm)
                            If Not String.IsNullOrEmpty(strAdvcdperm) Then
                                Me.SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvcdperm, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm)
                                ' Not-inherited ALL rows are stored only in modes 0 and 2.
                                If Dict_This = True Or Dict_All = True Then
                                    If ((PresentBaseNotInheritedPermissions.Count > 0) Or PresentAdvanceInheritedExtraPerm.Count > 0) Then
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        IsPresentForNotInherited = True
                                    End If
                                End If

                            End If
                        End If
                    End If

                    ' Fallback for the not-inherited ALL row, stored from the base lists when the
                    ' advanced path stored nothing.
                    If (Dict_This = True Or Dict_All = True) And PresentBaseNotInheritedPermissions.Count > 0 Then
                        If Not IsPresentForNotInherited = True Then
                            StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedExtraPerm, PresentAdvanceNotInheritedExtraPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALL_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If

            End Select


        Catch ex As Exception
            ' An exception is logged and swallowed; rows already passed to
            ' StoreCompactedPermissions before the failure are not undone here.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditAdvancedPermissions")
        End Try

        ' blnResult is never changed, so the function returns False whether or not any row was
        ' stored.
        Return blnResult
    End Function

#End Region

End Class
