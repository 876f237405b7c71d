' Reads NTFS access rules of shared folders and their files and turns them into report data,
' mapping raw rights to basic permission names. SearchSharedFolderPermissions walks the share
' list, clears cached server and domain values when the server changes, reloads _permissionGroups
' and passes each share to SearchSubFolderPermissions. SearchFileObjectPermission stores one
' item's properties before its ACEs are split by account type. SeparatePrincipalsFromAceList2
' merges a folder's rights per SID and picks a specific-account or all-accounts search by whether
' _permissionGroups has entries. Errors are logged through WriteToLog and never rethrown, so a
' failing item is skipped.
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Windows.Forms
Imports NTFSManagerCommon

Partial Public Class BuiltinReports

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''Sharefolder Permission reports'''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private Sub SeparatePrincipalsFromAceList2(ByRef enumUserTempDenyType As String, ByRef enumGroupTempDenyType As String, ByRef by_UNCPath As String, ByRef enumUserTempDenyPermissionType As String, ByRef enumGroupTempDenyPermissionType As String)
        ' Splits the ACEs of the folder at by_UNCPath into user, group and well-known-SID buckets
        ' and merges the rights text of each SID by allow or deny and by inherited or explicit
        ' state. The merged dictionaries and the ByRef deny-type strings are then handed to one of
        ' the two dictionary search routines, which do the reporting; this Sub produces no result
        ' of its own.
        Dim objDirectorySecurity As DirectorySecurity = Nothing
        Dim objAceColl As AuthorizationRuleCollection = Nothing
        Dim objFAC As FileSystemAccessRule

        Dim strtypetemp As String = String.Empty
        Dim strAccountTemp As String = String.Empty
        Dim strAccountTemp1 As String = String.Empty
        Dim strrightstemp As String = String.Empty
        Dim InterpretedValue As String = String.Empty

        Dim DenyNIenumUserLocalTemp As New Dictionary(Of String, String)
        Dim DenyNIenumGroupLocalTemp As New Dictionary(Of String, String)
        Dim DenyNIenumBuiltInTemp As New Dictionary(Of String, String)
        ' Each enumeration dictionary maps a SID string to itself, so it acts as a set of the
        ' accounts seen on this folder for that account type; deny ACEs are recorded in the same
        ' sets as allow ACEs.
        Dim allowNIenumUserLocalTemp As New Dictionary(Of String, String)
        Dim allowNIenumGroupLocalTemp As New Dictionary(Of String, String)
        Dim allowNIenumBuiltInTemp As New Dictionary(Of String, String)

        'New changes for ACE merge
        Dim userInheritMerge As New Dictionary(Of String, String)
        ' The merge dictionaries key on the SID string plus a suffix (ALLOW or DENY for inherited
        ' ACEs, "$AllowNI" or "$DenyNI" for explicit ones), so one SID has at most one entry per
        ' suffix. userInheritMerge holds users, allowinheritMerge holds groups and aliases of both
        ' allow and deny kind, and builtInInheritMerge holds well-known SIDs.
        Dim allowinheritMerge As New Dictionary(Of String, String)
        Dim builtInInheritMerge As New Dictionary(Of String, String)
        Try
            ' The server name taken from the UNC path is kept in AssignedServerName, which
            ' SearchSharedFolderPermissions compares with the next share's server to decide
            ' whether cached domain values must be cleared; it is also passed to
            ' TranslateAccountSid.
            strAccountTemp1 = GetServerNameFromUNCPath(by_UNCPath)
            AssignedServerName = strAccountTemp1

            'Get all access rules specific to this folder
            objDirectorySecurity = System.IO.Directory.GetAccessControl(by_UNCPath)
            ' Both explicit and inherited rules are requested, with identities as
            ' SecurityIdentifier, which is what makes the DirectCast below valid. GetAccessControl
            ' throws for a missing or unreadable path, and the Catch then logs it and neither
            ' search routine runs.
            objAceColl = objDirectorySecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
            ' Each ACE is handled on its own; the same SID can appear in several ACEs, which is
            ' why every bucket checks ContainsKey before Add.
            For Each objFAC In objAceColl
                'First take a SID from the ACE and convert it to account name/group name
                'The account name conveted from SID may be or may not be fully qualified, which we have to decide on a later stage
                TranslateAccountSid(DirectCast(objFAC.IdentityReference, SecurityIdentifier), strAccountTemp1, strAccountTemp, strtypetemp)
                'Interpret permissions into permission entry name, type, advanced type,string "Full Control","Modify","Read and Execute","Read","Write" 
                Dim concatstring As String = String.Empty
                ' The rights mask becomes the text form used throughout this file, right names
                ' each followed by '#', as GetBasicCategory expects; that text is what the merge
                ' stores per SID.
                strrightstemp = InterpretEffectiveRightsWithGeneric(objFAC.FileSystemRights)
                InterpretedValue = strrightstemp
                concatstring = InterpretedValue

                ' Anything that is not Allow falls into the Else branch as a deny. Inside each
                ' branch the account type left in strtypetemp by TranslateAccountSid picks the
                ' bucket, and types other than Alias, Group, User or Well Known Sid are not
                ' recorded at all.
                If objFAC.AccessControlType = AccessControlType.Allow Then
                    '-----------Allow section start
                    If strtypetemp = "Alias" Or strtypetemp = "Group" Then
                        ' Alias and Group accounts share one set and one merge dictionary.
                        If Not allowNIenumGroupLocalTemp.ContainsKey(objFAC.IdentityReference.Value) Then
                            allowNIenumGroupLocalTemp.Add(objFAC.IdentityReference.Value, objFAC.IdentityReference.Value)
                        End If
                        'Merge start
                        If objFAC.IsInherited = True Then
                            ' Inherited allow rights of a group are merged under SID + ALLOW; a
                            ' second inherited allow ACE for the same SID is joined into the
                            ' existing text instead of throwing on a duplicate Add.
                            If Not allowinheritMerge.ContainsKey(objFAC.IdentityReference.Value + ALLOW) Then
                                allowinheritMerge.Add(objFAC.IdentityReference.Value + ALLOW, concatstring)
                            Else
                                'for checks of already present permisions 
                                Dim strmergeValue As String = String.Empty
                                Dim strmergeValue1 As System.Text.StringBuilder = New System.Text.StringBuilder()
                                allowinheritMerge.TryGetValue(objFAC.IdentityReference.Value + ALLOW, strmergeValue)
                                ' The new ACE's text goes in front of the earlier one: if the
                                ' first ACE gave "Read Permissions#" and the next "Delete#", the
                                ' stored value becomes "Delete#Read Permissions#", so the merged
                                ' order is the reverse of the ACE order.
                                strmergeValue1.Append(concatstring).Append(strmergeValue)
                                allowinheritMerge(objFAC.IdentityReference.Value + ALLOW) = strmergeValue1.ToString()
                                ' Setting the builder and the string to Nothing only drops the
                                ' references; the merged value is already in the dictionary.
                                strmergeValue1 = Nothing
                                strmergeValue = Nothing
                            End If
                        Else
                            ' Explicit allow ACEs go under the "$AllowNI" suffix so they stay
                            ' apart from inherited ones of the same SID.
                            If Not allowinheritMerge.ContainsKey(objFAC.IdentityReference.Value + "$AllowNI") Then
                                allowinheritMerge.Add(objFAC.IdentityReference.Value + "$AllowNI", concatstring)
                            Else
                                Dim strmergeValue As String = String.Empty
                                Dim strmergeValue1 As System.Text.StringBuilder = New System.Text.StringBuilder()
                                allowinheritMerge.TryGetValue(objFAC.IdentityReference.Value + "$AllowNI", strmergeValue)
                                strmergeValue1.Append(concatstring).Append(strmergeValue)
                                allowinheritMerge(objFAC.IdentityReference.Value + "$AllowNI") = strmergeValue1.ToString()
                                strmergeValue1 = Nothing
                                strmergeValue = Nothing
                            End If
                        End If
                        ' Merge end
                    ElseIf strtypetemp = "User" Then
                        'acct is user type
                        If Not allowNIenumUserLocalTemp.ContainsKey(objFAC.IdentityReference.Value) Then
                            ' Users get their own set and merge dictionary, with the same suffix
                            ' rules as groups.
                            allowNIenumUserLocalTemp.Add(objFAC.IdentityReference.Value, objFAC.IdentityReference.Value)
                        End If

                        ' Same merge pattern as for groups: inherited under ALLOW, explicit under
                        ' "$AllowNI", and a later ACE's text is prefixed to the earlier text.
                        If objFAC.IsInherited = True Then
                            If Not userInheritMerge.ContainsKey(objFAC.IdentityReference.Value + ALLOW) Then
                                userInheritMerge.Add(objFAC.IdentityReference.Value + ALLOW, concatstring)
                            Else
                                Dim strmergeValue As String = String.Empty
                                Dim strmergeValue1 As System.Text.StringBuilder = New System.Text.StringBuilder()
                                userInheritMerge.TryGetValue(objFAC.IdentityReference.Value + ALLOW, strmergeValue)
                                strmergeValue1.Append(concatstring).Append(strmergeValue)
                                userInheritMerge(objFAC.IdentityReference.Value + ALLOW) = strmergeValue1.ToString()
                                strmergeValue1 = Nothing
                                strmergeValue = Nothing
                            End If
                        Else
                            If Not userInheritMerge.ContainsKey(objFAC.IdentityReference.Value + "$AllowNI") Then
                                userInheritMerge.Add(objFAC.IdentityReference.Value + "$AllowNI", concatstring)
                            Else
                                Dim strmergeValue As String = String.Empty
                                Dim strmergeValue1 As System.Text.StringBuilder = New System.Text.StringBuilder()
                                userInheritMerge.TryGetValue(objFAC.IdentityReference.Value + "$AllowNI", strmergeValue)
                                strmergeValue1.Append(concatstring).Append(strmergeValue)
                                userInheritMerge(objFAC.IdentityReference.Value + "$AllowNI") = strmergeValue1.ToString()
                                strmergeValue1 = Nothing
                                strmergeValue = Nothing
                            End If
                        End If

                    ElseIf strtypetemp = "Well Known Sid" Then
                        'acct is special type
                        If Not allowNIenumBuiltInTemp.ContainsKey(objFAC.IdentityReference.Value) Then
                            ' The well-known SID enters the set even when its ACE is then rejected
                            ' by IsPermissionAppllicable, so this set can list SIDs that have no
                            ' merged rights.
                            allowNIenumBuiltInTemp.Add(objFAC.IdentityReference.Value, objFAC.IdentityReference.Value)
                        End If

                        If objFAC.IsInherited = True Then
                            ' Only ACEs that IsPermissionAppllicable accepts add rights for
                            ' well-known SIDs; rejected ones leave builtInInheritMerge unchanged.
                            If IsPermissionAppllicable(objFAC) = True Then
                                If Not builtInInheritMerge.ContainsKey(objFAC.IdentityReference.Value + ALLOW) Then
                                    builtInInheritMerge.Add(objFAC.IdentityReference.Value + ALLOW, concatstring)
                                Else
                                    Dim strmergeValue As String = String.Empty
                                    Dim strmergeValue1 As System.Text.StringBuilder = New System.Text.StringBuilder()
                                    builtInInheritMerge.TryGetValue(objFAC.IdentityReference.Value + ALLOW, strmergeValue)
                                    strmergeValue1.Append(concatstring).Append(strmergeValue)
                                    builtInInheritMerge(objFAC.IdentityReference.Value + ALLOW) = strmergeValue1.ToString()
                                    strmergeValue1 = Nothing
                                    strmergeValue = Nothing
                                End If
                            End If
                        Else
                            ' Explicit well-known-SID ACEs pass the same filter before being
                            ' merged under "$AllowNI".
                            If IsPermissionAppllicable(objFAC) = True Then
                                If Not builtInInheritMerge.ContainsKey(objFAC.IdentityReference.Value + "$AllowNI") Then
                                    builtInInheritMerge.Add(objFAC.IdentityReference.Value + "$AllowNI", concatstring)
                                Else
                                    Dim strmergeValue As String = String.Empty
                                    Dim strmergeValue1 As System.Text.StringBuilder = New System.Text.StringBuilder()
                                    builtInInheritMerge.TryGetValue(objFAC.IdentityReference.Value + "$AllowNI", strmergeValue)
                                    strmergeValue1.Append(concatstring).Append(strmergeValue)
                                    builtInInheritMerge(objFAC.IdentityReference.Value + "$AllowNI") = strmergeValue1.ToString()
                                    strmergeValue1 = Nothing
                                    strmergeValue = Nothing
                                End If
                            End If
                        End If
                    End If
                    '-------------------section ends---------------------------------

                Else
                    '-----------------------------Deny section start-----------------
                    If strtypetemp = "Alias" Or strtypetemp = "Group" Then
                        ' Deny ACEs of groups go into the same group set and merge dictionary as
                        ' allow ACEs; the key suffix (DENY or "$DenyNI") is the only marker of a
                        ' deny entry.
                        If Not allowNIenumGroupLocalTemp.ContainsKey(objFAC.IdentityReference.Value) Then
                            allowNIenumGroupLocalTemp.Add(objFAC.IdentityReference.Value, objFAC.IdentityReference.Value)
                        End If
                        'Merge start
                        If objFAC.IsInherited = True Then
                            ' Inherited deny rights of a group merge under SID + DENY with the
                            ' same prepend rule as the allow side.
                            If Not allowinheritMerge.ContainsKey(objFAC.IdentityReference.Value + DENY) Then
                                allowinheritMerge.Add(objFAC.IdentityReference.Value + DENY, concatstring)
                            Else
                                Dim strmergeValue As String = String.Empty
                                Dim strmergeValue1 As System.Text.StringBuilder = New System.Text.StringBuilder()
                                allowinheritMerge.TryGetValue(objFAC.IdentityReference.Value + DENY, strmergeValue)
                                strmergeValue1.Append(concatstring).Append(strmergeValue)
                                allowinheritMerge(objFAC.IdentityReference.Value + DENY) = strmergeValue1.ToString()
                                strmergeValue1 = Nothing
                                strmergeValue = Nothing
                            End If
                        Else
                            ' Explicit deny rights of a group merge under "$DenyNI".
                            If Not allowinheritMerge.ContainsKey(objFAC.IdentityReference.Value + "$DenyNI") Then
                                allowinheritMerge.Add(objFAC.IdentityReference.Value + "$DenyNI", concatstring)
                            Else
                                Dim strmergeValue As String = String.Empty
                                Dim strmergeValue1 As System.Text.StringBuilder = New System.Text.StringBuilder()
                                allowinheritMerge.TryGetValue(objFAC.IdentityReference.Value + "$DenyNI", strmergeValue)
                                strmergeValue1.Append(concatstring).Append(strmergeValue)
                                allowinheritMerge(objFAC.IdentityReference.Value + "$DenyNI") = strmergeValue1.ToString()
                                strmergeValue1 = Nothing
                                strmergeValue = Nothing
                            End If
                        End If
                        ' Merge end
                    ElseIf strtypetemp = "User" Then
                        'acct is user type
                        If Not allowNIenumUserLocalTemp.ContainsKey(objFAC.IdentityReference.Value) Then
                            ' User deny ACEs share the user set with allow ACEs; the suffixes DENY
                            ' and "$DenyNI" separate them in userInheritMerge.
                            allowNIenumUserLocalTemp.Add(objFAC.IdentityReference.Value, objFAC.IdentityReference.Value)
                        End If

                        If objFAC.IsInherited = True Then
                            If Not userInheritMerge.ContainsKey(objFAC.IdentityReference.Value + DENY) Then
                                userInheritMerge.Add(objFAC.IdentityReference.Value + DENY, concatstring)
                            Else
                                Dim strmergeValue As String = String.Empty
                                Dim strmergeValue1 As System.Text.StringBuilder = New System.Text.StringBuilder()
                                userInheritMerge.TryGetValue(objFAC.IdentityReference.Value + DENY, strmergeValue)
                                strmergeValue1.Append(concatstring).Append(strmergeValue)
                                userInheritMerge(objFAC.IdentityReference.Value + DENY) = strmergeValue1.ToString()
                                strmergeValue1 = Nothing
                                strmergeValue = Nothing
                            End If
                        Else
                            If Not userInheritMerge.ContainsKey(objFAC.IdentityReference.Value + "$DenyNI") Then
                                userInheritMerge.Add(objFAC.IdentityReference.Value + "$DenyNI", concatstring)
                            Else
                                Dim strmergeValue As String = String.Empty
                                Dim strmergeValue1 As System.Text.StringBuilder = New System.Text.StringBuilder()
                                userInheritMerge.TryGetValue(objFAC.IdentityReference.Value + "$DenyNI", strmergeValue)
                                strmergeValue1.Append(concatstring).Append(strmergeValue)
                                userInheritMerge(objFAC.IdentityReference.Value + "$DenyNI") = strmergeValue1.ToString()
                                strmergeValue1 = Nothing
                                strmergeValue = Nothing
                            End If
                        End If

                    ElseIf strtypetemp = "Well Known Sid" Then
                        'acct is special type
                        If Not allowNIenumBuiltInTemp.ContainsKey(objFAC.IdentityReference.Value) Then
                            ' As on the allow side, the SID enters the well-known set before the
                            ' applicability filter is applied.
                            allowNIenumBuiltInTemp.Add(objFAC.IdentityReference.Value, objFAC.IdentityReference.Value)
                        End If

                        If objFAC.IsInherited = True Then
                            ' Inherited deny rights of well-known SIDs are kept only when
                            ' IsPermissionAppllicable accepts the ACE.
                            If IsPermissionAppllicable(objFAC) = True Then
                                If Not builtInInheritMerge.ContainsKey(objFAC.IdentityReference.Value + DENY) Then
                                    builtInInheritMerge.Add(objFAC.IdentityReference.Value + DENY, concatstring)
                                Else
                                    Dim strmergeValue As String = String.Empty
                                    Dim strmergeValue1 As System.Text.StringBuilder = New System.Text.StringBuilder()
                                    builtInInheritMerge.TryGetValue(objFAC.IdentityReference.Value + DENY, strmergeValue)
                                    strmergeValue1.Append(concatstring).Append(strmergeValue)
                                    builtInInheritMerge(objFAC.IdentityReference.Value + DENY) = strmergeValue1.ToString()
                                    strmergeValue1 = Nothing
                                    strmergeValue = Nothing
                                End If
                            End If
                        Else
                            ' Explicit deny ACEs of well-known SIDs pass the same filter before
                            ' merging under "$DenyNI".
                            If IsPermissionAppllicable(objFAC) = True Then
                                If Not builtInInheritMerge.ContainsKey(objFAC.IdentityReference.Value + "$DenyNI") Then
                                    builtInInheritMerge.Add(objFAC.IdentityReference.Value + "$DenyNI", concatstring)
                                Else
                                    Dim strmergeValue As String = String.Empty
                                    Dim strmergeValue1 As System.Text.StringBuilder = New System.Text.StringBuilder()
                                    builtInInheritMerge.TryGetValue(objFAC.IdentityReference.Value + "$DenyNI", strmergeValue)
                                    strmergeValue1.Append(concatstring).Append(strmergeValue)
                                    builtInInheritMerge(objFAC.IdentityReference.Value + "$DenyNI") = strmergeValue1.ToString()
                                    strmergeValue1 = Nothing
                                    strmergeValue = Nothing
                                End If
                            End If
                        End If
                    End If
                End If
            Next objFAC

            ' SearchSharedFolderPermissions reloads _permissionGroups for each share; when it
            ' holds entries only those accounts are searched, otherwise every collected account is
            ' reported. Both routines take the same fifteen arguments, ending with TYPE_FOLDER as
            ' the object type.
            If _permissionGroups.Count > 0 Then
                SearchSpecificUserPermissionsFromDictionary(allowNIenumUserLocalTemp,
                    DenyNIenumUserLocalTemp,
                    userInheritMerge,
                    allowNIenumGroupLocalTemp,
                    DenyNIenumGroupLocalTemp,
                    allowinheritMerge,
                    allowNIenumBuiltInTemp,
                    DenyNIenumBuiltInTemp,
                    builtInInheritMerge,
                    enumUserTempDenyType,
                    enumGroupTempDenyType,
                    by_UNCPath,
                    enumUserTempDenyPermissionType,
                    enumGroupTempDenyPermissionType,
                    TYPE_FOLDER)
            Else
                SearchAllItemsPermissionFromDictionary(allowNIenumUserLocalTemp,
                    DenyNIenumUserLocalTemp,
                    userInheritMerge,
                    allowNIenumGroupLocalTemp,
                    DenyNIenumGroupLocalTemp,
                    allowinheritMerge,
                    allowNIenumBuiltInTemp,
                    DenyNIenumBuiltInTemp,
                    builtInInheritMerge,
                    enumUserTempDenyType,
                    enumGroupTempDenyType,
                    by_UNCPath,
                    enumUserTempDenyPermissionType,
                    enumGroupTempDenyPermissionType,
                    TYPE_FOLDER)
            End If

        Catch ex As Exception
            ' Any failure in reading or splitting the ACL is logged under the name
            ' "SeperatePrincipalsFromAceListUsingDictionary" and swallowed, so neither search
            ' routine runs for this folder.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperatePrincipalsFromAceListUsingDictionary")
        Finally
            ' The Finally only clears local references; the merge dictionaries are not emptied
            ' here and simply go out of scope.
            DenyNIenumBuiltInTemp = Nothing
            allowNIenumBuiltInTemp = Nothing

            DenyNIenumUserLocalTemp = Nothing
            allowNIenumUserLocalTemp = Nothing

            DenyNIenumGroupLocalTemp = Nothing
            allowNIenumGroupLocalTemp = Nothing

            objDirectorySecurity = Nothing
            objAceColl = Nothing

            strtypetemp = Nothing
            strAccountTemp = Nothing
            strAccountTemp1 = Nothing
            strrightstemp = Nothing
            InterpretedValue = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Turns a rights mask into one basic permission name through the '#'-joined right list. When
    ''' the list matches no basic category the result is empty, blnisspecial is True and
    ''' strSpecialRights receives the raw list; an exception is logged and the value computed so far
    ''' is returned.
    ''' </summary>
    Private Function InterpretAccessMask(ByVal FileSystemRights As FileSystemRights, ByRef blnisspecial As Boolean, ByRef strSpecialRights As String) As String
        Dim InterpretedValue As String = String.Empty

        Try
            InterpretedValue = String.Empty
            If String.IsNullOrEmpty(InterpretedValue) Then
                ' If the list is "List Folder / Read Data#Read Attributes#Read Extended
                ' Attributes#Read Permissions#", GetBasicCategory returns READ and leaves
                ' blnisspecial False.
                InterpretedValue = InterpretEffectiveRightsWithGeneric(FileSystemRights)
                InterpretedValue = GetBasicCategory(InterpretedValue, blnisspecial, strSpecialRights)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccessMaskBasicRights")
        End Try
        InterpretAccessMask = InterpretedValue
    End Function

    ''' <summary>
    ''' Like InterpretAccessMask but built on GetBasicCategorySpecial, which can return several
    ''' '#'-joined names, such as READ and WRITE for the read-and-write list; an unmatched list
    ''' yields empty with blnisspecial True.
    ''' </summary>
    Private Function GetSpecialRightsCategory(ByVal FileSystemRights As FileSystemRights, ByRef blnisspecial As Boolean, ByRef strSpecialRights As String) As String
        Dim InterpretedValue As String = String.Empty

        Try
            InterpretedValue = String.Empty
            If String.IsNullOrEmpty(InterpretedValue) Then
                InterpretedValue = InterpretEffectiveRightsWithGeneric(FileSystemRights)
                InterpretedValue = GetBasicCategorySpecial(InterpretedValue, blnisspecial, strSpecialRights)
                ' Special lists come back empty so callers see only recognised categories; the raw
                ' list is still available through strSpecialRights.
                If blnisspecial = True Then
                    InterpretedValue = String.Empty
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccessMaskBasicRights_Special")
        End Try
        GetSpecialRightsCategory = InterpretedValue
    End Function

    ''' <summary>
    ''' Same mapping as InterpretAccessMask through GetBasicCategory, with the result forced to
    ''' empty whenever the rights are flagged special.
    ''' </summary>
    Private Function GetDefaultReportsRightsCategory(ByVal FileSystemRights As FileSystemRights, ByRef blnisspecial As Boolean, ByRef strSpecialRights As String) As String
        Dim InterpretedValue As String = String.Empty

        Try
            InterpretedValue = String.Empty
            If String.IsNullOrEmpty(InterpretedValue) Then
                InterpretedValue = InterpretEffectiveRightsWithGeneric(FileSystemRights)
                InterpretedValue = GetBasicCategory(InterpretedValue, blnisspecial, strSpecialRights)
                If blnisspecial = True Then
                    InterpretedValue = String.Empty
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccessMaskBasicRightsForDefaultreports")
        End Try
        GetDefaultReportsRightsCategory = InterpretedValue
    End Function

    ''' <summary>
    ''' Maps a '#'-terminated right list to one basic permission name by exact whole-string
    ''' comparison, so the right names must appear in exactly this order with a trailing '#'. A
    ''' superset, such as the Modify list plus one extra right, matches nothing and is reported as
    ''' special.
    ''' </summary>
    Public Function GetBasicCategory(ByVal strAceRight As String, ByRef blnIsSpecial As Boolean, ByRef SpecialPermissions As String) As String

        Dim RetString As String = String.Empty
        Try
            ' blnIsSpecial is reset on each call, while SpecialPermissions is written only for
            ' unmatched input and otherwise keeps the caller's value.
            blnIsSpecial = False

            ' The checks are separate Ifs rather than ElseIf; all candidate strings differ in
            ' content, so at most one can match a given input.
            If String.Equals(strAceRight, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                RetString = READ
            End If

            If String.Equals(strAceRight, "Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#", StringComparison.InvariantCultureIgnoreCase) Then
                RetString = WRITE
            End If

            ' This comparison and the Full Control one use the default case-sensitive ordinal
            ' comparison, while the others ignore case.
            If String.Equals(strAceRight, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#") Then
                RetString = READ_AND_WRITE
            End If

            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                RetString = "Read,Write and Execute"
            End If

            ' Besides the full lists, the short forms "Read and ExecuteM#" and "ModifyM#" are
            ' accepted for Read and Execute and for Modify; the other categories have no short
            ' form here.
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(strAceRight, "Read and ExecuteM#", StringComparison.InvariantCultureIgnoreCase) Then
                RetString = "Read and Execute (List Folder Contents)"
            End If

            'if for modify
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(strAceRight, "ModifyM#", StringComparison.InvariantCultureIgnoreCase) Then
                RetString = "Modify"
            End If

            ' Full Control requires all thirteen right names in this exact order.
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete Subfolders and Files#Delete#Read Permissions#Change Permissions#Take Ownership#") Then
                RetString = "Full Control"
            End If

            ' An empty result marks the rights as special: "Read Permissions#" alone matches no
            ' list, so the function returns empty, sets blnIsSpecial True and copies "Read
            ' Permissions#" into SpecialPermissions.
            If String.IsNullOrEmpty(RetString) Then
                blnIsSpecial = True
                SpecialPermissions = strAceRight
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetBasicCategory")
        End Try
        Return RetString
    End Function

    ''' <summary>
    ''' Variant of GetBasicCategory that returns the matched names, each followed by '#', and splits
    ''' the read-and-write list into READ + "#" + WRITE + "#". It has no short forms, so "ModifyM#"
    ''' is treated as special here.
    ''' </summary>
    Public Function GetBasicCategorySpecial(ByVal strAceRight As String, ByRef blnIsSpecial As Boolean, ByRef SpecialPermissions As String) As String

        Dim RetString As String = String.Empty
        Dim sbRights As New System.Text.StringBuilder()
        Dim strSeparator As String = "#"
        Try
            blnIsSpecial = False

            If String.Equals(strAceRight, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                RetString = READ
                sbRights.Append(RetString).Append(strSeparator)
            End If

            If String.Equals(strAceRight, "Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#", StringComparison.InvariantCultureIgnoreCase) Then
                RetString = WRITE
                sbRights.Append(RetString).Append(strSeparator)
            End If

            If String.Equals(strAceRight, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#") Then
                RetString = READ_AND_WRITE
                ' RetString is set, but the return value comes from sbRights, so this case yields
                ' the two separate names rather than READ_AND_WRITE.
                sbRights.Append(READ).Append(strSeparator).Append(WRITE).Append(strSeparator)
            End If

            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                RetString = "Read,Write and Execute"
                sbRights.Append(RetString).Append(strSeparator)
            End If

            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                RetString = "Read and Execute (List Folder Contents)"
                sbRights.Append(RetString).Append(strSeparator)
            End If

            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                RetString = "Modify"
                sbRights.Append(RetString).Append(strSeparator)
            End If

            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete Subfolders and Files#Delete#Read Permissions#Change Permissions#Take Ownership#") Then
                RetString = "Full Control"
                sbRights.Append(RetString).Append(strSeparator)
            End If

            ' Special is decided on the builder, not on RetString; an unmatched list returns empty
            ' and copies the raw list into SpecialPermissions.
            If String.IsNullOrEmpty(sbRights.ToString()) Then
                blnIsSpecial = True
                SpecialPermissions = strAceRight
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetBasicCategorySpecial")
        End Try
        Return sbRights.ToString()
    End Function

#Region "SharedFolder Permissions"

    ''' <summary>
    ''' Searches and lists the files, Folder under the specified build-in reports .
    ''' </summary>
    ''' <param name="varShareFoldersList">Contains All Share folder UNC paths.</param>
    ''' <param name="varEnumShareFolderslevel">Contains all values to include subfolder permission.</param>
    ''' <param name="varSubFolderlevelList">Contains the subfolders level.</param>
    ''' <param name="strTableName1">Temporary table One</param>
    ''' <param name="strTableName2">Temporary table Two</param>
    ''' <param name="blnHideIdenticalPermissons">Flag used for filtering the identical permissions </param>
    ''' <param name="varShareDomainList">Specifies the Domains for which we are going to report </param>
    ''' <remarks></remarks>
    Public Sub SearchSharedFolderPermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object)
        Dim currentServerName As String = String.Empty
        Try
            Cursor.Current = Cursors.Arrow

            ' The table names are kept in fields for the per-item store routines;
            ' SearchFileObjectPermission writes its same-as-parent rows to _secondTableName.
            _firstTableName = strTableName1
            _secondTableName = strTableName2

            Dim I As Integer = 0
            For I = I To varShareFoldersList.GetUpperBound(0) - 1

                ' Cancellation is checked before each share is started; once it is set, the
                ' remaining shares are skipped.
                If _cancelRequested = True Then Exit For
                currentServerName = GetServerNameFromUNCPath(CStr(varShareFoldersList(I)))
                ' A share on a different server from the last one resolved clears the cached
                ' server, domain controller and domain values, so values cached for the previous
                ' server are not reused. String.Compare is case-sensitive, so the same server
                ' written in different case also clears the cache.
                If String.Compare(currentServerName, AssignedServerName) <> 0 Then
                    AssignedDomainController = String.Empty
                    AssignedServerName = String.Empty
                    AssignedDomainName = String.Empty
                    _cachedDomainName = String.Empty
                    _cachedDomainController = String.Empty
                End If

                ' The account filter is reloaded for every share from ReportName;
                ' SeparatePrincipalsFromAceList2 later reads it to choose between the
                ' specific-account and the all-accounts search.
                _permissionGroups = GetAccountsToSearch(ReportName)

                ' CBool and CLng convert the per-share flag and depth; a value that cannot convert
                ' throws, and because the Catch is outside the loop, that share and every later
                ' one are abandoned.
                SearchSubFolderPermissions(currentServerName, CStr(varShareFoldersList(I)), CBool(varEnumShareFolderslevel(I)), CLng(varSubFolderlevelList(I)), blnHideIdenticalPermissons, CStr(varShareDomainList(I)))
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchShareFoldersPermissions")
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Records one file or folder: reads its security descriptor, owner and object type, works out
    ''' the share and display names, then either splits its ACEs into the report tables or, for an
    ''' empty ACL when IsFromShareFolder is False, writes a same-as-parent row.
    ''' </summary>
    Private Sub SearchFileObjectPermission(ByVal currentServerName As String, ByVal str_file_fullname As String, ByVal IsFromShareFolder As Boolean)

        Dim objFileSecurity As FileSecurity = Nothing
        Dim objAuthorisationRuleCollection As AuthorizationRuleCollection = Nothing

        Dim pStrFileFolderName As String = String.Empty
        Dim strFolderPath As String = String.Empty
        Dim strParentFolder1 As String = String.Empty
        Dim strbuiltinName As String = String.Empty
        Dim strObjectName As String = String.Empty
        Dim strIsinherited As String = String.Empty
        Dim strsourceName As String = String.Empty
        Dim strFileValiditiy As String = String.Empty
        Dim strAccessDomain As String = String.Empty

        Try
            ' GetAccessControl throws for paths the process cannot read; the Catch logs it and
            ' nothing is stored for this item.
            objFileSecurity = System.IO.File.GetAccessControl(str_file_fullname)
            objAuthorisationRuleCollection = objFileSecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))

            ' strbuiltinName is filled with the owner name and strObjectName is compared with
            ' TYPE_FILE and TYPE_FOLDER below, which decides both the name handling and the ACE
            ' routine.
            GetFileOwnerName(objFileSecurity, currentServerName, strbuiltinName) ' Gives owner names
            CheckResourceType(str_file_fullname, strObjectName)  ' File or Folder

            ' StatusText is run through GetShareFolderNameFromUNCPath and its last path segment
            ' becomes the parent-folder value stored with every row for this item.
            strParentFolder1 = GetShareFolderNameFromUNCPath(StatusText)
            strParentFolder1 = System.IO.Path.GetFileName(strParentFolder1)

            If strObjectName = TYPE_FILE Then

                GetShareFolderNameFromUNCPathForFile(str_file_fullname, strFolderPath)

                pStrFileFolderName = System.IO.Path.GetFileName(strFolderPath)

            ElseIf strObjectName = TYPE_FOLDER Then
                ' A folder whose full name equals StatusText is its own folder path; any other
                ' folder is reported under its parent directory.
                If String.Equals(StatusText, str_file_fullname) Then
                    strFolderPath = StatusText
                    pStrFileFolderName = GetShareFolderNameFromUNCPath(str_file_fullname)
                    pStrFileFolderName = System.IO.Path.GetFileName(pStrFileFolderName)
                Else
                    strFolderPath = GetShareFolderNameFromUNCPath(str_file_fullname)
                    'Get the parent folder Name
                    strFolderPath = System.IO.Path.GetDirectoryName(strFolderPath)
                    ' The parent directory of the returned path is taken and prefixed with "\\" so
                    ' strFolderPath is stored in UNC form.
                    strFolderPath = "\\" + strFolderPath
                    pStrFileFolderName = GetShareFolderNameFromUNCPath(str_file_fullname)
                    pStrFileFolderName = System.IO.Path.GetFileName(pStrFileFolderName)
                End If
            End If

            'Write the current Folder to the log file
            If IsInteractive = "N" Then
                ' In non-interactive runs each visited path goes to the validator stream and the
                ' status file, which leaves a trace of progress even when a later step fails.
                ValidatorInfo.OpenStream.WriteLine(str_file_fullname)
                WriteToStatusFile(ValidatorInfo, str_file_fullname)
            End If

            ' The ACE split runs only when StoreFileProperties returns True, so security rows are
            ' not produced for an item whose properties row failed.
            If Not IsFileAclEmpty(str_file_fullname) Then
                If StoreFileProperties(MainTable, currentServerName, strParentFolder1, pStrFileFolderName, strObjectName, str_file_fullname, strbuiltinName) = True Then
                    If strObjectName = TYPE_FILE Then
                        ' Files and folders use different ACE separation routines; both receive
                        ' the share name, display name, full path and server.
                        SeparateUserAndGroupsFromAceList2(strParentFolder1, pStrFileFolderName, str_file_fullname, currentServerName)
                    Else
                        'for Folder
                        SeparateUserAndGroupsFromAceList(strParentFolder1, pStrFileFolderName, str_file_fullname, currentServerName)
                    End If
                End If
            Else
                ' An empty ACL is reported as same-as-parent with validity YES only when
                ' IsFromShareFolder is False; for the share folder itself nothing is written.
                If IsFromShareFolder = False Then
                    strIsinherited = SAME_AS_PARENT
                    strsourceName = SAME_AS_PARENT
                    strFileValiditiy = YES
                    StoreFileProperties(MainTable, currentServerName, strParentFolder1, pStrFileFolderName, strObjectName, str_file_fullname, strbuiltinName)
                    ' strAccessDomain is still empty here, so this row carries no access domain.
                    StoreFileSecurity2(_secondTableName, currentServerName, strParentFolder1, pStrFileFolderName, str_file_fullname, strsourceName, strIsinherited, strFileValiditiy, strAccessDomain, strObjectName)
                End If
            End If
            '----------------------------------------------------------
        Catch ex As Exception

            ' Error number 5 is logged with the fixed text "Access is denied"; other errors keep
            ' their own description, and in both cases the item is skipped without rethrowing.
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", " SearchFileObjectPermission")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", " SearchFileObjectPermission")
            End If

        Finally

            ' Only local references are cleared here; rows already written to the tables before a
            ' failure stay in place.
            objFileSecurity = Nothing
            objAuthorisationRuleCollection = Nothing

            strFolderPath = Nothing
            pStrFileFolderName = Nothing

            strIsinherited = Nothing
            strAccessDomain = Nothing
            strFileValiditiy = Nothing
            strsourceName = Nothing
        End Try
    End Sub

End Class
