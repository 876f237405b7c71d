' Splits the stored permission strings for one security principal into recognised basic
' permissions and extra entries, matches them against advanced permissions, and writes the
' matching report rows. SearchEntriesForPrincipalPermissions reads '#'-joined entries from the
' basic dictionary under four key kinds: SID plus ALLOW or DENY for inherited entries, and SID
' plus "$AllowNI" or "$DenyNI" for not-inherited ones. GetSeperatedBasicPermissions and
' IsBasicPermission1 split and screen each entry. SearchForAdvancedPermissions then pairs those
' lists with the advanced dictionary and calls StoreCompactedPermissions according to
' InheritanceMode. The remaining helpers tidy dictionary values, split a stored string against a
' selection, and insert one search-result row into either the local data file or SQL Server.
Imports System.Data.SqlClient
Imports NTFSManagerCommon
Imports AppConstants

Partial Public Class BuiltinReports

#Region " Variable Declaration "

#End Region

#Region " Main Code "

#Region " Search for basic permissions "

    ''' <summary>
    ''' Collects, for one SID, the basic permissions held in ExistingBasicPermDict and hands them on
    ''' to the advanced search and the full control search. Each type in Acetypes is handled on its
    ''' own: ALLOW_ONLY reads the allow entries and DENY_ONLY reads the deny entries, and any other
    ''' value does nothing. Both dictionaries are only read here, but they are passed ByRef to the
    ''' methods called at the end of each case. Every error is caught and logged, and the Boolean
    ''' result is never assigned.
    ''' </summary>
    Public Function SearchEntriesForPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal Acetypes As List(Of String), ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal PrincipalobjectType As String, ByVal strFoldername As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObjectType As String) As Boolean
        ' Receives each TryGetValue result. It is reset before every lookup so that the
        ' empty-string check only sees the value just read.
        Dim Currentpermissiontype As String = String.Empty
        ' The eight lists are split by allow or deny, by inherited or not inherited (NI), and by
        ' whether an entry is in Me.BasicPermissions (present) or not (extra).
        ' PresentPermissionsList holds the allow not-inherited present entries.
        Dim PresentPermissionsList As New List(Of String)
        Dim AllowInheritedPermList As New List(Of String)
        Dim PresentDenyInheriatedPermList As New List(Of String)
        Dim PresentDenyNIPermList As New List(Of String)
        Dim AllowIheritedExtraListPerms As New List(Of String)
        Dim AllowNIExtraListPerms As New List(Of String)
        Dim DenyInheritedExtraListPerms As New List(Of String)
        Dim DenyNIExtraListPerms As New List(Of String)

        Try
            ' The lists are declared outside this loop, so they keep their contents across
            ' iterations. Only PresentPermissionsList is cleared inside a case.
            For Each Type As String In Acetypes

                Currentpermissiontype = String.Empty

                ' With no SID there is no dictionary key to build. The failure is logged once for
                ' each ace type, and the loop moves on.
                If Not String.IsNullOrEmpty(SearchObjectSID) Then

                    Select Case Type

                        ' The allow case reads the inherited entry (SID & ALLOW) first and then
                        ' the not-inherited entry (SID & "$AllowNI"). After that it runs the
                        ' advanced search and the full control search in that order.
                        Case ALLOW_ONLY

                            ' If no basic permissions are selected, the lookup is skipped and the
                            ' lists stay as they are. The advanced search below still runs, so
                            ' advanced-only matches can still be stored.
                            If Me.BasicPermissions.Count > 0 Then

                                If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW) Then

                                    ' ContainsKey already guarantees the key exists, so
                                    ' TryGetValue always succeeds here. An empty value is still
                                    ' screened out below.
                                    ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW, Currentpermissiontype)

                                    If Not String.IsNullOrEmpty(Currentpermissiontype) Then

                                        Dim PermissionsList As New List(Of String)

                                        ' Example: a stored value of "Full Control#Modify##Full
                                        ' Control" gives ["Full Control", "Modify"], because empty
                                        ' pieces are dropped and duplicates are kept only once.
                                        PermissionsList = Me.GetSeperatedBasicPermissions(Currentpermissiontype)

                                        ' The whole entry is ignored unless at least one piece is
                                        ' one of the recognised basic permission names. A value
                                        ' holding only unrecognised names adds nothing to either
                                        ' list.
                                        If Me.IsBasicPermission1(PermissionsList) Then

                                            For Each permission As String In PermissionsList

                                                ' Pieces found in BasicPermissions go to the present
                                                ' list, and all other pieces go to the extra list.
                                                ' Continuing the example, if only "Modify" is
                                                ' selected, then "Modify" becomes present and "Full
                                                ' Control" becomes extra.
                                                If Me.BasicPermissions.Contains(permission) Then

                                                    If Not AllowInheritedPermList.Contains(permission) Then

                                                        AllowInheritedPermList.Add(permission)

                                                    End If

                                                ElseIf Not Me.BasicPermissions.Contains(permission) Then

                                                    If Not AllowIheritedExtraListPerms.Contains(permission) Then

                                                        AllowIheritedExtraListPerms.Add(permission)

                                                    End If

                                                End If

                                            Next

                                        End If

                                    End If

                                End If

                            End If

                            If Me.BasicPermissions.Count > 0 Then

                                Currentpermissiontype = String.Empty

                                ' Cleared so that the not-inherited list starts empty for this ace
                                ' type.
                                PresentPermissionsList.Clear()

                                ' The not-inherited key uses the literal suffix "$AllowNI", unlike
                                ' the inherited key, which uses the ALLOW constant.
                                If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$AllowNI") Then

                                    ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$AllowNI", Currentpermissiontype)

                                    If Not String.IsNullOrEmpty(Currentpermissiontype) Then

                                        Dim PermissionsList As New List(Of String)

                                        PermissionsList = Me.GetSeperatedBasicPermissions(Currentpermissiontype)

                                        If Me.IsBasicPermission1(PermissionsList) Then

                                            For Each permission As String In PermissionsList

                                                If Me.BasicPermissions.Contains(permission) Then

                                                    If Not PresentPermissionsList.Contains(permission) Then

                                                        PresentPermissionsList.Add(permission)

                                                    End If

                                                ElseIf Not Me.BasicPermissions.Contains(permission) Then

                                                    If Not AllowNIExtraListPerms.Contains(permission) Then

                                                        AllowNIExtraListPerms.Add(permission)

                                                    End If

                                                End If

                                            Next

                                        End If

                                    End If

                                End If

                            End If

                            ' Passes the inherited and not-inherited present lists and their extra
                            ' lists together. SearchForAdvancedPermissions chooses which ones to
                            ' store based on InheritanceMode.
                            Me.SearchForAdvancedPermissions(AllowInheritedPermList, PresentPermissionsList, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, AllowIheritedExtraListPerms, AllowNIExtraListPerms)

                            ' Gets the whole dictionaries rather than the filtered lists. It runs
                            ' after the advanced search for the same SID and ace type.
                            Me.SearchAllItemsForFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType)

                        ' Mirrors the allow case, using the SID & DENY key and the "$DenyNI" key
                        ' and passing DENY_ONLY downstream.
                        Case DENY_ONLY

                            If Me.BasicPermissions.Count > 0 Then

                                If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY) Then

                                    ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY, Currentpermissiontype)

                                    If Not String.IsNullOrEmpty(Currentpermissiontype) Then

                                        Dim PermissionsList As New List(Of String)

                                        PermissionsList = Me.GetSeperatedBasicPermissions(Currentpermissiontype)

                                        If Me.IsBasicPermission1(PermissionsList) Then

                                            For Each permission As String In PermissionsList

                                                If Me.BasicPermissions.Contains(permission) Then

                                                    If Not PresentDenyInheriatedPermList.Contains(permission) Then

                                                        PresentDenyInheriatedPermList.Add(permission)

                                                    End If

                                                ElseIf Not Me.BasicPermissions.Contains(permission) Then

                                                    If Not DenyInheritedExtraListPerms.Contains(permission) Then

                                                        DenyInheritedExtraListPerms.Add(permission)

                                                    End If

                                                End If

                                            Next

                                        End If

                                    End If

                                End If

                            End If

                            ' Reset before the not-inherited deny lookup. Unlike the allow case,
                            ' no list is cleared here.
                            Currentpermissiontype = String.Empty

                            If Me.BasicPermissions.Count > 0 Then

                                If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$DenyNI") Then

                                    ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$DenyNI", Currentpermissiontype)

                                    If Not String.IsNullOrEmpty(Currentpermissiontype) Then

                                        Dim PermissionsList As New List(Of String)

                                        PermissionsList = Me.GetSeperatedBasicPermissions(Currentpermissiontype)

                                        If Me.IsBasicPermission1(PermissionsList) Then

                                            For Each permission As String In PermissionsList

                                                If Me.BasicPermissions.Contains(permission) Then

                                                    If Not PresentDenyNIPermList.Contains(permission) Then

                                                        PresentDenyNIPermList.Add(permission)

                                                    End If

                                                ElseIf Not Me.BasicPermissions.Contains(permission) Then

                                                    If Not DenyNIExtraListPerms.Contains(permission) Then

                                                        DenyNIExtraListPerms.Add(permission)

                                                    End If

                                                End If

                                            Next

                                        End If

                                    End If

                                End If

                            End If

                            ' The deny lists are passed in the same positions that the allow lists
                            ' use above.
                            Me.SearchForAdvancedPermissions(PresentDenyInheriatedPermList, PresentDenyNIPermList, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, DenyInheritedExtraListPerms, DenyNIExtraListPerms)

                            Me.SearchAllItemsForFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType)

                    End Select

                Else

                    mGlob.WriteToLog(Err.Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")

                End If

            Next

        Catch ex As Exception
            ' One exception ends the whole loop, so any remaining ace types are not searched.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchEntriesForPrincipalPermissions")
        End Try

    End Function

    ''' <summary>
    ''' Looks up the advanced permissions stored for the SID under the key that matches
    ''' InheritanceType, and stores the combined results through StoreCompactedPermissions.
    ''' Inherited results are stored with YES and "I", and not-inherited results with NO and
    ''' NOTINHERITED. Each half is stored at most once: the first store needs basic or advanced
    ''' matches, and the fallback store needs basic inherited or basic not-inherited matches.
    ''' </summary>
    Public Function SearchForAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObejectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean
        Dim PresentAdvanceInheritedPermissions As New List(Of String)
        Dim CurrentPermissions As String = String.Empty
        Dim IsPatternChangedAllowInherited As Boolean = False
        Dim IsPatternChangedAllowNi As Boolean = False
        Dim IsAllParentsRequired As Boolean = False
        Dim IsSameDirectoryRequired As Boolean = False
        Dim IsAllParentChildOnlyRequired As Boolean = False

        Try
            Dim ResFileds As New List(Of String)

            ' InheritanceMode 0 stores both the inherited and the not-inherited halves. Mode 1
            ' stores only the inherited half, and mode 2 stores only the not-inherited half. Any
            ' other value stores nothing.
            If Me.InheritanceMode = 0 Then
                IsAllParentsRequired = True
            ElseIf Me.InheritanceMode = 1 Then
                IsSameDirectoryRequired = True
            ElseIf Me.InheritanceMode = 2 Then
                IsAllParentChildOnlyRequired = True
            End If

            Select Case InheritanceType

                Case ALLOW_ONLY

                    ' If no advanced permissions are selected, the lookup is skipped and control
                    ' falls through to the basic-only fallback below.
                    If Me.AdvancedPermissions.Count > 0 Then

                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, CurrentPermissions)

                            If Not String.IsNullOrEmpty(CurrentPermissions) Then

                                ' Receives the selected advanced permissions, the stored string,
                                ' and the two lists that are checked and stored afterwards. Both
                                ' lists are passed along to the store call.
                                Me.SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, CurrentPermissions, PresentAdvanceInheritedPermissions, ResFileds)

                                ' Uses the non-short-circuit Or. Both flags are plain Booleans, so
                                ' either operator gives the same result here.
                                If IsAllParentsRequired = True Or IsSameDirectoryRequired = True Then
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse PresentAdvanceInheritedPermissions.Count > 0 Then
                                        Call Me.StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, ResFileds, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        ' Marks the inherited half as stored so the fallback below
                                        ' does not write it again.
                                        IsPatternChangedAllowInherited = True
                                    End If
                                End If
                            End If
                        End If

                    End If

                    ' Fallback for when no advanced entry exists or it was empty. Example: with
                    ' mode 1, base inherited ["Modify"] and no SID & ALLOW advanced key, nothing
                    ' is stored above, so this block stores one row with an empty advanced list.
                    If IsPatternChangedAllowInherited = False Then
                        If IsAllParentsRequired = True Or IsSameDirectoryRequired = True Then
                            If PresentBaseInheritedPermissions.Count > 0 Then
                                Call Me.StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, ResFileds, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)

                            End If
                        End If
                    End If

                    ' Emptied so that the not-inherited search starts without the inherited
                    ' advanced matches.
                    PresentAdvanceInheritedPermissions.Clear()
                    ResFileds.Clear()

                    CurrentPermissions = String.Empty

                    If Me.AdvancedPermissions.Count > 0 Then

                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$AllowNI") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$AllowNI", CurrentPermissions)

                            If Not String.IsNullOrEmpty(CurrentPermissions) Then
                                Me.SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, CurrentPermissions, PresentAdvanceInheritedPermissions, ResFileds)


                                ' Modes 0 and 2 only. The inherited lists are still passed, but
                                ' the NO and NOTINHERITED arguments mark the row.
                                If IsAllParentsRequired = True Or IsAllParentChildOnlyRequired = True Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse PresentAdvanceInheritedPermissions.Count > 0 Then
                                        Call Me.StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, ResFileds, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        IsPatternChangedAllowNi = True

                                    End If
                                End If
                            End If

                        End If
                    End If

                    ' Same fallback as for the inherited half, triggered by base not-inherited
                    ' permissions alone.
                    If IsPatternChangedAllowNi = False Then
                        If IsAllParentsRequired = True Or IsAllParentChildOnlyRequired = True Then
                            If PresentBaseNotInheritedPermissions.Count > 0 Then
                                Call Me.StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, ResFileds, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)

                            End If
                        End If
                    End If

                ' Mirrors the allow branch with the DENY and "$DenyNI" keys. It reuses the two
                ' IsPatternChanged flags, which are still False because only one case runs per
                ' call.
                Case DENY_ONLY

                    If Me.AdvancedPermissions.Count > 0 Then

                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, CurrentPermissions)

                            If Not String.IsNullOrEmpty(CurrentPermissions) Then


                                Me.SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, CurrentPermissions, PresentAdvanceInheritedPermissions, ResFileds)


                                If IsAllParentsRequired = True Or IsSameDirectoryRequired = True Then
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse PresentAdvanceInheritedPermissions.Count > 0 Then
                                        Call Me.StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, ResFileds, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        IsPatternChangedAllowInherited = True

                                    End If
                                End If
                            End If
                        End If

                    End If

                    If IsPatternChangedAllowInherited = False Then
                        If IsAllParentsRequired = True Or IsSameDirectoryRequired = True Then
                            If PresentBaseInheritedPermissions.Count > 0 Then
                                Call Me.StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, ResFileds, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)

                            End If
                        End If
                    End If

                    PresentAdvanceInheritedPermissions.Clear()
                    ResFileds.Clear()

                    CurrentPermissions = String.Empty

                    If Me.AdvancedPermissions.Count > 0 Then

                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$DenyNI") Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$DenyNI", CurrentPermissions)

                            If Not String.IsNullOrEmpty(CurrentPermissions) Then


                                Me.SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, CurrentPermissions, PresentAdvanceInheritedPermissions, ResFileds)


                                If IsAllParentsRequired = True Or IsAllParentChildOnlyRequired = True Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse PresentAdvanceInheritedPermissions.Count > 0 Then
                                        Call Me.StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, ResFileds, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        IsPatternChangedAllowNi = True

                                    End If
                                End If
                            End If
                        End If
                    End If

                    If IsPatternChangedAllowNi = False Then
                        If IsAllParentsRequired = True Or IsAllParentChildOnlyRequired = True Then
                            If PresentBaseNotInheritedPermissions.Count > 0 Then
                                Call Me.StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, ResFileds, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)

                            End If
                        End If
                    End If

            End Select

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForAdvancedPermissions")
        End Try

    End Function

#End Region

#Region " Filters the exact permissions"

    ''' <summary>
    ''' Rewrites every value in the dictionary through RemoveRepeatedPermissionsFromString, keeping
    ''' the keys unchanged. The ByRef argument is changed in place, and the Boolean result is never
    ''' assigned.
    ''' </summary>
    Public Function FilterExactPermissions(ByRef HoldingPermissions As Dictionary(Of String, String)) As Boolean
        Try
            Dim PermissionColl As Dictionary(Of String, String).KeyCollection
            Dim CurrentSIDText As String
            Dim SIDPermissions As String
            PermissionColl = HoldingPermissions.Keys

            ' Loops over a ToList copy of the keys. Assigning through the indexer while
            ' enumerating the live Keys collection would invalidate that enumerator.
            For Each CurrentSIDText In PermissionColl.ToList()
                SIDPermissions = String.Empty
                HoldingPermissions.TryGetValue(CurrentSIDText, SIDPermissions)
                HoldingPermissions(CurrentSIDText) = Me.RemoveRepeatedPermissionsFromString(SIDPermissions)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "FilterExactPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Splits a '#'-joined stored string into entries found in SelectedPermissions and all other
    ''' entries, with duplicates dropped in first-seen order. Example: "A#B##A#C" with
    ''' SelectedPermissions {A, C} gives Present [A, C] and Extra [B]. ObjectSID is not used.
    ''' </summary>
    Public Function GetMatchingPermissions(ByRef SelectedPermissions As List(Of String), ByVal ObjectSID As String, ByVal StoredPermissions As String, ByRef PresentPermissions As List(Of String), ByRef Extrapermissions As List(Of String)) As Boolean
        Dim Permission() As String
        Dim PermissionList As New List(Of String)
        Dim ExtralistPermissions As New List(Of String)

        Try
            ' VB Split keeps empty pieces between adjacent separators, so they are skipped inside
            ' the loop.
            Permission = Split(StoredPermissions, "#")
            For Each Newpermission As String In Permission

                If Not String.IsNullOrEmpty(Newpermission) Then

                    If SelectedPermissions.Contains(Newpermission) Then

                        If Not PermissionList.Contains(Newpermission) Then

                            PermissionList.Add(Newpermission)
                        End If

                    Else

                        If Not ExtralistPermissions.Contains(Newpermission) Then

                            ExtralistPermissions.Add(Newpermission)

                        End If

                    End If

                End If
            Next
            ' The ByRef lists are replaced only after the loop finishes. If an exception occurs,
            ' the caller's lists are left untouched.
            PresentPermissions = PermissionList
            Extrapermissions = ExtralistPermissions
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMatchingPermissions")
        End Try

    End Function
#End Region

#Region " Store search properties "

    ''' <summary>
    ''' Inserts one row holding the task name, host, share, folder name, converted folder path and
    ''' owner into the table named by ReportType. It uses PowerSearch.dat when the back end is MDB,
    ''' and otherwise defers to StoreSearchPropertiesInSQL. OwnerSID and ObjectType are written to
    ''' no column on either path. It returns False if the connection or recordset fails to open.
    ''' </summary>
    Private Function StoreSearchProperties(ByVal ReportType As String, ByVal HostName As String, ByVal ShareName As String, ByVal FolderName As String, ByVal FolderPath As String, ByVal OwnerName As String, ByVal OwnerSID As String, ByVal ObjectType As String) As Boolean
        Dim oConn As Object = Nothing
        Dim oRs As Object = Nothing
        Dim sSql As String = String.Empty
        Dim strFolderPath As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                ' Converts FolderPath into strFolderPath, and that converted value is what gets
                ' stored.
                Call GetSharePathForStoring(FolderPath, strFolderPath)

                If DataAccessHelpers.OpenConnection(oConn, CurrentPath("PowerSearch.dat")) = True Then

                    ' The condition 1=2 returns no rows. The query only opens an updatable
                    ' recordset with the table's columns so that AddNew can append a record.
                    sSql = "SELECT * FROM " & ReportType & " Where 1=2"

                    If DataAccessHelpers.OpenRecordSet(oRs, sSql, oConn, AppDefinitions.CursorType.adOpenForwardOnly, AppDefinitions.RecordLockType.adLockOptimistic, AppDefinitions.CursorLocation.adUseServer) = True Then

                        oRs.AddNew()

                        ' The task name comes from the class member ReportName, not from a
                        ' parameter.
                        oRs("TaskName") = ReportName
                        oRs("Host Name") = HostName
                        oRs("Share Name") = ShareName
                        oRs("Folder/File Name") = FolderName
                        oRs("Folder/File Path") = strFolderPath
                        oRs("Owner") = OwnerName

                        ' Checks the VB Err object. If it reports an error, the pending row is
                        ' cancelled instead of committed.
                        If Err.Number <> 0 Then
                            oRs.CancelUpdate()
                            StoreSearchProperties = False
                            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchProperties-RecordSetStore")
                        Else
                            oRs.Update()
                            StoreSearchProperties = True
                        End If
                    End If

                End If

            Else

                StoreSearchProperties = StoreSearchPropertiesInSQL(ReportType, HostName, ShareName, FolderName, FolderPath, OwnerName, OwnerSID, ObjectType)

            End If

        Catch ex As Exception
            StoreSearchProperties = False
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchProperties")
        Finally
            ' Runs on every path. The recordset is closed before its connection, and each only if
            ' it was opened.
            If oRs IsNot Nothing Then Call DataAccessHelpers.CloseRecordset(oRs, True)
            If oConn IsNot Nothing Then Call DataAccessHelpers.CloseConnection(oConn)
            oConn = Nothing
            oRs = Nothing
            strFolderPath = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inserts the same six values into the report table inside a database named from
    ''' "NTFSSecurityManager-" plus the local computer name. It returns True once the insert has
    ''' run, and False if an exception is caught.
    ''' </summary>
    Private Function StoreSearchPropertiesInSQL(ByVal ReportType As String, ByVal HostName As String, ByVal ShareName As String, ByVal FolderName As String, ByVal FolderPath As String, ByVal OwnerName As String, ByVal OwnerSID As String, ByVal ObjectType As String) As Boolean
        Dim oConn As New SqlConnection
        Dim oCmd As SqlCommand
        Dim sSql As String = String.Empty
        Dim strFolderPath As String = String.Empty

        Try
            Call GetSharePathForStoring(FolderPath, strFolderPath)

            sSql = "SELECT * FROM [" & "NTFSSecurityManager-" & My.Computer.Name & "].dbo." & ReportType & " Where 1=2"

            ' The connection opens against Master. The three-part table name is what directs the
            ' insert to the per-machine database.
            If DataAccessHelpers.OpenSQLConnection(oConn, "Master") = True Then

                ' The VALUES list has no column names, so the table must have exactly these six
                ' columns in this order. Only the values are parameterised; ReportType is
                ' concatenated into the statement text.
                sSql = "Insert into [" & "NTFSSecurityManager-" & My.Computer.Name & "].dbo." & ReportType & " values (@TaskName,@HostName,@ShareName,@FolderName,@FolderPath,@Owner)"

                oCmd = New SqlCommand(sSql, oConn)
                ' If(x, String.Empty) turns Nothing into an empty string, because a parameter
                ' whose value is Nothing is not sent to the server.
                oCmd.Parameters.AddWithValue("@TaskName", If(ReportName, String.Empty))
                oCmd.Parameters.AddWithValue("@HostName", If(HostName, String.Empty))
                oCmd.Parameters.AddWithValue("@ShareName", If(ShareName, String.Empty))
                oCmd.Parameters.AddWithValue("@FolderName", If(FolderName, String.Empty))
                oCmd.Parameters.AddWithValue("@FolderPath", If(strFolderPath, String.Empty))
                oCmd.Parameters.AddWithValue("@Owner", If(OwnerName, String.Empty))
                oCmd.ExecuteNonQuery()


                If Err.Number <> 0 Then
                    oCmd.Cancel()
                    StoreSearchPropertiesInSQL = False
                    mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchPropertiesInSQL")
                End If
                StoreSearchPropertiesInSQL = True
            End If

        Catch ex As Exception
            StoreSearchPropertiesInSQL = False
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchPropertiesInSQL")
        Finally
            ' Called even when opening the connection failed.
            Call DataAccessHelpers.CloseSQLConnection(oConn, True)
            oConn = Nothing
            oCmd = Nothing
            strFolderPath = Nothing
        End Try
    End Function
#End Region

#Region " Get all seperated permissions "

    ''' <summary>
    ''' Splits a '#'-joined string into distinct, non-empty entries in first-seen order, using
    ''' case-sensitive comparison. If the input is Nothing, the exception is logged and an empty
    ''' list is returned.
    ''' </summary>
    Public Function GetSeperatedBasicPermissions(ByVal strCombinedPermissions As String) As List(Of String)
        Dim SeperatedPermissionsArray() As String
        Dim SeperatedPermissions As New List(Of String)
        Dim Seperator() As String = {"#"}

        Try
            ' RemoveEmptyEntries drops the gaps left by "##" or by a leading or trailing '#'.
            SeperatedPermissionsArray = strCombinedPermissions.Split(Seperator, StringSplitOptions.RemoveEmptyEntries)

            For Each Seperatedpermission As String In SeperatedPermissionsArray

                If Not String.IsNullOrEmpty(Seperatedpermission) Then
                    If Not SeperatedPermissions.Contains(Seperatedpermission) Then
                        SeperatedPermissions.Add(Seperatedpermission)
                    End If
                End If

            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSeperatedBasicPermissions")
        End Try

        ' Returns the list built so far even after an exception, so callers never receive Nothing.
        Return SeperatedPermissions

    End Function
#End Region

#Region " Bug fix in Full control permission"
    ''' <summary>
    ''' Returns True when at least one entry matches one of the seven recognised basic permission
    ''' names. It returns False for an empty list, and for Nothing after logging the error.
    ''' </summary>
    Public Function IsBasicPermission1(ByVal strSecurity As List(Of String)) As Boolean
        Dim flag As Boolean = False
        Dim Direc_security As List(Of String).Enumerator
        Dim temp_sec As String
        Try
            Direc_security = strSecurity.GetEnumerator()
            ' Scans every entry without stopping early. Once a match sets the flag, it stays True.
            Do While Direc_security.MoveNext()
                temp_sec = Direc_security.Current
                Select Case temp_sec
                    ' Matching is exact and case-sensitive. Four names are literal strings and
                    ' three come from the READ, WRITE and READ_AND_WRITE constants.
                    Case "Full Control", "Modify", "Read and Execute (List Folder Contents)", "Read,Write and Execute", READ, WRITE, READ_AND_WRITE
                        flag = True
                End Select

            Loop
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsBasicPermission")
        End Try
        IsBasicPermission1 = flag

    End Function
#End Region

#End Region

End Class
