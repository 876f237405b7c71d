' Works out which permissions a selected account effectively holds on a file by merging the allow
' and deny entries of the groups it belongs to into the account's own entries. Directory lookups
' walk WinNT and LDAP group membership, recursing into nested groups and recording the chain of
' group names passed through. Small string helpers split DOMAIN\name or DOMAIN/name forms and test
' whether a name refers to the domain, the built-in container or the assigned server.
' GetSpecificUsersEffectivePermissionFromDictionary drives the merge and hands each result to the
' store routines, while GetSelectedAccounts supplies the accounts chosen for the current report.
' Every method except IsUserMemberOfGroup catches errors and logs them through the shared logger
' instead of raising, so callers get False, empty strings or partial results.
Imports System.DirectoryServices
Imports NTFSManagerCommon
Imports AppConstants

''' <summary>
'''  Class will help to get the required permission for the given account
''' 
''' </summary>
''' <remarks></remarks>
Partial Public Class BuiltinReports

    ''' <summary>
    ''' Folds the permission text of one identity (usually a group or well-known SID) into an owner
    ''' account's entries in dictAllowPermissionList. The four suffixes ALLOW, "$AllowNI", DENY and
    ''' "$DenyNI" are each handled the same way. The identity's text comes first and the owner's
    ''' existing text follows. For example, "Read;" under the group plus "Write;" under the account
    ''' gives "Read;Write;" under the account.
    ''' </summary>
    Private Sub AddPermissionToList(ByRef strIdentityReference As String, ByRef strOwnerName As String, ByRef dictOwnerAllowList As Dictionary(Of String, String), ByRef dictAllowPermissionList As Dictionary(Of String, String))
        Dim strAllowList As String = String.Empty
        Dim sbAllowList As New System.Text.StringBuilder

        Dim strDenyList As String = String.Empty
        Dim sbDenyList As New System.Text.StringBuilder

        Dim strOwnerAllowList As String = String.Empty
        Dim strOwnerDenyList As String = String.Empty
        Try
            ' A missing key leaves the out value as Nothing, and appending Nothing adds no
            ' characters, so an absent entry contributes nothing instead of failing.
            dictOwnerAllowList.TryGetValue(strIdentityReference & BuiltinReports.ALLOW, strAllowList)
            sbAllowList.Append(strAllowList)
            dictAllowPermissionList.TryGetValue(strOwnerName & BuiltinReports.ALLOW, strOwnerAllowList)
            sbAllowList.Append(strOwnerAllowList)
            ' The owner key is written even when both sources were missing, so after this call all
            ' four suffixed keys exist for the owner, possibly holding empty strings.
            dictAllowPermissionList(strOwnerName & BuiltinReports.ALLOW) = sbAllowList.ToString()
            ' Clearing the builder and both strings keeps text from the ALLOW pass out of the
            ' "$AllowNI" pass that reuses them.
            sbAllowList.Length = 0
            strOwnerAllowList = ""
            strAllowList = ""

            ' Same merge for the "$AllowNI" key. It is kept apart from the plain ALLOW text so the
            ' two never mix.
            dictOwnerAllowList.TryGetValue(strIdentityReference & "$AllowNI", strAllowList)
            sbAllowList.Append(strAllowList)
            dictAllowPermissionList.TryGetValue(strOwnerName & "$AllowNI", strOwnerAllowList)
            sbAllowList.Append(strOwnerAllowList)
            dictAllowPermissionList(strOwnerName & "$AllowNI") = sbAllowList.ToString()
            sbAllowList.Length = 0
            strOwnerAllowList = ""
            strAllowList = ""

            ' Deny text uses its own builder but follows the same identity-then-owner order.
            dictOwnerAllowList.TryGetValue(strIdentityReference & BuiltinReports.DENY, strDenyList)
            sbDenyList.Append(strDenyList)
            dictAllowPermissionList.TryGetValue(strOwnerName & BuiltinReports.DENY, strOwnerDenyList)
            sbDenyList.Append(strOwnerDenyList)
            dictAllowPermissionList(strOwnerName & BuiltinReports.DENY) = sbDenyList.ToString()
            sbDenyList.Length = 0

            strDenyList = ""
            strOwnerDenyList = ""

            dictOwnerAllowList.TryGetValue(strIdentityReference & "$DenyNI", strDenyList)
            sbDenyList.Append(strDenyList)
            dictAllowPermissionList.TryGetValue(strOwnerName & "$DenyNI", strOwnerDenyList)
            sbDenyList.Append(strOwnerDenyList)
            dictAllowPermissionList(strOwnerName & "$DenyNI") = sbDenyList.ToString()
        Catch ex As Exception
            ' An exception here stops the remaining suffix passes, so earlier suffixes stay merged
            ' and later ones do not.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "AddPermissionTolist")
        Finally
            sbAllowList = Nothing
            strAllowList = Nothing
            sbDenyList = Nothing
            strDenyList = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Binds to the WinNT object for strUserName and goes through its "members". For every member
    ''' whose schema class is Group, it asks whether strGroupName is a direct member of that group.
    ''' If not, it descends: local groups through IsNestedGroupMember, all other groups through
    ''' GetUserMembershipFromDCgroups. It stops at the first hit and appends "-&gt;name" links to
    ''' strGroupValue along the way.
    ''' </summary>
    Private Function IsUserMemberOfGroup(ByVal strUserName As String, ByVal strGroupName As String, ByRef strGroupValue As String) As Boolean
        Dim objGroup As DirectoryEntry
        Dim objResult As Object
        Dim bfound As Boolean = False
        Dim strPath As String
        Dim objMember As Object
        Dim strMember As String = "WinNT://"

        ' With Resume Next, any failing directory call simply moves on to the following statement.
        ' If Invoke("members") fails, objResult stays Nothing, the loop is skipped and the
        ' function returns False.
        On Error Resume Next

        If (IsPathOnServer(strUserName, AssignedServerName) = False) Then
            objGroup = New DirectoryEntry(strMember & AssignedServerName & "/" & strUserName)
        Else
            objGroup = New DirectoryEntry(strMember & strUserName)
        End If

        objResult = objGroup.Invoke("members")
        If Not (objResult Is Nothing) Then
            For Each objMember In objResult
                ' The previous entry is disposed before objGroup is rebound to the next member, so
                ' only one DirectoryEntry is held open at a time.
                objGroup.Dispose()
                objGroup = New DirectoryEntry(objMember)
                If (objGroup.SchemaClassName = "Group") Then


                    strGroupName = Trim(strGroupName.Replace(strMember, ""))
                    Dim strTemp As String = strMember & strGroupName
                    strTemp = strTemp.Replace("\", "/")
                    Dim ret As Object = objGroup.Invoke("ismember", strTemp)
                    ' A direct hit records only this group's name in the chain. Nested hits leave
                    ' chain building to the helper that found them.
                    If (ret = True) Then
                        bfound = True
                        strGroupValue = strGroupValue & "->" & objGroup.Name
                        Exit For
                    Else
                        strPath = String.Empty
                        strPath = objGroup.Path
                        strPath = Trim(strPath.Replace(strMember, ""))
                        ' The member path without its scheme decides the route: local groups are
                        ' checked with the WinNT nested check, others through the domain
                        ' controller lookup.
                        If IsLocalGroup(strPath) Then
                            If IsNestedGroupMember(strPath, strGroupName, strGroupValue) Then
                                bfound = True
                                Exit For
                            End If
                        Else
                            strPath = strPath.Replace("/", "\")
                            strGroupName = strGroupName.Replace("/", "\")
                            bfound = GetUserMembershipFromDCgroups(strPath, strGroupName, strGroupValue)
                            If bfound Then Exit For
                        End If
                    End If
                End If
            Next
        End If

        objGroup.Dispose()
        'Return Value
        Return bfound
    End Function
    ''' <summary>
    ''' Returns in onlyname the part after the first separator, checking "/" before "\". Examples:
    ''' "DOM/Admins" gives "Admins", "DOM\Admins" gives "Admins", "Admins" gives "Admins", and
    ''' "A/B/C" gives "B/C". An empty groupname leaves onlyname empty.
    ''' </summary>
    Public Sub GetGroupName(ByRef groupname As String, ByRef onlyname As String)
        ' Parameter["groupname"] Contains String
        '   or (Domain\Groupname) 
        'Parameter["onlyname"]  Contains Groupname
        '   Contains Only Group

        Dim strValue As String = String.Empty
        Dim str As String
        Dim str1, str2 As String
        str = String.Empty

        str1 = "/"
        str2 = "\"
        Dim place1, place2 As Integer

        place1 = 0
        place2 = 0

        Try
            onlyname = String.Empty
            strValue = groupname
            str = onlyname
            If Not strValue = "" Then
                'Locate the string "/" in the given string.
                place1 = InStr(1, strValue, str1, CompareMethod.Text)
                ' InStr returns 0 when there is no "/", so Mid starts at position 1 and returns
                ' the whole string unchanged.
                str = Mid((strValue), place1 + 1)
                ' An unchanged result means there was no "/", so the name is split on the first
                ' "\" instead. With no separator at all, the full string is returned.
                If (String.Compare(str, groupname) = 0) Then
                    str = String.Empty
                    place2 = InStr(1, strValue, str2, CompareMethod.Text)
                    str = Mid((strValue), place2 + 1)
                    onlyname = str
                Else
                    onlyname = str
                End If
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupName")
        End Try
    End Sub

    ''' <summary>
    ''' Returns in onlyname the part before the first separator, the holder of the group, or the
    ''' whole name when there is none. Examples: "DOM\Admins" gives "DOM", "SRV/Users" gives "SRV",
    ''' "Admins" gives "Admins".
    ''' </summary>
    Public Sub GetGroupHolder(ByRef groupname As String, ByRef onlyname As String)
        ' Parameter["groupname"] Contains String
        '   or (Domain\Groupname) 
        'Parameter["onlyname"]  Contains Groupname
        '   Contains Only Group

        Dim strValue As String = String.Empty
        Dim str As String
        Dim str1, str2 As String
        str = String.Empty

        str1 = "/"
        str2 = "\"
        Dim place1, place2 As Integer

        place1 = 0
        place2 = 0

        Try
            onlyname = String.Empty
            strValue = groupname
            str = onlyname
            If Not strValue = "" Then
                ' When the name contains "/" anywhere, that separator is used even if a "\"
                ' appears earlier, so "A\B/C" gives "A\B".
                If strValue.Contains("/") Or strValue.Contains("\") Then
                    place1 = InStr(1, strValue, str1, CompareMethod.Text)
                    If place1 <> 0 Then
                        str = Mid((strValue), 1, place1 - 1)
                        onlyname = str
                        ' A leading "/" gives an empty prefix, and the full groupname is returned
                        ' instead.
                        If onlyname = "" Then onlyname = groupname
                        Exit Sub
                    End If
                    If place1 = 0 Then
                        str = String.Empty
                        place2 = InStr(1, strValue, str2, CompareMethod.Text)
                        str = Mid((strValue), 1, place2 - 1)
                        onlyname = str
                    End If
                Else
                    onlyname = groupname
                End If


            End If
            ' The final fallback ensures onlyname never ends up empty unless groupname itself was
            ' empty.
            If onlyname = "" Then onlyname = groupname
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupHolder")
        End Try
    End Sub
    ''' <summary>
    ''' Case-insensitive substring test: True when the server name appears anywhere in the path, for
    ''' example "\\SRV01\share" against "srv01". A Nothing argument throws inside ToUpper, which is
    ''' logged, and the function returns False.
    ''' </summary>
    Private Function IsFormattedPath(ByRef strPath As String, ByRef strServerName As String) As Boolean
        Dim bIsDC As Boolean = False
        Dim orgPath As String = String.Empty
        Dim serverName As String = String.Empty
        Try
            orgPath = strPath
            serverName = strServerName
            orgPath = orgPath.ToUpper()
            serverName = serverName.ToUpper()
            If orgPath.Contains(serverName) Then
                bIsDC = True
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsFormattedPath")
        Finally
            orgPath = Nothing
            serverName = Nothing
        End Try
        Return bIsDC
    End Function

    ''' <summary>
    ''' Local Group or not
    ''' </summary>
    ''' <param name="strGroupName">Group Name</param>
    ''' <returns>true or false</returns>
    ''' <remarks></remarks>
    Public Function IsLocalGroupWithoutChange(ByRef strGroupName As String) As Boolean
        Dim bSuccess As Boolean = False
        Dim orgPath As String = String.Empty
        Dim serverNameFQDN As String = String.Empty
        Dim serverName As String = String.Empty
        Dim strDomainName As String = String.Empty
        Try
            orgPath = strGroupName
            orgPath = orgPath.ToUpper()
            'Get Domain Settings
            strDomainName = AssignedDomainName
            strDomainName = strDomainName.ToUpper()

            serverName = AssignedServerName
            serverName = serverName.ToUpper()

            ' Order decides overlapping cases: a name containing the domain name is never local,
            ' even if it also contains "BUILTIN" or the server name. With domain DOM and server
            ' SRV, "DOM\Admins" is False, "BUILTIN\Users" is True, "SRV\Operators" is True and
            ' anything else is False. All matching is substring-based.
            If orgPath.Contains(strDomainName) Then
                bSuccess = False
            ElseIf orgPath.Contains("BUILTIN") Then
                bSuccess = True
            ElseIf orgPath.Contains(serverName) Then
                bSuccess = True
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalGroupWithOutChange")
        Finally
            orgPath = Nothing
            serverName = Nothing
            strDomainName = Nothing
        End Try
        Return bSuccess
    End Function

    ''' <summary>
    ''' Local Machine User or not
    ''' </summary>
    ''' <param name="strUserName">User name</param>
    ''' <returns>true or false</returns>
    ''' <remarks></remarks>
    Public Function IsLocalMachineUserWithoutChange(ByRef strUserName As String) As Boolean
        Dim bSuccess As Boolean = False
        Dim orgPath As String = String.Empty
        Dim serverNameFQDN As String = String.Empty
        Dim strDomain As String = String.Empty
        Dim serverName As String = String.Empty
        Try
            orgPath = strUserName
            orgPath = orgPath.ToUpper()
            'Get Domain Settings
            strDomain = AssignedDomainName
            strDomain = strDomain.ToUpper()

            serverName = AssignedServerName
            serverName = serverName.ToUpper()

            ' Same rules as the local-group check but without the BUILTIN case: the domain name
            ' rules out a local user, the server name marks one, and anything else is False.
            If orgPath.Contains(strDomain) Then
                bSuccess = False
            ElseIf orgPath.Contains(serverName) Then
                bSuccess = True
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalMachineUserWithoutChange")
        Finally
            orgPath = Nothing
            strDomain = Nothing
            serverName = Nothing
        End Try
        Return bSuccess
    End Function

    ''' <summary>
    ''' Upper-cases both values and reports whether the FQDN occurs in the path, so an LDAP path
    ''' naming the server in any letter case matches.
    ''' </summary>
    Private Function IsFormattedPathForLdap(ByRef strPath As String, ByRef strServerNameFQDN As String) As Boolean
        Dim bIsDC As Boolean = False
        Dim orgPath As String = String.Empty
        Dim serverNameFQDN As String = String.Empty
        Try
            orgPath = strPath
            serverNameFQDN = strServerNameFQDN
            orgPath = orgPath.ToUpper()
            serverNameFQDN = serverNameFQDN.ToUpper()
            If orgPath.Contains(serverNameFQDN) Then
                bIsDC = True
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsFormattedPathForLDAP")
        Finally
            orgPath = Nothing
            serverNameFQDN = Nothing
        End Try
        Return bIsDC
    End Function

    ''' <summary>
    ''' Same case-insensitive containment test as the LDAP variant, applied to a domain controller
    ''' FQDN.
    ''' </summary>
    Private Function IsFormattedPathForDc(ByRef strPath As String, ByRef strServerNameFQDN As String) As Boolean
        Dim bIsDC As Boolean = False
        Dim orgPath As String = String.Empty
        Dim serverNameFQDN As String = String.Empty
        Try
            orgPath = strPath
            serverNameFQDN = strServerNameFQDN
            orgPath = orgPath.ToUpper()
            serverNameFQDN = serverNameFQDN.ToUpper()
            If orgPath.Contains(serverNameFQDN) Then
                bIsDC = True
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsFormattedPathForDC")
        Finally
            orgPath = Nothing
            serverNameFQDN = Nothing
        End Try
        Return bIsDC
    End Function

    ''' <summary>
    ''' Recursively searches the nested groups under parentpath for strGroup and returns True on the
    ''' first hit. strGroupList accumulates the "-&gt;name" chain leading to the match. hashtable is
    ''' a visited list shared across the whole recursion: a path met again is logged as a loop and
    ''' returns False. Entries are never removed, so a group reachable along two routes is explored
    ''' only once.
    ''' </summary>
    Private Function FilterOnlyGroupsFromGivenGroup(ByVal parentpath As String, ByVal strGroup As String, ByRef strGroupList As String, ByRef hashtable As List(Of String)) As Boolean
        Dim ObjtGroupType As Integer
        Dim objGroup As DirectoryEntry = Nothing
        Dim objSearch As DirectorySearcher = Nothing
        Dim resColl As SearchResultCollection = Nothing
        Dim bIsExists As Boolean = False
        Dim strGroupPath As String = String.Empty
        Dim strGroupName As String = String.Empty
        Try
            If Not hashtable.Contains(parentpath) Then
                hashtable.Add(parentpath)
            Else
                NTFSManagerCommon.mGlob.WriteToLog(0, "Looping detected in path:" & Space(1) & strGroupList & Space(1) & "while traversing group membership for" & Space(1) & strGroup,
                           "Built-in Reports", "FilterOnlyGroupsFromGivenGroup")
                Return bIsExists
            End If
            If Not _cancelRequested Then
                ' Without rights, the cached field values are passed as the explicit credentials
                ' of the DirectoryEntry constructor. Otherwise the caller's own credentials bind.
                If _hasRights Then
                    objGroup = New DirectoryEntry(parentpath)
                Else
                    objGroup = New DirectoryEntry(parentpath, _cachedDomainName, _cachedDomainController)
                End If
                ' The attribute-scoped query on "member" searches the objects listed in
                ' parentpath's member attribute instead of its subtree. Filtering on
                ' objectClass=group then keeps only direct member groups.
                objSearch = New DirectorySearcher(objGroup, "(&(objectClass=group))")
                objSearch.CacheResults = False
                ' Setting a page size turns on paged searching, so large groups are returned in
                ' pages instead of being cut off at one server response. SizeLimit 0 sets no
                ' client-side cap.
                objSearch.PageSize = 999
                objSearch.SizeLimit = 0
                objSearch.AttributeScopeQuery = "member"
                resColl = objSearch.FindAll()
                For Each resEnt As SearchResult In resColl
                    strGroupName = ""
                    GetGroupTypeFromPath(resEnt.Path, ObjtGroupType)
                    ' Groups whose type comes back as 2 are neither checked nor descended into.
                    If ObjtGroupType <> 2 Then
                        bIsExists = CheckDomainControllerMembership(resEnt.Path, strGroup, strGroupName)
                        ' The chain length is saved before this group's name is appended, so a
                        ' dead-end branch can be cut back. For example, "A" becomes "A->B" while B
                        ' is explored and returns to "A" if nothing under B matches.
                        Dim iListLen As Integer = Len(strGroupList)
                        If strGroupName <> "" Then
                            strGroupList = strGroupList & "->" & strGroupName
                        End If
                        If bIsExists Then Exit For
                        ' Recursion happens only after the direct check fails, so a match is
                        ' reported at the shallowest group where it is found.
                        bIsExists = FilterOnlyGroupsFromGivenGroup(resEnt.Path, strGroup, strGroupList, hashtable)
                        If bIsExists Then Exit For
                        If strGroupName <> "" Then strGroupList = strGroupList.Substring(0, iListLen)
                    End If
                Next
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "FilterOnlyGroupsFromGivenGroup")
        Finally
            ' Results, searcher and entry are disposed in reverse order of creation, on success
            ' and on error alike.
            If resColl IsNot Nothing Then resColl.Dispose()
            If objSearch IsNot Nothing Then objSearch.Dispose()
            If objGroup IsNot Nothing Then objGroup.Dispose()
            objGroup = Nothing
            objSearch = Nothing
        End Try
        Return bIsExists
    End Function

    ''' <summary>
    ''' Get the specific user or group permission from the dictionary
    ''' </summary>
    ''' <param name="dictRawACLList">Dictionary (Containing raw acl list)</param>
    ''' <param name="dictAllowPermissionList">Dictionary (Containing allow list)</param>
    ''' <param name="dictGroupList">Dictionary (Containing Group List)</param>
    ''' <param name="strFullFilePath">Full file path</param>
    ''' <remarks></remarks>
    Private Sub GetSpecificUsersEffectivePermissionFromDictionary(ByRef dictRawACLList As Dictionary(Of String, String), ByRef dictAllowPermissionList As Dictionary(Of String, String), ByRef dictGroupList As Dictionary(Of String, String), ByRef dictGroupPermissionList As Dictionary(Of String, String), ByRef dictAuthenticatedUser As Dictionary(Of String, String), ByRef dictNetGroupList As Dictionary(Of String, String), ByRef strFullFilePath As String, ByRef strRights As String, ByVal strRawRights As String, ByVal strAppliesTo As String, ByVal strAccountType As String, ByRef dictADACL As Dictionary(Of String, String))
        ' For each account in dictRawACLList, this collects the groups and well-known principals
        ' the account belongs to and merges their permissions into the account's entries. It then
        ' stores the account's result together with a text explaining the sources. After all
        ' accounts, group and well-known-principal permissions are stored separately.
        Dim strName, strValue As String
        Dim strGroupName As String = String.Empty
        Dim strGroupNameHtml As String = String.Empty
        strValue = String.Empty
        strName = String.Empty
        Dim listString, listString2 As System.Collections.Generic.List(Of String)
        Dim sb As System.Text.StringBuilder
        Dim strUID As String = String.Empty
        listString = New System.Collections.Generic.List(Of String)
        listString2 = New System.Collections.Generic.List(Of String)
        sb = New System.Text.StringBuilder

        Try
            ' An empty raw list skips the per-account work, but the group stores after the loop
            ' still run.
            If Not dictRawACLList.Count <= 0 Then

                For Each str As String In dictRawACLList.Keys
                    If dictGroupList.Count > 0 Then

                        ' Nested group checks run only for accounts present in dictADACL. Other
                        ' accounts receive only the well-known principal permissions below.
                        If dictADACL.ContainsKey(str) Then

                            For Each eStr As String In dictGroupList.Keys
                                strUID = String.Empty
                                ' Each matching group adds its membership chain text to the source
                                ' list and has its permissions folded into this account.
                                If CheckNestedGroupMembership(str, eStr, strUID) Then
                                    listString.Add(strUID)
                                    AddPermissionToList(eStr, str, dictGroupPermissionList, dictAllowPermissionList)
                                End If
                            Next

                        End If

                        ' The well-known SIDs are S-1-5-11 (Authenticated Users) and S-1-1-0
                        ' (Everyone). Authenticated Users is merged only for non-guest accounts
                        ' and listed as a source. Everyone is merged for every account but never
                        ' listed.
                        For Each eStr As String In dictAuthenticatedUser.Keys
                            If Not IsGuestAccount(str) Then
                                If eStr = "S-1-5-11" Then
                                    listString.Add("Authenticated Users")
                                    AddPermissionToList(eStr, str, dictNetGroupList, dictAllowPermissionList)
                                End If
                            End If
                            If eStr = "S-1-1-0" Then
                                AddPermissionToList(eStr, str, dictNetGroupList, dictAllowPermissionList)
                            End If
                        Next
                    Else
                        ' With no groups to test, only the well-known principals are merged, using
                        ' the same rules as above.
                        For Each eStr As String In dictAuthenticatedUser.Keys
                            If Not IsGuestAccount(str) Then
                                If eStr = "S-1-5-11" Then
                                    listString.Add("Authenticated Users")
                                    AddPermissionToList(eStr, str, dictNetGroupList, dictAllowPermissionList)
                                End If
                            End If
                            If eStr = "S-1-1-0" Then
                                AddPermissionToList(eStr, str, dictNetGroupList, dictAllowPermissionList)
                            End If
                        Next
                    End If
                    ' Each source becomes one "Inherited from: X" line ending in CRLF. For
                    ' example, a nested chain and Authenticated Users give two lines.
                    For Each elist As String In listString
                        If Not sb.ToString() = "" Then
                            sb.Append("Inherited from:").Append(Space(1)).Append(elist).Append(vbCrLf)
                        Else
                            sb.Append("Inherited from:").Append(Space(1)).Append(elist).Append(vbCrLf)
                        End If

                    Next
                    Dim strApply As String
                    strApply = String.Empty
                    dictRawACLList.TryGetValue(str, strApply)
                    ' Any raw ACL value other than "NEXP" marks the account as also holding its
                    ' own entry, so "Explicitly assigned" is added after the inherited lines.
                    If strApply <> "NEXP" Then
                        sb.Append("Explicitly assigned")
                    End If

                    StoreEffectivePermissionForUser(dictAllowPermissionList, str, strFullFilePath, strRights, strRawRights, sb.ToString(), dictADACL)
                    ' The source list and text builder are reset here so the next account starts
                    ' empty.
                    listString.Clear()
                    sb.Length = 0
                Next

            End If
            ' Group permissions are stored once after all accounts, first for directory groups and
            ' then for well-known principals.
            StoreEffectivePermissionForGroups(dictGroupPermissionList, dictGroupList, strFullFilePath, strRights, strRawRights, dictADACL)
            StoreEffectivePermissionForGroups(dictNetGroupList, dictAuthenticatedUser, strFullFilePath, strRights, strRawRights, dictADACL)
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSpecificUsersEffectivePermissionFromDictionary")
        Finally
            strGroupName = Nothing
            strGroupNameHtml = Nothing
            strName = Nothing
            strValue = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads the accounts chosen for the current ReportId from tblAccountsList and returns a map
    ''' from account name to a list holding that account's server name. Either an MDB file or a SQL
    ''' database is used, depending on the configured back end. Any other back-end value returns an
    ''' empty map.
    ''' </summary>
    Private Function GetSelectedAccounts() As Dictionary(Of String, List(Of String))
        Dim oConnection As Object = Nothing
        Dim oRecordset As Object = Nothing
        Dim dictAllowList As New System.Collections.Generic.Dictionary(Of String, List(Of String))
        Dim strFile As String = String.Empty
        Dim strSQL As String
        Dim lstMemberList As List(Of String)
        Dim lstListOfServer As List(Of String)
        Try

            ' For the MDB back end, Report255 reads from PowerSearch.dat and every other report
            ' reads from NTFSManagerBR.ark, both resolved through CurrentPath.
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                If (ReportId = "Report255") Then
                    strFile = CurrentPath("PowerSearch.dat")
                Else
                    strFile = CurrentPath("NTFSManagerBR.ark")
                End If
                If (DataAccessHelpers.OpenConnection(oConnection, strFile)) Then
                    ' ReportId goes through DataAccessHelpers.Quotes before being placed in the
                    ' WHERE clause.
                    strSQL = "SELECT * FROM  [tblAccountsList] Where [ReportID]=" & DataAccessHelpers.Quotes(ReportId)
                    If (DataAccessHelpers.OpenRecordSet(oRecordset, strSQL, oConnection, AppDefinitions.CursorType.adOpenForwardOnly, AppDefinitions.RecordLockType.adLockReadOnly, AppDefinitions.CursorLocation.adUseServer)) Then

                        While Not oRecordset.Eof


                            ' Only the first row per account name is kept, so each list holds
                            ' exactly one server and later servers for the same account are
                            ' dropped.
                            If Not dictAllowList.ContainsKey(oRecordset("Account Name").value) Then
                                lstMemberList = New List(Of String)
                                lstMemberList.Add(oRecordset("ServerName").value)
                                dictAllowList.Add(oRecordset("Account Name").value, lstMemberList)
                                lstMemberList = Nothing
                            End If
                            oRecordset.movenext()
                        End While
                    End If
                    Call DataAccessHelpers.CloseRecordset(oRecordset, True)

                End If
                Call DataAccessHelpers.CloseConnection(oConnection)
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                If (ReportId = "Report255") Then
                    ' The SQL database name is a fixed prefix followed by the local computer name,
                    ' whichever report is running.
                    strFile = "NTFSSecurityManager-" & My.Computer.Name
                Else
                    strFile = "NTFSSecurityManager-" & My.Computer.Name
                End If
                If (DataAccessHelpers.OpenDBConnectionEx(oConnection, strFile)) Then
                    ' The table name carries the TimeStampName prefix, so each run reads its own
                    ' copy of the accounts table.
                    strSQL = "SELECT * FROM  [" & TimeStampName & "tblAccountsList] Where [ReportID]=" & DataAccessHelpers.Quotes(ReportId)
                    If (DataAccessHelpers.OpenRecordsetEx(oConnection, oRecordset, strSQL)) Then
                        While Not oRecordset.Eof

                            If Not dictAllowList.ContainsKey(oRecordset("Account Name").value) Then
                                lstListOfServer = New List(Of String)
                                lstListOfServer.Add(oRecordset("ServerName").value)
                                dictAllowList.Add(oRecordset("Account Name").value, lstListOfServer)
                                lstListOfServer = Nothing
                            End If
                            oRecordset.movenext()
                        End While
                    End If
                    Call DataAccessHelpers.CloseRecordsetEx(oRecordset)
                End If
                Call DataAccessHelpers.CloseDBConnectionEx(oConnection)
            End If

        Catch ex As Exception
            ' On error the handles still open are closed with the helpers matching the back end,
            ' so the connection is released before the function returns.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSelectedAccounts")
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                If oRecordset IsNot Nothing Then Call DataAccessHelpers.CloseRecordset(oRecordset, True)
                If oConnection IsNot Nothing Then Call DataAccessHelpers.CloseConnection(oConnection)
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                If oRecordset IsNot Nothing Then Call DataAccessHelpers.CloseRecordsetEx(oRecordset)
                If oConnection IsNot Nothing Then Call DataAccessHelpers.CloseDBConnectionEx(oConnection)
            End If
        End Try
        ' After an error, whatever rows were read before the failure are returned, not an empty
        ' map.
        Return dictAllowList
    End Function


End Class
