' Collects audit report rows for NTFS audit entries, one security identifier at a time.
' SearchAllItemsPermissionFromDictionary2 walks three key dictionaries (access, redundant and
' orphan keys), turns each SID into an account name, and passes it to a per-principal search.
' SearchAllItemsForAuditPrincipalPermissions reads basic audit lines stored under the SID plus a
' success, failure or all suffix, and under an NI variant of each. It splits them into lists by
' membership in BasicPermissions and hands each pass to SearchAllItemsForAuditAdvancedPermissions.
' That method matches advanced permissions through SearchForEqualityPermissions and stores rows
' with StoreCompactedPermissions, as chosen by AuditReportInfoSelection.InheritanceMode.
' Me.AdvancedPermissions, BasicPermissions and AuditReportInfoSelection are shared instance state
' read on every call, so they must be set before any search runs.
Imports System.Text
Imports NTFSManagerCommon

Partial Public Class BuiltinReports

#Region "Variables"

#Region "Constants"
#End Region

#End Region

#Region "Methods"

#Region "Public Methods"


    ''' <summary>
    ''' searches the audit permissions of every SID held in the given dictionaries
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SearchAllItemsPermissionFromDictionary2(ByRef DictionaryAccessKeys As Dictionary(Of String, String), ByRef NormalPermissionDictionaryAccess As Dictionary(Of String, String), ByRef NonNormalPermissionDictionaryAccess As Dictionary(Of String, String), ByRef DictionaryRedundantBaseKeys As Dictionary(Of String, String), ByRef DictionaryRedundantBaseNormal As Dictionary(Of String, String), ByRef DictionaryRedundantBaseNonNormal As Dictionary(Of String, String), ByRef DictionaryOrphanBaseKeys As Dictionary(Of String, String), ByRef DictionaryOrphanBaseNormal As Dictionary(Of String, String), ByRef DictionaryOrphanBaseNonNormal As Dictionary(Of String, String), ByRef strShareName As String, ByRef strShareFolderName As String, ByVal strFolderPath As String, ByVal strServerName As String, ByVal strUserName As String, ByVal objectType As String)
        ' Runs three passes in a fixed order: the access keys against
        ' NormalPermissionDictionaryAccess and NonNormalPermissionDictionaryAccess, then the
        ' redundant keys against their pair, then the orphan keys against theirs. Only the keys of
        ' the three key dictionaries are read here; their values are ignored. strUserName is not
        ' forwarded: the name translated from each key takes that argument's place in the callee.
        ' Which per-principal search runs depends only on Me.AdvancedPermissions.Count, so it is
        ' the same for every key in one call.
        Dim strAdvancedSeperator As String = String.Empty
        Dim strBasicSeperator As String = String.Empty
        Dim strAuditBasicSeperator As String = String.Empty
        Dim strAuditAdvancedSeperator As String = String.Empty
        Dim objExplicitListExtraAudit As New List(Of String)
        Dim objInheritListExtraAudit As New List(Of String)
        Dim strExtraPermisions As String = String.Empty
        Dim objExtraNewLines As New StringBuilder
        Try

            ' Keys that are empty, or whose SID yields no name from
            ' TranslateAccountSidWithoutType, are skipped here without a log entry, so an
            ' unresolvable account produces no rows from this method.
            For Each key As String In DictionaryAccessKeys.Keys
                If Not String.IsNullOrEmpty(key) Then
                    ' Declared with an initializer inside the loop, so it is empty again for each
                    ' key and a name from an earlier key cannot carry over when translation yields
                    ' nothing.
                    Dim strObjectName As String = String.Empty
                    TranslateAccountSidWithoutType(key, strServerName, strObjectName)
                    If Not String.IsNullOrEmpty(strObjectName) Then

                        ' With entries in AdvancedPermissions the search that also matches
                        ' advanced permissions is used; with zero entries the other variant
                        ' handles the principal. Both get the same arguments, including the
                        ' success, failure and all flags from AuditReportInfoSelection.
                        If Me.AdvancedPermissions.Count > 0 Then
                            SearchAllItemsForAuditPrincipalPermissions(NormalPermissionDictionaryAccess, NonNormalPermissionDictionaryAccess, Me.AuditReportInfoSelection.IsSuccess, Me.AuditReportInfoSelection.IsFailure, key, strObjectName, strFolderPath, strShareName, strShareFolderName, strServerName, objectType, Me.AuditReportInfoSelection.IsAll)
                        Else
                            SearchAllItemsForAuditAllPrincipalPermissions(NormalPermissionDictionaryAccess, NonNormalPermissionDictionaryAccess, Me.AuditReportInfoSelection.IsSuccess, Me.AuditReportInfoSelection.IsFailure, key, strObjectName, strFolderPath, strShareName, strShareFolderName, strServerName, objectType, Me.AuditReportInfoSelection.IsAll)
                        End If


                    End If
                End If
            Next

            ' Redundant keys get the same treatment, but their lookups go to
            ' DictionaryRedundantBaseNormal and DictionaryRedundantBaseNonNormal, so their rows
            ' come from those dictionaries and not from the main access ones.
            For Each key As String In DictionaryRedundantBaseKeys.Keys
                Dim strSearchObjectName As String = String.Empty
                If Not String.IsNullOrEmpty(key) Then
                    TranslateAccountSidWithoutType(key, strServerName, strSearchObjectName)
                    If Not String.IsNullOrEmpty(strSearchObjectName) Then
                        If Me.AdvancedPermissions.Count > 0 Then
                            SearchAllItemsForAuditPrincipalPermissions(DictionaryRedundantBaseNormal, DictionaryRedundantBaseNonNormal, Me.AuditReportInfoSelection.IsSuccess, Me.AuditReportInfoSelection.IsFailure, key, strSearchObjectName, strFolderPath, strShareName, strShareFolderName, strServerName, objectType, Me.AuditReportInfoSelection.IsAll)
                        Else
                            SearchAllItemsForAuditAllPrincipalPermissions(DictionaryRedundantBaseNormal, DictionaryRedundantBaseNonNormal, Me.AuditReportInfoSelection.IsSuccess, Me.AuditReportInfoSelection.IsFailure, key, strSearchObjectName, strFolderPath, strShareName, strShareFolderName, strServerName, objectType, Me.AuditReportInfoSelection.IsAll)
                        End If
                    End If
                End If
            Next

            ' The orphan pass runs last, with DictionaryOrphanBaseNormal and
            ' DictionaryOrphanBaseNonNormal as its sources, so its StoreCompactedPermissions calls
            ' follow those of the access and redundant passes.
            For Each key As String In DictionaryOrphanBaseKeys.Keys
                Dim strSearchObjectName As String = String.Empty
                If Not String.IsNullOrEmpty(key) Then
                    TranslateAccountSidWithoutType(key, strServerName, strSearchObjectName)
                    If Not String.IsNullOrEmpty(strSearchObjectName) Then
                        If Me.AdvancedPermissions.Count > 0 Then
                            SearchAllItemsForAuditPrincipalPermissions(DictionaryOrphanBaseNormal, DictionaryOrphanBaseNonNormal, Me.AuditReportInfoSelection.IsSuccess, Me.AuditReportInfoSelection.IsFailure, key, strSearchObjectName, strFolderPath, strShareName, strShareFolderName, strServerName, objectType, Me.AuditReportInfoSelection.IsAll)
                        Else
                            SearchAllItemsForAuditAllPrincipalPermissions(DictionaryOrphanBaseNormal, DictionaryOrphanBaseNonNormal, Me.AuditReportInfoSelection.IsSuccess, Me.AuditReportInfoSelection.IsFailure, key, strSearchObjectName, strFolderPath, strShareName, strShareFolderName, strServerName, objectType, Me.AuditReportInfoSelection.IsAll)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            ' An exception from any pass ends that pass and skips the passes after it. It is
            ' logged with the error number and description and not rethrown, so the caller returns
            ' normally either way.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsPermissionFromDictionary")
        Finally
            strAdvancedSeperator = Nothing
            strBasicSeperator = Nothing
            strAuditBasicSeperator = Nothing
            strAuditAdvancedSeperator = Nothing


        End Try
    End Sub

    ''' <summary>
    ''' searches whether base or advanded permissions exists or not for given SID
    ''' </summary>
    ''' <param name="SearchObjectSID">SearchObjectSID</param>
    ''' <returns>boolean value</returns>
    ''' <remarks></remarks>
    Public Function SearchAllItemsForAuditPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal IsSuccess As Boolean, ByVal IsFailure As Boolean, ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal objectType As String, ByVal IsAll As Boolean) As Boolean

        ' Up to three independent passes run in the order success, failure, all, each gated by its
        ' own flag. Any combination may be chosen, and with none chosen nothing happens. Each pass
        ' reads two basic lines for the SID, one under the plain key (SID plus the pass constant)
        ' and one under the NI-suffixed key. It then hands four lists to
        ' SearchAllItemsForAuditAdvancedPermissions together with the pass constant, and that
        ' method decides which rows are stored. An empty SearchObjectSID skips every pass without
        ' logging.
        Dim strSearchExistingAllLine As String = String.Empty
        ' The success pass uses these four lists on its own; the failure and all passes use the
        ' audit lists declared below.
        Dim objExistingAccessList As New List(Of String)
        Dim objNonExistingAccessList As New List(Of String)

        Dim objExistingInheritList As New List(Of String)
        Dim objNonExistingInheritList As New List(Of String)

        ' The four audit lists below are filled by the failure pass; the all pass starts them anew.
        Dim objExistingAuditList As New List(Of String)
        Dim objNonExistingAuditList As New List(Of String)

        Dim objExistingAuditInheritList As New List(Of String)
        Dim objNonExistingAuditInheritList As New List(Of String)
        Dim lstExplicitExtraPermi As New List(Of String)
        Try
            Dim strSearchExistingBasicPermLine As String = String.Empty
            If Not String.IsNullOrEmpty(SearchObjectSID) Then

                If IsSuccess Then

                    ''''''''''''''''''''Base Permissions/ Inherit''''''''''''''''''''''''''''''''''''

                    ''Existing accessenabled applies to this folder'''''''''''''''''''''''''''''''''''

                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & SUCCESS) Then
                        ' The line is read only for a key that exists. The same buffer serves
                        ' every lookup in this method, so it is reset to empty before each later
                        ' lookup.
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & SUCCESS, strSearchExistingBasicPermLine)
                        If Not String.IsNullOrEmpty(strSearchExistingBasicPermLine) Then
                            Dim ExistingBasicPermList As New List(Of String)
                            ' GetSeperatedBasicPermissions splits the stored line into tokens, and
                            ' nothing from the line is kept unless IsBasicPermission1 accepts the
                            ' split list as a whole.
                            ExistingBasicPermList = GetSeperatedBasicPermissions(strSearchExistingBasicPermLine)

                            If IsBasicPermission1(ExistingBasicPermList) Then

                                ' Each token goes to exactly one of two lists by whether
                                ' BasicPermissions contains it, and repeats are dropped. Example:
                                ' tokens A, B, A with only A in BasicPermissions give
                                ' objExistingAccessList = [A] and objNonExistingAccessList = [B].
                                For Each available In ExistingBasicPermList
                                    If BasicPermissions.Contains(available) Then

                                        If Not objExistingAccessList.Contains(available) Then
                                            objExistingAccessList.Add(available)
                                        End If
                                    ElseIf Not BasicPermissions.Contains(available) Then
                                        If Not objNonExistingAccessList.Contains(available) Then
                                            objNonExistingAccessList.Add(available)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ''Existing accessenabled applies to this folder and Subfolders and files'''''''''''''''''''''''''''''''''''

                    strSearchExistingBasicPermLine = String.Empty
                    ' The NI key fills the inherit lists, kept apart from the plain-key lists so
                    ' the advanced search can store a separate row for each.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$SuccessNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$SuccessNI", strSearchExistingBasicPermLine)
                        If Not String.IsNullOrEmpty(strSearchExistingBasicPermLine) Then
                            Dim objExistingInheritedBasicPermList As New List(Of String)
                            objExistingInheritedBasicPermList = GetSeperatedBasicPermissions(strSearchExistingBasicPermLine)
                            If IsBasicPermission1(objExistingInheritedBasicPermList) Then

                                ' The four lists reach the advanced search in this order:
                                ' plain-key members, NI-key members, plain-key others, NI-key
                                ' others. The first pair becomes its base lists and the second
                                ' pair its extra lists.
                                For Each available In objExistingInheritedBasicPermList
                                    If BasicPermissions.Contains(available) Then
                                        If Not objExistingInheritList.Contains(available) Then
                                            objExistingInheritList.Add(available)
                                        End If
                                    ElseIf Not BasicPermissions.Contains(available) Then
                                        If Not objNonExistingInheritList.Contains(available) Then
                                            objNonExistingInheritList.Add(available)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If


                    '''''''''''''''''''''''''''''''''''advanced permissions'''''''''''''''''''''''''''''''''
                    SearchAllItemsForAuditAdvancedPermissions(objExistingAccessList, objExistingInheritList, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, SUCCESS, strShareName, strShareFolderName, strServerName, objectType, objNonExistingAccessList, objNonExistingInheritList)
                End If


                ' The failure pass reads the FAILURE key and the $FailureNI key into the audit
                ' lists and calls the advanced search with FAILURE in place of SUCCESS.
                If IsFailure Then
                    ''' search for Failure, 
                    ''''''''''''''''''''''''Base Permissions''''''''''''''''''''''''''''''''''''''''
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & FAILURE) Then
                        ' The buffer may still hold the success pass's NI line, but TryGetValue
                        ' replaces it here because the key is known to exist.
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & FAILURE, strSearchExistingBasicPermLine)
                        Dim objExistingAccessDenBasicPermList As New List(Of String)
                        objExistingAccessDenBasicPermList = GetSeperatedBasicPermissions(strSearchExistingBasicPermLine)
                        If IsBasicPermission1(objExistingAccessDenBasicPermList) Then
                            ' Same split as the success pass: members of BasicPermissions go to
                            ' objExistingAuditList, the rest go to objNonExistingAuditList, each
                            ' without duplicates.
                            For Each Denavailable In objExistingAccessDenBasicPermList
                                If BasicPermissions.Contains(Denavailable) Then
                                    If Not objExistingAuditList.Contains(Denavailable) Then
                                        objExistingAuditList.Add(Denavailable)
                                    End If
                                ElseIf Not BasicPermissions.Contains(Denavailable) Then
                                    If Not objNonExistingAuditList.Contains(Denavailable) Then
                                        objNonExistingAuditList.Add(Denavailable)
                                    End If
                                End If
                            Next
                        End If
                    End If
                    strSearchExistingBasicPermLine = String.Empty
                    ' The $FailureNI line fills the inherit audit lists, which reach the advanced
                    ' search as its second and fourth list arguments.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$FailureNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$FailureNI", strSearchExistingBasicPermLine)
                        If Not String.IsNullOrEmpty(strSearchExistingBasicPermLine) Then
                            Dim objExistingBasiDenyList As New List(Of String)
                            objExistingBasiDenyList = GetSeperatedBasicPermissions(strSearchExistingBasicPermLine)
                            If IsBasicPermission1(objExistingBasiDenyList) Then
                                For Each Denavailable In objExistingBasiDenyList
                                    If BasicPermissions.Contains(Denavailable) Then
                                        If Not objExistingAuditInheritList.Contains(Denavailable) Then
                                            objExistingAuditInheritList.Add(Denavailable)
                                        End If
                                    ElseIf Not BasicPermissions.Contains(Denavailable) Then
                                        If Not objNonExistingAuditInheritList.Contains(Denavailable) Then
                                            objNonExistingAuditInheritList.Add(Denavailable)
                                        End If
                                    End If
                                Next
                            End If
                        End If

                    End If

                    ''''''''''''''''''''''''''''''''''advanced permissions'''''''''''''''''''''''''''''''''
                    SearchAllItemsForAuditAdvancedPermissions(objExistingAuditList, objExistingAuditInheritList, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, FAILURE, strShareName, strShareFolderName, strServerName, objectType, objNonExistingAuditList, objNonExistingAuditInheritList)
                End If
                ' The all pass starts from fresh audit lists, so its rows carry only the all
                ' permissions, even when failure and all are both selected.
                If IsAll Then
                    objExistingAuditList = New List(Of String)
                    objNonExistingAuditList = New List(Of String)
                    objExistingAuditInheritList = New List(Of String)
                    objNonExistingAuditInheritList = New List(Of String)
                    ' search for ALL, 
                    ''''''''''''''''''''''''Basic Permissions'''''''''''''''''''''''''''''''''''''''
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALL) Then
                        ' With the failure pass also selected, the buffer holds an older line, and
                        ' TryGetValue overwrites it because the ALL key exists.
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALL, strSearchExistingBasicPermLine)
                        Dim objExistingAccessBaseAllPermList As New List(Of String)
                        objExistingAccessBaseAllPermList = GetSeperatedBasicPermissions(strSearchExistingBasicPermLine)
                        If IsBasicPermission1(objExistingAccessBaseAllPermList) Then
                            ' Example: if the ALL line splits to C and D with only C in
                            ' BasicPermissions, the all call gets [C] as its first list and [D] as
                            ' its third, whatever the failure pass found.
                            For Each allAvailable In objExistingAccessBaseAllPermList
                                If BasicPermissions.Contains(allAvailable) Then
                                    If Not objExistingAuditList.Contains(allAvailable) Then
                                        objExistingAuditList.Add(allAvailable)
                                    End If
                                ElseIf Not BasicPermissions.Contains(allAvailable) Then
                                    If Not objNonExistingAuditList.Contains(allAvailable) Then
                                        objNonExistingAuditList.Add(allAvailable)
                                    End If
                                End If
                            Next
                        End If

                    End If


                    strSearchExistingBasicPermLine = String.Empty
                    ' The $ALLNI line fills the inherit pair for the all pass in the same way as
                    ' the NI keys of the other passes.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$ALLNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$ALLNI", strSearchExistingBasicPermLine)
                        If Not String.IsNullOrEmpty(strSearchExistingBasicPermLine) Then
                            Dim objExistingBasicAllBasicPermList As New List(Of String)
                            objExistingBasicAllBasicPermList = GetSeperatedBasicPermissions(strSearchExistingBasicPermLine)
                            If IsBasicPermission1(objExistingBasicAllBasicPermList) Then
                                For Each allAvailable In objExistingBasicAllBasicPermList
                                    If BasicPermissions.Contains(allAvailable) Then
                                        If Not objExistingAuditInheritList.Contains(allAvailable) Then
                                            objExistingAuditInheritList.Add(allAvailable)
                                        End If
                                    ElseIf Not BasicPermissions.Contains(allAvailable) Then
                                        If Not objNonExistingAuditInheritList.Contains(allAvailable) Then
                                            objNonExistingAuditInheritList.Add(allAvailable)
                                        End If
                                    End If
                                Next
                            End If
                        End If

                    End If
                    '''''''''''''''''''''''''''''advanced permissions''''''''''''''''''''''''''''''''''
                    SearchAllItemsForAuditAdvancedPermissions(objExistingAuditList, objExistingAuditInheritList, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALL, strShareName, strShareFolderName, strServerName, objectType, objNonExistingAuditList, objNonExistingAuditInheritList)

                End If
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so an exception skips the later passes for this
            ' SID only, and the caller's loop goes on with its next key.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForPrincipalPermissions")
        End Try


    End Function
    ''' <summary>
    ''' search for audit permissions for advanced permissions
    ''' </summary>
    ''' <param name="PresentBaseInheritedPermissions">list of present base permissions</param>
    ''' <param name="PresentBaseNotInheritedPermissions">list of present not inherited base permissions</param>
    ''' <param name="HoldingAdvancePerms">dictionary of advanced permissions</param>
    ''' <param name="Username">user name</param>
    ''' <param name="strFolderPath">folderpath</param>
    ''' <param name="strCurrentSID">object SID</param>
    ''' <param name="InheritanceType">inheritance type</param>
    ''' <param name="strShareName">sharename</param>
    ''' <param name="strShareFolderName">sharefolder name</param>
    ''' <param name="strServerName">servername</param>
    ''' <param name="ObjectType">objecttype</param>
    ''' <remarks></remarks>
    Public Function SearchAllItemsForAuditAdvancedPermissions(
    ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String),
    ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String,
    ByVal strCurrentSID As String, ByVal InheritanceType As String,
    ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String,
    ByVal ObjectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String),
    ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean
        ' Stores the report rows for one SID and one pass. InheritanceType selects SUCCESS,
        ' FAILURE or ALL, and any other value stores nothing. Each case has two halves. The first
        ' uses the advanced line under the SID plus the pass constant and stores a row with YES
        ' and "I". The second uses the NI-suffixed line and stores a row with NO and NOTINHERITED.
        ' The three cases differ only in their keys and in the SUCCESS_ONLY, FAILURE_ONLY or
        ' ALL_ONLY marker handed to StoreCompactedPermissions.
        Dim lstAdvancedExistingInheritPerms As New List(Of String)
        Dim lstAdvancedExistingNotInheritPerms As New List(Of String)
        Dim strAdvancedPerms As String = String.Empty
        ' blnSuccess records that the first half already stored its row through the advanced
        ' match, and blnFail does the same for the second half, so the fallback after each half
        ' does not store that row again.
        Dim blnSuccess As Boolean = False
        Dim blnFail As Boolean = False
        Dim IsThis As Boolean = False
        Dim IsThisAndSubFolderAndFiles As Boolean = False
        Dim IsSubFoldersAndFiles As Boolean = False
        Try

            ' Mode 0 enables both halves, mode 1 only the first and mode 2 only the second. Any
            ' other mode leaves all three flags False, so no row is stored for any pass.
            If AuditReportInfoSelection.InheritanceMode = 0 Then
                IsThis = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 1 Then
                IsThisAndSubFolderAndFiles = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 2 Then
                IsSubFoldersAndFiles = True
            End If
            Select Case InheritanceType
                Case BuiltinReports.SUCCESS
                    ' The advanced match runs only when AdvancedPermissions has entries and the
                    ' dictionary holds a non-empty line for the key. SearchForEqualityPermissions
                    ' then fills the two advanced lists, which start empty.
                    If Me.AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.SUCCESS) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.SUCCESS, strAdvancedPerms)
                            If Not String.IsNullOrEmpty(strAdvancedPerms) Then
                                SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strAdvancedPerms, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms)

                                ''YES
                                If IsThis = True Or IsThisAndSubFolderAndFiles = True Then
                                    ' A row is stored when the first base list or the advanced
                                    ' non-inherited matches are non-empty. Example: mode 1, an
                                    ' empty base list and one advanced match store one row; with
                                    ' both empty nothing is stored here, and the fallback below
                                    ' stores nothing either.
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse lstAdvancedExistingNotInheritPerms.Count > 0 Then
                                        ' Every row gets all four base lists and both extra lists,
                                        ' whichever half stores it; only the advanced lists and
                                        ' the YES/"I" or NO/NOTINHERITED arguments tell the two
                                        ' rows apart.
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        blnSuccess = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Fallback for when the advanced step did not run (no advanced permissions, no
                    ' line, or an empty line) and the base list still has entries. The advanced
                    ' lists are then still empty. Example: mode 0, base list [A] and no advanced
                    ' line store exactly one row from here.
                    If IsThis = True Or IsThisAndSubFolderAndFiles = True Then
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If blnSuccess Then
                            ElseIf Not blnSuccess Then
                                StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If
                        End If
                    End If

                    ' Resetting the advanced lists and the line keeps the first half's matches out
                    ' of the NI row. It also means the NI fallback below stores empty advanced
                    ' lists.
                    lstAdvancedExistingNotInheritPerms.Clear()
                    lstAdvancedExistingInheritPerms.Clear()
                    strAdvancedPerms = String.Empty
                    If Me.AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$SuccessNI") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$SuccessNI", strAdvancedPerms)
                            If Not String.IsNullOrEmpty(strAdvancedPerms) Then
                                SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strAdvancedPerms, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms)
                                ' Mirrors the first half but checks
                                ' PresentBaseNotInheritedPermissions, which the per-principal
                                ' search fills from the NI-suffixed basic line.
                                If IsThis = True Or IsSubFoldersAndFiles = True Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse lstAdvancedExistingNotInheritPerms.Count > 0 Then
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.NO, ObjectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        blnFail = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If IsThis = True Or IsSubFoldersAndFiles = True Then
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            ' Same guard as the first half's fallback: the row is stored only if
                            ' the advanced step above did not already store it.
                            If Not blnFail Then
                                StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.NO, ObjectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If
                        End If
                    End If

                ' Repeats the success logic with the FAILURE and $FailureNI keys and FAILURE_ONLY
                ' as the marker. Only one case runs per call, so both flags are still False on
                ' entry.
                Case BuiltinReports.FAILURE

                    '' ''''''''''''''''''''failure'''''''''''''''''''''''''''''''''''''''''''''''''''''
                    If Me.AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.FAILURE) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.FAILURE, strAdvancedPerms)
                            If Not String.IsNullOrEmpty(strAdvancedPerms) Then

                                SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strAdvancedPerms, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms)
                                If IsThis = True Or IsThisAndSubFolderAndFiles = True Then
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse lstAdvancedExistingNotInheritPerms.Count > 0 Then
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        blnSuccess = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If IsThis = True Or IsThisAndSubFolderAndFiles = True Then
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If Not blnSuccess Then
                                StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If
                        End If
                    End If

                    ' Same reset as in the success case, so the FAILURE matches do not reach the
                    ' NI row.
                    lstAdvancedExistingNotInheritPerms.Clear()
                    lstAdvancedExistingInheritPerms.Clear()
                    strAdvancedPerms = String.Empty

                    If Me.AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$FailureNI") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$FailureNI", strAdvancedPerms)
                            If Not String.IsNullOrEmpty(strAdvancedPerms) Then
                                SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strAdvancedPerms, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms)
                                If IsThis = True Or IsSubFoldersAndFiles = True Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse lstAdvancedExistingNotInheritPerms.Count > 0 Then
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.NO, ObjectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        blnFail = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If IsThis = True Or IsSubFoldersAndFiles = True Then
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If Not blnFail Then
                                StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.NO, ObjectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If
                        End If
                    End If

                ' Same two halves again, with the ALL and $ALLNI keys and ALL_ONLY as the marker.
                Case BuiltinReports.ALL
                    If Me.AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.ALL) Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.ALL, strAdvancedPerms)
                            If Not String.IsNullOrEmpty(strAdvancedPerms) Then
                                SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strAdvancedPerms, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms)
                                If IsThis = True Or IsThisAndSubFolderAndFiles = True Then
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse lstAdvancedExistingNotInheritPerms.Count > 0 Then
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        blnSuccess = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If IsThis = True Or IsThisAndSubFolderAndFiles = True Then
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If Not blnSuccess Then
                                StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If
                        End If
                    End If

                    ' Same reset as in the other cases, before the $ALLNI lookup.
                    lstAdvancedExistingNotInheritPerms.Clear()
                    lstAdvancedExistingInheritPerms.Clear()
                    strAdvancedPerms = String.Empty

                    If Me.AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$ALLNI") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$ALLNI", strAdvancedPerms)
                            If Not String.IsNullOrEmpty(strAdvancedPerms) Then
                                SearchForEqualityPermissions(Me.AdvancedPermissions, strCurrentSID, strAdvancedPerms, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms)
                                If IsThis = True Or IsSubFoldersAndFiles = True Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse lstAdvancedExistingNotInheritPerms.Count > 0 Then
                                        StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.NO, ObjectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        blnFail = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If IsThis = True Or IsSubFoldersAndFiles = True Then
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If Not blnFail Then
                                StoreCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, lstAdvancedExistingNotInheritPerms, lstAdvancedExistingInheritPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.NO, ObjectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If
                        End If
                    End If

            End Select
        Catch ex As Exception
            ' An exception ends the rest of the case and is logged without rethrowing; nothing
            ' here undoes rows already handed to StoreCompactedPermissions.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAlItemsForAdvancedPermissions")
        End Try
    End Function

    ''' <summary>
    ''' searches whether base or advanded permissions exists or not for given SID
    ''' </summary>
    ''' <param name="SearchObjectSID">SearchObjectSID</param>
    ''' <returns>boolean value</returns>
    ''' <remarks></remarks>
    Public Function SearchAuditEntriesForAllPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal IsSuccess As Boolean, ByVal IsFailure As Boolean, ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal PrincipalobjectType As String, ByVal strFoldername As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObjectType As String) As Boolean
        ' Variant of the per-principal search that reads ALLOW and $AllowNI lines for the success
        ' pass and DENY and $DenyNI lines for the failure pass, then hands them to
        ' SearchForAuditAllAdvancedPermissions with SUCCESS or FAILURE. Unlike
        ' SearchAllItemsForAuditPrincipalPermissions, tokens are not split by BasicPermissions
        ' membership: every token of an accepted line is kept, minus repeats. There is no all
        ' pass, and an empty SID is logged instead of being skipped silently.
        Dim strSearchExistingAllLine As String = String.Empty
        Dim objExistingAccessList As New List(Of String)
        Dim objNonExistingAccessList As New List(Of String)
        Dim objExitingDenyList As New List(Of String)
        Dim objNonExitingDenyList As New List(Of String)

        Dim objExistingInheritList As New List(Of String)
        Dim objNonExistingInheritList As New List(Of String)
        Dim objExitingInheritDenyList As New List(Of String)
        Dim objNonExitingInheritDenyList As New List(Of String)

        Dim objExistingAuditList As New List(Of String)
        Try
            Dim strSearchExistingBasicPermLine As String = String.Empty
            If Not String.IsNullOrEmpty(SearchObjectSID) Then

                If IsSuccess Then

                    ''''''''''''''''''''Base Permissions/ Inherit''''''''''''''''''''''''''''''''''''

                    ''Existing accessenabled applies to this folder'''''''''''''''''''''''''''''''''''

                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW, strSearchExistingBasicPermLine)
                        If Not String.IsNullOrEmpty(strSearchExistingBasicPermLine) Then
                            Dim ExistingBasicPermList As New List(Of String)
                            ExistingBasicPermList = GetSeperatedBasicPermissions(strSearchExistingBasicPermLine)

                            ' Every token of an accepted ALLOW line goes to objExistingAccessList
                            ' in first-seen order. Example: tokens A, B, A give [A, B].
                            If IsBasicPermission1(ExistingBasicPermList) Then

                                For Each available In ExistingBasicPermList
                                    If Not objExistingAccessList.Contains(available) Then
                                        objExistingAccessList.Add(available)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ''Existing accessenabled applies to this folder and Subfolders and files'''''''''''''''''''''''''''''''''''

                    strSearchExistingBasicPermLine = String.Empty
                    ' The $AllowNI tokens are collected in objNonExistingAccessList, which becomes
                    ' the second list argument of the success call. objExistingInheritList and
                    ' objNonExistingInheritList stay empty and fill the last two list slots.
                    objNonExistingAccessList.Clear()
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$AllowNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$AllowNI", strSearchExistingBasicPermLine)
                        If Not String.IsNullOrEmpty(strSearchExistingBasicPermLine) Then
                            Dim objExistingInheritedBasicPermList As New List(Of String)
                            objExistingInheritedBasicPermList = GetSeperatedBasicPermissions(strSearchExistingBasicPermLine)
                            If IsBasicPermission1(objExistingInheritedBasicPermList) Then

                                For Each available In objExistingInheritedBasicPermList
                                    If Not objNonExistingAccessList.Contains(available) Then
                                        objNonExistingAccessList.Add(available)
                                    End If
                                Next
                            End If
                        End If
                    End If


                    '''''''''''''''''''''''''''''''''''advanced permissions'''''''''''''''''''''''''''''''''
                    SearchForAuditAllAdvancedPermissions(objExistingAccessList, objNonExistingAccessList, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, SUCCESS, strFoldername, strShareFolderName, strServerName, ItemObjectType, objExistingInheritList, objNonExistingInheritList)

                End If


                ' The failure pass fills objExitingDenyList from DENY and
                ' objExitingInheritDenyList from $DenyNI. objNonExitingDenyList and
                ' objNonExitingInheritDenyList are passed still empty.
                If IsFailure Then
                    ''Existing DENY enabled applies to this folder'''''''''''''''


                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY) Then
                        ' The buffer may still hold the $AllowNI line, but TryGetValue overwrites
                        ' it because the DENY key is known to exist.
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY, strSearchExistingBasicPermLine)
                        If Not String.IsNullOrEmpty(strSearchExistingBasicPermLine) Then
                            Dim objExistingDeyBasicPermList As New List(Of String)
                            objExistingDeyBasicPermList = GetSeperatedBasicPermissions(strSearchExistingBasicPermLine)
                            If IsBasicPermission1(objExistingDeyBasicPermList) Then
                                For Each available In objExistingDeyBasicPermList
                                    If Not objExitingDenyList.Contains(available) Then
                                        objExitingDenyList.Add(available)
                                    End If
                                Next

                            End If
                        End If
                    End If
                    strSearchExistingBasicPermLine = String.Empty

                    ''Existing  DENY binded applies to this folder and Subfolders and files


                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$DenyNI") Then
                        ' As with DENY, a line is used only when it is non-empty and
                        ' IsBasicPermission1 accepts its split tokens.
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$DenyNI", strSearchExistingBasicPermLine)
                        If Not String.IsNullOrEmpty(strSearchExistingBasicPermLine) Then
                            Dim objExistingInheritedBasicPermList As New List(Of String)
                            objExistingInheritedBasicPermList = GetSeperatedBasicPermissions(strSearchExistingBasicPermLine)
                            If IsBasicPermission1(objExistingInheritedBasicPermList) Then

                                For Each available In objExistingInheritedBasicPermList
                                    If Not objExitingInheritDenyList.Contains(available) Then
                                        objExitingInheritDenyList.Add(available)
                                    End If
                                Next
                            End If
                        End If
                    End If

                    '''''''''''''''''''''''''''''''''''advanced permissions'''''''''''''''''''''''''''''''''
                    SearchForAuditAllAdvancedPermissions(objExitingDenyList, objExitingInheritDenyList, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, FAILURE, strFoldername, strShareFolderName, strServerName, ItemObjectType, objNonExitingDenyList, objNonExitingInheritDenyList)
                End If
            Else
                ' An empty SID writes a fixed message to the log, and neither pass runs.
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")
            End If
        Catch ex As Exception
            ' Exceptions are logged and not rethrown, so the caller continues as if the search had
            ' finished.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditEntriesForAllPrincipalPermissions")
        End Try

    End Function
#End Region

#End Region
End Class
