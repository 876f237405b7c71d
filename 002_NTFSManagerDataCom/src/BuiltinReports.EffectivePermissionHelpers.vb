' Works out effective NTFS permissions for the built-in reports and resolves accounts and groups
' against the local machine and the domain. Rights travel as "#"-separated strings: they are split
' into lists, "Full Control" is expanded to the thirteen individual rights, and one list is
' subtracted from another. Directory lookups bind to AssignedDomainController with the current
' identity when _hasRights is True. Otherwise they use the credentials that ShowConnectAsDialog
' caches in _cachedDomainName and _cachedDomainController, so that dialog must succeed first. The
' folder and file entry points read an ACL, write the item's properties to MainTable, and hand any
' non-empty ACL to the ACE-splitting routines.
Imports System.Text
Imports System.Security.Principal
Imports System.DirectoryServices
Imports System.Security.AccessControl
Imports System.IO
Imports NTFSManagerCommon

Partial Public Class BuiltinReports
#Region "Declaration"

#End Region

#Region " - Getting local group name "
    ''' <summary>
    ''' Decides whether a group belongs to this machine rather than to the domain. The group, domain
    ''' and computer names are upper-cased and the group's holder name is compared against them. The
    ''' parameter is ByRef but is only read, because the work is done on a copy.
    ''' </summary>
    Public Function IsLocalGroup(ByRef strGroupName As String) As Boolean
        Dim strGrpHolderName As String = String.Empty
        Dim blnReturn As Boolean = False
        Dim strLocalGroup As String
        Dim strDomainName As String = String.Empty
        Dim strComputerName As String = String.Empty
        strLocalGroup = String.Empty

        Try
            strLocalGroup = strGroupName
            strLocalGroup = strLocalGroup.ToUpper

            strDomainName = AssignedDomainName
            strDomainName = strDomainName.ToUpper

            strComputerName = AssignedServerName
            strComputerName = strComputerName.ToUpper

            ' GetGroupHolder receives the upper-cased name and fills strGrpHolderName with the
            ' holder to compare against.
            Call GetGroupHolder(strLocalGroup, strGrpHolderName)

            ' The domain test comes first. If AssignedDomainName and AssignedServerName are equal,
            ' for example both "FS01", a holder of "FS01" returns False. A holder that matches
            ' none of the three names also keeps the default of False.
            If strGrpHolderName = strDomainName Then
                blnReturn = False

            ElseIf strGrpHolderName = "BUILTIN" Then
                blnReturn = True

            ElseIf strGrpHolderName = strComputerName Then
                blnReturn = True

            End If

        Catch ex As Exception
            ' An exception is logged and the method returns False, which is the same answer as for
            ' a domain group.
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalGroup")

        Finally
            strLocalGroup = Nothing
            strComputerName = Nothing
            strDomainName = Nothing

        End Try

        Return blnReturn
    End Function
#End Region


    ''' <summary>
    ''' Removes duplicates from a "#"-separated rights string and keeps the order of first
    ''' appearance. For example, "Read#Write#Read#" splits into "Read", "Write", "Read" and "". The
    ''' unique list is "Read", "Write", "", and the result is "Read#Write#". On an exception the
    ''' method logs and returns an empty string.
    ''' </summary>
    Private Function RemoveRepeatedPermissionsFromString(ByRef strAccessType As String) As String
        Dim sbAccessTexts As New StringBuilder
        Dim sbAccessText1 As String = "^"
        Dim sbAccessText2 As String = "#"
        Dim arrAccessText() As String
        Dim listAccessText As New List(Of String)
        Dim strUniqueAccessText As String = String.Empty
        Try
            ' Split returns one empty element for an empty input and a trailing empty element when
            ' the input ends in "#". That empty element survives the uniqueness check as a single
            ' entry.
            arrAccessText = Split(strAccessType, sbAccessText2)
            For iCnt = 0 To arrAccessText.Length - 1
                If Not listAccessText.Contains(arrAccessText(iCnt)) Then
                    listAccessText.Add(arrAccessText(iCnt))
                End If
            Next
            For Each strAccess In listAccessText
                ' Only non-empty entries get a trailing separator, so an empty entry adds nothing.
                ' An empty input therefore returns "" rather than "#".
                If strAccess <> "" Then
                    sbAccessTexts.Append(strAccess).Append(sbAccessText2)
                Else
                    sbAccessTexts.Append(strAccess)
                End If
            Next
            strUniqueAccessText = sbAccessTexts.ToString
            listAccessText.Clear()
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "RemoveRepeatedPermissionsFromString")
        Finally
            listAccessText = Nothing
            sbAccessTexts = Nothing
            arrAccessText = Nothing
            sbAccessText1 = Nothing
            sbAccessText2 = Nothing
        End Try
        Return strUniqueAccessText
    End Function


    ''' <summary>
    ''' Despite the name, this computes a difference. strEffectiveRights receives every folder right
    ''' that is absent from the group rights, each followed by "#". It is reset to "" first, so an
    ''' exception partway leaves only the rights appended so far.
    ''' </summary>
    Private Sub InterSectGrouprights(ByVal strFolderPermission As String, ByVal strGroupPermission As String, ByRef strEffectiveRights As String)
        Dim listFolderPermission As New List(Of String)
        Dim listGroupPermission As New List(Of String)
        Dim arrFolderPermission() As String = Nothing
        Dim arrGroupPermission() As String = Nothing
        Dim strTotalRights As String = String.Empty

        Try
            strEffectiveRights = ""
            ' The trailing "#" makes the split yield one empty entry, and AddSplittedEntries adds
            ' that to the list as well. The folder list drops it again, so no empty right is
            ' emitted.
            strTotalRights = "Traverse Folder / Execute File#" & _
                                "List Folder / Read Data#" & _
                                "Read Attributes#" & _
                                "Read Extended Attributes#" & _
                                "Create Files / Write Data#" & _
                                "Create Folders / Append Data#" & _
                                "Write Attributes#" & _
                                "Write Extended Attributes#" & _
                                "Delete Subfolders and Files#" & _
                                "Delete#" & _
                                "Read Permissions#" & _
                                "Change Permissions#" & _
                                "Take Ownership#"
            arrFolderPermission = Split(strFolderPermission, "#")
            arrGroupPermission = Split(strGroupPermission, "#")

            ' A "Full Control" entry is replaced by all thirteen rights from strTotalRights. The
            ' entry is then set to Nothing so that the literal text "Full Control" is not added as
            ' well.
            For Each strPermission In arrFolderPermission
                If strPermission = "Full Control" Then
                    Call AddSplittedEntries(strTotalRights, listFolderPermission)
                    listFolderPermission.Remove("")
                    strPermission = Nothing
                End If
                ' In Visual Basic an empty string compares equal to Nothing, so this test also
                ' skips the empty pieces produced by empty input or a trailing "#".
                If Not listFolderPermission.Contains(strPermission) And Not strPermission = Nothing Then
                    listFolderPermission.Add(strPermission)
                End If
            Next
            RemoveRepeatedPermissionFromList(listFolderPermission)

            ' The group list goes through the same expansion. When the group string is empty, the
            ' list stays empty and every folder right passes through the loop below.
            For Each strPermission In arrGroupPermission
                If strPermission = "Full Control" Then
                    Call AddSplittedEntries(strTotalRights, listGroupPermission)
                    strPermission = Nothing
                End If
                If Not listGroupPermission.Contains(strPermission) And Not strPermission = Nothing Then
                    listGroupPermission.Add(strPermission)
                End If
            Next
            RemoveRepeatedPermissionFromList(listGroupPermission)

            ' Worked case: folder "Full Control" and group "Delete#Read Permissions#". The folder
            ' list holds 13 rights and the group list holds 2, so the result is the other 11
            ' rights, each ending in "#". An empty group list returns all folder rights unchanged.
            For Each strFolderAccessOfUser In listFolderPermission
                If listGroupPermission.Count > 0 Then
                    If Not listGroupPermission.Contains(strFolderAccessOfUser) Then
                        strEffectiveRights += strFolderAccessOfUser + "#"
                    End If
                Else
                    strEffectiveRights += strFolderAccessOfUser + "#"
                End If
            Next

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterSectGrouprights")

        Finally
            arrGroupPermission = Nothing
            arrFolderPermission = Nothing
            listFolderPermission = Nothing
            listGroupPermission = Nothing
            strTotalRights = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds the list with only the first occurrence of each value, in the original order. The
    ''' caller's variable is rebound through ByRef to the new list.
    ''' </summary>
    Private Sub RemoveRepeatedPermissionFromList(ByRef listAccessRights As List(Of String))
        Dim listUniqueAccess As New List(Of String)
        Try
            For Each strAccessRight In listAccessRights
                If Not listUniqueAccess.Contains(strAccessRight) Then
                    listUniqueAccess.Add(strAccessRight)
                End If
            Next
            ' The original list object is emptied before the caller's variable is repointed. Any
            ' other reference to that object will therefore see it empty.
            listAccessRights.Clear()
            listAccessRights = listUniqueAccess
            listUniqueAccess = Nothing
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "RemoveRepeatedPermissionFromList")

        End Try
    End Sub

    'Get Account's Name 
    Private Function TranslateAccountSidWithoutType(ByVal strSID As String, ByVal strImpersonateDomainControllerNameLocal As String, ByRef TranslatedAccount As String) As Boolean
        ' Holds the SID in binary form for LookupAccountSid. At 101 bytes it is larger than any
        ' binary SID.
        Dim bSIDasIdentifier(100) As Byte
        Dim lResult As Long = 0
        Dim strSIDasIdentifier As String = ""
        Dim lUse As Long = 0
        Dim strAccount As String = String.Empty
        Dim strDomain As String = String.Empty
        Dim lAccount As Integer = 0
        Dim lDomain As Integer = 0

        Try
            Dim sidSidinfo As New SecurityIdentifier(strSID)
            TranslatedAccount = ""

            sidSidinfo.GetBinaryForm(bSIDasIdentifier, 0)

            ' First call with empty buffers and zero lengths. LookupAccountSid reports the
            ' required account and domain lengths in lAccount and lDomain.
            lResult = LookupAccountSid(strImpersonateDomainControllerNameLocal, _
                    bSIDasIdentifier, _
                    strAccount, _
                    lAccount, _
                    strDomain, _
                    lDomain, _
                    lUse)

            ' Buffers are padded with spaces to the reported length plus one. The second call then
            ' fills them and updates the lengths to the number of characters written.
            strAccount = StrDup(lAccount + 1, " ")
            strDomain = StrDup(lDomain + 1, " ")
            lResult = LookupAccountSid(strImpersonateDomainControllerNameLocal, _
                    bSIDasIdentifier, _
                    strAccount, _
                    lAccount, _
                    strDomain, _
                    lDomain, _
                    lUse)

            ' The names are cut to the returned lengths and joined as DOMAIN\account. For a SID
            ' with no domain, such as an empty domain and account "Everyone", the joined text
            ' "\Everyone" becomes "Everyone".
            strSIDasIdentifier = strDomain.Substring(0, lDomain) + "\" + strAccount.Substring(0, lAccount)
            If strSIDasIdentifier.StartsWith("\") Then
                strSIDasIdentifier = Trim(strSIDasIdentifier.Replace("\", ""))
            End If
            ' An empty result, for example when both lengths come back as zero, is reported as
            ' UNKNOWN_ACCOUNT rather than as an empty string. If an exception is logged,
            ' TranslatedAccount keeps whatever value it had when the exception occurred.
            If String.IsNullOrEmpty(strSIDasIdentifier) Then
                TranslatedAccount = UNKNOWN_ACCOUNT
            Else
                TranslatedAccount = strSIDasIdentifier
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TranslateAccountSidwithouttype")
            strSIDasIdentifier = ""
        End Try
    End Function

    ''' <summary>
    ''' Appends each "#"-separated piece of strAccessRights that the list does not already hold, in
    ''' order. This includes a single empty piece, which is why callers may have to remove "".
    ''' </summary>
    Private Sub AddSplittedEntries(ByVal strAccessRights As String, ByRef listTotalRight As List(Of String))
        Dim arrTotalAccessRights() As String
        Try
            arrTotalAccessRights = Split(strAccessRights, "#")
            Dim strAccess As String
            For Each strAccess In arrTotalAccessRights
                If Not listTotalRight.Contains(strAccess) Then
                    listTotalRight.Add(strAccess)
                End If
            Next

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "AddSplittedEntries")

        End Try
    End Sub

    ''' <summary>
    ''' Escapes the characters that have special meaning in an LDAP search filter value. For
    ''' example, "a*(b)" becomes "a\2a\28b\29". Nothing is returned unchanged.
    ''' </summary>
    Private Shared Function EscapeLdapFilterValue(ByVal strValue As String) As String
        If strValue Is Nothing Then
            Return strValue
        End If
        ' The backslash is replaced first. Otherwise the backslashes introduced by the later
        ' replacements would be escaped a second time.
        Return strValue.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(vbNullChar, "\00")
    End Function

    ''' <summary>
    ''' Finds the LDAP path of a domain group by its sAMAccountName. When no group matches or an
    ''' exception occurs, strLDAPGroupPath keeps the value the caller passed in.
    ''' </summary>
    Private Sub GetGroupPathInDomainController(ByVal strGroupName As String, ByRef strLDAPGroupPath As String)
        Dim strlDAPPath As String = "LDAP://"
        Dim strImpersonateDomainControllerName As String = String.Empty
        Dim strPrefixedGroupName As String = String.Empty

        Dim strSID As Object
        Dim searchResult As SearchResult
        Dim SearchResults As DirectorySearcher = Nothing
        Dim ntEntry As DirectoryEntry = Nothing

        Try
            strPrefixedGroupName = strGroupName
            ' For example, "BUILTIN\Administrators" becomes "\Administrators" here. The
            ' separator-stripping step below then reduces it to "Administrators".
            If strPrefixedGroupName.Contains("BUILTIN") Then
                strPrefixedGroupName = Trim(strPrefixedGroupName.Replace("BUILTIN", ""))
            End If
            ' Without rights of its own, the bind uses the user name and password stored by
            ' ShowConnectAsDialog.
            If _hasRights = True Then
                ntEntry = New DirectoryEntry(strlDAPPath & AssignedDomainController)
            Else
                ntEntry = New DirectoryEntry(strlDAPPath & AssignedDomainController, _cachedDomainName, _cachedDomainController)
            End If
            ntEntry.RefreshCache(New String() {"msds-principalname", "primarygrouptoken"})
            ' If the attribute has several values, the last one read wins. An empty result sends
            ' the name through the AssignedDomainName branch below.
            For Each strSID In ntEntry.Properties("msds-principalname")
                strImpersonateDomainControllerName = strSID.ToString()
            Next
            ' The domain prefix is removed only when the helper reports that the name is qualified
            ' by that domain. Only the first occurrence is removed, so the domain text can still
            ' appear later in the group name.
            If strImpersonateDomainControllerName = "" Then
                strImpersonateDomainControllerName = AssignedDomainName
                If IsPathOnServer(strPrefixedGroupName, strImpersonateDomainControllerName) = True Then
                    strPrefixedGroupName = RemoveFirstOccurence(strPrefixedGroupName, strImpersonateDomainControllerName, "")
                End If
            Else
                If IsFormattedPathForDc(strPrefixedGroupName, strImpersonateDomainControllerName) = True Then
                    strPrefixedGroupName = RemoveFirstOccurence(strPrefixedGroupName, strImpersonateDomainControllerName, "")
                End If
            End If
            ' Every backslash and slash is removed, not only the leading separator, before the
            ' name is used as sAMAccountName.
            strPrefixedGroupName = Trim(strPrefixedGroupName.Replace("\", ""))
            strPrefixedGroupName = Trim(strPrefixedGroupName.Replace("/", ""))

            ' The name is escaped so that characters such as "*" or "(" match literally instead of
            ' changing the filter.
            SearchResults = New DirectorySearcher(ntEntry, "( & (objectclass=group)(samaccountname=" & EscapeLdapFilterValue(strPrefixedGroupName) & "))")

            ' When several entries match, each one overwrites the path, so the caller receives the
            ' last path returned.
            Using groupResults As SearchResultCollection = SearchResults.FindAll()
                For Each searchResult In groupResults
                    strLDAPGroupPath = searchResult.Path
                Next
            End Using

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupPathInDomainController")
        Finally
            If ntEntry IsNot Nothing Then ntEntry.Dispose()
            If SearchResults IsNot Nothing Then SearchResults.Dispose()
            ntEntry = Nothing
            SearchResults = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Same lookup as the group version, but for user objects. "BUILTIN" is not stripped here, and
    ''' only msds-principalname is refreshed.
    ''' </summary>
    Private Sub GetUserPathInDomainController(ByVal strGroupName As String, ByRef strLDAPUserPath As String)
        Dim strlDAPPath As String = "LDAP://"
        Dim strImpersonateDomainControllerName As String = String.Empty
        Dim strPrefixedGroupName As String = String.Empty

        Dim strSID As Object
        Dim searchResult As SearchResult
        Dim SearchResults As DirectorySearcher = Nothing
        Dim ntEntry As DirectoryEntry = Nothing

        Try

            strPrefixedGroupName = strGroupName
            If _hasRights = True Then
                ntEntry = New DirectoryEntry(strlDAPPath & AssignedDomainController)
            Else
                ntEntry = New DirectoryEntry(strlDAPPath & AssignedDomainController, _cachedDomainName, _cachedDomainController)
            End If
            ntEntry.RefreshCache(New String() {"msds-principalname"})
            For Each strSID In ntEntry.Properties("msds-principalname")
                strImpersonateDomainControllerName = strSID.ToString()
            Next
            If strImpersonateDomainControllerName = "" Then
                strImpersonateDomainControllerName = AssignedDomainName
                If IsPathOnServer(strPrefixedGroupName, strImpersonateDomainControllerName) = True Then
                    strPrefixedGroupName = RemoveFirstOccurence(strPrefixedGroupName, strImpersonateDomainControllerName, "")
                End If
                ' Backslashes and slashes are stripped only in this fallback branch. In the other
                ' branch the name keeps any remaining separators when it goes into the filter.
                strPrefixedGroupName = Trim(strPrefixedGroupName.Replace("\", ""))
                strPrefixedGroupName = Trim(strPrefixedGroupName.Replace("/", ""))
            Else
                If IsFormattedPathForDc(strPrefixedGroupName, strImpersonateDomainControllerName) = True Then
                    strPrefixedGroupName = RemoveFirstOccurence(strPrefixedGroupName, strImpersonateDomainControllerName, "")
                End If
            End If

            ' As with groups, the last matching entry supplies strLDAPUserPath. With no match the
            ' caller's value is left as it was.
            SearchResults = New DirectorySearcher(ntEntry, "(& (objectclass=user)(samaccountname=" & EscapeLdapFilterValue(strPrefixedGroupName) & "))")

            Using userResults As SearchResultCollection = SearchResults.FindAll()
                For Each searchResult In userResults
                    strLDAPUserPath = searchResult.Path
                Next
            End Using

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUserPathInDomainController")
        Finally
            If ntEntry IsNot Nothing Then ntEntry.Dispose()
            If SearchResults IsNot Nothing Then SearchResults.Dispose()
            ntEntry = Nothing
            SearchResults = Nothing
            strImpersonateDomainControllerName = Nothing
            strPrefixedGroupName = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Connects to the server's c$ administrative share with WNetAddConnection3. The return code is
    ''' translated to text, and an empty text means success. Any exception, including a handle too
    ''' large for CInt, is logged and gives False.
    ''' </summary>
    Public Function ConnectDialog(ByVal strServerName As String, ByVal lngParentHandle As Long) As Boolean
        Dim NetSource As Connectivity.NETRESOURCE
        Dim nrRes As Integer = 0
        Dim shareFullName As String = String.Empty
        Dim blnResult As Boolean = False
        Try

            NetSource.dwType = 0
            NetSource.dwScope = 2
            NetSource.dwDisplayType = 2
            NetSource.dwUsage = 1
            ' For strServerName "FS01" the remote name is "\\FS01\c$".
            NetSource.lpRemoteName = "\\" & strServerName & "\c$"

            nrRes = Connectivity.WNetAddConnection3(CInt(lngParentHandle), NetSource, "", "", &H9)

            Call GetConnectionErrorInfo(nrRes, shareFullName)

            ' A cancelled dialog is also recorded through SetErrorInfo with code -1. The method
            ' still returns False because the text is not empty.
            If shareFullName = "The operation was cancelled by the user" Then
                Call AppConstants.DataAccessHelpers.SetErrorInfo(_applicationName, strServerName, "Builtin-Folder Permissions", "Operation Cancelled", -1, "The operation was cancelled by the user.", "Built-in Reports", "Getenvironment Info")
            End If


            ' GetConnectionErrorInfo leaves the text empty only for return code 0.
            If shareFullName.Length = 0 Then
                'WNetAddConnection = 0 
                blnResult = True

            Else
                blnResult = False

            End If

        Catch ex As Exception
            'Other error 
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ConnectDialog")

        End Try
        Return blnResult

    End Function

    ''' <summary>
    ''' Maps a connection return code to message text. Code 0 gives an empty string; 1223, 1203 and
    ''' 5 have their own messages; every other code gets a generic failure text.
    ''' </summary>
    Private Function GetConnectionErrorInfo(ByRef p_nrError As Integer, ByRef sErrorDesc As String) As Boolean

        Try
            sErrorDesc = ""
            If p_nrError = 0 Then
            ElseIf p_nrError = 1223 Then
                sErrorDesc = "The operation was cancelled by the user"
            ElseIf p_nrError = 1203 Then
                sErrorDesc = "Network Error"
            ElseIf p_nrError = 5 Then
                sErrorDesc = "Access is denied"
            Else
                sErrorDesc = " Net Connection Failed"
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetErrorInfo")

        End Try

    End Function

    ''' <summary>
    ''' Prompts for credentials for ServerName through the credential UI and checks them by binding
    ''' with them. On success the values are returned and cached for the directory lookups above.
    ''' </summary>
    Public Function ShowConnectAsDialog(ByVal ServerName As String, ByVal DomainName As String, ByVal lnghwnd As Long, ByRef EntredUsername As String, ByRef EnteredPassword As String) As Boolean
        Dim strDomainController As String = String.Empty
        Dim strResource As String = String.Empty
        Dim saveIt As Boolean = False
        Dim CreInfo As New CredentialManager.CREDUI_INFO()
        Dim strDomainName As String = String.Empty
        Dim result As Boolean = False
        Try
            strResource = ServerName
            saveIt = True
            CreInfo.hwndParent = New IntPtr(lnghwnd)
            CreInfo.cbSize = 15
            CreInfo.pszCaptionText = "Connect to" + Space(1) + ServerName.ToLower()
            CreInfo.pszMessageText = "Connecting to" + Space(1) + ServerName.ToLower()

            Dim flags As CredentialManager.CREDUI_FLAGS = CredentialManager.CREDUI_FLAGS.VALIDATE_USERNAME Or CredentialManager.CREDUI_FLAGS.EXPECT_CONFIRMATION Or CredentialManager.CREDUI_FLAGS.GENERIC_CREDENTIALS

            ' The two ByRef strings passed here receive the values the user enters. Those same
            ' strings are later copied to EntredUsername and EnteredPassword.
            Dim retVal As CredentialManager.CredUIReturnCodes = CredentialManager.CredUI.PromptForCredentials(CreInfo, strResource, 0, strDomainName, strDomainController, saveIt, flags)

            If (retVal = CredentialManager.CredUIReturnCodes.NO_ERROR) Then
                CreInfo.cbSize = 0
                Dim domainCtrler As String = String.Empty
                ' Reading Guid forces the WinNT bind with the entered credentials. If the bind
                ' fails, the exception skips the caching and ConfirmCredentials, and the method
                ' returns False.
                Using winEntry As New DirectoryEntry("WinNT://" & strResource, strDomainName, strDomainController)
                    domainCtrler = winEntry.Guid.ToString()
                End Using
                result = True
                EntredUsername = strDomainName
                EnteredPassword = strDomainController
                ' These cached values are what GetGroupPathInDomainController and
                ' GetUserPathInDomainController use when _hasRights is False.
                _cachedDomainName = strDomainName
                _cachedDomainController = strDomainController
                CredentialManager.CredUI.ConfirmCredentials(strResource, True)
            Else
                ' Each listed failure code leaves result as False, and nothing else happens.
                Select Case retVal

                    Case CredentialManager.CredUIReturnCodes.ERROR_CANCELLED
                        Exit Select
                    Case CredentialManager.CredUIReturnCodes.ERROR_INVALID_ACCOUNT_NAME
                        Exit Select
                    Case CredentialManager.CredUIReturnCodes.ERROR_NOT_FOUND
                        Exit Select
                    Case CredentialManager.CredUIReturnCodes.ERROR_INVALID_FLAGS
                        Exit Select
                    Case CredentialManager.CredUIReturnCodes.ERROR_INSUFFICIENT_BUFFER
                        Exit Select
                End Select
            End If

        Catch ex As Exception
            ' An exception, including a failed bind, produces False without being logged.
            result = False

        Finally
            CreInfo = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Reads a folder's ACL and owner and writes the folder's row to MainTable. A folder with ACEs
    ''' then has its entries split into users and groups. A folder with an empty ACL gets
    ''' SAME_AS_PARENT rows, but only when blnImgValue is False.
    ''' </summary>
    Private Sub GetFolderObjectEffectivePermission(ByVal strUserDuplicate As String, ByVal strFolderPath As String, ByVal blnImgValue As Boolean)
        Dim strOwner As String = String.Empty
        Dim strParentPath As String = String.Empty
        Dim strParentName As String = String.Empty
        Dim strParentFolder As String = String.Empty
        Dim strTempDomainName As String = String.Empty
        Dim strTempUserName As String = String.Empty
        Dim strInheritanceFlowValue As String = String.Empty
        Dim strPermValue As String = String.Empty
        Dim strEffectiveRightType As String = String.Empty


        Dim objDirSecurity As DirectorySecurity = Nothing
        Dim objDirAuthRule As AuthorizationRuleCollection = Nothing

        Try


            objDirSecurity = Directory.GetAccessControl(strFolderPath)
            ' Rules are requested with SIDs as identities and include both explicit and inherited
            ' entries.
            objDirAuthRule = objDirSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            Call GetDirectoryOwnerName(objDirSecurity, strUserDuplicate, strOwner)

            ' strParentFolder is derived from StatusText, not from strFolderPath, so every item
            ' processed under the same StatusText gets the same value.
            strParentFolder = GetShareFolderNameFromUNCPath(StatusText)
            strParentFolder = Path.GetFileName(strParentFolder)

            ' When the folder is StatusText itself, that path serves as its own parent path.
            If String.Equals(StatusText, strFolderPath) Then
                strParentPath = StatusText
                strParentName = GetShareFolderNameFromUNCPath(strFolderPath)
                strParentName = Path.GetFileName(strParentName)

            Else

                strParentPath = GetShareFolderNameFromUNCPath(strFolderPath)
                strParentPath = Path.GetDirectoryName(strParentPath)
                strParentPath = "\\" + strParentPath

                strParentName = GetShareFolderNameFromUNCPath(strFolderPath)
                strParentName = Path.GetFileName(strParentName)

            End If
            ' In non-interactive runs each processed path is written to the validator stream and
            ' the status file before any rows are stored.
            If IsInteractive = "N" Then
                ValidatorInfo.OpenStream.WriteLine(strFolderPath)
                Call WriteToStatusFile(ValidatorInfo, strFolderPath)
            End If
            ' ACE splitting runs only when StoreFolderProperties reports success, so a failed
            ' store writes no security rows for the folder.
            If Not IsDirectoryAclEmpty(strFolderPath) Then
                If StoreFolderProperties(MainTable, strUserDuplicate, strParentFolder, strParentName, strFolderPath, strOwner, "", "") Then
                    Call SeparateUserAndGroupsFromAceList(strParentFolder, strParentName, strFolderPath, strUserDuplicate, strOwner)
                End If
            Else
                ' With an empty ACL, the folder is recorded as SAME_AS_PARENT with permission YES.
                ' The domain and user fields stay empty.
                If blnImgValue = False Then
                    strInheritanceFlowValue = SAME_AS_PARENT
                    strEffectiveRightType = SAME_AS_PARENT
                    strPermValue = YES
                    Call StoreFolderProperties(MainTable, strUserDuplicate, strParentFolder, strParentName, strFolderPath, strOwner, "", strEffectiveRightType)
                    Call StoreFolderSecurity(_secondTableName, strUserDuplicate, strParentFolder, strParentName, strFolderPath, strEffectiveRightType, strInheritanceFlowValue, strPermValue, strTempDomainName, strTempUserName)
                End If
            End If

        Catch ex As Exception
            ' Error 5 is logged with a fixed "Access is denied" text. Any other error is logged
            ' with its own description.
            If Err.Number = 5 Then
                Call WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFolderObjectEffectivePermission")
            Else
                Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectEffectivePermission")
            End If
        Finally
            objDirSecurity = Nothing
            objDirAuthRule = Nothing

            strParentPath = Nothing
            strParentName = Nothing
            strTempDomainName = Nothing
            strInheritanceFlowValue = Nothing
            strPermValue = Nothing
            strEffectiveRightType = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' The file counterpart of GetFolderObjectEffectivePermission. CheckResourceType decides
    ''' whether the path is treated as a file or a folder, and that choice controls how parent names
    ''' are built and which ACE splitter runs.
    ''' </summary>
    Private Sub GetFileObjectEffectivePermission(ByVal strUserDuplicate As String, ByVal strFolderPath As String, ByVal blnImgValue As Boolean)
        Dim strOwner As String = String.Empty
        Dim strParentPath As String = String.Empty
        Dim strParentName As String = String.Empty
        Dim strParentFolder As String = String.Empty
        Dim strTempDomainName As String = String.Empty
        Dim strTempUserName As String = String.Empty
        Dim strInheritanceFlowValue As String = String.Empty
        Dim strPermValue As String = String.Empty
        Dim strEffectiveRightType As String = String.Empty
        Dim strFolderStructureType As String = String.Empty

        Dim objFileSecurity As FileSecurity = Nothing
        Dim objFileAuthRule As AuthorizationRuleCollection = Nothing
        Dim objNTAccount As Object = Nothing
        Dim objIdntRef As Object = Nothing

        Try

            objFileSecurity = File.GetAccessControl(strFolderPath)
            objFileAuthRule = objFileSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            Call GetFileOwnerName(objFileSecurity, strUserDuplicate, strOwner)
            ' strFolderStructureType is set by CheckResourceType. When it is neither TYPE_FILE nor
            ' TYPE_FOLDER, strParentPath and strParentName stay empty.
            Call CheckResourceType(strFolderPath, strFolderStructureType)
            strParentFolder = GetShareFolderNameFromUNCPath(StatusText)
            strParentFolder = Path.GetFileName(strParentFolder)

            ' Files take their parent from GetShareFolderNameFromUNCPathForFile. strParentName is
            ' the last part of that result.
            If strFolderStructureType = TYPE_FILE Then
                Call GetShareFolderNameFromUNCPathForFile(strFolderPath, strParentPath)
                strParentName = Path.GetFileName(strParentPath)

            ElseIf strFolderStructureType = TYPE_FOLDER Then
                If String.Equals(StatusText, strFolderPath) Then
                    strParentPath = StatusText
                    strParentName = GetShareFolderNameFromUNCPath(strFolderPath)
                    strParentName = Path.GetFileName(strParentName)
                Else
                    strParentPath = GetShareFolderNameFromUNCPath(strFolderPath)
                    strParentPath = Path.GetDirectoryName(strParentPath)
                    strParentPath = "\\" + strParentPath
                    strParentName = GetShareFolderNameFromUNCPath(strFolderPath)
                    strParentName = Path.GetFileName(strParentName)
                End If
            End If
            If IsInteractive = "N" Then
                ValidatorInfo.OpenStream.WriteLine(strFolderPath)
                Call WriteToStatusFile(ValidatorInfo, strFolderPath)
            End If

            ' The row is written with the structure type, so MainTable can tell file rows from
            ' folder rows.
            If Not IsFileAclEmpty(strFolderPath) Then

                If StoreFileProperties(MainTable, strUserDuplicate, strParentFolder, strParentName, strFolderStructureType, strFolderPath, strOwner) Then
                    ' File objects go to SeparateUserAndGroupsFromAceList2. Folder objects go to
                    ' the four-argument SeparateUserAndGroupsFromAceList, which receives no owner.
                    If strFolderStructureType = TYPE_FILE Then
                        'Folder Structure for File Object
                        Call SeparateUserAndGroupsFromAceList2(strParentFolder, strParentName, strFolderPath, strUserDuplicate)

                    Else
                        'Folder Structure for Folder Object
                        Call SeparateUserAndGroupsFromAceList(strParentFolder, strParentName, strFolderPath, strUserDuplicate)
                    End If
                End If
            Else
                ' The empty-ACL case mirrors the folder version but stores through
                ' StoreFileSecurity2, passing the structure type instead of a user name.
                If blnImgValue = False Then
                    strInheritanceFlowValue = SAME_AS_PARENT
                    strEffectiveRightType = SAME_AS_PARENT
                    strPermValue = YES
                    Call StoreFileProperties(MainTable, strUserDuplicate, strParentFolder, strParentName, strFolderStructureType, strFolderPath, strOwner)
                    Call StoreFileSecurity2(_secondTableName, strUserDuplicate, strParentFolder, strParentName, strFolderPath, strEffectiveRightType, strInheritanceFlowValue, strPermValue, strTempDomainName, strFolderStructureType)
                End If
            End If

        Catch ex As Exception
            If Err.Number = 5 Then
                Call WriteToLog(Err.Number, "Access is denied", "Built-in Reports", " GetFileObjectEffectivePermission")
            Else
                Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", " GetFileObjectEffectivePermission")
            End If
        Finally
            objFileSecurity = Nothing
            objFileAuthRule = Nothing

            strParentPath = Nothing
            strParentName = Nothing
            strInheritanceFlowValue = Nothing
            strTempDomainName = Nothing
            strPermValue = Nothing
            strEffectiveRightType = Nothing

        End Try
    End Sub

End Class
