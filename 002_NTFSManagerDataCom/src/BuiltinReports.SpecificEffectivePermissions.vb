' Computes and stores per-account effective permission rows for the folder and file reports, and
' provides helpers for looking up SIDs, checking local group membership, detecting guests and
' filtering Everyone ACEs. Permissions live in string dictionaries keyed by a SID plus an ALLOW,
' DENY, "$AllowNI" or "$DenyNI" suffix, and each value is a "#"-separated list of right names.
' GetUsersSpecificEffectivePermissionFromDictionary first merges child-group rights into
' ChildPermission through AddPermissionToList and builds an "Inherited from" label. It then hands
' that dictionary to the per-user and per-group store routines. Those routines combine the four
' suffixed lists with InterSectGrouprights, translate the SID to an account name, and write one
' row per right.
Imports System.Runtime.InteropServices
Imports NTFSManagerCommon

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Resolves an account name on the given system to its string SID, or returns an empty string
    ''' when it cannot be resolved. LookupAccountName runs twice: the first call passes IntPtr.Zero
    ''' and Nothing so that only cbSid and cchReferencedDomainName are filled with the needed sizes,
    ''' and the second call fills the buffers sized from them.
    ''' </summary>
    Public Function GetAccountSid(ByVal username As String, ByVal systemname As String) As String
        Dim cbSid As Integer
        Dim cchReferencedDomainName As Integer
        Dim sidUse As Integer
        Dim Sid As IntPtr
        Dim strSID As IntPtr
        Dim sid_string As String
        Dim sidSB As Text.StringBuilder
        Dim success As Boolean
        Dim DomainName = String.Empty
        sidSB = New Text.StringBuilder
        Dim SidString As String = String.Empty
        Try
            ' This call's return value is overwritten at once; only the size outputs matter. If
            ' cbSid stays 0, the buffer allocated below is empty and the second call fails,
            ' leaving SidString empty.
            success = LookupAccountName(systemname, username, IntPtr.Zero, cbSid, Nothing, cchReferencedDomainName, sidUse)
            ' Unmanaged SID buffer of exactly the size the first call reported; it is released
            ' with FreeHGlobal after the conversion, whether or not the lookup succeeded.
            Sid = Marshal.AllocHGlobal(cbSid)
            sidSB.EnsureCapacity(cchReferencedDomainName)
            success = LookupAccountName(systemname, username, Sid, cbSid, sidSB, cchReferencedDomainName, sidUse)
            If success Then
                ' strSID receives a native string that PtrToStringAuto copies into a managed
                ' string before the pointer is released on the next lines.
                If ConvertSidToStringSid(Sid, strSID) Then
                    sid_string = Marshal.PtrToStringAuto(strSID)
                    SidString = sid_string
                    Marshal.FreeHGlobal(strSID)
                End If
            End If
            Marshal.FreeHGlobal(Sid)
            ' A second attempt is made only when the first lookup produced nothing and both
            ' DataAccessHelpers checks pass for the system. It repeats the same two-call sequence
            ' against the same system and name.
            If SidString = "" Then
                If SidString = "" Then
                    If AppConstants.DataAccessHelpers.CheckSessionStatus(systemname, IsInteractive) Then
                        If AppConstants.DataAccessHelpers.IsRegistryAccessAllowed(systemname, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") Then
                            success = LookupAccountName(systemname, username, IntPtr.Zero, cbSid, Nothing, cchReferencedDomainName, sidUse)
                            Sid = Marshal.AllocHGlobal(cbSid)
                            sidSB.EnsureCapacity(cchReferencedDomainName)
                            success = LookupAccountName(systemname, username, Sid, cbSid, sidSB, cchReferencedDomainName, sidUse)
                            If success Then
                                If ConvertSidToStringSid(Sid, strSID) Then
                                    sid_string = Marshal.PtrToStringAuto(strSID)
                                    SidString = sid_string
                                    Marshal.FreeHGlobal(strSID)
                                End If
                            End If
                            Marshal.FreeHGlobal(Sid)
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            ' Any exception is logged and swallowed, so callers get whatever SidString held at
            ' that point, usually the empty string.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetAccountSid")
        End Try
        ' An empty result means "not resolved"; the method never returns Nothing.
        Return SidString
    End Function

    ''' <summary>
    ''' Folder variant that writes the effective rights of one account for one path. It exits
    ''' without writing anything unless UserSid is a key of Users. The InheritedFrom text supplied
    ''' by the caller goes into every row it stores.
    ''' </summary>
    Private Sub StoreEffectivePermissionForUser(ByVal ChildPermission As Dictionary(Of String, String), ByRef UserSid As String, _
                                                        ByRef Folderpath As String, ByRef ButtonName As String, ByRef siteName As String, _
                                                        ByRef InheritedFrom As String, ByRef Users As Dictionary(Of String, String))
        Dim PermissionChar() As String
        Dim AdditionalInfo As String = String.Empty
        Dim AllowedPermission As String = String.Empty
        Dim NotAllowedPermission As String = String.Empty
        Dim strBuilder As New Text.StringBuilder
        Dim NonInheritanceAllowedPermission As String = String.Empty
        Dim NonInheritanceNotAllowedPermission As String = String.Empty
        Dim ReadPermission As String = String.Empty
        Dim strAccountName As String
        Dim objsid As System.Security.Principal.SecurityIdentifier
        Dim objtype As String
        Try
            AllowedPermission = String.Empty
            NonInheritanceAllowedPermission = String.Empty
            AdditionalInfo = String.Empty
            ' Accounts missing from Users produce no rows at all, not even the empty-permission
            ' row.
            If Not Users.ContainsKey(UserSid) Then
                Exit Sub
            End If
            ' The variable names do not match their contents. NonInheritanceAllowedPermission
            ' receives the DENY list and NotAllowedPermission receives the "$AllowNI" list. On a
            ' missing key, TryGetValue sets the variable to Nothing.
            ChildPermission.TryGetValue(UserSid & ALLOW, AllowedPermission)
            ChildPermission.TryGetValue(UserSid & DENY, NonInheritanceAllowedPermission)
            ChildPermission.TryGetValue(UserSid & "$AllowNI", NotAllowedPermission)
            ChildPermission.TryGetValue(UserSid & "$DenyNI", NonInheritanceNotAllowedPermission)
            AllowedPermission = RemoveRepeatedPermissionsFromString(AllowedPermission)
            NonInheritanceAllowedPermission = RemoveRepeatedPermissionsFromString(NonInheritanceAllowedPermission)
            NotAllowedPermission = RemoveRepeatedPermissionsFromString(NotAllowedPermission)
            NonInheritanceNotAllowedPermission = RemoveRepeatedPermissionsFromString(NonInheritanceNotAllowedPermission)
            ' The rights are reduced in two stages. ALLOW and DENY go through InterSectGrouprights
            ' into AdditionalInfo, and that result is appended to the "$AllowNI" list. The
            ' combined list then goes through InterSectGrouprights with "$DenyNI" into
            ' ReadPermission, which becomes the final list after de-duplication.
            InterSectGrouprights(AllowedPermission, NonInheritanceAllowedPermission, AdditionalInfo)
            NotAllowedPermission = NotAllowedPermission + AdditionalInfo
            InterSectGrouprights(NotAllowedPermission, NonInheritanceNotAllowedPermission, ReadPermission)
            ReadPermission = RemoveRepeatedPermissionsFromString(ReadPermission)
            AdditionalInfo = ""
            AdditionalInfo = AdditionalInfo & ReadPermission
            AdditionalInfo = RemoveRepeatedPermissionsFromString(AdditionalInfo)
            ' The SecurityIdentifier constructor throws on a key that is not a valid SID string;
            ' the Catch below then logs it and nothing is stored for the account.
            objsid = New System.Security.Principal.SecurityIdentifier(UserSid)
            strAccountName = String.Empty
            objtype = String.Empty
            TranslateAccountSid(objsid, Me.AssignedServerName, strAccountName, objtype)
            ' Only accounts that TranslateAccountSid types as "User" and that
            ' IsMemberOfAdminstrator accepts get Read Permissions and Change Permissions added.
            ' The trailing "#" keeps the list format consistent for the de-duplication that
            ' follows.
            If objtype = "User" Then
                If IsMemberOfAdminstrator(strAccountName) Then
                    AdditionalInfo = AdditionalInfo & "Read Permissions#Change Permissions#"
                End If
            End If
            AdditionalInfo = RemoveRepeatedPermissionsFromString(AdditionalInfo)
            ' Right names are "#"-separated, and lists end with "#". For example, "Read#Change
            ' Permissions#" splits into {"Read", "Change Permissions", ""}, which is why the loop
            ' below skips empty entries.
            PermissionChar = Split(AdditionalInfo, "#")
            ' This check and the Full control check below are independent. A list judged empty
            ' stores a blank-permission row, and the second check still runs.
            If IsEmptyList(PermissionChar) Then
                StoreFolderSecurity(Me._secondTableName, Me.AssignedServerName, Folderpath, ButtonName, siteName, strAccountName, "", _
                    "", "", InheritedFrom)
            End If
            ' When HasFullControl accepts the list, a single "Full control" row replaces the
            ' individual rights. Otherwise, each non-empty right gets its own row.
            If HasFullControl(PermissionChar) Then
                StoreFolderSecurity(Me._secondTableName, Me.AssignedServerName, Folderpath, ButtonName, siteName, strAccountName, "Full control", _
                                           "", "", InheritedFrom)
            Else
                For i As Integer = 0 To PermissionChar.Length - 1
                    If Not PermissionChar(i) = "" Then
                        StoreFolderSecurity(Me._secondTableName, Me.AssignedServerName, Folderpath, ButtonName, siteName, strAccountName, PermissionChar(i), "", _
                                       "", InheritedFrom)
                    End If
                Next
            End If
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecificEffectivePermissionForUser")
        End Try
    End Sub

    ''' <summary>
    ''' Folder variant for groups. It visits every SID in Users, processes only those that are also
    ''' keys of ParentUsersSid, and stores their rows with the fixed label "Explicitly assigned
    ''' group".
    ''' </summary>
    Private Sub StoreEffectivePermissionForGroups(ByVal ChildPermission As Dictionary(Of String, String), ByRef Users As Dictionary(Of String, String), ByRef Folderpath As String, ByRef ButtonName As String, _
                                                        ByRef siteName As String, ByRef ParentUsersSid As Dictionary(Of String, String))
        Dim PermissionChar() As String
        Dim AdditionalInfo As String = String.Empty
        Dim AllowedPermission As String = String.Empty
        Dim NotAllowedPermission As String = String.Empty
        Dim NonInheritanceAllowedPermission As String = String.Empty
        Dim NonInheritanceNotAllowedPermission As String = String.Empty
        Dim ReadPermission As String = String.Empty
        Dim strAccountName As String
        Dim objsid As System.Security.Principal.SecurityIdentifier
        Dim objtype As String

        Try
            For Each key As String In Users.Keys
                AllowedPermission = String.Empty
                AdditionalInfo = String.Empty
                ReadPermission = String.Empty
                ' SIDs not present in ParentUsersSid are skipped silently.
                If ParentUsersSid.ContainsKey(key) Then
                    ChildPermission.TryGetValue(key & ALLOW, AllowedPermission)
                    ChildPermission.TryGetValue(key & DENY, AdditionalInfo)
                    ChildPermission.TryGetValue(key & "$AllowNI", NonInheritanceAllowedPermission)
                    ChildPermission.TryGetValue(key & "$DenyNI", NonInheritanceNotAllowedPermission)
                    AllowedPermission = RemoveRepeatedPermissionsFromString(AllowedPermission)
                    AdditionalInfo = RemoveRepeatedPermissionsFromString(AdditionalInfo)
                    NonInheritanceAllowedPermission = RemoveRepeatedPermissionsFromString(NonInheritanceAllowedPermission)
                    NonInheritanceNotAllowedPermission = RemoveRepeatedPermissionsFromString(NonInheritanceNotAllowedPermission)
                    ' This version reads DENY into AdditionalInfo. The ALLOW/DENY result lands in
                    ' ReadPermission and is appended to "$AllowNI", and the second combination
                    ' with "$DenyNI" lands in NotAllowedPermission, which is copied back into
                    ' ReadPermission.
                    InterSectGrouprights(AllowedPermission, AdditionalInfo, ReadPermission)
                    NonInheritanceAllowedPermission = NonInheritanceAllowedPermission + ReadPermission
                    InterSectGrouprights(NonInheritanceAllowedPermission, NonInheritanceNotAllowedPermission, NotAllowedPermission)
                    NotAllowedPermission = RemoveRepeatedPermissionsFromString(NotAllowedPermission)
                    ReadPermission = ""
                    ReadPermission = ReadPermission & NotAllowedPermission
                    ReadPermission = RemoveRepeatedPermissionsFromString(ReadPermission)
                    ' An invalid SID key throws here, which ends the whole For Each. Groups after
                    ' it are not stored, and the Catch only logs.
                    objsid = New System.Security.Principal.SecurityIdentifier(key)
                    strAccountName = String.Empty
                    objtype = String.Empty
                    TranslateAccountSid(objsid, Me.AssignedServerName, strAccountName, objtype)
                    If objtype = "User" Then
                        If IsMemberOfAdminstrator(strAccountName) Then
                            ReadPermission = ReadPermission & "Read Permissions#Change Permissions#"
                        End If
                    End If
                    ReadPermission = RemoveRepeatedPermissionsFromString(ReadPermission)
                    ' The split follows the same rules as the user variant: trailing "#" gives an
                    ' empty last entry, which the loop skips.
                    PermissionChar = Split(ReadPermission, "#")
                    If IsEmptyList(PermissionChar) Then
                        StoreFolderSecurity(Me._secondTableName, Me.AssignedServerName, Folderpath, ButtonName, siteName, strAccountName, "", _
                            "", "", "Explicitly assigned group")
                    End If
                    If HasFullControl(PermissionChar) Then
                        StoreFolderSecurity(Me._secondTableName, Me.AssignedServerName, Folderpath, ButtonName, siteName, strAccountName, "Full control", _
                                                   "", "", "Explicitly assigned group")
                    Else


                        For i As Integer = 0 To PermissionChar.Length - 1
                            If Not PermissionChar(i) = String.Empty Then
                                StoreFolderSecurity(Me._secondTableName, Me.AssignedServerName, Folderpath, ButtonName, siteName, strAccountName, PermissionChar(i), "", _
                                               "", "Explicitly assigned group")
                            End If
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecificEffectivePermission")
        End Try
    End Sub

    ''' <summary>
    ''' Drives the file report for one path. For each parent SID p, it merges into ChildPermission
    ''' the rights of child groups that p belongs to. It also merges the Authenticated Users and
    ''' Everyone entries from ChildInheritedPermission. It then stores p's rows with a built
    ''' "Inherited from" label, and afterwards stores the group rows for both child dictionaries.
    ''' </summary>
    Private Sub GetUsersSpecificEffectivePermissionFromDictionary(ByRef ParentPermission As Dictionary(Of String, String), ByRef ChildPermission As Dictionary(Of String, String), _
                                        ByRef ChildUsersSid As Dictionary(Of String, String), ByRef ChildUsersPermission As Dictionary(Of String, String), _
                                        ByRef ChildInheritedPermission As Dictionary(Of String, String), ByRef ChildInheritedUsersPermission As Dictionary(Of String, String), _
                                        ByRef Folderpath As String, ByRef ButtonName As String, ByVal siteName As String, _
                                        ByRef ParentUsersSid As Dictionary(Of String, String))
        Dim Parent_Permission As String = String.Empty
        Dim Child_Permission As String = String.Empty
        Dim Child_DeepSubFolder As String = String.Empty
        Dim ListOfInheritedFolder As New List(Of String)
        Dim InheritedFrom As New Text.StringBuilder

        Dim InheritedPermission As String = String.Empty
        Dim TempHolder As String = String.Empty
        Try
            If ParentPermission.Count > 0 Then
                For Each p As String In ParentPermission.Keys
                    If ChildUsersSid.Count > 0 Then
                        For Each c As String In ChildUsersSid.Keys
                            InheritedPermission = String.Empty

                            ' Membership is tested only for parents listed in ParentUsersSid. On
                            ' success, InheritedPermission supplies the label for the inheritance
                            ' text and c's rights are merged for p.
                            If ParentUsersSid.ContainsKey(p) Then
                                If CheckNestedGroupMembership(p, c, InheritedPermission) Then
                                    ListOfInheritedFolder.Add(InheritedPermission)
                                    AddPermissionToList(c, p, ChildUsersPermission, ChildPermission)
                                End If
                            End If
                        Next
                        ' S-1-5-11 is the well-known Authenticated Users SID. Its rights are
                        ' merged for every parent except those IsGuestAccount flags, and it adds a
                        ' label line.
                        For Each ChildKey In ChildInheritedPermission.Keys
                            If Not IsGuestAccount(p) Then
                                If ChildKey = "S-1-5-11" Then
                                    ListOfInheritedFolder.Add("Authenticated Users")
                                    AddPermissionToList(ChildKey, p, ChildInheritedUsersPermission, ChildPermission)
                                End If
                            End If
                            ' S-1-1-0 is the well-known Everyone SID. It is merged even for guest
                            ' accounts and adds no label line.
                            If ChildKey = "S-1-1-0" Then
                                AddPermissionToList(ChildKey, p, ChildInheritedUsersPermission, ChildPermission)
                            End If
                        Next
                    Else
                        ' When there are no child group SIDs, only the well-known SID handling
                        ' runs, with the same guest rule as above.
                        For Each ChildKey In ChildInheritedPermission.Keys
                            If Not IsGuestAccount(p) Then
                                If ChildKey = "S-1-5-11" Then
                                    ListOfInheritedFolder.Add("Authenticated Users")
                                    AddPermissionToList(ChildKey, p, ChildInheritedUsersPermission, ChildPermission)
                                End If
                            End If
                            If ChildKey = "S-1-1-0" Then

                                AddPermissionToList(ChildKey, p, ChildInheritedUsersPermission, ChildPermission)
                            End If
                        Next
                    End If
                    ' Each label becomes its own line. For example, the labels {"Authenticated
                    ' Users"} produce "Inherited from: Authenticated Users" followed by CRLF.
                    For Each FileName As String In ListOfInheritedFolder
                        If Not InheritedFrom.ToString = "" Then

                            InheritedFrom.Append("Inherited from:").Append(Space(1)).Append(FileName).Append(vbCrLf)
                        Else
                            InheritedFrom.Append("Inherited from:").Append(Space(1)).Append(FileName).Append(vbCrLf)
                        End If
                    Next
                    Dim UserPermission As String = String.Empty
                    ParentPermission.TryGetValue(p, UserPermission)
                    ' The parent's own value "NEXP" suppresses the "Explicitly assigned" suffix. A
                    ' missing key leaves UserPermission as Nothing, which VB compares equal to "",
                    ' so the suffix is added.
                    If Not UserPermission = "NEXP" Then
                        InheritedFrom.Append("Explicitly assigned")
                    End If
                    ' ParentUsersSid is passed as the Users filter, so only parents listed there
                    ' get rows.
                    StoreSpecificEffectivePermissionForUserFile(ChildPermission, p, Folderpath, ButtonName, siteName, InheritedFrom.ToString(), _
                                                            ParentUsersSid)
                    ' The label list and builder are emptied so the next parent's text does not
                    ' carry this parent's lines.
                    ListOfInheritedFolder.Clear()
                    InheritedFrom.Length = 0

                Next
            End If

            ' The group rows are written after the parent loop. They are written even when
            ' ParentPermission is empty: first for the direct child groups, then for the inherited
            ' child entries.
            StoreSpecificEffectivePermissionForGroupFile(ChildUsersPermission, ChildUsersSid, Folderpath, ButtonName, siteName, ParentUsersSid)
            StoreSpecificEffectivePermissionForGroupFile(ChildInheritedUsersPermission, ChildInheritedPermission, Folderpath, ButtonName, siteName, ParentUsersSid)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUsersSpecificEffectivePermissionFromDictionary_File")
        Finally

            Parent_Permission = Nothing
            Child_Permission = Nothing
            TempHolder = Nothing
            Child_DeepSubFolder = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' File counterpart of StoreEffectivePermissionForUser. It follows the same key reads,
    ''' two-stage combination, administrator addition and row rules, but writes through
    ''' StoreFileSecurity2.
    ''' </summary>
    Private Sub StoreSpecificEffectivePermissionForUserFile(ByVal ChildPermission As Dictionary(Of String, String), ByRef UserSid As String, _
                                                        ByRef Folderpath As String, ByRef ButtonName As String, ByRef siteName As String, _
                                                        ByRef InheritedFrom As String, ByRef Users As Dictionary(Of String, String))
        Dim PermissionChar() As String
        Dim AdditionalInfo As String = String.Empty
        Dim AllowedPermission As String = String.Empty
        Dim NotAllowedPermission As String = String.Empty
        Dim strBuilder As New Text.StringBuilder
        Dim NonInheritanceAllowedPermission As String = String.Empty
        Dim NonInheritanceNotAllowedPermission As String = String.Empty
        Dim ReadPermission As String = String.Empty
        Dim strAccountName As String
        Dim objsid As System.Security.Principal.SecurityIdentifier
        Dim objtype As String

        Try
            AllowedPermission = String.Empty
            NonInheritanceAllowedPermission = String.Empty
            AdditionalInfo = String.Empty
            If Not Users.ContainsKey(UserSid) Then
                Exit Sub
            End If
            ChildPermission.TryGetValue(UserSid & ALLOW, AllowedPermission)
            ChildPermission.TryGetValue(UserSid & DENY, NonInheritanceAllowedPermission)
            ChildPermission.TryGetValue(UserSid & "$AllowNI", NotAllowedPermission)
            ChildPermission.TryGetValue(UserSid & "$DenyNI", NonInheritanceNotAllowedPermission)
            AllowedPermission = RemoveRepeatedPermissionsFromString(AllowedPermission)
            NonInheritanceAllowedPermission = RemoveRepeatedPermissionsFromString(NonInheritanceAllowedPermission)
            NotAllowedPermission = RemoveRepeatedPermissionsFromString(NotAllowedPermission)
            NonInheritanceNotAllowedPermission = RemoveRepeatedPermissionsFromString(NonInheritanceNotAllowedPermission)
            InterSectGrouprights(AllowedPermission, NonInheritanceAllowedPermission, AdditionalInfo)
            NotAllowedPermission = NotAllowedPermission + AdditionalInfo
            InterSectGrouprights(NotAllowedPermission, NonInheritanceNotAllowedPermission, ReadPermission)
            ReadPermission = RemoveRepeatedPermissionsFromString(ReadPermission)
            AdditionalInfo = ""
            AdditionalInfo = AdditionalInfo & ReadPermission
            AdditionalInfo = RemoveRepeatedPermissionsFromString(AdditionalInfo)
            objsid = New System.Security.Principal.SecurityIdentifier(UserSid)
            strAccountName = String.Empty
            objtype = String.Empty
            TranslateAccountSid(objsid, Me.AssignedServerName, strAccountName, objtype)
            If objtype = "User" Then
                If IsMemberOfAdminstrator(strAccountName) Then
                    AdditionalInfo = AdditionalInfo & "Read Permissions#Change Permissions#"
                End If
            End If
            ' As in the folder version, a dedupe runs after the Administrators rights are
            ' appended.
            AdditionalInfo = RemoveRepeatedPermissionsFromString(AdditionalInfo)
            ' An empty last element from the trailing "#" is expected here and skipped in the
            ' loop.
            PermissionChar = Split(AdditionalInfo, "#")
            If IsEmptyList(PermissionChar) Then
                StoreFileSecurity2(Me._secondTableName, Me.AssignedServerName, Folderpath, ButtonName, siteName, strAccountName, "", _
                    "", "", InheritedFrom)
            End If
            If HasFullControl(PermissionChar) Then
                StoreFileSecurity2(Me._secondTableName, Me.AssignedServerName, Folderpath, ButtonName, siteName, strAccountName, "Full control", _
                                           "", "", InheritedFrom)
            Else
                For i As Integer = 0 To PermissionChar.Length - 1
                    If Not PermissionChar(i) = "" Then
                        StoreFileSecurity2(Me._secondTableName, Me.AssignedServerName, Folderpath, ButtonName, siteName, strAccountName, PermissionChar(i), "", _
                                    "", InheritedFrom)
                    End If
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecficEffectivePermissionForUser_File")
        End Try
    End Sub

    ''' <summary>
    ''' File variant for groups with no ParentUsersSid filter: every key in Users is processed. Rows
    ''' carry the label "Explicitly assigned group", and no Read/Change Permissions are added for
    ''' administrators.
    ''' </summary>
    Private Sub StoreSpecificEffectivePermissionFile(ByVal ChildPermission As Dictionary(Of String, String), ByRef Users As Dictionary(Of String, String), ByRef Folderpath As String, ByRef ButtonName As String, _
                                                        ByRef siteName As String)
        Dim PermissionChar() As String
        Dim AdditionalInfo As String = String.Empty
        Dim AllowedPermission As String = String.Empty
        Dim NotAllowedPermission As String = String.Empty
        Dim strBuilder As New Text.StringBuilder
        Dim NonInheritanceAllowedPermission As String = String.Empty
        Dim NonInheritanceNotAllowedPermission As String = String.Empty
        Dim ReadPermission As String = String.Empty
        Dim strAccountName As String
        Dim objsid As System.Security.Principal.SecurityIdentifier
        Try
            For Each key As String In Users.Keys
                AllowedPermission = String.Empty
                AdditionalInfo = String.Empty
                ReadPermission = String.Empty
                ChildPermission.TryGetValue(key & ALLOW, AllowedPermission)
                ChildPermission.TryGetValue(key & DENY, AdditionalInfo)
                ChildPermission.TryGetValue(key & "$AllowNI", NonInheritanceAllowedPermission)
                ChildPermission.TryGetValue(key & "$DenyNI", NonInheritanceNotAllowedPermission)
                AllowedPermission = RemoveRepeatedPermissionsFromString(AllowedPermission)
                AdditionalInfo = RemoveRepeatedPermissionsFromString(AdditionalInfo)
                NonInheritanceAllowedPermission = RemoveRepeatedPermissionsFromString(NonInheritanceAllowedPermission)
                NonInheritanceNotAllowedPermission = RemoveRepeatedPermissionsFromString(NonInheritanceNotAllowedPermission)
                InterSectGrouprights(AllowedPermission, AdditionalInfo, ReadPermission)
                NonInheritanceAllowedPermission = NonInheritanceAllowedPermission + ReadPermission
                InterSectGrouprights(NonInheritanceAllowedPermission, NonInheritanceNotAllowedPermission, NotAllowedPermission)
                NotAllowedPermission = RemoveRepeatedPermissionsFromString(NotAllowedPermission)
                ReadPermission = ""
                ReadPermission = ReadPermission & NotAllowedPermission
                ReadPermission = RemoveRepeatedPermissionsFromString(ReadPermission)
                ' Building the SecurityIdentifier validates the key before its Value string is
                ' translated. An invalid key throws and stops the remaining keys.
                objsid = New System.Security.Principal.SecurityIdentifier(key)
                strAccountName = String.Empty
                ' The name is resolved without a type, which is why the "User" and administrator
                ' check from the other variants is absent here.
                TranslateAccountSidWithoutType(objsid.Value, Me.AssignedServerName, strAccountName)
                PermissionChar = Split(ReadPermission, "#")
                If IsEmptyList(PermissionChar) Then
                    StoreFileSecurity2(Me._secondTableName, Me.AssignedServerName, Folderpath, ButtonName, siteName, strAccountName, "", _
                        "", "", "Explicitly assigned group")
                End If
                If HasFullControl(PermissionChar) Then
                    StoreFileSecurity2(Me._secondTableName, Me.AssignedServerName, Folderpath, ButtonName, siteName, strAccountName, "Full control", _
                                               "", "", "Explicitly assigned group")
                Else


                    For i As Integer = 0 To PermissionChar.Length - 1
                        If Not PermissionChar(i) = "" Then
                            StoreFileSecurity2(Me._secondTableName, Me.AssignedServerName, Folderpath, ButtonName, siteName, strAccountName, PermissionChar(i), "", _
                                           "", "Explicitly assigned group")
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecificEffectivePermission_File")
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether a user belongs to a local group on a server. The group name is reduced to
    ''' its part after the domain prefix. "Users" is treated as always matching, built-in names go
    ''' to CheckBultinGroupMembership, and other names go to CheckLocalCustomGroupMemberhip.
    ''' Exceptions are logged and give False.
    ''' </summary>
    Public Function CheckLocalMemberShip(ByVal Servername As String, ByVal username As String, ByVal ReferenceGroupName As String) As Boolean
        Dim ptrstrGroupUserList As IntPtr
        Dim Counter As Integer = 0
        Dim membership As Boolean = False

        Dim GroupName As String = String.Empty
        Try
            GroupName = ReferenceGroupName
            ' "/" is normalised to "\" before splitting. For example, "SERVER/Administrators"
            ' becomes "SERVER\Administrators" and then "Administrators". With more separators, as
            ' in "A\B\C", the second part "B" is used.
            GroupName = GroupName.Replace("/", "\")
            Dim strArr() As String
            strArr = GroupName.Split("\")
            If GroupName.Contains("\") Then
                If Not strArr Is Nothing Then
                    If strArr.Length = 1 Then
                        GroupName = strArr(0)
                    ElseIf strArr.Length > 0 Then
                        GroupName = strArr(1)
                    End If
                End If
            End If
            ' Exit Try jumps straight to the Return, so "Users" is never checked against the
            ' server.
            If GroupName = "Users" Then
                membership = True
                Exit Try
            End If
            ' The built-in check also receives the original ReferenceGroupName with its prefix,
            ' while the custom check gets only the stripped name.
            If IsLocalBultinAccount(GroupName) Then
                membership = CheckBultinGroupMembership(Servername, username, ReferenceGroupName, GroupName)
            Else
                membership = CheckLocalCustomGroupMemberhip(Servername, GroupName, username)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckLocalMemberShip")
        End Try
        Return membership
    End Function

    ''' <summary>
    ''' Returns False for any other SID. A Nothing argument throws inside the Try, gets logged, and
    ''' also yields False.
    ''' </summary>
    Public Function IsGuestAccount(ByVal usersid As String) As Boolean
        Dim Result As Boolean = False
        Try
            ' The test is on the last SID component. Any SID string ending in -501 (Guest RID) or -514
            ' (Domain Guests RID) counts as a guest.
            If usersid.EndsWith("-501") Or usersid.EndsWith("-514") Then
                Result = True
            End If
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsGuestAccount")
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Decides whether an access rule should be shown. Rules for any identity other than S-1-1-0
    ''' always return True. An S-1-1-0 rule returns False only when its PropagationFlags equal
    ''' InheritOnly exactly. Any exception also yields False.
    ''' </summary>
    Public Function IsPermissionAppllicable(ByVal objAce As System.Security.AccessControl.FileSystemAccessRule) As Boolean
        Dim AppliesToThisFileFolder As Boolean = False
        Dim AppliesToFilesOnly As Boolean = False
        Dim AppliesToSubFoldersOnly As Boolean = False
        Dim ValueToDisplay As Boolean = False
        Dim index As Short = 8
        Try
            ' The comparison is against the SID string, so it matches only when the rule's
            ' identity was read as a SecurityIdentifier; an identity read as an account name fails
            ' this test and is shown.
            If objAce.IdentityReference.Value = "S-1-1-0" Then

                ' This is an exact equality test. InheritOnly (2) alone hides the rule, while
                ' InheritOnly combined with NoPropagateInherit (3) does not match and the rule is
                ' shown.
                If objAce.PropagationFlags = System.Security.AccessControl.PropagationFlags.InheritOnly Then
                    AppliesToThisFileFolder = True
                End If
                ' Casting -1 gives a mask with every bit set, so this test and the next are true
                ' for any non-None InheritanceFlags. Both flags only feed branches that set the
                ' same result.
                If objAce.InheritanceFlags And CType(-1, System.Security.AccessControl.InheritanceFlags) Then
                    AppliesToSubFoldersOnly = True
                End If
                If objAce.InheritanceFlags And CType(-1, System.Security.AccessControl.InheritanceFlags) Then
                    AppliesToFilesOnly = True
                End If
                ' Both inner branches set True, so only AppliesToThisFileFolder decides the
                ' outcome.
                If AppliesToThisFileFolder = False Then
                    If AppliesToSubFoldersOnly Or AppliesToFilesOnly Then
                        ValueToDisplay = True
                    Else
                        ValueToDisplay = True
                    End If
                End If
            Else
                ValueToDisplay = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsPermissionAppllicable")
        End Try
        Return ValueToDisplay
    End Function

    ''' <summary>
    ''' Audit-rule counterpart of IsPermissionAppllicable with the same logic: only an S-1-1-0 rule
    ''' whose PropagationFlags equal InheritOnly exactly is hidden. Its log entry uses the same
    ''' method name as the access-rule version.
    ''' </summary>
    Public Function IsPermissionAppllicableAudit(ByVal objAce As System.Security.AccessControl.FileSystemAuditRule) As Boolean
        Dim AppliesToThisFileFolder As Boolean = False
        Dim AppliesToFilesOnly As Boolean = False
        Dim AppliesToSubFoldersOnly As Boolean = False
        Dim ValueToDisplay As Boolean = False
        Dim index As Short = 8
        Try
            If objAce.IdentityReference.Value = "S-1-1-0" Then

                If objAce.PropagationFlags = System.Security.AccessControl.PropagationFlags.InheritOnly Then
                    AppliesToThisFileFolder = True
                End If
                If objAce.InheritanceFlags And CType(-1, System.Security.AccessControl.InheritanceFlags) Then
                    AppliesToSubFoldersOnly = True
                End If
                If objAce.InheritanceFlags And CType(-1, System.Security.AccessControl.InheritanceFlags) Then
                    AppliesToFilesOnly = True
                End If
                If AppliesToThisFileFolder = False Then
                    If AppliesToSubFoldersOnly Or AppliesToFilesOnly Then
                        ValueToDisplay = True
                    Else
                        ValueToDisplay = True
                    End If
                End If
            Else
                ValueToDisplay = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsPermissionAppllicable")
        End Try
        Return ValueToDisplay
    End Function
    ''' <summary>
    ''' Returns True only for an exact match with one of the ten listed group names, given without
    ''' any domain prefix. Every other name returns False, since result starts as False.
    ''' </summary>
    Public Function IsLocalBultinAccount(ByVal groupname As String) As Boolean
        Dim result As Boolean
        Try
            Select Case groupname
                Case "Backup Operators", "Administrators", "Guests", "HelpServicesGroup",
                       "Network Configuration Operators", "Offer Remote Assistance Helpers", "Power Users",
                       "Remote Desktop Users", "Replicator", "Users"
                    result = True
            End Select
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalBultinAccount")
        End Try
        Return result
    End Function


End Class
