' Decides whether a user is a member of a group, directly or through nested groups, by binding
' directory entries through the WinNT and LDAP providers, and separately checks whether a set of
' right names covers the full list of special NTFS rights. GetMembershipForLocalGroups binds a
' group on AssignedServerName and asks ismember (or CheckLocalMemberShip for users local to that
' server), then falls back to IsNestedGroupMember. IsNestedGroupMember walks the group's members,
' recursing into local groups and handing domain groups to GetUserMembershipFromDCgroups.
' GetUserMembershipFromDCgroups compares primary group tokens, then calls ismember, then calls
' FilterOnlyGroupsFromGivenGroup. The _hasRights field, set by HasRights, decides whether entries
' bind with the current credentials or with _cachedDomainName and _cachedDomainController, and
' _cancelRequested stops a walk early. Errors are written to mGlob.WriteToLog and the method
' returns its result so far, normally False.
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.ComponentModel
Imports Microsoft.Win32
Imports NTFSManagerCommon
Partial Public Class BuiltinReports

#Region "Variable Declaration"

#End Region

#Region "Get Access Rights"

#Region "Get SpecialRights"

    ''' <summary>
    ''' Returns True only when every one of the thirteen right names below appears in arrRights.
    ''' Empty strings are dropped first, and extra names in arrRights are ignored. Matching uses
    ''' List.Contains, so names must match exactly, including case. For example, all thirteen names
    ''' plus "" gives True, while the same list without "Take Ownership" gives False. An empty array
    ''' fails on the first name and returns False.
    ''' </summary>
    Private Function HasFullControl(ByRef arrRights As String()) As Boolean
        Dim blnResult As Boolean
        Dim arrFullControlENT As New List(Of String)
        Dim arrRightsFromUI As New List(Of String)
        Try
            arrFullControlENT.Add("Traverse Folder / Execute File")
            arrFullControlENT.Add("List Folder / Read Data")
            arrFullControlENT.Add("Read Attributes")
            arrFullControlENT.Add("Read Extended Attributes")
            arrFullControlENT.Add("Create Files / Write Data")
            arrFullControlENT.Add("Create Folders / Append Data")
            arrFullControlENT.Add("Write Attributes")
            arrFullControlENT.Add("Write Extended Attributes")
            arrFullControlENT.Add("Delete Subfolders and Files")
            arrFullControlENT.Add("Delete")
            arrFullControlENT.Add("Read Permissions")
            arrFullControlENT.Add("Change Permissions")
            arrFullControlENT.Add("Take Ownership")
            For Each strRight As String In arrRights
                If strRight <> "" Then
                    arrRightsFromUI.Add(strRight)
                End If
            Next
            ' blnResult is overwritten on each pass, so the final value is True only if the loop
            ' runs to the end. Exit For on the first missing name keeps it False.
            For Each strRightToSearch As String In arrFullControlENT
                If arrRightsFromUI.Contains(strRightToSearch) Then
                    blnResult = True
                Else
                    blnResult = False
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' The only statement here that can throw is the loop over arrRights, for example when
            ' it is Nothing, and that happens before blnResult is set, so the method then returns
            ' False.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ISFULLCONTROL")
        Finally
            arrFullControlENT = Nothing
        End Try
        Return blnResult
    End Function

#End Region

#End Region

#Region "GetGroupmembers"

    ''' <summary>
    ''' Check weather specified user is a member of the builtin\administrator group
    ''' </summary>
    Public Function IsMemberOfAdminstrator(ByVal userpath As String) As Boolean
        ' Works only when AssignedServerName equals AssignedDomainController. On any other server
        ' the method returns False without touching the directory.
        Dim blnResult As Boolean
        Dim strBuiltinLocalAdminPath As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim lngBuiltinLocalUserGroupToken As Integer
        Dim lngUserGroupToken As Integer
        Dim ChildEntry As System.DirectoryServices.DirectoryEntry
        blnResult = False
        Dim strUserPath As String = String.Empty + String.Empty
        Dim objIsMember As Object
        Try
            'only in domain  
            If AssignedServerName = AssignedDomainController Then
                ' An empty resolved path for the administrators group, or for the user at the next
                ' step, ends the check with False.
                GetGroupPathInDomainController("BUILTIN/ADMINISTRATORS", strBuiltinLocalAdminPath)
                If strBuiltinLocalAdminPath <> "" Then
                    GetUserPathInDomainController(userpath, strUserPath)
                    If strUserPath <> "" Then
                        GetGroupTokenFrompath(strBuiltinLocalAdminPath, lngBuiltinLocalUserGroupToken)
                        GetUserTokenFormPath(strUserPath, lngUserGroupToken)
                        ' A token of 0 is what both lookups leave when the attribute is missing or
                        ' the bind fails, so the case where both are 0 is excluded. Without that,
                        ' two failed lookups would count as a match. A group primarygrouptoken of
                        ' 7 and a user primarygroupid of 7 would return True here.
                        If (lngBuiltinLocalUserGroupToken = 0 And lngUserGroupToken = 0) = False AndAlso lngBuiltinLocalUserGroupToken = lngUserGroupToken Then
                            blnResult = True
                            Exit Try
                        Else
                            Dim lngGroupType As Integer
                            GetGroupTypeFromPath(strBuiltinLocalAdminPath, lngGroupType)
                            ' A group type of exactly 2 skips the ismember call, and the result
                            ' stays False.
                            If lngGroupType <> 2 Then
                                If _hasRights Then
                                    ChildEntry = New DirectoryEntry(strBuiltinLocalAdminPath)
                                Else
                                    ChildEntry = New DirectoryEntry(strBuiltinLocalAdminPath, _cachedDomainName, _cachedDomainController)
                                End If
                                ' Invokes the ADSI IsMember method on the group, passing the
                                ' user's domain controller path. The result arrives as a
                                ' late-bound Object and is compared with True below.
                                objIsMember = ChildEntry.Invoke("ismember", New Object() {strUserPath})
                                If objIsMember = True Then
                                    blnResult = True
                                    Exit Try
                                End If
                            End If
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsMemberofAdministratorsGroup")
        Finally
            objIsMember = Nothing
            strUserPath = Nothing
            strBuiltinLocalAdminPath = Nothing
            strDomainName = Nothing
            ' ChildEntry is created only on the ismember branch, hence the Nothing check before
            ' Dispose.
            If ChildEntry IsNot Nothing Then ChildEntry.Dispose()
            ChildEntry = Nothing
        End Try
        Return blnResult
    End Function

