' Records the access rules of files and folders in SQL Server and gathers group membership for
' each account, using local Windows network calls for machine accounts and Active Directory for
' domain accounts. ProcessFileAceList reads a path's rules as SIDs and translates each one. When
' IncludeMembership is set, it fetches membership through GetMemberShipInformation, which
' dispatches to the local or directory lookups, and it stores one or more rows per rule.
' AssignedServerName is set per path and read later by the lookups and by
' IsLocalGroupForMembership. The _hasRights, _cachedDomainName, _cachedDomainController and
' _cancelRequested fields decide how and whether directory binds happen. Errors are logged through
' WriteToLog and not rethrown, so callers receive empty lists or False.
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSManagerCommon.mGlob
Imports AppConstants.DataAccessHelpers

Partial Public Class BuiltinReports
    ''' <summary>
    ''' Inserts one permission row into the table named by DatabaseName, inside the database
    ''' "NTFSSecurityManager-" plus the local computer name. The table name is joined into the SQL
    ''' text, while every value is sent as a parameter, with null arguments turned into empty
    ''' strings. The path column receives GroupAndMembers as left by GetSharePathForStoring, not
    ''' FileOrFolderpath itself. The result stays False when the connection cannot be opened or an
    ''' exception is raised.
    ''' </summary>
    Private Function StoreFileSecurityToSql(ByVal DatabaseName As String, ByVal Shared_Host_Name As String, ByVal SecShareName As String, ByVal SecFolderorFileName As String, ByVal FileOrFolderpath As String, ByVal UserName As String, ByVal ADAddress As String, ByVal Inherited As String, ByVal ApplyTo As String, ByVal AccountType As String, ByVal AccessType As String, ByVal AccountSid As String, ByVal MemberOf As String) As Boolean
        Dim ISSuccess As Boolean = False
        Dim ObjConnection As New SqlConnection
        Dim objCommand As SqlCommand
        Dim StrStore As String
        Dim BasicFileReports As String = String.Empty
        Dim GroupAndMembers As String = String.Empty
        StrStore = String.Empty
        Try
            GetSharePathForStoring(FileOrFolderpath, GroupAndMembers)
            BasicFileReports = "SELECT * FROM [NTFSSecurityManager-" & My.Computer.Name & "].dbo." & DatabaseName & " Where 1=2"
            ' When the connection cannot be opened, no insert is tried and the function falls
            ' through to close and return False.
            If AppConstants.DataAccessHelpers.OpenSQLConnection(ObjConnection, "NTFSSecurityManager-" & My.Computer.Name) = True Then
                ' The twelve column names and the twelve parameter names are matched by position,
                ' so adding a column means adding it to both lists and binding a matching
                ' AddWithValue below. Note that [Security] is fed from ADAddress.
                StrStore = "Insert into [NTFSSecurityManager-" & My.Computer.Name & "].dbo." & DatabaseName & "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User Name],[Security] ,[Inherited],[Apply To],[Access Type],[SID],[Account Type],[Member of]) values (" & "@HostName,@ShareName,@ObjectName,@ObjectPath,@UserName,@Security,@Inherited,@ApplyTo,@AccessType,@Sid,@AccountType,@MemberOf" & " )"
                objCommand = New SqlCommand(StrStore, ObjConnection)
                objCommand.Parameters.AddWithValue("@HostName", If(Shared_Host_Name, String.Empty))
                objCommand.Parameters.AddWithValue("@ShareName", If(SecShareName, String.Empty))
                objCommand.Parameters.AddWithValue("@ObjectName", If(SecFolderorFileName, String.Empty))
                objCommand.Parameters.AddWithValue("@ObjectPath", If(GroupAndMembers, String.Empty))
                objCommand.Parameters.AddWithValue("@UserName", If(UserName, String.Empty))
                objCommand.Parameters.AddWithValue("@Security", If(ADAddress, String.Empty))
                objCommand.Parameters.AddWithValue("@Inherited", If(Inherited, String.Empty))
                objCommand.Parameters.AddWithValue("@ApplyTo", If(ApplyTo, String.Empty))
                objCommand.Parameters.AddWithValue("@AccessType", If(AccessType, String.Empty))
                objCommand.Parameters.AddWithValue("@Sid", If(AccountSid, String.Empty))
                objCommand.Parameters.AddWithValue("@AccountType", If(AccountType, String.Empty))
                objCommand.Parameters.AddWithValue("@MemberOf", If(MemberOf, String.Empty))
                objCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    ISSuccess = False
                    objCommand.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileSecuirtySQL(Storedata)")
                End If
                ISSuccess = True
            End If
            ' The connection is closed here on the normal path and again in the Catch block,
            ' because Finally only disposes the command.
            AppConstants.DataAccessHelpers.CloseSQLConnection(ObjConnection, True)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileSecuirtySQL")
            AppConstants.DataAccessHelpers.CloseSQLConnection(ObjConnection, True)
        Finally
            ' objCommand is only assigned after the connection opens, so this guard covers the
            ' path where opening failed.
            If objCommand IsNot Nothing Then objCommand.Dispose()
            ObjConnection = Nothing
            objCommand = Nothing
            BasicFileReports = Nothing
            GroupAndMembers = Nothing
        End Try
        Return ISSuccess
    End Function
    ''' <summary>
    ''' For one file or folder, reads every access rule (explicit and inherited) and turns each into
    ''' report rows stored through StoreBasicFileSecurity into _secondTableName. Per rule it
    ''' resolves the account, the rights category, the apply-to scope, the inheritance and the
    ''' allow/deny text, then optionally attaches membership. The ByRef host and share arguments are
    ''' passed through unchanged.
    ''' </summary>
    Private Sub ProcessFileAceList(ByVal IsFolder As Boolean, ByRef Shared_Host_Name As String, ByRef SecShareName As String, ByRef ObjectPath As String, ByVal DirectReplay As String)
        Dim ObjDirectorySecurity As DirectorySecurity = Nothing
        Dim ObjFileSecurity As FileSecurity = Nothing
        Dim DACL As AuthorizationRuleCollection = Nothing
        Dim AccountType As String = String.Empty, ConvertedAccountName As String = String.Empty, ServerName As String = String.Empty
        Dim ConvertedAccUserName As String = String.Empty, strRuleAce As String = String.Empty, AclIsMultiple As Boolean = False
        Dim appliedTo As String = String.Empty, ConvertedAuditrule As String = String.Empty, strIsInherited As String = String.Empty, UserGroupFile As String = String.Empty
        Dim Ace As FileSystemAccessRule
        Dim BultinGroupMemberList As List(Of String) = New List(Of String)
        Dim BuffString As System.Text.StringBuilder = New System.Text.StringBuilder()
        Dim objOType As ObjectType
        Try
            ' The server part of the path is also kept in the shared AssignedServerName. SID
            ' translation, the local group lookups and IsLocalGroupForMembership all read it, so
            ' it must be set before the loop below.
            ServerName = GetServerNameFromUNCPath(ObjectPath)
            AssignedServerName = ServerName
            If IsFolder = True Then
                ObjDirectorySecurity = Directory.GetAccessControl(ObjectPath)
                ' Passing True, True includes both explicit and inherited rules, and asking for
                ' SecurityIdentifier makes every IdentityReference a SID, which the DirectCast on
                ' the next lines relies on.
                DACL = ObjDirectorySecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
            Else
                ObjFileSecurity = File.GetAccessControl(ObjectPath)
                DACL = ObjFileSecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If
            For Each Ace In DACL
                ' TranslateAccountSid is expected to fill ConvertedAccountName and AccountType for
                ' this SID, resolving against the server taken from the path.
                Call TranslateAccountSid(DirectCast(Ace.IdentityReference, SecurityIdentifier), ServerName, ConvertedAccountName, AccountType)
                ' Returns a single rights category, or sets AclIsMultiple and leaves several
                ' categories in ConvertedAccUserName joined by "#", which are split further down.
                strRuleAce = GetDefaultReportsRightsCategory(Ace.FileSystemRights, AclIsMultiple, ConvertedAccUserName)
                appliedTo = GetApplyTo(Ace.InheritanceFlags, Ace.PropagationFlags, ObjectPath)
                If Ace.IsInherited = True Then strIsInherited = YES Else strIsInherited = NO
                If Ace.AccessControlType = AccessControlType.Allow Then
                    ConvertedAuditrule = ALLOW_ONLY
                Else
                    ConvertedAuditrule = DENY_ONLY
                End If
                ' Local "Alias" accounts are treated the same as domain "Group" accounts, so both
                ' take the group membership path in GetMemberShipInformation.
                If AccountType = "Alias" Or AccountType = "Group" Then
                    UserGroupFile = "Group"
                    objOType = ObjectType.Group
                ElseIf AccountType = "User" Then
                    UserGroupFile = "User"
                    objOType = ObjectType.User
                ElseIf AccountType = "Well Known Sid" Then
                    UserGroupFile = "Well Known Sid"
                End If

                ' Group membership 
                BuffString.Length = 0
                ' Membership is only looked up when the option is on and the SID resolved to a
                ' name, because the lookups work by account name.
                If IncludeMembership = True And ConvertedAccountName <> UNKNOWN_ACCOUNT Then

                    BultinGroupMemberList.Clear()
                    BuffString.Length = 0
                    ' Both branches append the same text, so the result is one name per line, each
                    ' line ending in CRLF. For example, ["Admins","Users"] becomes "Admins" CRLF
                    ' "Users" CRLF.
                    BultinGroupMemberList = GetMemberShipInformation(objOType, ConvertedAccountName, AssignedServerName)
                    For Each librarygroupmember As String In BultinGroupMemberList
                        If Not String.IsNullOrEmpty(BuffString.ToString()) Then
                            BuffString.Append(librarygroupmember).Append("" & vbCrLf)
                        Else
                            BuffString.Append(librarygroupmember).Append("" & vbCrLf)
                        End If
                    Next
                End If
                ' One rule can yield several rows. For a single category one row is stored; for a
                ' multiple category such as "Read#Write#" two rows are stored, "Read" and "Write",
                ' and the empty piece after the last "#" is skipped. The SID column gets the SDDL
                ' form of the identity, such as "S-1-...".
                If AclIsMultiple = False Then
                    StoreBasicFileSecurity(_secondTableName,
                    AssignedServerName, Shared_Host_Name, SecShareName, ObjectPath, ConvertedAccountName, strRuleAce, strIsInherited, appliedTo, AccountType, ConvertedAuditrule, Ace.IdentityReference.ToString(), BuffString.ToString())
                ElseIf AclIsMultiple = True Then
                    Dim AccessTypeList() As String
                    AccessTypeList = Split(ConvertedAccUserName, "#")
                    For Each value As String In AccessTypeList
                        If Not String.IsNullOrEmpty(value) Then StoreBasicFileSecurity(_secondTableName, AssignedServerName, Shared_Host_Name, SecShareName, ObjectPath, ConvertedAccountName, value, strIsInherited, appliedTo, AccountType, ConvertedAuditrule, Ace.IdentityReference.ToString(), BuffString.ToString())
                    Next
                End If
            Next
        Catch ex As Exception
            ' Any exception ends processing of the remaining rules for this path; rows already
            ' stored stay in the table.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ProcessFileAceList")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the groups an account belongs to. Users that IslocalMachineuser reports as local are
    ''' resolved on strServerName through NetUserGetLocalGroups; other users and all groups are
    ''' resolved through their Active Directory memberOf values. Any other object type returns an
    ''' empty list, and the result is never Nothing.
    ''' </summary>
    Public Function GetMemberShipInformation(ByVal objType As ObjectType, ByVal strObjectName As String, ByVal strServerName As String) As List(Of String)
        Dim MemberShipList As List(Of String) = New List(Of String)()
        Try
            If objType = ObjectType.User Then
                If IslocalMachineuser(strObjectName) = True Then
                    MemberShipList = GetBultinGroupMembers(strServerName, strObjectName)
                Else
                    MemberShipList = GetMembershipForUserFromDC(strObjectName)
                End If
            ElseIf objType = ObjectType.Group Then

                MemberShipList = GetMembershipForGroupFromDC(strObjectName)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMemberShipInformation")
        End Try
        Return MemberShipList
    End Function
    ''' <summary>
    ''' Lists the local groups of a user on the given server through NetUserGetLocalGroups at level
    ''' 0 with flag 1, which includes indirect membership, and a 1024-byte preferred buffer. Status
    ''' 0 is success and 234 is more data; in both cases only the entries that fit are read. Status
    ''' 5 (access denied) gets one identical retry, but only after the session and remote registry
    ''' checks pass.
    ''' </summary>
    Public Function GetBultinGroupMembers(strServername As String, strUserName As String) As List(Of String)
        Dim bufptr As IntPtr = New IntPtr()
        Dim dwentriesread As Integer
        Dim dwTotalentries As Integer

        Dim struct_typeLocal As LOCALGROUP_USERS_INFO_0
        Dim listBuiltingroups As List(Of String) = New List(Of String)()
        Dim arraysize As Integer = 0
        Try
            Dim nStatus As Integer = NetUserGetLocalGroups(strServername, strUserName, 0, 1, bufptr, 1024, dwentriesread, dwTotalentries)
            If nStatus = 5 Then
                If CheckSessionStatus(strServername, IsInteractive) AndAlso IsRegistryAccessAllowed(strServername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") Then
                    nStatus = NetUserGetLocalGroups(strServername, strUserName, 0, 1, bufptr, 1024, dwentriesread, dwTotalentries)
                    If nStatus = 0 OrElse nStatus = 234 Then
                        For i As Integer = 0 To dwentriesread - 1
                            ' Entries sit back to back in the returned buffer, so entry i is read
                            ' at bufptr plus i times the structure size. If the structure marshals
                            ' to 8 bytes, the third entry is read at offset 16.
                            Dim iterator As IntPtr = New System.IntPtr(bufptr.ToInt64() + arraysize)
                            struct_typeLocal = DirectCast(Marshal.PtrToStructure(iterator, GetType(LOCALGROUP_USERS_INFO_0)), LOCALGROUP_USERS_INFO_0)
                            arraysize += Marshal.SizeOf(GetType(LOCALGROUP_USERS_INFO_0))
                            ' Names already in the list are skipped, using a case-sensitive
                            ' comparison.
                            If Not listBuiltingroups.Contains(struct_typeLocal.GroupName) Then listBuiltingroups.Add(struct_typeLocal.GroupName)
                        Next
                        ' The buffer allocated by the API is released here after a successful
                        ' read.
                        NetApiBufferFree(bufptr)
                    End If
                End If
            Else
                If nStatus = 0 OrElse nStatus = 234 Then
                    For i As Integer = 0 To (dwentriesread - 1)
                        Dim iterator As IntPtr = New System.IntPtr(bufptr.ToInt64() + arraysize)
                        struct_typeLocal = DirectCast(Marshal.PtrToStructure(iterator, GetType(LOCALGROUP_USERS_INFO_0)), LOCALGROUP_USERS_INFO_0)
                        arraysize += Marshal.SizeOf(GetType(LOCALGROUP_USERS_INFO_0))
                        If Not listBuiltingroups.Contains(struct_typeLocal.GroupName) Then listBuiltingroups.Add(struct_typeLocal.GroupName)
                    Next
                    NetApiBufferFree(bufptr)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckBultinGroupMembership")
        End Try
        Return listBuiltingroups
    End Function
    ''' <summary>
    ''' Resolves userpath to a directory path and collects the groups named in that object's
    ''' memberOf attribute. Work proceeds only when a connection manager exists, the session is not
    ''' marked "N", or _hasRights is set; otherwise the function logs code 5 and returns an empty
    ''' list. A pending cancel also returns an empty list.
    ''' </summary>
    Public Function GetMembershipForUserFromDC(ByVal userpath As String) As List(Of String)
        Dim strdomaincntrl As String = String.Empty
        Dim Objentry As DirectoryEntry
        Dim Objsearch As DirectorySearcher
        Dim TokenGroup As Integer = 0
        Dim AllowNested As Integer = 0
        Dim propertyNames() As String
        Dim result As SearchResult
        Dim resultEntry As DirectoryEntry
        Dim results As SearchResultCollection = Nothing
        Dim UserMemberGroups As List(Of String) = New List(Of String)()
        Try

            If _connectionManager IsNot Nothing OrElse IsInteractive <> "N" OrElse _hasRights = True Then
                If _cancelRequested = False Then
                    GetUserPathInDomainController(userpath, strdomaincntrl)
                    If Not [String].IsNullOrEmpty(strdomaincntrl) Then
                        GetUserTokenFormPath(strdomaincntrl, TokenGroup)
                        If AllowNested <> 2 Then
                            ' With _hasRights the bind uses the current credentials; otherwise the
                            ' cached domain fields are passed in the username and password
                            ' positions of the DirectoryEntry constructor.
                            If _hasRights Then Objentry = New DirectoryEntry(strdomaincntrl) Else Objentry = New DirectoryEntry(strdomaincntrl, _cachedDomainName, _cachedDomainController)
                            propertyNames = New String() {"samaccountname", "memberof"}
                            ' The filter matches any object class under the bound path, and only
                            ' samaccountname and memberof are loaded; each memberof value is a
                            ' distinguished name.
                            Objsearch = New DirectorySearcher(Objentry, "(objectclass=*)", propertyNames)
                            results = Objsearch.FindAll()
                            For Each result In results
                                For Each groupmember As String In result.Properties("memberof")
                                    resultEntry = New DirectoryEntry()
                                    If _hasRights Then
                                        ' Each group DN is rebound against
                                        ' AssignedDomainController. When the bind works, its Name,
                                        ' for example "CN=Sales" for
                                        ' "CN=Sales,OU=Groups,DC=example,DC=com", is added if it
                                        ' is new. Otherwise the full DN is added if it is new, so
                                        ' a group that cannot be bound still appears in the list.
                                        resultEntry = New DirectoryEntry("LDAP://" & AssignedDomainController & "/" & groupmember)
                                    Else
                                        resultEntry = New DirectoryEntry("LDAP://" & AssignedDomainController & "/" & groupmember, _cachedDomainName, _cachedDomainController)
                                    End If
                                    If CheckBinding(resultEntry) = True AndAlso (Not UserMemberGroups.Contains(resultEntry.Name)) Then
                                        UserMemberGroups.Add(resultEntry.Name)
                                    ElseIf Not UserMemberGroups.Contains(groupmember) Then
                                        UserMemberGroups.Add(groupmember)
                                    End If
                                    resultEntry.Dispose()
                                Next
                            Next
                        End If
                    End If
                End If
            Else
                WriteToLog(5, "Unable to access domain controller with current credentials", "Built-in Reports", "GetUserMembershipForUserFromDC")
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMembershipForUserFromDC")
        Finally
            ' The results, searcher and root entry are disposed whether or not the search
            ' succeeded.
            If results IsNot Nothing Then results.Dispose()
            If Objsearch IsNot Nothing Then Objsearch.Dispose()
            If Objentry IsNot Nothing Then Objentry.Dispose()
            Objsearch = Nothing
            Objentry = Nothing
        End Try
        Return UserMemberGroups
    End Function

    ''' <summary>
    ''' Reading Name forces the DirectoryEntry to bind, so a non-empty name shows the object is
    ''' reachable with the chosen credentials. A bind failure is logged and returns False.
    ''' </summary>
    Public Function CheckBinding(ByRef ObjDirEntry As DirectoryEntry) As Boolean
        Dim binding As Boolean = False
        Try
            If Not String.IsNullOrEmpty(ObjDirEntry.Name) Then
                binding = True
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckBinding")
            binding = False
        End Try
        Return binding
    End Function

    ''' <summary>
    ''' Same guard, path lookup, bind and memberOf search as the user version, but for a group, and
    ''' it adds each bound group's Name when new. There is no CheckBinding fallback, so a group that
    ''' fails to bind raises into the Catch block, and the names gathered up to that point are
    ''' returned.
    ''' </summary>
    Public Function GetMembershipForGroupFromDC(ByVal strGrouppath As String) As List(Of String)
        Dim GroupPth As String = String.Empty
        Dim ObjEntry As DirectoryEntry
        Dim ObjSearch As DirectorySearcher
        Dim groupcount As Integer = 0
        Dim TokenGroup As Integer = 0
        Dim propertyNames() As String
        Dim result As SearchResult
        Dim resultEntry As DirectoryEntry
        Dim GroupMemberGroups As List(Of String) = New List(Of String)()
        Try
            If _connectionManager IsNot Nothing OrElse IsInteractive <> "N" OrElse _hasRights = True Then
                If _cancelRequested = False Then
                    GetGroupPathInDomainController(strGrouppath, GroupPth)
                    If Not [String].IsNullOrEmpty(GroupPth) Then
                        GetGroupTokenFrompath(GroupPth, TokenGroup)
                        If groupcount <> 2 Then
                            If _hasRights Then ObjEntry = New DirectoryEntry(GroupPth) Else ObjEntry = New DirectoryEntry(GroupPth, _cachedDomainName, _cachedDomainController)
                            propertyNames = New String() {"samaccountname", "memberof"}
                            ObjSearch = New DirectorySearcher(ObjEntry, "(objectclass=*)", propertyNames)

                            For Each result In ObjSearch.FindAll()
                                For Each groupmember As String In result.Properties("memberof")
                                    resultEntry = New DirectoryEntry()
                                    If _hasRights Then ObjEntry = New DirectoryEntry("LDAP://" & AssignedDomainController & "/" & groupmember) Else ObjEntry = New DirectoryEntry("LDAP://" & AssignedDomainController & "/" & groupmember, _cachedDomainName, _cachedDomainController)

                                    If (Not GroupMemberGroups.Contains(ObjEntry.Name)) Then
                                        GroupMemberGroups.Add(ObjEntry.Name)
                                    End If
                                Next
                            Next

                        End If
                    End If
                End If
            Else
                WriteToLog(5, "Unable to access domain controller with current credentials", "Built-in Reports", "GetUsersMemberShipFromDcgroups")
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMembershipForGroupFromDC")

        Finally

        End Try
        Return GroupMemberGroups
    End Function

    ''' <summary>
    ''' Walks groups nested inside GroupPath, looking for AccountName. VisitedGroups stops cycles: a
    ''' group seen before logs "Looping detected" with the current TraversalPath and returns False.
    ''' TraversalPath records the chain of names followed, and the search stops at the first hit.
    ''' </summary>
    Private Function CollectNestedGroups(ByVal GroupPath As String, ByVal AccountName As String, ByRef TraversalPath As String, ByRef VisitedGroups As List(Of String)) As Boolean
        Dim GroupType As Integer
        Dim IsFound As Boolean = False
        Dim ObjEntry As DirectoryEntry
        Dim ObjSearch As DirectorySearcher
        Dim result As SearchResult
        Dim MemberName As String = String.Empty
        Try
            If Not VisitedGroups.Contains(GroupPath) Then
                VisitedGroups.Add(GroupPath)
            Else
                WriteToLog(0, "Looping detected in path:" & Space(1) & TraversalPath & Space(1) & "while traversing group membership for" & Space(1) & AccountName, "Built-in Reports", "FilterOnlyGroupsFromGivenGroup")
                Return IsFound
            End If
            If _cancelRequested = False Then
                If _hasRights Then ObjEntry = New DirectoryEntry(GroupPath) Else ObjEntry = New DirectoryEntry(GroupPath, _cachedDomainName, _cachedDomainController)
                ' AttributeScopeQuery on "member" makes the search return the objects listed in
                ' this group's member attribute, filtered to groups. PageSize 999 turns on paged
                ' results and SizeLimit 0 sets no client-side cap.
                ObjSearch = New DirectorySearcher(ObjEntry, "(&(objectClass=group))")
                ObjSearch.CacheResults = False
                ObjSearch.PageSize = 999
                ObjSearch.SizeLimit = 0
                ObjSearch.AttributeScopeQuery = "member"
                For Each result In ObjSearch.FindAll()
                    MemberName = ""
                    GetGroupTypeFromPath(result.Path, GroupType)
                    ' Groups whose type reads 2 are skipped entirely; only the others are checked
                    ' and descended into.
                    If GroupType <> 2 Then
                        IsFound = CheckDomainControllerMembership(result.Path, AccountName, MemberName)
                        If MemberName <> "" Then
                            ' Each step adds "->Name" to the chain, for example "Root" becomes
                            ' "Root->Sales". When neither the direct check nor the deeper walk
                            ' finds the account, that segment is removed, bringing "Root->Sales"
                            ' back to "Root" before the next group is tried.
                            TraversalPath = TraversalPath & "->" & MemberName
                        End If
                        If IsFound Then Exit For
                        IsFound = FilterOnlyGroupsFromGivenGroup(result.Path, AccountName, TraversalPath, VisitedGroups)
                        If IsFound Then Exit For
                        If MemberName <> "" Then TraversalPath = TraversalPath.Replace("->" & MemberName, "")
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMemberofGroups")
        Finally
            ObjEntry = Nothing
            ObjSearch = Nothing
        End Try
        Return IsFound
    End Function

    ''' <summary>
    ''' Decides whether a qualified group name belongs to the machine rather than the domain. The
    ''' holder part returned by GetGroupHolder is compared, with everything uppercased, first with
    ''' AssignedDomainName, which gives False, then with "BUILTIN" or AssignedServerName, which give
    ''' True. Any other holder gives False. If the domain and server names were equal, the domain
    ''' test runs first and wins.
    ''' </summary>
    Public Function IsLocalGroupForMembership(ByRef strGroupName As String) As Boolean
        Dim GroupHolder As String
        Dim IsLocalGroup As Boolean = False
        Dim DomainName As String
        Dim GroupName As String = String.Empty
        DomainName = String.Empty
        Dim ServerName As String = String.Empty
        GroupHolder = String.Empty
        Try
            GroupName = strGroupName
            GroupName = GroupName.ToUpper()
            DomainName = AssignedDomainName
            DomainName = DomainName.ToUpper()
            ServerName = AssignedServerName
            ServerName = ServerName.ToUpper()
            GetGroupHolder(GroupName, GroupHolder)
            If GroupHolder = DomainName Then
                IsLocalGroup = False
            ElseIf GroupHolder = "BUILTIN" Then
                IsLocalGroup = True
            ElseIf GroupHolder = ServerName Then
                IsLocalGroup = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalGroupForMembership")
        Finally
            GroupName = Nothing
            ServerName = Nothing
            DomainName = Nothing
        End Try
        Return IsLocalGroup
    End Function

    ''' <summary>
    ''' Lists the members of a group on ServerName through NetGroupGetUsers at level 0, reading each
    ''' entry's name field and skipping duplicates. Only status 0 is read. Status 5 gets one retry
    ''' after the session and registry checks pass. Errors are logged and the names gathered so far
    ''' are returned.
    ''' </summary>
    Public Function GetLocalCustomGroupMemberhip(ByVal ServerName As String, ByVal GroupName As String) As List(Of String)
        Dim bufptr As IntPtr = New IntPtr()
        Dim dwentriesread As Integer
        Dim GroupMembers As List(Of String) = New List(Of String)()
        Dim nStatus As Integer
        Dim LocalGroupName As String = String.Empty
        Dim dwTotalentries As Integer
        Dim GroupNameParts() As String
        Dim struct_typeMember As LOCALGROUP_MEMBERS_INFO_3
        Dim arraysize As Integer
        Dim resumeHandle As IntPtr
        Try
            LocalGroupName = GroupName
            ' Forward slashes are made backslashes, and a qualified name keeps only its second
            ' part, so "HOST/Staff" and "HOST\Staff" both query "Staff"; a name without a
            ' separator is used as given.
            LocalGroupName = LocalGroupName.Replace("/", "\")
            GroupNameParts = LocalGroupName.Split(New Char() {"\"c})
            If LocalGroupName.Contains("\") AndAlso GroupNameParts IsNot Nothing Then
                If GroupNameParts.Length = 1 Then
                    LocalGroupName = GroupNameParts(0)
                ElseIf GroupNameParts.Length > 0 Then
                    LocalGroupName = GroupNameParts(1)
                End If
            End If
            ' A preferred length of -1 lets the API allocate as much as the full list needs.
            ' resumeHandle is still zero here, so enumeration starts at the first entry.
            nStatus = NetGroupGetUsers(ServerName, LocalGroupName, 0, bufptr, -1, dwentriesread, dwTotalentries, resumeHandle)
            If nStatus = 5 Then
                If CheckSessionStatus(ServerName, IsInteractive) AndAlso IsRegistryAccessAllowed(ServerName, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") Then
                    arraysize = 0
                    nStatus = NetGroupGetUsers(ServerName, LocalGroupName, 0, bufptr, -1, dwentriesread, dwTotalentries, resumeHandle)
                    If nStatus = 0 Then
                        For i As Integer = 0 To dwentriesread - 1
                            Dim iterator As IntPtr = New System.IntPtr(bufptr.ToInt64() + arraysize)
                            struct_typeMember = DirectCast(Marshal.PtrToStructure(iterator, GetType(LOCALGROUP_MEMBERS_INFO_3)), LOCALGROUP_MEMBERS_INFO_3)
                            arraysize += Marshal.SizeOf(GetType(LOCALGROUP_MEMBERS_INFO_3))
                            If Not GroupMembers.Contains(struct_typeMember.strname) Then GroupMembers.Add(struct_typeMember.strname)
                        Next
                    End If
                    NetApiBufferFree(bufptr)
                End If
            Else
                arraysize = 0
                If nStatus = 0 Then
                    For i As Integer = 0 To dwentriesread - 1
                        Dim iterator As IntPtr = New System.IntPtr(bufptr.ToInt64() + arraysize)
                        struct_typeMember = DirectCast(Marshal.PtrToStructure(iterator, GetType(LOCALGROUP_MEMBERS_INFO_3)), LOCALGROUP_MEMBERS_INFO_3)
                        arraysize += Marshal.SizeOf(GetType(LOCALGROUP_MEMBERS_INFO_3))
                        If Not GroupMembers.Contains(struct_typeMember.strname) Then GroupMembers.Add(struct_typeMember.strname)
                    Next
                End If
                ' The buffer is released after the read whether or not the status was 0.
                NetApiBufferFree(bufptr)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetLocalCustomGroupMemberhip")
        End Try
        Return GroupMembers
    End Function
End Class
