' Builds permission report rows for one principal on one file-system item, and writes group
' effective permissions to the report table. Permissions come from dictionaries keyed by a SID
' followed by a suffix: ALLOW, DENY, "$AllowNI" or "$DenyNI". The two entry functions read those
' keys for each requested ACE type and collect the basic permission names. They then pass the
' lists to an advanced-permission search, which uses the class-level InheritanceMode to decide
' whether StoreCompactedPermissions is called. The group routine intersects allow and deny strings
' and writes rows either directly (MDB) or as one batched statement (SQL). Win32 interop
' structures and enums follow.
Imports System.Collections.Concurrent

Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.TimeZone
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports NTFSManagerCommon
Imports NTFSManagerCommon.NativeMethods
Imports NTFSManagerCommon.ToolConstants
Imports microsoft.win32
Imports NTFSManagerCommon.LangResources

Partial Public Class BuiltinReports

#Region "Search entries"

#Region "Search for all principal permissions"
    ''' <summary>
    ''' Collects a principal's basic permissions from ExistingBasicPermDict for each requested ACE
    ''' type and hands them to SearchForAllAdvancedPermissions, which stores the report rows. When
    ''' IsBasic is set it also calls SearchAllItemsForAllFullControlPermissions1. The Boolean result
    ''' is never assigned here. Any exception is logged, and the remaining ACE types are then
    ''' skipped.
    ''' </summary>
    Public Function SearchEntriesForAllPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal Acetypes As List(Of String), ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal PrincipalobjectType As String, ByVal strFoldername As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObjectType As String, ByVal IsBasic As Boolean) As Boolean

        ' One scratch value is reused for every dictionary lookup. It is reset before each lookup
        ' so that a missing key cannot carry over the previous key's value.
        Dim strSearchItemPermValue As String = String.Empty
        ' These lists are declared outside the ACE-type loop, so their contents persist across
        ' iterations. Only the allow not-inherited list is cleared explicitly, before it is
        ' refilled.
        Dim PresentPrincipalAllowInheritedDirectBasicPerms As New List(Of String)
        Dim PresentPrincipalAllowNotInheritedDirectBasicPerms As New List(Of String)
        Dim PresentPrincipalDenyInheritedDirectBasicPerms As New List(Of String)
        Dim PresentPrincipalDenyNotInheritedDirectBasicPerms As New List(Of String)
        ' The four "Extra" lists are created here and passed to SearchForAllAdvancedPermissions
        ' unchanged. This method adds nothing to them.
        Dim PresentPrincipalAllowInheritedDirectBasicExtraPerms As New List(Of String)
        Dim PresentPrincipalAllowNotInheritedDirectBasicExtraPerms As New List(Of String)
        Dim PresentPrincipalDenyInheritedDirectBasicExtraPerms As New List(Of String)
        Dim PresentPrincipalDenyNotInheritedDirectBasicExtraPerms As New List(Of String)
        Try
            ' Each entry in Acetypes is matched against ALLOW_ONLY and DENY_ONLY. Any other value
            ' falls through the Select without effect. A repeated entry runs the same branch
            ' again, and the Contains checks below keep its permissions from being duplicated.
            For Each stracetype As String In Acetypes

                strSearchItemPermValue = String.Empty

                ' An empty SID is logged once for every ACE type in the list. No lookup or storage
                ' happens for that iteration.
                If Not String.IsNullOrEmpty(SearchObjectSID) Then
                    Select Case stracetype

                        ' The allow branch reads two keys: SID + ALLOW for inherited entries and
                        ' SID + "$AllowNI" for not-inherited entries. The results go into two
                        ' separate lists, so the later store calls can tag each row as inherited
                        ' or not.
                        Case ALLOW_ONLY

                            ' Keys are plain string concatenation of the SID and a suffix. The
                            ' dictionary must therefore have been filled with exactly the same
                            ' suffixes for the lookup to hit.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + ALLOW) Then

                                'Search in the dictionary
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + ALLOW, strSearchItemPermValue)

                                ' A key that exists but maps to an empty or Nothing value
                                ' contributes nothing. The inherited list then keeps whatever it
                                ' already held.
                                If Not String.IsNullOrEmpty(strSearchItemPermValue) Then

                                    'AllowIn the dictionary, gather all the values
                                    Dim DirectPresentAllowInheritedBasicPermissions As New List(Of String)
                                    ' GetSeperatedBasicPermissions splits the stored string into
                                    ' individual permission names.
                                    DirectPresentAllowInheritedBasicPermissions = GetSeperatedBasicPermissions(strSearchItemPermValue)

                                    'Gather all the basic permissions into a list
                                    If IsBasicPermission1(DirectPresentAllowInheritedBasicPermissions) = True Then
                                        ' The whole split list is merged only if
                                        ' IsBasicPermission1 accepts it. A rejected list adds
                                        ' nothing, not even the entries that would pass on their
                                        ' own.
                                        For Each strAllowAceValue As String In DirectPresentAllowInheritedBasicPermissions
                                            ' The Contains check keeps each permission name in the
                                            ' list once. This matters because the list outlives
                                            ' the loop iteration.
                                            If PresentPrincipalAllowInheritedDirectBasicPerms.Contains(strAllowAceValue) = False Then
                                                PresentPrincipalAllowInheritedDirectBasicPerms.Add(strAllowAceValue)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            'Reset the flag
                            strSearchItemPermValue = String.Empty
                            ' Clearing before refilling limits this list to what the current
                            ' "$AllowNI" value yields, even when ALLOW_ONLY appears more than once
                            ' in Acetypes.
                            PresentPrincipalAllowNotInheritedDirectBasicPerms.Clear()
                            ' The "$AllowNI" suffix selects the not-inherited allow entries for
                            ' the same SID. It is read the same way as the inherited key above.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + "$AllowNI") Then

                                'Search in the dictionary
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + "$AllowNI", strSearchItemPermValue)

                                If Not String.IsNullOrEmpty(strSearchItemPermValue) Then

                                    'AllowIn the dictionary, gather all the values
                                    Dim PresentAllowNotInheritedBasicPermissions As New List(Of String)
                                    PresentAllowNotInheritedBasicPermissions = GetSeperatedBasicPermissions(strSearchItemPermValue)

                                    'Gather all the basic permissions into a list
                                    If IsBasicPermission1(PresentAllowNotInheritedBasicPermissions) = True Then
                                        For Each strAllowAceValue As String In PresentAllowNotInheritedBasicPermissions
                                            If PresentPrincipalAllowNotInheritedDirectBasicPerms.Contains(strAllowAceValue) = False Then
                                                PresentPrincipalAllowNotInheritedDirectBasicPerms.Add(strAllowAceValue)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            'Search whether the same permissions is assigned to the advanced permission 
                            'for that assigned item
                            SearchForAllAdvancedPermissions(PresentPrincipalAllowInheritedDirectBasicPerms, PresentPrincipalAllowNotInheritedDirectBasicPerms, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, PresentPrincipalAllowInheritedDirectBasicExtraPerms, PresentPrincipalAllowNotInheritedDirectBasicExtraPerms, IsBasic)

                            'If "Full control" is assigned in the basic permission, then search for all other
                            'items having the same principal (SID) and has the same "Full control" permission
                            'This is required because to identify whether that object is inherited from the parent or not.
                            If IsBasic Then
                                ' This call runs only for basic searches. It receives both
                                ' dictionaries and the ALLOW_ONLY type so that other items
                                ' carrying the same Full control entry for this SID can be
                                ' checked.
                                SearchAllItemsForAllFullControlPermissions1(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                            End If
                        ' The deny branch mirrors the allow branch, using DENY and "$DenyNI" and
                        ' filling the two deny lists. It does not clear the not-inherited deny
                        ' list before filling it.
                        Case DENY_ONLY

                            ' SID + DENY holds the inherited deny entries for this principal.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + DENY) Then

                                'Search in the dictionary
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + DENY, strSearchItemPermValue)

                                If Not String.IsNullOrEmpty(strSearchItemPermValue) Then
                                    'AllowIn the dictionary, gather all the values
                                    Dim DirectPresentDenyInheritedBasicPermissions As New List(Of String)
                                    DirectPresentDenyInheritedBasicPermissions = GetSeperatedBasicPermissions(strSearchItemPermValue)

                                    'Gather all the basic permissions into a list
                                    If IsBasicPermission1(DirectPresentDenyInheritedBasicPermissions) = True Then
                                        For Each strDenyAceValue As String In DirectPresentDenyInheritedBasicPermissions
                                            If PresentPrincipalDenyInheritedDirectBasicPerms.Contains(strDenyAceValue) = False Then
                                                PresentPrincipalDenyInheritedDirectBasicPerms.Add(strDenyAceValue)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            'Reset the flag
                            strSearchItemPermValue = String.Empty
                            ' SID + "$DenyNI" holds the not-inherited deny entries.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + "$DenyNI") Then

                                'Search in the dictionary
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + "$DenyNI", strSearchItemPermValue)

                                If Not String.IsNullOrEmpty(strSearchItemPermValue) Then

                                    'AllowIn the dictionary, gather all the values
                                    Dim PresentDenyNotInheritedBasicPermissions As New List(Of String)
                                    PresentDenyNotInheritedBasicPermissions = GetSeperatedBasicPermissions(strSearchItemPermValue)

                                    'Gather all the basic permissions into a list
                                    If IsBasicPermission1(PresentDenyNotInheritedBasicPermissions) = True Then
                                        For Each strDenyAceValue As String In PresentDenyNotInheritedBasicPermissions
                                            If PresentPrincipalDenyNotInheritedDirectBasicPerms.Contains(strDenyAceValue) = False Then
                                                PresentPrincipalDenyNotInheritedDirectBasicPerms.Add(strDenyAceValue)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            'Search whether the same permissions is assigned to the advanced permission 
                            'for that assigned item
                            SearchForAllAdvancedPermissions(PresentPrincipalDenyInheritedDirectBasicPerms, PresentPrincipalDenyNotInheritedDirectBasicPerms, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, PresentPrincipalDenyInheritedDirectBasicExtraPerms, PresentPrincipalDenyNotInheritedDirectBasicExtraPerms, IsBasic)

                            'If "Full control" is assigned in the basic permission, then search for all other
                            'items having the same principal (SID) and has the same "Full control" permission
                            'This is required because to identify whether that object is inherited from the parent or not.
                            If IsBasic Then
                                SearchAllItemsForAllFullControlPermissions1(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                            End If
                    End Select

                Else
                    ' The log entry carries the name SearchEntriesForPrincipalPermissions rather
                    ' than this method's name.
                    mGlob.WriteToLog(Err.Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")
                End If
            Next

        Catch ex As Exception
            ' Err.Number and Err.Description reflect the caught exception here, because VB sets
            ' the Err object when entering a Catch block.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchEntriesForAllPrincipalPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Decides, from InheritanceMode and IsBasic, whether to write compacted permission rows for
    ''' one SID and one ACE type (ALLOW_ONLY or DENY_ONLY). It does this in two passes: inherited
    ''' (YES, "I") and then not-inherited (NO, NOTINHERITED). On a non-basic call, the advanced
    ''' value for the matching key is expanded by SearchForAllEqualityPermissions1 before storing.
    ''' On a basic call, only the base lists decide. Each StoreCompactedPermissions call receives
    ''' all four lists plus the two extra lists.
    ''' </summary>
    Public Function SearchForAllAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), _
                                                       ByVal PresentBaseNotInheritedPermissions As List(Of String), _
                                                       ByRef HoldingAdvancePerms As Dictionary(Of String, String), _
                                                       ByVal strUsername As String, _
                                                       ByVal strFolderPath As String, _
                                                       ByVal strCurrentSID As String, _
                                                       ByVal InheritanceType As String, _
                                                       ByVal strShareName As String, _
                                                       ByVal strShareFolderName As String, _
                                                       ByVal strServerName As String, _
                                                       ByVal ItemObejectType As String, _
                                                       ByVal PresentBaseInheritedExtraPermisions As List(Of String), _
        ByVal PresentBaseNotInheritedExtraPermisions As List(Of String), ByVal IsBasic As Boolean) As Boolean

        ' These two lists are filled only on the non-basic path. On a basic call they stay empty,
        ' so StoreCompactedPermissions receives empty advanced lists.
        Dim PresentAdvanceInheritedPermissions As New List(Of String)
        Dim PresentAdvanceNotinheritedPermissions As New List(Of String)
        ' This holds the raw advanced value read from HoldingAdvancePerms for the key being
        ' processed. It is cleared between the inherited and not-inherited passes.
        Dim strAdvancedPermValue As String = String.Empty
        ' This flag is set when the inherited pass stored a row from the advanced path. The basic
        ' inherited store checks it so the same row is not written twice.
        Dim blnExistingAdvAceValue As Boolean = False
        ' This flag plays the same role for the not-inherited pass in the allow branch.
        Dim AllowEmptyPermission As Boolean = False
        Dim InheritParent As Boolean = False
        Dim InheritChildOnly As Boolean = False
        Dim NoPropagateInherit As Boolean = False

        Try

            ' InheritanceMode is a class-level value read here. 0 enables both passes, 1 enables
            ' only the inherited pass, and 2 enables only the not-inherited pass. Any other value
            ' leaves all three flags False, so nothing is stored. For example, mode 1 with base
            ' inherited {"Read"} writes one inherited row and skips the not-inherited pass.
            If InheritanceMode = 0 Then
                InheritParent = True
            ElseIf InheritanceMode = 1 Then
                InheritChildOnly = True
            ElseIf InheritanceMode = 2 Then
                NoPropagateInherit = True
            End If

            ' Any InheritanceType other than ALLOW_ONLY or DENY_ONLY matches no case and returns
            ' without storing.
            Select Case InheritanceType

                Case ALLOW_ONLY

                    ' The advanced lookup is done only for non-basic searches. Basic searches rely
                    ' on the lists built by the caller.
                    If Not IsBasic Then

                        'Check whether the same permission is assigned for advanced permission
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + ALLOW) Then
                            'Get the permission in the dictionary
                            'The key is already verified so don't need to check it again
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + ALLOW, strAdvancedPermValue)

                            ' An empty advanced value skips the store for this pass, even if the
                            ' base inherited list holds entries.
                            If Not String.IsNullOrEmpty(strAdvancedPermValue) Then
                                ' SearchForAllEqualityPermissions1 splits the advanced value, with
                                ' the class-level AdvancedPermissions as a reference, into
                                ' inherited and not-inherited lists passed by reference.
                                Me.SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, strAdvancedPermValue, PresentAdvanceInheritedPermissions, PresentAdvanceNotinheritedPermissions)

                                ' The inherited pass runs for InheritanceMode 0 or 1.
                                If InheritParent = True Or InheritChildOnly = True Then
                                    'If inheritance is set to 'this folder only' or 'this folder subfolders and files'
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse PresentAdvanceInheritedPermissions.Count > 0 Then
                                        ' A row is written if either the base inherited list or
                                        ' the expanded advanced inherited list has entries. YES
                                        ' and "I" tag it as inherited.
                                        StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, PresentAdvanceNotinheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType, "I",
                                                                            PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        ' Records that this pass already stored, for the
                                        ' basic-path check that follows.
                                        blnExistingAdvAceValue = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' For basic searches the inherited row depends only on the base inherited
                    ' list.
                    If IsBasic Then

                        ' The same mode gate as the advanced path: InheritanceMode 0 or 1.
                        If (InheritParent = True Or InheritChildOnly = True) Then
                            'If inheritance is set to 'this folder only' or 'this folder subfolders and files'

                            If (PresentBaseInheritedPermissions.Count > 0 AndAlso blnExistingAdvAceValue = False) Then
                                ' The advanced lists passed here are still empty, because they are
                                ' filled only on non-basic calls.
                                StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, PresentAdvanceNotinheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType, "I",
                                                                   PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If

                    ' Clearing both advanced lists and the raw value keeps the not-inherited pass
                    ' from seeing results of the inherited lookup.
                    PresentAdvanceInheritedPermissions.Clear()
                    PresentAdvanceNotinheritedPermissions.Clear()
                    strAdvancedPermValue = String.Empty

                    ' The not-inherited pass reads the "$AllowNI" advanced key.
                    If Not IsBasic Then

                        'Check whether the same permission is assigned for advanced permission
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + "$AllowNI") Then
                            'Get the permission in the dictionary
                            'The key is already verified so don't need to check it again
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + "$AllowNI", strAdvancedPermValue)

                            ' An empty not-inherited advanced value skips this store.
                            If Not String.IsNullOrEmpty(strAdvancedPermValue) Then
                                Me.SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, strAdvancedPermValue, PresentAdvanceInheritedPermissions, PresentAdvanceNotinheritedPermissions)

                                ' The not-inherited pass runs for InheritanceMode 0 or 2.
                                If InheritParent = True Or NoPropagateInherit = True Then
                                    'If inheritance is set to 'this folder only' or 'this folder subfolders and files'
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse PresentAdvanceInheritedPermissions.Count > 0 Then
                                        ' The condition tests the base not-inherited list, or the
                                        ' advanced inherited list produced from the "$AllowNI"
                                        ' value. The row is tagged NO and NOTINHERITED.
                                        StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, PresentAdvanceNotinheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType, NOTINHERITED,
                                                                            PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        ' Marks that the advanced path stored the not-inherited
                                        ' allow row, which the basic path checks below.
                                        AllowEmptyPermission = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' For basic searches, the not-inherited allow row depends on the base
                    ' not-inherited list and the AllowEmptyPermission flag.
                    If IsBasic Then

                        ' The mode gate again: InheritanceMode 0 or 2.
                        If (InheritParent = True Or NoPropagateInherit = True) Then
                            'If inheritance is set to 'this folder only' or 'this folder subfolders and files'

                            If (PresentBaseNotInheritedPermissions.Count > 0 AndAlso AllowEmptyPermission = False) Then
                                ' Both advanced lists are empty at this point on a basic call, so
                                ' only the base lists carry data into the row.
                                StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, PresentAdvanceNotinheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType, NOTINHERITED,
                                                                    PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If
                ' The deny case repeats the allow logic with DENY and "$DenyNI" keys and passes
                ' DENY_ONLY to the store calls.
                Case DENY_ONLY
                    ' The advanced deny lookup is done only for non-basic searches.
                    If Not IsBasic Then

                        'Check whether the same permission is assigned for advanced permission
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + DENY) Then
                            'Get the permission in the dictionary
                            'The key is already verified so don't need to check it again
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + DENY, strAdvancedPermValue)

                            If Not String.IsNullOrEmpty(strAdvancedPermValue) Then
                                ' The deny advanced value is expanded into the same two scratch
                                ' lists used by the allow case.
                                Me.SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, strAdvancedPermValue, PresentAdvanceInheritedPermissions, PresentAdvanceNotinheritedPermissions)

                                If InheritParent = True Or InheritChildOnly = True Then
                                    'If inheritance is set to 'this folder only' or 'this folder subfolders and files'
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse PresentAdvanceInheritedPermissions.Count > 0 Then
                                        ' An inherited deny row is written when either inherited
                                        ' list is non-empty, tagged YES and "I".
                                        StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, PresentAdvanceNotinheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ItemObejectType, "I",
                                                                            PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        blnExistingAdvAceValue = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If IsBasic Then

                        If (InheritParent = True Or InheritChildOnly = True) Then
                            'If inheritance is set to 'this folder only' or 'this folder subfolders and files'

                            If (PresentBaseInheritedPermissions.Count > 0 AndAlso blnExistingAdvAceValue = False) Then
                                ' The basic inherited deny row is stored only if the advanced path
                                ' did not already set blnExistingAdvAceValue.
                                StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, PresentAdvanceNotinheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ItemObejectType, "I",
                                                                   PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If

                    ' Resetting the lists before the not-inherited deny pass isolates its results
                    ' from the inherited pass.
                    PresentAdvanceInheritedPermissions.Clear()
                    PresentAdvanceNotinheritedPermissions.Clear()
                    strAdvancedPermValue = String.Empty

                    If Not IsBasic Then

                        'Check whether the same permission is assigned for advanced permission
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + "$DenyNI") Then
                            'Get the permission in the dictionary
                            'The key is already verified so don't need to check it again
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + "$DenyNI", strAdvancedPermValue)

                            If Not String.IsNullOrEmpty(strAdvancedPermValue) Then
                                ' Expands the "$DenyNI" advanced value for the not-inherited deny
                                ' pass.
                                Me.SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, strAdvancedPermValue, PresentAdvanceInheritedPermissions, PresentAdvanceNotinheritedPermissions)

                                If InheritParent = True Or NoPropagateInherit = True Then
                                    'If inheritance is set to 'this folder only' or 'this folder subfolders and files'
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse PresentAdvanceInheritedPermissions.Count > 0 Then
                                        ' A not-inherited deny row is written, tagged NO and
                                        ' NOTINHERITED, when the base not-inherited list or the
                                        ' expanded advanced list is non-empty.
                                        StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, PresentAdvanceNotinheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ItemObejectType, NOTINHERITED,
                                                                            PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        AllowEmptyPermission = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If IsBasic Then

                        If (InheritParent = True Or NoPropagateInherit = True) Then
                            'If inheritance is set to 'this folder only' or 'this folder subfolders and files'

                            If PresentBaseNotInheritedPermissions.Count > 0 AndAlso blnExistingAdvAceValue = False Then
                                ' The basic not-inherited deny store is gated on
                                ' blnExistingAdvAceValue, the flag set by the inherited pass, not
                                ' on AllowEmptyPermission.
                                StoreCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, PresentAdvanceInheritedPermissions, PresentAdvanceNotinheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ItemObejectType, NOTINHERITED,
                                                                    PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If
            End Select

        Catch ex As Exception
            ' Exceptions are logged under the name SearchForEmptyAdvancedPermissions, which
            ' differs from this method's name.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForEmptyAdvancedPermissions")
        End Try
    End Function
#End Region

#Region "Search all items for all principal permissions"
    ''' <summary>
    ''' Follows the same gathering steps as SearchEntriesForAllPrincipalPermissions, but passes the
    ''' lists to SearchAllItemsForAllAdvancedPermissions. An empty SID is skipped silently instead
    ''' of being logged. Errors are logged under this method's name.
    ''' </summary>
    Public Function SearchAllItemsForAllPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), _
                                                             ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), _
                                                             ByVal Acetypes As List(Of String), _
                                                             ByVal SearchObjectSID As String, _
                                                             ByVal strUserName As String, _
                                                             ByVal strFolderpath As String, _
                                                             ByVal strShareName As String, _
                                                             ByVal strShareFolderName As String, _
                                                             ByVal strServerName As String, _
                                                             ByVal objectType As String, _
                                                             ByVal IsBasic As Boolean) As Boolean

        ' The scratch value is reset before each lookup so that a missed key does not reuse the
        ' earlier key's value.
        Dim strSearchItemPermValue As String = String.Empty
        Dim PresentPrincipalAllowInheritedDirectBasicPerms As New List(Of String)
        Dim PresentPrincipalAllowNotInheritedDirectBasicPerms As New List(Of String)
        Dim PresentPrincipalDenyInheritedDirectBasicPerms As New List(Of String)
        Dim PresentPrincipalDenyNotInheritedDirectBasicPerms As New List(Of String)
        Dim PresentPrincipalAllowInheritedDirectBasicExtraPerms As New List(Of String)
        Dim PresentPrincipalAllowNotInheritedDirectBasicExtraPerms As New List(Of String)
        Dim PresentPrincipalDenyInheritedDirectBasicExtraPerms As New List(Of String)
        Dim PresentPrincipalDenyNotInheritedDirectBasicExtraPerms As New List(Of String)

        Try

            ' Lists declared above persist across ACE types. A repeated type adds only names not
            ' already present.
            For Each stracetype As String In Acetypes

                strSearchItemPermValue = String.Empty

                ' An empty SID skips the whole iteration without a log entry.
                If Not String.IsNullOrEmpty(SearchObjectSID) Then
                    Select Case stracetype

                        Case ALLOW_ONLY

                            ' The inherited allow entries are read from SID + ALLOW.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + ALLOW) Then

                                'Search in the dictionary
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + ALLOW, strSearchItemPermValue)

                                'Allow, if value present in the dictionary, gather all the values
                                If Not String.IsNullOrEmpty(strSearchItemPermValue) Then

                                    Dim DirectPresentAllowInheritedBasicPermissions As New List(Of String)
                                    ' The separated names are merged only when IsBasicPermission1
                                    ' accepts the whole list.
                                    DirectPresentAllowInheritedBasicPermissions = GetSeperatedBasicPermissions(strSearchItemPermValue)

                                    'Gather all the basic permissions into a list
                                    If IsBasicPermission1(DirectPresentAllowInheritedBasicPermissions) = True Then
                                        For Each strAllowAceValue As String In DirectPresentAllowInheritedBasicPermissions
                                            If PresentPrincipalAllowInheritedDirectBasicPerms.Contains(strAllowAceValue) = False Then
                                                PresentPrincipalAllowInheritedDirectBasicPerms.Add(strAllowAceValue)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ' Resetting here lets the "$AllowNI" lookup start from an empty value.
                            ' The not-inherited list itself is not cleared first in this method.
                            strSearchItemPermValue = String.Empty
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + "$AllowNI") Then

                                'Search in the dictionary
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + "$AllowNI", strSearchItemPermValue)

                                If Not String.IsNullOrEmpty(strSearchItemPermValue) Then

                                    'AllowIn the dictionary, gather all the values
                                    Dim PresentAllowNotInheritedBasicPermissions As New List(Of String)
                                    PresentAllowNotInheritedBasicPermissions = GetSeperatedBasicPermissions(strSearchItemPermValue)

                                    'Gather all the basic permissions into a list
                                    If IsBasicPermission1(PresentAllowNotInheritedBasicPermissions) = True Then
                                        For Each strAllowAceValue As String In PresentAllowNotInheritedBasicPermissions
                                            If PresentPrincipalAllowNotInheritedDirectBasicPerms.Contains(strAllowAceValue) = False Then
                                                PresentPrincipalAllowNotInheritedDirectBasicPerms.Add(strAllowAceValue)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            'Search whether the same permissions is assigned to the advanced permission 
                            'for that assigned item
                            SearchAllItemsForAllAdvancedPermissions(PresentPrincipalAllowInheritedDirectBasicPerms, PresentPrincipalAllowNotInheritedDirectBasicPerms, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType, PresentPrincipalAllowInheritedDirectBasicExtraPerms, PresentPrincipalAllowNotInheritedDirectBasicExtraPerms, IsBasic)

                            If IsBasic Then
                                ' For basic searches, other items carrying this SID's Full control
                                ' entry are checked, with ALLOW_ONLY passed as the type.
                                SearchAllItemsForAllFullControlPermissions1(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType, IsBasic)
                            End If

                        ' The deny branch reads DENY and "$DenyNI" keys and fills the deny lists.
                        Case DENY_ONLY

                            ' The value under SID + DENY is split without an empty check, unlike
                            ' the other three lookups in this method.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + DENY) Then

                                'Search in the dictionary
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + DENY, strSearchItemPermValue)

                                'AllowIn the dictionary, gather all the values
                                Dim DirectPresentDenyInheritedBasicPermissions As New List(Of String)
                                ' The split result goes through the same IsBasicPermission1 gate
                                ' and Contains-based merge as the allow lists.
                                DirectPresentDenyInheritedBasicPermissions = GetSeperatedBasicPermissions(strSearchItemPermValue)

                                'Gather all the basic permissions into a list
                                If IsBasicPermission1(DirectPresentDenyInheritedBasicPermissions) = True Then
                                    For Each strDenyAceValue As String In DirectPresentDenyInheritedBasicPermissions
                                        If PresentPrincipalDenyInheritedDirectBasicPerms.Contains(strDenyAceValue) = False Then
                                            PresentPrincipalDenyInheritedDirectBasicPerms.Add(strDenyAceValue)
                                        End If
                                    Next
                                End If
                            End If

                            strSearchItemPermValue = String.Empty
                            ' The not-inherited deny entries come from SID + "$DenyNI", with an
                            ' empty check before splitting.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + "$DenyNI") Then

                                'Search in the dictionary
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + "$DenyNI", strSearchItemPermValue)

                                If Not String.IsNullOrEmpty(strSearchItemPermValue) Then

                                    'AllowIn the dictionary, gather all the values
                                    Dim PresentDenyNotInheritedBasicPermissions As New List(Of String)
                                    PresentDenyNotInheritedBasicPermissions = GetSeperatedBasicPermissions(strSearchItemPermValue)

                                    'Gather all the basic permissions into a list
                                    If IsBasicPermission1(PresentDenyNotInheritedBasicPermissions) = True Then
                                        For Each strDenyAceValue As String In PresentDenyNotInheritedBasicPermissions
                                            If PresentPrincipalDenyNotInheritedDirectBasicPerms.Contains(strDenyAceValue) = False Then
                                                PresentPrincipalDenyNotInheritedDirectBasicPerms.Add(strDenyAceValue)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            'Search whether the same permissions is assigned to the advanced permission 
                            'for that assigned item
                            SearchAllItemsForAllAdvancedPermissions(PresentPrincipalDenyInheritedDirectBasicPerms, PresentPrincipalDenyNotInheritedDirectBasicPerms, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, objectType, PresentPrincipalDenyInheritedDirectBasicExtraPerms, PresentPrincipalDenyNotInheritedDirectBasicExtraPerms, IsBasic)

                            If IsBasic Then
                                ' This Full control check is the deny counterpart of the allow
                                ' call, passing DENY_ONLY.
                                SearchAllItemsForAllFullControlPermissions1(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, objectType, IsBasic)
                            End If

                    End Select
                End If
            Next

        Catch ex As Exception
            ' A failure ends processing of the remaining ACE types; the failure is logged with the
            ' exception's number and text.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForAllPrincipalPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the task status file under AppPath with the task start time, a blank line and the
    ''' folder just processed. Any exception is discarded without logging. The Boolean result is
    ''' never assigned.
    ''' </summary>
    Public Function WriteToStatusFile(ByRef objValidatorinfo As NTFSManagerCommon.ValidatorStreamInfo, ByVal FolderPath As String) As Boolean

        Try
            ' Passing False as the append argument makes StreamWriter truncate the file, so it
            ' only ever holds the latest status.
            objValidatorinfo.OpenTaskUpdaterStream = New StreamWriter(IO.Path.Combine(Me.AppPath, TASK_STATUS), False)
            ' TaskStartTime is joined to the label with string +, so it is written in its string
            ' form.
            objValidatorinfo.OpenTaskUpdaterStream.WriteLine("Task started at: " + objValidatorinfo.TaskStartTime)
            objValidatorinfo.OpenTaskUpdaterStream.WriteLine()
            ' FolderPath is written as given, with no check for empty or Nothing.
            objValidatorinfo.OpenTaskUpdaterStream.WriteLine("Last processed: " + FolderPath)
            ValidatorInfo.OpenTaskUpdaterStream.Close()
        Catch ex As Exception

        End Try
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Writes effective permission rows for each group SID that is in both groupPermissionsDict and
    ''' selectedGroupsDict. It first combines the SID's allow and deny entries, inherited and
    ''' not-inherited. It then writes either one row per permission or a single "Full control" row.
    ''' For MDB back ends the rows are stored one by one; for SQL back ends they are batched into
    ''' one command after the loop.
    ''' </summary>
    Private Sub StoreSpecificEffectivePermissionForGroupFile(ByVal permissionDict As Dictionary(Of String, String), _
                                                             ByRef groupPermissionsDict As Dictionary(Of String, String), _
                                                             ByRef strShareName As String, _
                                                             ByRef strShareFolderName As String, _
                                                             ByRef strFolderPath As String, _
                                                             ByRef selectedGroupsDict As Dictionary(Of String, String))

        ' These per-SID strings are filled from permissionDict. TryGetValue sets a string to
        ' Nothing when its key is absent.
        Dim strAllowPerms As String = String.Empty
        Dim strDenyPerms As String = String.Empty
        Dim strPermissions As String = String.Empty
        Dim strAllowNIPerms As String = String.Empty
        Dim strDenyNIPerms As String = String.Empty
        Dim strNIPermissions As String = String.Empty
        ' SQL insert statements collect here and run in one ExecuteTableCommand call after all
        ' SIDs are processed.
        Dim bulkQueries As New List(Of String)
        ' Holds the "#"-separated permission names for the current SID.
        Dim permissionsArray() As String

        Try
            ' Only the keys of groupPermissionsDict are used here. Its values are not read.
            For Each strSid As String In groupPermissionsDict.Keys

                strAllowPerms = String.Empty
                strDenyPerms = String.Empty
                strPermissions = String.Empty

                ' A group absent from selectedGroupsDict produces no rows at all.
                If selectedGroupsDict.ContainsKey(strSid) Then

                    ' All four suffixes are read from the same dictionary. A missing key yields
                    ' Nothing for that string rather than an error.
                    permissionDict.TryGetValue(strSid + ALLOW, strAllowPerms)
                    permissionDict.TryGetValue(strSid + DENY, strDenyPerms)
                    permissionDict.TryGetValue(strSid + "$AllowNI", strAllowNIPerms)
                    permissionDict.TryGetValue(strSid + "$DenyNI", strDenyNIPerms)

                    ' Repeated permission names are removed from each string before any
                    ' intersection.
                    strAllowPerms = RemoveRepeatedPermissionsFromString(strAllowPerms)
                    strDenyPerms = RemoveRepeatedPermissionsFromString(strDenyPerms)
                    strAllowNIPerms = RemoveRepeatedPermissionsFromString(strAllowNIPerms)
                    strDenyNIPerms = RemoveRepeatedPermissionsFromString(strDenyNIPerms)

                    ' InterSectGrouprights combines the inherited allow and deny strings into
                    ' strPermissions.
                    InterSectGrouprights(strAllowPerms, strDenyPerms, strPermissions)
                    ' The inherited result is appended to the not-inherited allow string. The
                    ' second intersection below then applies the not-inherited deny entries to
                    ' both sources together.
                    strAllowNIPerms += strPermissions
                    ' The result of this second intersection becomes the permission set that is
                    ' written.
                    InterSectGrouprights(strAllowNIPerms, strDenyNIPerms, strNIPermissions)
                    strNIPermissions = RemoveRepeatedPermissionsFromString(strNIPermissions)

                    ' strPermissions is rebuilt from the not-inherited result alone, then
                    ' deduplicated once more before splitting.
                    strPermissions = ""
                    strPermissions += strNIPermissions
                    strPermissions = RemoveRepeatedPermissionsFromString(strPermissions)

                    ' The SecurityIdentifier constructor throws on a malformed SID string. The
                    ' outer Catch then ends the loop, and for SQL the batch collected so far is
                    ' not executed.
                    Dim objSid As New SecurityIdentifier(strSid)
                    Dim strAccountName As String = String.Empty
                    ' The account name is resolved against AssignedServerName. It ends up in every
                    ' row written for this SID.
                    TranslateAccountSidWithoutType(objSid.Value, AssignedServerName, strAccountName)

                    ' Split on "#" keeps empty pieces. For example, "A#B#" yields A, B and an
                    ' empty string, and the loops below skip the empty one.
                    permissionsArray = Split(strPermissions, "#")

                    ' Back ends other than MDB and SQL match neither branch, so nothing is written
                    ' for them.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' When IsEmptyList reports no permissions, a row with a blank permission
                        ' is stored so the group still appears in the report.
                        If IsEmptyList(permissionsArray) Then
                            StoreFileSecurity2(_secondTableName, AssignedServerName, strShareName, strShareFolderName, strFolderPath, strAccountName, "", "", "", "Explicitly assigned group")
                        End If

                        ' If Full control is present, it is written as the only row for this SID
                        ' instead of listing each permission.
                        If HasFullControl(permissionsArray) Then
                            StoreFileSecurity2(_secondTableName, AssignedServerName, strShareName, strShareFolderName, strFolderPath, strAccountName, "Full control", "", "", "Explicitly assigned group")
                        Else
                            ' Otherwise each non-empty name gets its own row, all tagged
                            ' "Explicitly assigned group".
                            For intIndex As Integer = 0 To permissionsArray.Length - 1
                                If permissionsArray(intIndex) <> "" Then
                                    StoreFileSecurity2(_secondTableName, AssignedServerName, strShareName, strShareFolderName, strFolderPath, strAccountName, permissionsArray(intIndex), "", "", "Explicitly assigned group")
                                End If
                            Next
                        End If
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        ' The SQL branch follows the same empty, Full control and per-name rules,
                        ' but appends queries to bulkQueries instead of writing immediately.
                        If IsEmptyList(permissionsArray) Then
                            CreateFileSecBulkInsertQuery(_secondTableName, AssignedServerName, strShareName, strShareFolderName, strFolderPath, strAccountName, "", "", "", "Explicitly assigned group", bulkQueries)
                        End If

                        ' A single "Full control" query replaces the per-name queries, just as in
                        ' the MDB branch.
                        If HasFullControl(permissionsArray) Then
                            CreateFileSecBulkInsertQuery(_secondTableName, AssignedServerName, strShareName, strShareFolderName, strFolderPath, strAccountName, "Full control", "", "", "Explicitly assigned group", bulkQueries)
                        Else
                            For intIndex As Integer = 0 To permissionsArray.Length - 1
                                If permissionsArray(intIndex) <> "" Then
                                    CreateFileSecBulkInsertQuery(_secondTableName, AssignedServerName, strShareName, strShareFolderName, strFolderPath, strAccountName, permissionsArray(intIndex), "", "", "Explicitly assigned group", bulkQueries)
                                End If
                            Next
                        End If
                    End If
                End If
            Next

            ' The batch runs once, after every selected SID has been processed.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Dim strBulkQuery As String = String.Empty
                If bulkQueries.Count > 0 Then
                    ' The collected statements are joined with ";" into one command text. If no
                    ' queries were collected, no command is run.
                    strBulkQuery = String.Join(";", bulkQueries.ToArray())
                    ExecuteTableCommand(_secondTableName, strBulkQuery)
                End If
            End If

        Catch ex As Exception
            ' The log name used here differs slightly from the method name.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecificEffectivePermissionForGroup_File")
        End Try
    End Sub

    ''' <summary>
    ''' The fields are marshalled as wide-string pointers and 32-bit values. Their order and types
    ''' must match the native domain-controller information structure these values are read from.
    ''' </summary>
    Private Structure DomainControllerInfo
        ''' <summary>
        ''' LPWStr marshalling makes the runtime read each of these fields from a pointer to a
        ''' null-terminated Unicode string.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> Public DomainControllerName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public DomainControllerAddress As String
        ''' <summary>
        ''' The U4 attribute fixes this enum field at 4 bytes, matching DsAddressType's UInteger
        ''' base type.
        ''' </summary>
        <MarshalAs(UnmanagedType.U4)> Public DomainControllerAddressType As DsAddressType
        Public DomainGuid As Guid
        <MarshalAs(UnmanagedType.LPWStr)> Public DomainName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public DnsForestName As String
        ''' <summary>
        ''' The flags field is marshalled as an unsigned 32-bit value over the DcLookupFlags bit
        ''' set.
        ''' </summary>
        <MarshalAs(UnmanagedType.U4)> Public Flags As DcLookupFlags
        <MarshalAs(UnmanagedType.LPWStr)> Public DcSiteName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public ClientSiteName As String
    End Structure

    ''' <summary>
    ''' These are the standard Windows generic access bits in an access mask. As Integer,
    ''' GENERIC_READ (&amp;H80000000) is negative.
    ''' </summary>
    Public Enum GenericRights As Integer
        ''' <summary>
        ''' VB reads &amp;H80000000 as an Integer literal of -2147483648. Bit tests against raw
        ''' masks must therefore use bitwise And, not a greater-than comparison.
        ''' </summary>
        GENERIC_READ = &H80000000
        GENERIC_WRITE = &H40000000
        GENERIC_EXECUTE = &H20000000
        ''' <summary>
        ''' GENERIC_ALL is the broadest generic bit. Its file-specific equivalent is
        ''' FILE_GENERIC_ALL in MappedGenericRights.
        ''' </summary>
        GENERIC_ALL = &H10000000
    End Enum

    ''' <summary>
    ''' Sequential layout with a Unicode charset gives a single pointer to a wide string per entry.
    ''' This matches the layout of local-group member records at information level 3.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure LOCALGROUP_MEMBERS_INFO_3
        Public strname As String
    End Structure

    ''' <summary>
    ''' This is the layout of one local-group record at information level 0: a single wide-string
    ''' group name pointer.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure LOCALGROUP_USERS_INFO_0
        Public GroupName As String
    End Structure

    ''' <summary>
    ''' These are the file-specific masks that the generic rights map to. For example, an ACE
    ''' holding GENERIC_ALL grants the same access as FILE_GENERIC_ALL, &amp;H1F01FF.
    ''' </summary>
    Public Enum MappedGenericRights As Integer
        FILE_GENERIC_EXECUTE = &H1200A0
        FILE_GENERIC_READ = &H120089
        FILE_GENERIC_WRITE = &H120116
        ''' <summary>
        ''' &amp;H1F01FF is the complete set of standard and file-specific rights, so comparing a
        ''' mask to it tests for full control.
        ''' </summary>
        FILE_GENERIC_ALL = &H1F01FF
    End Enum

    ''' <summary>
    ''' These values follow the Windows SID name-use numbering returned by account lookups, starting
    ''' at 1 for a user.
    ''' </summary>
    Public Enum SID_USE As Integer
        SidTypeUser = 1
        SidTypeGroup = 2
        SidTypeDomain = 3
        SidTypeAlias = 4
        SidTypeWellKnownGroup = 5
        SidTypeDeletedAccount = 6
        SidTypeInvalid = 7
        SidTypeUnknown = 8
        SidTypeComputer = 9
    End Enum

    ''' <summary>
    ''' These values identify whether a domain controller address field holds an IP-style address or
    ''' a NetBIOS name.
    ''' </summary>
    Private Enum DsAddressType As UInteger
        DS_INET_ADDRESS = 1
        DS_NETBIOS_ADDRESS = 2
    End Enum

    ''' <summary>
    ''' The lookup flags are single bits that are combined with Or. The two RETURN flags at the top
    ''' select the form of the returned name.
    ''' </summary>
    Private Enum DcLookupFlags As Integer
        DS_FLAGS_NONE = &H0
        DS_FORCE_REDISCOVERY = &H1
        DS_DIRECTORY_SERVICE_REQUIRED = &H10
        DS_DIRECTORY_SERVICE_PREFERRED = &H20
        DS_GC_SERVER_REQUIRED = &H40
        DS_PDC_REQUIRED = &H80
        DS_BACKGROUND_ONLY = &H100
        DS_IP_REQUIRED = &H200
        DS_KDC_REQUIRED = &H400
        DS_TIMESERV_REQUIRED = &H800
        DS_WRITABLE_REQUIRED = &H1000
        DS_GOOD_TIMESERV_PREFERRED = &H2000
        DS_AVOID_SELF = &H4000
        DS_ONLY_LDAP_NEEDED = &H8000
        DS_IS_FLAT_NAME = &H10000
        DS_IS_DNS_NAME = &H20000
        DS_RETURN_DNS_NAME = &H40000000
        ''' <summary>
        ''' As with GENERIC_READ, &amp;H80000000 is negative in this Integer-based enum, so combine
        ''' and test it only with bitwise operators.
        ''' </summary>
        DS_RETURN_FLAT_NAME = &H80000000
    End Enum

End Class