#End Region

#Region "Get Effective Rights"


    ''' <summary>
    ''' Gets the traversed path of the user member ship in builtin local group
    ''' </summary>
    ''' <param name="GroupPath">Grpup path to get the membership</param>
    ''' <param name="userpath">Specify user path</param>
    ''' <param name="strtraversedpath">Traversed path will be binded to this out parameter</param>
    ''' <returns>true if user is member of this builtin local group otherwise fales</returns>
    ''' <remarks>Whether the user is getting rights from this local group</remarks>
    Public Function GetMembershipForLocalGroupstestcode(ByRef GroupPath As String, ByVal userpath As String, ByRef strtraversedpath As String) As Boolean
        ' Binds the group through WinNT on AssignedServerName, using only the group name extracted
        ' by GetGroupName when IsPathOnServer says the path names another holder. Only entries
        ' whose SchemaClassName is "Group" are checked. A direct ismember match returns True at
        ' once. Otherwise IsNestedGroupMember walks the members using the caller's original
        ' GroupPath. strtraversedpath is passed through so the nested walk can record the chain of
        ' groups.
        Dim strGroupName As String
        Dim blnResult As Boolean
        Dim ChildEntry As System.DirectoryServices.DirectoryEntry
        Dim strLdapprefix As String = "WinNT://"
        Dim strUserPath As String
        Dim objIsMember As Object
        blnResult = False
        strGroupName = String.Empty
        Try
            If Me.IsPathOnServer(GroupPath, AssignedServerName) = False Then
                Me.GetGroupName(GroupPath, strGroupName)
                ChildEntry = New DirectoryEntry(strLdapprefix + AssignedServerName + "/" + strGroupName)
            Else
                ChildEntry = New DirectoryEntry(strLdapprefix + GroupPath)
            End If
            'Check if group is a local group
            If ChildEntry.SchemaClassName = "Group" Then
                strUserPath = strLdapprefix + userpath
                objIsMember = ChildEntry.Invoke("ismember", New Object() {strUserPath})
                If objIsMember = True Then
                    blnResult = True
                    Return blnResult
                End If
                Dim blnINDC As Boolean = IsNestedGroupMember(GroupPath, userpath, strtraversedpath)
                If blnINDC = True Then
                    blnResult = True
                    Exit Try
                End If

            End If
        Catch ObjEx As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMembershipForLocalGroups")
        End Try
        Return blnResult
    End Function

    Public Function GetMembershipForLocalGroups(ByRef GroupPath As String, ByVal userpath As String, ByRef strtraversedpath As String) As Boolean
        Dim strGroupName As String
        Dim blnResult As Boolean
        Dim ChildEntry As System.DirectoryServices.DirectoryEntry
        Dim odldepath As String
        Dim strLdapprefix As String = "WinNT://"
        Dim strUserPath As String
        Dim objIsMember As Object
        Dim strGrppath As String
        blnResult = False
        strGroupName = String.Empty

        Try
            If _cancelRequested = False Then
                odldepath = GroupPath
                GroupPath = GroupPath.Replace("BUILTIN/", "")
                If Me.IsPathOnServer(GroupPath, AssignedServerName) = False Then
                    ChildEntry = New DirectoryEntry(strLdapprefix + AssignedServerName + "/" + GroupPath)
                    strGrppath = AssignedServerName + "/" + GroupPath
                Else
                    ChildEntry = New DirectoryEntry(strLdapprefix + GroupPath)
                    strGrppath = GroupPath
                End If
                ' Anything other than a WinNT "Group" entry, for example a user, falls through and
                ' returns False.
                If ChildEntry.SchemaClassName = "Group" Then
                    strUserPath = strLdapprefix + userpath

                    ' For a user that IslocalMachineuser places on AssignedServerName, the bare
                    ' account name goes to CheckLocalMemberShip instead of ADSI ismember. The
                    ' server name is passed through RemoveFirstOccurence, and every slash and
                    ' backslash is removed.
                    If IslocalMachineuser(userpath) Then
                        Dim strUserName As String = userpath
                        strUserName = RemoveFirstOccurence(strUserName, Me.AssignedServerName, "")
                        strUserName = strUserName.Replace("/", "")
                        strUserName = strUserName.Replace("\", "")
                        objIsMember = Me.CheckLocalMemberShip(Me.AssignedServerName, strUserName, GroupPath)
                    Else
                        objIsMember = ChildEntry.Invoke("ismember", New Object() {strUserPath})
                    End If

                    If objIsMember = True Then
                        blnResult = True
                        Return blnResult
                    End If
                    ' The nested walk receives the server-qualified strGrppath rather than the
                    ' original GroupPath, so IsNestedGroupMember binds the same group that was
                    ' checked above.
                    Dim blnINDC As Boolean = IsNestedGroupMember(strGrppath, userpath, strtraversedpath)
                    If blnINDC = True Then
                        blnResult = True
                        Exit Try
                    End If

                End If
            End If
        Catch ObjEx As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMembershipForLocalGroups")
        Finally
            If ChildEntry IsNot Nothing Then ChildEntry.Dispose()
        End Try
        Return blnResult
    End Function


    ''' <summary>
    ''' Checks membership of a domain group held on the domain controller. The directory is tried
    ''' only when a connection manager exists, IsInteractive is not "N", or _hasRights is set;
    ''' otherwise code 5 is logged and False returned. The group and user paths are resolved on the
    ''' domain controller, and an empty result ends with False. The checks then run in order: token
    ''' equality, ismember, and FilterOnlyGroupsFromGivenGroup with a fresh, empty group list and
    ''' the traversed path.
    ''' </summary>
    Public Function GetUserMembershipFromDCgroups(ByRef GroupPath1 As String, ByVal userpath As String, ByRef dctraversedpath As String) As Boolean
        Dim blnResult As Boolean
        Dim strGroupPath As String = String.Empty
        Dim intUserToken As Integer
        Dim strDCGroupPath As String
        Dim ChildEntry As System.DirectoryServices.DirectoryEntry
        blnResult = False
        strDCGroupPath = String.Empty
        Dim strUserPath As String = String.Empty
        Dim objIsMember As Object
        Dim lngGroupToken As Integer
        Dim grouptype As Integer
        Dim arrListOfGroups As New List(Of String)
        Try

            If Me._connectionManager IsNot Nothing OrElse Me.IsInteractive <> "N" OrElse Me._hasRights Then
                Me.GetGroupPathInDomainController(GroupPath1, strDCGroupPath)

                If _cancelRequested = False Then
                    If String.IsNullOrEmpty(strDCGroupPath) = False Then

                        Me.GetUserPathInDomainController(userpath, strUserPath)
                        If String.IsNullOrEmpty(strUserPath) = False Then
                            GetGroupTokenFrompath(strDCGroupPath, lngGroupToken)
                            Me.GetUserTokenFormPath(strUserPath, intUserToken)
                            ' Matching non-zero tokens mean the group's primarygrouptoken equals
                            ' the user's primarygroupid. That is primary group membership, which
                            ' is recorded on the user rather than in the group's member list, so
                            ' it is tested before ismember.
                            If (lngGroupToken = 0 And intUserToken = 0) = False AndAlso lngGroupToken = intUserToken Then
                                blnResult = True
                                Exit Try
                            Else
                                Me.GetGroupTypeFromPath(strDCGroupPath, grouptype)
                                ' As in IsMemberOfAdminstrator, a group type of 2 skips both
                                ' ismember and the member filtering, leaving False.
                                If grouptype <> 2 Then
                                    If _hasRights Then
                                        ChildEntry = New DirectoryEntry(strDCGroupPath)
                                    Else
                                        ChildEntry = New DirectoryEntry(strDCGroupPath, _cachedDomainName, _cachedDomainController)
                                    End If
                                    objIsMember = ChildEntry.Invoke("ismember", New Object() {strUserPath})
                                    If objIsMember = True Then
                                        blnResult = True
                                        Exit Try
                                    Else

                                        ' Only after a negative ismember does the search go
                                        ' through FilterOnlyGroupsFromGivenGroup. Its Boolean
                                        ' becomes the result, and it may extend dctraversedpath.
                                        blnResult = FilterOnlyGroupsFromGivenGroup(strDCGroupPath, strUserPath, dctraversedpath, arrListOfGroups)
                                        If blnResult = True Then
                                            Exit Try
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                NTFSManagerCommon.mGlob.WriteToLog(5, "Unable to access domain controller with current credentials", "Built-in Reports", "GetUsersMemberShipFromDcgroups")
            End If

        Catch ObjEx As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUserMembershipFromDCgroups")
        Finally
        End Try
        Return blnResult
    End Function


    ''' <summary>
    ''' Tests whether the current process credentials can bind to the domain controller over LDAP.
    ''' Reading Guid forces the bind, so any failure lands in Catch and clears _hasRights. Every
    ''' DirectoryEntry built from a domain controller path in this file reads _hasRights. When it is
    ''' True the entry binds with the current credentials; when it is False, _cachedDomainName and
    ''' _cachedDomainController are passed as the constructor's credential arguments.
    ''' </summary>
    Public Function HasRights() As Boolean
        Dim blnStatus As Boolean = False
        Dim objDIR As System.DirectoryServices.DirectoryEntry
        Dim strguid As String = String.Empty
        Try
            objDIR = New System.DirectoryServices.DirectoryEntry("LDAP://" + AssignedDomainController)
            strguid = objDIR.Guid.ToString()
            blnStatus = True
            _hasRights = True
        Catch ex As Exception
            blnStatus = False
            _hasRights = False
        Finally
            If objDIR IsNot Nothing Then objDIR.Dispose()
            objDIR = Nothing
        End Try
        Return blnStatus
    End Function

#Region "Get Pricipal Object"

    ''' <summary>
    ''' Reads the group's primarygrouptoken into lngGroupToken. RefreshCache names the attribute
    ''' explicitly so only that value is loaded. The output is reset to 0 before the read, so a
    ''' missing attribute leaves 0. If several values were returned, the last one wins. A bind
    ''' failure in RefreshCache is logged and also leaves 0, which callers treat as "no token".
    ''' </summary>
    Public Sub GetGroupTokenFrompath(ByVal path As String, ByRef lngGroupToken As Integer)
        Dim ChildEntry As System.DirectoryServices.DirectoryEntry
        Dim strToken As Integer

        Try

            If _hasRights Then
                ChildEntry = New DirectoryEntry(path)
            Else
                ChildEntry = New DirectoryEntry(path, _cachedDomainName, _cachedDomainController)
            End If
            lngGroupToken = 0
            If Not ChildEntry Is Nothing Then
                ChildEntry.RefreshCache(New String() {"primarygrouptoken"})
                strToken = 0
                ' The Integer loop variable makes For Each convert each property value to Integer
                ' as it is read.
                For Each strToken In ChildEntry.Properties("primarygrouptoken")
                    lngGroupToken = strToken
                Next

            End If


        Catch Ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupTokenFromPath")
        Finally
            ChildEntry.Dispose()
            ChildEntry = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads the user's primarygroupid into lngGroupToken, the value callers compare with a group's
    ''' primarygrouptoken. An empty userpath returns 0 without binding. A missing attribute or a
    ''' failed bind also gives 0, matching what GetGroupTokenFrompath returns on failure.
    ''' </summary>
    Public Sub GetUserTokenFormPath(ByVal userpath As String, ByRef lngGroupToken As Integer)
        Dim ChildEntry As System.DirectoryServices.DirectoryEntry = Nothing
        Dim strToken As Integer

        Try
            lngGroupToken = 0

            If userpath <> "" Then
                If _hasRights Then
                    ChildEntry = New DirectoryEntry(userpath)
                Else
                    ChildEntry = New DirectoryEntry(userpath, _cachedDomainName, _cachedDomainController)
                End If

                If Not ChildEntry Is Nothing Then
                    ChildEntry.RefreshCache(New String() {"primarygroupid"})
                    For Each strToken In ChildEntry.Properties("primarygroupid")
                        lngGroupToken = strToken
                    Next

                End If
            End If


        Catch Ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUserTokenFromPath")
        Finally
            If ChildEntry IsNot Nothing Then ChildEntry.Dispose()
            ChildEntry = Nothing
        End Try
    End Sub

    Private Function CheckDomainControllerMembership(ByRef dcgroup As String, ByVal strUserPath As String, ByRef dctraversedpath As String) As Boolean
        Dim blnResult As Boolean
        Dim ObjDCEntry As System.DirectoryServices.DirectoryEntry = Nothing

        Dim strDCUserPath As String
        Dim strDCGroupPath As String = String.Empty
        Dim dp As System.DirectoryServices.DirectoryEntry = Nothing
        Dim gp As System.DirectoryServices.DirectoryEntry = Nothing
        Dim lngGroupToken As Integer
        Dim lngUserToken As Integer
        Dim objIsmember As Object
        strDCUserPath = String.Empty
        Try
            strDCGroupPath = dcgroup
            strDCUserPath = strUserPath
            GetGroupTokenFrompath(strDCGroupPath, lngGroupToken)
            GetUserTokenFormPath(strDCUserPath, lngUserToken)
            If (lngGroupToken = 0 And lngUserToken = 0) = False Then
                If lngGroupToken = lngUserToken Then
                    blnResult = True
                    If _hasRights Then
                        dp = New DirectoryEntry(strDCGroupPath)
                    Else
                        dp = New DirectoryEntry(strDCGroupPath, _cachedDomainName, _cachedDomainController)
                    End If
                    dctraversedpath = dp.Name
                    Exit Try
                End If
            End If

            If Not Me.IsFormattedPathForDc(strDCGroupPath, AssignedDomainController) Then
                strDCGroupPath = AssignedDomainController + "/" + strDCGroupPath
            End If
            If Not Me.IsFormattedPathForLdap(strDCGroupPath, "LDAP://") Then
                strDCGroupPath = "LDAP://" + strDCGroupPath
            End If
            If _hasRights Then
                ObjDCEntry = New DirectoryEntry(strDCGroupPath)
            Else
                ObjDCEntry = New DirectoryEntry(strDCGroupPath, _cachedDomainName, _cachedDomainController)
            End If
            ' dctraversedpath is set from the group before ismember runs, so the caller receives
            ' the group name even when the user is not a member.
            dctraversedpath = ObjDCEntry.Name
            If _hasRights Then
                gp = New DirectoryEntry(strDCGroupPath)
            Else
                gp = New DirectoryEntry(strDCGroupPath, _cachedDomainName, _cachedDomainController)
            End If
            objIsmember = gp.Invoke("ismember", New Object() {strDCUserPath})
            If objIsmember = True Then
                blnResult = True
                Exit Try
            End If
        Catch ObjEx As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "BindToDomainControllerPath")
        Finally
            If dp IsNot Nothing Then dp.Dispose()
            If gp IsNot Nothing Then gp.Dispose()
            If ObjDCEntry IsNot Nothing Then ObjDCEntry.Dispose()
            gp = Nothing
            ObjDCEntry = Nothing
            strDCUserPath = Nothing
            strDCGroupPath = Nothing
            objIsmember = Nothing
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Compares the holder part of a group path, as GetGroupHolder reports it, with the server
    ''' name, after upper-casing both, so the comparison ignores case. Both parameters are ByRef,
    ''' but only local copies are changed, so the caller's strings keep their case. An exception
    ''' from GetGroupHolder is logged and gives False, which callers read as "not on this server"
    ''' and use to qualify the path with AssignedServerName.
    ''' </summary>
    Private Function IsPathOnServer(ByRef strGroupPath As String, ByRef strServerName As String) As Boolean
        Dim blnStatus As Boolean
        blnStatus = False
        Dim strTempGroupPath As String = String.Empty
        Dim strTempServerName As String = String.Empty
        Dim strMachineName As String = String.Empty

        Try
            strTempGroupPath = strGroupPath
            strTempServerName = strServerName
            strTempGroupPath = strTempGroupPath.ToUpper
            strTempServerName = strTempServerName.ToUpper
            Me.GetGroupHolder(strTempGroupPath, strMachineName)
            If strMachineName = strTempServerName Then
                blnStatus = True
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsFormattedPath")
        Finally
            strTempServerName = Nothing
            strTempGroupPath = Nothing
        End Try
        Return blnStatus
    End Function

    ''' <summary>
    ''' Same pattern as GetGroupTokenFrompath, but reads the grouptype attribute. The ByRef output,
    ''' despite its name, receives the group type, and it stays 0 when the attribute is missing or
    ''' the read fails.
    ''' </summary>
    Public Sub GetGroupTypeFromPath(ByVal path As String, ByRef lngGroupToken As Integer)
        Dim ChildEntry As System.DirectoryServices.DirectoryEntry
        Dim strToken As Integer

        Try

            If _hasRights Then
                ChildEntry = New DirectoryEntry(path)
            Else
                ChildEntry = New DirectoryEntry(path, _cachedDomainName, _cachedDomainController)
            End If
            lngGroupToken = 0
            If Not ChildEntry Is Nothing Then
                ChildEntry.RefreshCache(New String() {"grouptype"})
                strToken = 0
                For Each strToken In ChildEntry.Properties("grouptype")
                    lngGroupToken = strToken
                Next

            End If


        Catch Ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupTypeFromPath")
        Finally
            ChildEntry.Dispose()
            ChildEntry = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Walks the members of a WinNT group looking for the user in member groups only. User members
    ''' are not compared directly. On Error Resume Next means a failing statement is skipped instead
    ''' of ending the method. For example, if "members" cannot be invoked, CalObject stays Nothing
    ''' and the result is False. Each member group's name is appended to dctraversedpath as it is
    ''' visited, whether or not it leads to the user.
    ''' </summary>
    Private Function CheckGroupMembers(ByVal strpath As String, ByVal strUserPath As String, ByRef dctraversedpath As String) As Boolean
        Dim blnResult As Boolean
        Dim ObjGroupEntry As System.DirectoryServices.DirectoryEntry
        Dim CalObject As Object
        Dim objMember As Object
        Dim strGroupName As String
        Dim strLdapprefix As String = "WinNT://"
        Dim strMachinePath As String
        blnResult = False
        strMachinePath = String.Empty
        strGroupName = String.Empty

        On Error Resume Next
        If Me.IsPathOnServer(strpath, AssignedServerName) = False Then

            Me.GetGroupName(strpath, strGroupName)
            ObjGroupEntry = New DirectoryEntry(strLdapprefix + AssignedServerName + "/" + strGroupName)
        Else
            ObjGroupEntry = New DirectoryEntry(strLdapprefix + strpath)
        End If
        ' ADSI "members" returns an enumerable of native member objects, and each one is wrapped
        ' in a DirectoryEntry below so its schema class, path and name can be read.
        CalObject = ObjGroupEntry.Invoke("members", New Object() {})

        If Not CalObject Is Nothing Then

            For Each objMember In CalObject

                Dim objADEntery As New DirectoryEntry(objMember)
                If objADEntery.SchemaClassName = "Group" Then
                    Dim strCompleteGroupPath As String = String.Empty
                    strCompleteGroupPath = objADEntery.Path
                    strCompleteGroupPath = Trim(strCompleteGroupPath.Replace(strLdapprefix, ""))
                    dctraversedpath = dctraversedpath + "->" + objADEntery.Name
                    If Me.IsLocalGroup(strCompleteGroupPath) Then
                        strUserPath = Trim(strUserPath.Replace(strLdapprefix, ""))
                        strMachinePath = strLdapprefix + strUserPath
                        strMachinePath = strMachinePath.Replace("\", "/")
                        objMember = False
                        objMember = objADEntery.Invoke("ismember", New Object() {strMachinePath})
                        If objMember = True Then
                            blnResult = True
                            Exit For
                        Else
                            Dim strSubGroupPath As String = String.Empty
                            strSubGroupPath = objADEntery.Path
                            strSubGroupPath = Trim(strSubGroupPath.Replace(strLdapprefix, ""))
                            If Me.IsLocalGroup(strSubGroupPath) Then


                                If IsNestedGroupMember(strSubGroupPath, strUserPath, dctraversedpath) Then
                                    blnResult = True
                                    Exit For
                                End If
                            Else
                                strSubGroupPath = strSubGroupPath.Replace("/", "\")
                                strUserPath = strUserPath.Replace("/", "\")


                                blnResult = GetUserMembershipFromDCgroups(strSubGroupPath, strUserPath, dctraversedpath)
                                If blnResult = True Then
                                    Exit For
                                End If
                            End If
                        End If

                    Else
                        ' Domain groups are handed to GetUserMembershipFromDCgroups in backslash
                        ' form for both the group and the user. The user path keeps that form for
                        ' any later members of this loop.
                        strCompleteGroupPath = strCompleteGroupPath.Replace("/", "\")
                        strUserPath = strUserPath.Replace("/", "\")
                        blnResult = GetUserMembershipFromDCgroups(strCompleteGroupPath, strUserPath, dctraversedpath)
                        If blnResult = True Then
                            Exit For
                        End If
                    End If


                End If
            Next
        End If
        Return blnResult
    End Function

#End Region

    ''' <summary>
    ''' The recursive core of the local-group search. Each call binds the group under
    ''' AssignedServerName unless IsPathOnServer says it is already there, then enumerates its
    ''' members. Local member groups are checked with ismember, or with CheckLocalMemberShip for
    ''' users on this server, and then recursed into. Domain member groups go to
    ''' GetUserMembershipFromDCgroups. _cancelRequested is tested only on entry, so a cancellation
    ''' takes effect at the next nested call. As in CheckGroupMembers, On Error Resume Next skips
    ''' failing statements, and a failed "members" call yields False.
    ''' </summary>
    Private Function IsNestedGroupMember(ByVal strGrpPath As String, ByVal strUserPAth As String, ByRef strtraversedpath As String) As Boolean
        Dim blnResult As Boolean
        Dim ChildEntry As System.DirectoryServices.DirectoryEntry
        Dim CalObject As Object
        Dim objMember As Object
        Dim strLdapprefix As String = "WinNT://"
        Dim strMachinePath As String
        blnResult = False
        strMachinePath = String.Empty
        On Error Resume Next
        If _cancelRequested = False Then
            If Me.IsPathOnServer(strGrpPath, AssignedServerName) = False Then

                ChildEntry = New DirectoryEntry(strLdapprefix + AssignedServerName + "/" + strGrpPath)
            Else
                ChildEntry = New DirectoryEntry(strLdapprefix + strGrpPath)
            End If

            CalObject = ChildEntry.Invoke("members", New Object() {})

            If Not CalObject Is Nothing Then

                For Each objMember In CalObject

                    Dim objADEntery As New DirectoryEntry(objMember)
                    If objADEntery.SchemaClassName = "Group" Then
                        Dim strCompleteGroupPath As String = String.Empty
                        strCompleteGroupPath = objADEntery.Path
                        strCompleteGroupPath = Trim(strCompleteGroupPath.Replace(strLdapprefix, ""))

                        If Me.IsLocalGroup(strCompleteGroupPath) Then
                            strUserPAth = Trim(strUserPAth.Replace(strLdapprefix, ""))
                            strMachinePath = strLdapprefix + strUserPAth
                            strMachinePath = strMachinePath.Replace("\", "/")

                            objMember = False
                            ' Users on the domain go through ADSI ismember on the member group.
                            ' Users local to AssignedServerName go through CheckLocalMemberShip
                            ' with the group path minus its WinNT prefix.
                            If IslocalMachineuser(strUserPAth) = False Then
                                objMember = objADEntery.Invoke("ismember", New Object() {strMachinePath})
                            Else
                                objMember = CheckLocalMemberShip(AssignedServerName, strUserPAth, strCompleteGroupPath)
                            End If

                            If objMember = True Then
                                blnResult = True
                                ' Only a direct hit appends the group name to strtraversedpath. A
                                ' hit found deeper in the recursion has already appended its own
                                ' name in the nested call, so the chain reads outermost to
                                ' innermost.
                                strtraversedpath = strtraversedpath + "->" + objADEntery.Name
                                objADEntery.Dispose()
                                Exit For
                            Else
                                Dim strSubGroupPath As String = String.Empty
                                strSubGroupPath = objADEntery.Path
                                strSubGroupPath = Trim(strSubGroupPath.Replace(strLdapprefix, ""))
                                If Me.IsLocalGroup(strSubGroupPath) Then

                                    If IsNestedGroupMember(strSubGroupPath, strUserPAth, strtraversedpath) Then
                                        blnResult = True
                                        objADEntery.Dispose()
                                        Exit For
                                    End If
                                Else
                                    strSubGroupPath = strSubGroupPath.Replace("/", "\")
                                    strUserPAth = strUserPAth.Replace("/", "\")

                                    blnResult = GetUserMembershipFromDCgroups(strSubGroupPath, strUserPAth, strtraversedpath)
                                    If blnResult = True Then
                                        objADEntery.Dispose()
                                        Exit For
                                    End If
                                End If
                            End If

                        Else
                            strCompleteGroupPath = strCompleteGroupPath.Replace("/", "\")
                            strUserPAth = strUserPAth.Replace("/", "\")
                            ' The domain group path is appended before the check and taken out
                            ' again if the user is not found. For example, "L1" becomes
                            ' "L1->DOM\G1" while checking and returns to "L1" on failure, so
                            ' failed branches leave no trace in the reported path.
                            strtraversedpath = strtraversedpath + "->" + strCompleteGroupPath
                            blnResult = GetUserMembershipFromDCgroups(strCompleteGroupPath, strUserPAth, strtraversedpath)
                            If blnResult = True Then
                                objADEntery.Dispose()
                                Exit For
                            Else
                                strtraversedpath = strtraversedpath.Replace("->" + strCompleteGroupPath, "")
                            End If
                        End If


                    End If
                    ' Each wrapped member is disposed at the end of its iteration. The early Exit
                    ' For paths dispose it themselves, because they skip this line.
                    objADEntery.Dispose()
                Next
            End If
        End If
        Return blnResult
    End Function

    ''' <summary>
    ''' Decides from the holder part of a user path, as GetGroupHolder reports it, whether the user
    ''' belongs to AssignedServerName rather than the domain. All three names are upper-cased first,
    ''' so case does not matter. A holder equal to AssignedDomainName gives False and is tested
    ''' first, so if the domain and server names are equal the user counts as a domain user. A
    ''' holder matching neither name also gives False. strUserName is ByRef but is not modified.
    ''' </summary>
    Public Function IslocalMachineuser(ByRef strUserName As String) As Boolean
        Dim blnResult As Boolean
        blnResult = False
        Dim strMachineName As String
        Dim strUserDomain As String
        Dim strServerName As String
        Dim strGroupName As String
        strGroupName = String.Empty
        strUserDomain = String.Empty
        strServerName = String.Empty
        strMachineName = String.Empty
        Try
            strUserDomain = strUserName
            strUserDomain = strUserDomain.ToUpper
            strMachineName = AssignedDomainName
            strMachineName = strMachineName.ToUpper
            strServerName = AssignedServerName
            strServerName = strServerName.ToUpper
            Me.GetGroupHolder(strUserDomain, strGroupName)
            If strGroupName = strMachineName Then
                blnResult = False
            ElseIf strGroupName = strServerName Then
                blnResult = True
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalMachineUser")
        Finally
            strServerName = Nothing
            strMachineName = Nothing
            strUserDomain = Nothing
        End Try
        Return blnResult
    End Function

#End Region

End Class
