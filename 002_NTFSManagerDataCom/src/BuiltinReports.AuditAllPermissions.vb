' Builds audit-report rows for one security identifier by pairing its basic audit permissions with
' expanded advanced permissions and passing each group to StoreCompactedPermissions.
' SearchAllItemsForAuditAllPrincipalPermissions reads basic permission strings from a dictionary
' keyed by the SID plus SUCCESS, FAILURE or ALL, optionally followed by NOTINHERITED. It splits
' those strings, removes duplicates, and calls SearchAllItemsForAuditAllAdvancedPermissions once
' per requested audit type. Both advanced-permission methods read the same key scheme from an
' advanced dictionary and expand the stored string through SearchForAllEqualityPermissions1
' against Me.AdvancedPermissions. They filter every write by
' AuditReportInfoSelection.InheritanceMode. For each audit type the inherited group is handled
' before the not-inherited group, and the shared scratch lists are cleared between the two.
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon
Partial Public Class BuiltinReports


    '' <summary>
    '' Function used to search all the advanced permissions 
    '' </summary>
    '' <param name="PresentBaseInheritedPermissions"></param>
    '' <param name="PresentBaseNotInheritedPermissions"></param>
    '' <param name="HoldingAdvancePerms"></param>
    '' <param name="Username"></param>
    '' <param name="strFolderPath"></param>
    '' <param name="strCurrentSID"></param>
    '' <param name="InheritanceType"></param>
    '' <param name="strShareName"></param>
    '' <param name="strShareFolderName"></param>
    '' <param name="strServerName"></param>
    '' <returns>bool</returns>
    '' <remarks>Search for the advanced permissions  of the Given SID and provides the necessary report to be generated</remarks>

    Public Function SearchForAuditAllAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String),
                                                          ByVal PresentBaseNotInheritedPermissions As List(Of String),
                                                          ByRef HoldingAdvancePerms As Dictionary(Of String, String),
                                                          ByVal Username As String, ByVal strFolderPath As String,
                                                          ByVal strCurrentSID As String,
                                                          ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String,
                                                          ByVal strServerName As String, ByVal ItemObejectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String),
                                                          ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean
        ' Scratch lists handed to SearchForAllEqualityPermissions1 and then on to
        ' StoreCompactedPermissions. The same two lists serve the inherited pass and the
        ' not-inherited pass of one audit type, which is why they are cleared between the passes.
        Dim addtionalInherited As New List(Of String)
        Dim addtionalNotInherited As New List(Of String)
        ' ReturnValue and AdvancedPermission are locals. AdvancedPermission receives the stored
        ' advanced string through TryGetValue and is reset to empty before the second lookup.
        Dim ReturnValue As Boolean
        Dim AdvancedPermission As String = String.Empty
        ' Written-flags for the two groups. Each is set only after a row for that group has been
        ' stored together with its expanded data, so the base-only fallback further down does not
        ' store the same group a second time.
        Dim pathIsThere As Boolean = False
        Dim pathnotIsThere As Boolean = False
        ' Mode flags derived from AuditReportInfoSelection.InheritanceMode. At most one of the
        ' three is True, and every write below is guarded by ShowAllMode Or the matching group
        ' flag.
        Dim inheritedMode As Boolean = False
        Dim NotinheritedMode As Boolean = False
        Dim ShowAllMode As Boolean = False
        Try

            'Seperating if the inheritance mode selected by the user
            If AuditReportInfoSelection.InheritanceMode = 0 Then
                ShowAllMode = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 1 Then
                inheritedMode = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 2 Then
                NotinheritedMode = True
            End If

            '' After seperating if the inheritance mode is selected handling the case for inheritance type = success/failure
            Select Case InheritanceType
                Case BuiltinReports.SUCCESS

                    ' Retrieving success  inherited permissions from the Inherited Permissions (Dictionary) Which we got previously
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.SUCCESS) Then
                        ' The key was just confirmed by ContainsKey, so this fills
                        ' AdvancedPermission. A stored Nothing or empty string is still rejected
                        ' by the next check and leaves the work to the fallback.
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.SUCCESS, AdvancedPermission)
                        If Not String.IsNullOrEmpty(AdvancedPermission) Then ' If permission is there 
                            ' First traversing the Base permissions to get the extra permissions for the advanced permissions
                            Call SearchForAllEqualityPermissions1(Me.AdvancedPermissions, strCurrentSID, AdvancedPermission, addtionalInherited, addtionalNotInherited)
                            ' The expansion runs whenever a non-empty advanced string exists, even
                            ' in mode 2. Its result is only stored when the inherited group is
                            ' wanted.
                            If ShowAllMode Or inheritedMode Then ' If showallmode or inherithed mode then first we write the inherited permissions
                                ' A row is stored when either the base inherited list or the
                                ' expanded list has entries. If both are empty, pathIsThere stays
                                ' False, and the fallback also finds nothing because it needs a
                                ' non-empty base list.
                                If PresentBaseInheritedPermissions.Count > 0 OrElse addtionalInherited.Count > 0 Then 'If presentbaseinherited permissions present then write the report
                                    ' The row is tagged SUCCESS_ONLY for the audit type, with YES
                                    ' and "I" marking the inherited group. Base, extra and
                                    ' expanded lists are all handed over together.
                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                                     strFolderPath, strServerName,
                                                                     addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                                     PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, YES,
                                                                     ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True) ' Write the report
                                    ' Once set, this flag makes the fallback condition below
                                    ' False, so exactly one inherited success row is stored per
                                    ' call.
                                    pathIsThere = True ' flag variable used to identify if the above written fro inherited is present in folder path
                                End If

                            End If

                        End If

                    End If
                    ' Writing the base level inherited permissions .If the base lever inherited permissions but not present in the folder path then writing the base level permissions in the grid level
                    If (ShowAllMode Or inheritedMode) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso pathIsThere = False Then
                        ' Fallback that stores base permissions only. It is reached only when the
                        ' key is missing or its string is empty, because with an expanded string,
                        ' a wanted inherited group and a non-empty base list the write above has
                        ' already run. The additional lists are therefore empty here. Example: key
                        ' absent and two base inherited entries give one row with empty additional
                        ' lists.
                        StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                         strFolderPath, strServerName,
                                                         addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                         PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, YES,
                                                         ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True) 'Write the report
                    End If

                    ' The not-inherited pass reuses the same lists and variable. Clearing them
                    ' here keeps the inherited expansion results out of the not-inherited row.
                    addtionalInherited.Clear()
                    addtionalNotInherited.Clear()
                    AdvancedPermission = String.Empty

                    ' Retrieving success  not inherited permissions from the Inherited Permissions (Dictionary) Which we got previously
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.SUCCESS & BuiltinReports.NOTINHERITED) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.SUCCESS & BuiltinReports.NOTINHERITED, AdvancedPermission)
                        If Not String.IsNullOrEmpty(AdvancedPermission) Then
                            ' First traversing the Base permissions to get the extra permissions for the advanced permissions
                            Call SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, AdvancedPermission, addtionalInherited, addtionalNotInherited)
                            ' Only modes 0 and 2 store the not-inherited group. The expansion
                            ' above has already run either way.
                            If ShowAllMode Or NotinheritedMode Then ' If showallmode or not inherited mode then we write the not inherited permissions
                                If PresentBaseNotInheritedPermissions.Count > 0 OrElse addtionalInherited.Count > 0 Then 'If presentbase not inherited permissions present then write the report
                                    ' The row is stored with NO and the NOTINHERITED tag so it is
                                    ' marked as not inherited, still under SUCCESS_ONLY.
                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                                     strFolderPath, strServerName,
                                                                    addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                                     PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, NO,
                                                                      ItemObejectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)  'write the report
                                    ' Suppresses the not-inherited fallback below for this call.
                                    pathnotIsThere = True ' flag variable used to identify if the above written fro not inherited is present in folder path

                                End If

                            End If

                        End If

                    End If
                    ' Writing the base level not inherited permissions .If the base lever not inherited permissions but not present in the folder path then writing the base level permissions in the grid level
                    If (ShowAllMode Or NotinheritedMode) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso pathnotIsThere = False Then
                        ' As with the inherited fallback, this runs only when no non-empty
                        ' advanced string was found for the not-inherited key, because a non-empty
                        ' base list would already have passed the write guard above. The
                        ' additional lists it passes are the cleared, empty ones.
                        StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                         strFolderPath, strServerName,
                                                         addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                         PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, NO,
                                                          ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True) 'write the report
                    End If
                    
                ' The following Case handles the case for Failure.
                Case BuiltinReports.FAILURE ' Similar Steps followed in Failure as succes
                    ' Failure mirrors the success steps but reads strCurrentSID & FAILURE and tags
                    ' rows FAILURE_ONLY. The written-flags are still False because only one case
                    ' runs per call.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.FAILURE) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.FAILURE, AdvancedPermission)



                        ' A stored Nothing or empty string skips expansion and leaves the failure
                        ' fallback to store base permissions only.
                        If Not String.IsNullOrEmpty(AdvancedPermission) Then

                            'expand the advanced permissions      
                            Call SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, AdvancedPermission, addtionalInherited, addtionalNotInherited)
                            ' Inherited failure rows are stored only in modes 0 and 1.
                            If ShowAllMode Or inheritedMode Then
                                If PresentBaseInheritedPermissions.Count > 0 OrElse addtionalInherited.Count > 0 Then
                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                                    strFolderPath, strServerName,
                                                                    addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                                     PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, YES,
                                                                      ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    ' Blocks the inherited failure fallback once a row with
                                    ' expanded data has been stored.
                                    pathIsThere = True
                                End If

                            End If

                        End If

                    End If

                    ' Base-only inherited failure row. It is reached only when no expansion took
                    ' place for the FAILURE key.
                    If (ShowAllMode Or inheritedMode) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso pathIsThere = False Then
                        StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                           strFolderPath, strServerName,
                                                           addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                           PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, YES,
                                                           ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If

                    ' Reset before the not-inherited failure pass so its expansion starts from
                    ' empty lists.
                    addtionalInherited.Clear()
                    addtionalNotInherited.Clear()
                    AdvancedPermission = String.Empty

                    ' Not-inherited failure entries are stored under strCurrentSID & FAILURE &
                    ' NOTINHERITED.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.FAILURE & BuiltinReports.NOTINHERITED) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.FAILURE & BuiltinReports.NOTINHERITED, AdvancedPermission)
                        If Not String.IsNullOrEmpty(AdvancedPermission) Then

                            'expand the advanced permissions    
                            Call SearchForAllEqualityPermissions1(AdvancedPermissions, strCurrentSID, AdvancedPermission, addtionalInherited, addtionalNotInherited)

                            ' Modes 0 and 2 only, matching the success not-inherited branch.
                            If ShowAllMode Or NotinheritedMode Then
                                If PresentBaseNotInheritedPermissions.Count > 0 OrElse addtionalInherited.Count > 0 Then

                                    ' Tagged FAILURE_ONLY with NO and NOTINHERITED.
                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                                    strFolderPath, strServerName,
                                                                    addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                                     PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, NO,
                                                                     ItemObejectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    ' Suppresses the not-inherited failure fallback below.
                                    pathnotIsThere = True
                                End If

                            End If

                        End If

                    End If

                    ' Base-only not-inherited failure row, stored only when no non-empty advanced
                    ' string existed for the key.
                    If (ShowAllMode Or NotinheritedMode) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso pathnotIsThere = False Then

                        StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                      strFolderPath, strServerName,
                                                      addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                      PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, NO,
                                                       ItemObejectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)

                    End If

            End Select


        Catch ex As Exception

            ' Any exception ends the method early, and the remaining writes for this call are
            ' skipped. The failure is only logged, using Err.Number and Err.Description, which the
            ' runtime fills when a Catch block handles an exception.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditallAdvancedPermissions")
        End Try
    End Function

    '' <summary>
    '' Function used to search all the basic and advanced permissions 
    '' </summary>
    '' <returns>bool</returns>
    '' <remarks>Search for the permissions  of the Given SID and provides the necessary report to be generated</remarks>
    Public Function SearchAllItemsForAuditAllPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String),
                                         ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String),
                                         ByVal IsSuccess As Boolean,
                                         ByVal IsFailure As Boolean,
                                         ByVal SearchObjectSID As String, ByVal strUserName As String,
                                         ByVal strFolderpath As String, ByVal strShareName As String,
                                         ByVal strShareFolderName As String, ByVal strServerName As String, ByVal objectType As String, ByVal IsAll As Boolean) As Boolean
        ' Holds each looked-up basic permission string. A found key overwrites it through
        ' TryGetValue, and it is set back to empty before each not-inherited lookup.
        Dim ExistingPermissions As String = String.Empty

        ' Lists to Store basic  permissions of a particular SID & Access Type Key
        Dim SuccessBasic As New List(Of String)
        ' Collected basic permissions per audit type and group, passed on as the base lists of the
        ' advanced search. The ALL pass reuses the two failure lists after clearing them.
        Dim SuccessNotInheritedBasic As New List(Of String)
        ' Extra-permission lists passed straight through to the advanced search. No entries are
        ' added to them in this method.
        Dim SuccessExtPermissionList As New List(Of String)
        Dim SuccessNotInheritedExtPermissionList As New List(Of String)
        Dim FailureBasic As New List(Of String)
        Dim FailureNotInheritedBasic As New List(Of String)
        Dim FailureExtPermissionList As New List(Of String)
        Dim FailureNotInheritedExtPermissionList As New List(Of String)

        Try
            ' Without a SID no key can be built, so nothing is looked up or stored for this call.
            If Not String.IsNullOrEmpty(SearchObjectSID) Then

                ' Temporary holders for the split result of each lookup. Each one is replaced by
                ' the list that GetSeperatedBasicPermissions returns.
                Dim InitialBasicPermisions As List(Of String)
                Dim InitialNotInheritedPermisions As List(Of String)
                Dim FailureBasicPermisions As List(Of String)
                Dim FailureNotInheritedPermisions As List(Of String)
                Dim AllBasicPermisions As List(Of String)
                Dim AllNotInheritedPermisions As List(Of String)

                ' The three audit types are processed independently, in the order success,
                ' failure, all. Each ends in its own call to
                ' SearchAllItemsForAuditAllAdvancedPermissions with the matching type.
                If IsSuccess = True Then
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.SUCCESS) Then ' Check whether the basics permissions collection contains the particular SID and successBasic Collection as key
                        ' The dictionary stores one string per key. GetSeperatedBasicPermissions
                        ' turns it into a list of separate permissions.
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.SUCCESS, ExistingPermissions) ' If contains key then get the permission for the particular key
                        If Not String.IsNullOrEmpty(ExistingPermissions) Then ' Checking the existing permissions is null if it is not null then storing the existing permisions in the collectio SuccessBasic
                            InitialBasicPermisions = New List(Of String)
                            InitialBasicPermisions = _
                               GetSeperatedBasicPermissions(ExistingPermissions)

                            ' Entries are copied only when IsBasicPermission1 accepts the whole
                            ' split list. Otherwise SuccessBasic stays empty for this key.
                            If IsBasicPermission1(InitialBasicPermisions) Then
                                For Each per As String In InitialBasicPermisions
                                    ' The Contains check before Add removes duplicates, so a split
                                    ' list of A, B, A leaves SuccessBasic holding A and B in
                                    ' first-seen order.
                                    If Not SuccessBasic.Contains(per) Then
                                        SuccessBasic.Add(per)
                                    End If

                                Next
                            End If

                        End If

                    End If

                    ' Reset between lookups so the inherited success string is not carried into
                    ' the not-inherited step.
                    ExistingPermissions = String.Empty ' setting the existing success permissions null
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.SUCCESS & BuiltinReports.NOTINHERITED) Then 'check whether the basicspermissions collection contains key for the particular SID and Not Inheritedsuccess Basic
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.SUCCESS & BuiltinReports.NOTINHERITED, ExistingPermissions)
                        If Not String.IsNullOrEmpty(ExistingPermissions) Then
                            InitialNotInheritedPermisions = New List(Of String)
                            InitialNotInheritedPermisions = _
                               GetSeperatedBasicPermissions(ExistingPermissions)

                            ' Same acceptance and de-duplication rule, applied to the
                            ' not-inherited success list.
                            If IsBasicPermission1(InitialNotInheritedPermisions) Then
                                For Each per As String In InitialNotInheritedPermisions
                                    If Not SuccessNotInheritedBasic.Contains(per) Then
                                        SuccessNotInheritedBasic.Add(per)
                                    End If

                                Next
                            End If

                        End If

                    End If
                    ' Called even when both basic lists are empty, because the advanced search
                    ' still checks the advanced dictionary for this SID. Its base-only fallbacks
                    ' store nothing when the base lists are empty.
                    SearchAllItemsForAuditAllAdvancedPermissions(SuccessBasic, SuccessNotInheritedBasic, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.SUCCESS,
                                                          strShareName, strShareFolderName, strServerName, objectType, SuccessExtPermissionList,
                                                          SuccessNotInheritedExtPermissionList)



                End If

                '*********  FAILURE PERMISSIONS CALCULATION *******************'

                If IsFailure = True Then
                    ' Both lists are still empty here on first use, and clearing keeps the failure
                    ' pass independent of earlier steps.
                    FailureBasic.Clear()
                    FailureNotInheritedBasic.Clear()
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.FAILURE) Then
                        ' Same split, validate and de-duplicate steps as the success branch, keyed
                        ' by SearchObjectSID & FAILURE.
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.FAILURE, ExistingPermissions)
                        FailureBasicPermisions = New List(Of String)
                        FailureBasicPermisions = _
                           GetSeperatedBasicPermissions(ExistingPermissions)

                        If IsBasicPermission1(FailureBasicPermisions) Then
                            For Each per As String In FailureBasicPermisions
                                If Not FailureBasic.Contains(per) Then
                                    FailureBasic.Add(per)
                                End If

                            Next
                        End If



                    End If


                    ' Reset before the not-inherited failure lookup.
                    ExistingPermissions = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.FAILURE & BuiltinReports.NOTINHERITED) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.FAILURE & BuiltinReports.NOTINHERITED, ExistingPermissions)
                        If Not String.IsNullOrEmpty(ExistingPermissions) Then

                            FailureNotInheritedPermisions = New List(Of String)
                            FailureNotInheritedPermisions = _
                               GetSeperatedBasicPermissions(ExistingPermissions)

                            ' Entries are copied only when IsBasicPermission1 accepts the list,
                            ' again skipping duplicates.
                            If IsBasicPermission1(FailureNotInheritedPermisions) Then
                                For Each per As String In FailureNotInheritedPermisions
                                    If Not FailureNotInheritedBasic.Contains(per) Then
                                        FailureNotInheritedBasic.Add(per)
                                    End If

                                Next
                            End If

                        End If

                    End If

                    ' FAILURE as the audit type makes the advanced search take its failure case
                    ' and tag rows FAILURE_ONLY.
                    SearchAllItemsForAuditAllAdvancedPermissions(FailureBasic, FailureNotInheritedBasic, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.FAILURE,
                                                              strShareName, strShareFolderName, strServerName, objectType, FailureExtPermissionList,
                                                              FailureNotInheritedExtPermissionList)


                End If

                ' ALL reuses FailureBasic and FailureNotInheritedBasic. The Clear calls drop the
                ' entries the failure pass left in them, which would otherwise be reported again
                ' under ALL.
                If IsAll = True Then
                    FailureBasic.Clear()
                    FailureNotInheritedBasic.Clear()
                    ' Keys for this pass are SearchObjectSID & ALL and SearchObjectSID & ALL &
                    ' NOTINHERITED.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.ALL) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.ALL, ExistingPermissions)
                        AllBasicPermisions = New List(Of String)
                        AllBasicPermisions = _
                           GetSeperatedBasicPermissions(ExistingPermissions)

                        ' Accepted entries go into FailureBasic, which now holds only ALL
                        ' permissions after the Clear above.
                        If IsBasicPermission1(AllBasicPermisions) Then
                            For Each per As String In AllBasicPermisions
                                If Not FailureBasic.Contains(per) Then
                                    FailureBasic.Add(per)
                                End If

                            Next
                        End If


                    End If


                    ' Reset before the not-inherited ALL lookup.
                    ExistingPermissions = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.ALL & BuiltinReports.NOTINHERITED) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.ALL & BuiltinReports.NOTINHERITED, ExistingPermissions)
                        If Not String.IsNullOrEmpty(ExistingPermissions) Then
                            AllNotInheritedPermisions = New List(Of String)
                            AllNotInheritedPermisions = _
                               GetSeperatedBasicPermissions(ExistingPermissions)

                            ' The not-inherited ALL entries land in FailureNotInheritedBasic, with
                            ' duplicates skipped.
                            If IsBasicPermission1(AllNotInheritedPermisions) Then
                                For Each per As String In AllNotInheritedPermisions
                                    If Not FailureNotInheritedBasic.Contains(per) Then
                                        FailureNotInheritedBasic.Add(per)
                                    End If

                                Next
                            End If

                        End If

                    End If
                    ' ALL as the audit type routes the advanced search to its ALL case, which tags
                    ' rows ALL_ONLY.
                    SearchAllItemsForAuditAllAdvancedPermissions(FailureBasic, FailureNotInheritedBasic, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.ALL,
                                                              strShareName, strShareFolderName, strServerName, objectType, FailureExtPermissionList,
                                                              FailureNotInheritedExtPermissionList)
                End If
            End If
        Catch ex As Exception
            ' Any exception stops the remaining audit types for this SID and is only logged.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForPrincipalPermissions")

        End Try

    End Function

    '' <summary>
    '' Function used to search all the advanced permissions 
    '' </summary>
    '' <param name="PresentBaseInheritedPermissions"></param>
    '' <param name="PresentBaseNotInheritedPermissions"></param>
    '' <param name="HoldingAdvancePerms"></param>
    '' <param name="Username"></param>
    '' <param name="strFolderPath"></param>
    '' <param name="strCurrentSID"></param>
    '' <param name="InheritanceType"></param>
    '' <param name="strShareName"></param>
    '' <param name="strShareFolderName"></param>
    '' <param name="strServerName"></param>
    '' <returns>bool</returns>
    '' <remarks>Search for the advanced permissions  of the Given SID and provides the necessary report to be generated</remarks>
    Public Function SearchAllItemsForAuditAllAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), _
                                                         ByVal PresentBaseNotInheritedPermissions As List(Of String), _
                                                         ByRef HoldingAdvancePerms As Dictionary(Of String, String), _
                                                         ByVal Username As String, ByVal strFolderPath As String, _
                                                         ByVal strCurrentSID As String, _
                                                         ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, _
                                                         ByVal strServerName As String, ByVal ObjectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String), _
                                                         ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean
        ' Scratch lists for SearchForAllEqualityPermissions1, shared by both passes of the one
        ' case that runs, and cleared in between.
        Dim addtionalInherited As New List(Of String)
        Dim addtionalNotInherited As New List(Of String)
        Dim ReturnValue As Boolean
        Dim AdvancedPermission As String = String.Empty
        ' Written-flags for the inherited and not-inherited groups, playing the same role as
        ' pathIsThere and pathnotIsThere in SearchForAuditAllAdvancedPermissions. They start False
        ' on every call.
        Dim inheritanceModeAllowed As Boolean = False
        Dim noninheritedMode As Boolean = False
        Dim ShowAllMode As Boolean = False
        Dim inheritedMode As Boolean = False
        ' Mode flags from AuditReportInfoSelection.InheritanceMode, using the same 0, 1, 2 mapping
        ' as SearchForAuditAllAdvancedPermissions. Any other mode stores nothing.
        Dim NotinheritedMode As Boolean = False
        Try

            If AuditReportInfoSelection.InheritanceMode = 0 Then
                ShowAllMode = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 1 Then
                inheritedMode = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 2 Then
                NotinheritedMode = True
            End If

            ' SUCCESS, FAILURE and ALL each have a case. Any other value stores nothing.
            Select Case InheritanceType
                Case BuiltinReports.SUCCESS
                    ' The inherited success entry is keyed by strCurrentSID & SUCCESS.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.SUCCESS) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.SUCCESS, AdvancedPermission)
                        If Not String.IsNullOrEmpty(AdvancedPermission) Then

                            'expand the advanced permissions            
                            Call SearchForAllEqualityPermissions1(Me.AdvancedPermissions, strCurrentSID, AdvancedPermission, addtionalInherited, addtionalNotInherited)
                            ' Inherited rows are stored only in modes 0 and 1, although the
                            ' expansion above runs in every mode.
                            If ShowAllMode Or inheritedMode Then
                                ' A row is stored when either the base inherited list or the
                                ' expanded list has entries.
                                If PresentBaseInheritedPermissions.Count > 0 OrElse addtionalInherited.Count > 0 Then
                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                                    strFolderPath, strServerName,
                                                                    addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                                    PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, YES,
                                                                    ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    ' Prevents the fallback below from storing a second inherited
                                    ' success row.
                                    inheritanceModeAllowed = True

                                End If
                            End If

                        End If

                    End If
                    ' Because the outer condition already requires inheritanceModeAllowed to be
                    ' False, only the Else branch can run. It is reached only when no non-empty
                    ' advanced string was found for the key, so the additional lists are empty.
                    If (ShowAllMode Or inheritedMode) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso Not inheritanceModeAllowed Then
                        If inheritanceModeAllowed Then

                        Else
                            StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                           strFolderPath, strServerName,
                                                           addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                           PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, YES,
                                                           ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If

                    End If

                    ' Clearing keeps the inherited expansion out of the not-inherited success row.
                    addtionalInherited.Clear()
                    addtionalNotInherited.Clear()
                    AdvancedPermission = String.Empty


                    ' The not-inherited success entry is keyed by strCurrentSID & SUCCESS &
                    ' NOTINHERITED.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.SUCCESS & BuiltinReports.NOTINHERITED) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.SUCCESS & BuiltinReports.NOTINHERITED, AdvancedPermission)
                        If Not String.IsNullOrEmpty(AdvancedPermission) Then

                            'expand the advanced permissions
                            Call SearchForAllEqualityPermissions1(Me.AdvancedPermissions, strCurrentSID, AdvancedPermission, addtionalInherited, addtionalNotInherited)
                            ' Not-inherited rows are stored only in modes 0 and 2.
                            If ShowAllMode Or NotinheritedMode Then
                                If PresentBaseNotInheritedPermissions.Count > 0 OrElse addtionalInherited.Count > 0 Then

                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                                    strFolderPath, strServerName,
                                                                    addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                                    PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, NO,
                                                                   ObjectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    ' Suppresses the not-inherited fallback below.
                                    noninheritedMode = True

                                End If
                            End If

                        End If

                    End If
                    ' Base-only not-inherited success row, stored only when no non-empty advanced
                    ' string existed for the key.
                    If (ShowAllMode Or NotinheritedMode) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso Not noninheritedMode Then

                        StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                       strFolderPath, strServerName,
                                                       addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                       PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, NO,
                                                      ObjectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)

                    End If


                    '*********  FAILURE PERMISSIONS CALCULATION AFTER DISPLAYING OF SUCCESS PERMISSION AREA *******************'

                Case BuiltinReports.FAILURE

                    ' Failure repeats the two passes with strCurrentSID & FAILURE, tagging rows
                    ' FAILURE_ONLY.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.FAILURE) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.FAILURE, AdvancedPermission)


                        If Not String.IsNullOrEmpty(AdvancedPermission) Then

                            'expand the advanced permissions            
                            Call SearchForAllEqualityPermissions1(Me.AdvancedPermissions, strCurrentSID, AdvancedPermission, addtionalInherited, addtionalNotInherited)
                            ' Modes 0 and 1 only.
                            If ShowAllMode Or inheritedMode Then
                                If PresentBaseInheritedPermissions.Count > 0 OrElse addtionalInherited.Count > 0 Then
                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                                   strFolderPath, strServerName,
                                                                   addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                                   PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, YES,
                                                                   ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    ' Blocks the inherited failure fallback.
                                    inheritanceModeAllowed = True
                                End If
                            End If

                        End If

                    End If

                    ' Base-only inherited failure row. It is reached only without an expansion for
                    ' the FAILURE key.
                    If (ShowAllMode Or inheritedMode) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso Not inheritanceModeAllowed Then

                        StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                        strFolderPath, strServerName,
                                                        addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                        PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, YES,
                                                        ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                    End If

                    ' Reset before the not-inherited failure pass.
                    addtionalInherited.Clear()
                    addtionalNotInherited.Clear()
                    AdvancedPermission = String.Empty


                    ' Looked up under strCurrentSID & FAILURE & NOTINHERITED.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.FAILURE & BuiltinReports.NOTINHERITED) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.FAILURE & BuiltinReports.NOTINHERITED, AdvancedPermission)
                        If Not String.IsNullOrEmpty(AdvancedPermission) Then

                            'expand the advanced permissions     
                            Call SearchForAllEqualityPermissions1(Me.AdvancedPermissions, strCurrentSID, AdvancedPermission, addtionalInherited, addtionalNotInherited)
                            ' Modes 0 and 2 only.
                            If ShowAllMode Or NotinheritedMode Then
                                If PresentBaseNotInheritedPermissions.Count > 0 OrElse addtionalInherited.Count > 0 Then

                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                                   strFolderPath, strServerName,
                                                                   addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                                   PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, NO,
                                                                   ObjectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    ' Suppresses the not-inherited failure fallback.
                                    noninheritedMode = True

                                End If
                            End If

                        End If

                    End If


                    ' Base-only not-inherited failure row, stored with NO and the NOTINHERITED
                    ' tag.
                    If (ShowAllMode Or NotinheritedMode) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso Not noninheritedMode Then

                        StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                      strFolderPath, strServerName,
                                                      addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                      PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, NO,
                                                      ObjectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)

                    End If


                    '*********  END OF FAILURE PERMISSIONS CALCULATION *******************'

                Case BuiltinReports.ALL

                    ' The ALL case follows the same two passes with the keys strCurrentSID & ALL
                    ' and strCurrentSID & ALL & NOTINHERITED, tagging rows ALL_ONLY.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.ALL) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.ALL, AdvancedPermission)
                        If Not String.IsNullOrEmpty(AdvancedPermission) Then

                            'expand the advanced permissions            
                            Call SearchForAllEqualityPermissions1(Me.AdvancedPermissions, strCurrentSID, AdvancedPermission, addtionalInherited, addtionalNotInherited)
                            ' Modes 0 and 1 only.
                            If ShowAllMode Or inheritedMode Then
                                If PresentBaseInheritedPermissions.Count > 0 OrElse addtionalInherited.Count > 0 Then
                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                                   strFolderPath, strServerName,
                                                                   addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                                   PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, YES,
                                                                   ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    ' Blocks the inherited ALL fallback.
                                    inheritanceModeAllowed = True
                                End If
                            End If

                        End If

                    End If

                    ' Base-only inherited ALL row. It is reached only when no non-empty advanced
                    ' string existed for the ALL key.
                    If (ShowAllMode Or inheritedMode) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso Not inheritanceModeAllowed Then

                        StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                        strFolderPath, strServerName,
                                                        addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                        PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, YES,
                                                        ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)

                    End If

                    ' Reset before the not-inherited ALL pass so it starts from empty lists.
                    addtionalInherited.Clear()
                    addtionalNotInherited.Clear()
                    AdvancedPermission = String.Empty

                    ' Looked up under strCurrentSID & ALL & NOTINHERITED.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.ALL & BuiltinReports.NOTINHERITED) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.ALL & BuiltinReports.NOTINHERITED, AdvancedPermission)
                        If Not String.IsNullOrEmpty(AdvancedPermission) Then

                            'expand the advanced permissions
                            Call SearchForAllEqualityPermissions1(Me.AdvancedPermissions, strCurrentSID, AdvancedPermission, addtionalInherited, addtionalNotInherited)
                            ' Modes 0 and 2 only.
                            If ShowAllMode Or NotinheritedMode Then
                                If PresentBaseNotInheritedPermissions.Count > 0 OrElse addtionalInherited.Count > 0 Then
                                    StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                                   strFolderPath, strServerName,
                                                                   addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                                   PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, NO,
                                                                   ObjectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    ' Suppresses the not-inherited ALL fallback.
                                    noninheritedMode = True

                                End If
                            End If

                        End If

                    End If

                    ' Base-only not-inherited ALL row, stored with NO and the NOTINHERITED tag.
                    If (ShowAllMode Or NotinheritedMode) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso Not noninheritedMode Then

                        StoreCompactedPermissions(Username, strShareName, strShareFolderName,
                                                     strFolderPath, strServerName,
                                                     addtionalInherited, addtionalNotInherited, PresentBaseInheritedPermissions,
                                                     PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, NO,
                                                     ObjectType, BuiltinReports.NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)

                    End If
            End Select ''** Selct Case


        Catch ex As Exception

            ' Any exception skips the rest of this case and is only logged, under this method's
            ' label.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAlItemsForAlAdvancedPermissions")
        End Try
    End Function

End Class
