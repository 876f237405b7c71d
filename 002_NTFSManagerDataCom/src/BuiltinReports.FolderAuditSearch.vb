' Scans shared folders and their subfolders for audit entries and stores one report row per
' folder, together with a separate routine that turns a principal's basic permission strings into
' allow and deny lists for further searching. SearchSharedFolderAuditPermissions walks the share
' list and hands each path to SearchSubFolderAuditPermissions. That method reads the root folder
' first and then either defers to ProcessDirectoryForAudit or visits a collected list of subfolder
' paths, each through GetFolderListedAuditPermissions. Cached server and domain fields carry over
' from one share to the next and are cleared only when the server changes. _statusText holds the
' root path for the duration of a folder scan. Every method logs exceptions through
' mGlob.WriteToLog and does not rethrow them.
Imports System.IO
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports NTFSManagerCommon

Partial Public Class BuiltinReports

#Region "Audit Permissions"
    ''' <summary>
    ''' For each ALLOW_ONLY or DENY_ONLY entry in Acetypes, the method builds keys from the SID plus
    ''' a suffix and reads the matching comma-style permission strings from ExistingBasicPermDict
    ''' through GetSeperatedBasicPermissions. It collects the permissions that are also in
    ''' BasicPermissions into allow and deny lists, then passes those lists to
    ''' SearchAllItemsForAdvancedPermissions and the raw dictionaries to
    ''' SearchAllItemsForFullControlPermissions.
    ''' </summary>
    Public Function SearchAllItemsForPrincipalPermissions_backupon20_6_2010(ByRef ExistingBasicPermDict As Dictionary(Of [String], [String]), ByRef ExistingAdvancedPermsDict As Dictionary(Of [String], [String]), ByVal Acetypes As List(Of [String]), ByVal SearchObjectSID As [String], ByVal strUserName As [String], ByVal strFolderpath As [String], ByVal strShareName As [String], ByVal strShareFolderName As [String], ByVal strServerName As [String], ByVal objectType As [String]) As Boolean
        Dim succContainsBasicPerms As Boolean
        Dim Allow_Basic_PermString As [String] = String.Empty
        Dim existingsearchobject_inallowdict As [String] = String.Empty

        ' The "rw" pair serves the DENY_ONLY branch and the plain pair serves the ALLOW_ONLY
        ' branch. Every Add below is guarded by Contains, so each list holds a permission at most
        ' once.
        Dim allowbasicrw As New List(Of [String])()
        Dim allowbasic As New List(Of [String])()
        Dim denybasicrw As New List(Of [String])()
        Dim denybasic As New List(Of [String])()
        Dim elementDict As New List(Of [String])()
        ' These two lists take entries found under the "$AllowNI" key. AllowNPermNewDict and
        ' DenyNPermNewDict take entries found under "$DenyNI". This keeps them apart from the
        ' plain ALLOW and DENY entries.
        Dim allownpermdict As New List(Of [String])()
        Dim denynpermdict As New List(Of [String])()
        Dim AllowNPermNewDict As New List(Of [String])()
        Dim DenyNPermNewDict As New List(Of [String])()
        Try

            ' All lists are declared outside this loop, so a second ALLOW_ONLY or DENY_ONLY entry
            ' in Acetypes reruns the searches with the lists already accumulated. When both kinds
            ' are present, each branch uses its own lists.
            For Each al As [String] In Acetypes

                ' A null or empty SID skips all work, so no key is ever built from the suffix
                ' alone.
                If Not [String].IsNullOrEmpty(SearchObjectSID) Then
                    Select Case al


                        ' with allow option--------

                        Case ALLOW_ONLY


                            ' The key is the SID string with the ALLOW constant appended, so each
                            ' principal has separate entries per suffix in the same dictionary.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + ALLOW) Then

                                ' if principal has $allow add all the permissions
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + ALLOW, Allow_Basic_PermString)

                                If Not [String].IsNullOrEmpty(Allow_Basic_PermString) Then

                                    Dim seperatedAllowPerms As List(Of [String]) = New List(Of [String])()
                                    seperatedAllowPerms = GetSeperatedBasicPermissions(Allow_Basic_PermString)
                                    ' The lists are filled only when IsBasicPermission1 accepts
                                    ' the split values. Otherwise this key contributes nothing.
                                    If IsBasicPermission1(seperatedAllowPerms) Then

                                        For Each BasicPermAllow As [String] In seperatedAllowPerms


                                            ' The test looks at the whole stored string, not the
                                            ' current element. When the string equals
                                            ' READ_AND_WRITE, every element takes the Else branch,
                                            ' which handles READ and WRITE together.
                                            If Allow_Basic_PermString <> READ_AND_WRITE Then


                                                ' Only permissions that the report is searching for,
                                                ' as held in BasicPermissions, are kept.
                                                If BasicPermissions.Contains(BasicPermAllow) Then


                                                    If Not allowbasic.Contains(BasicPermAllow) Then

                                                        allowbasic.Add(BasicPermAllow)
                                                    End If


                                                End If


                                            Else


                                                ' With a stored READ_AND_WRITE, the outcome depends
                                                ' on what is searched for. If both READ and WRITE
                                                ' are searched, both are allowed. If only READ is
                                                ' searched, READ is allowed and WRITE goes into
                                                ' denybasic as the complementary list. For example,
                                                ' BasicPermissions = {READ} gives allowbasic =
                                                ' {READ} and denybasic = {WRITE}.
                                                If BasicPermissions.Contains(READ) And BasicPermissions.Contains(WRITE) Then


                                                    If Not allowbasic.Contains(READ) Then

                                                        allowbasic.Add(READ)
                                                    End If

                                                    If Not allowbasic.Contains(WRITE) Then

                                                        allowbasic.Add(WRITE)
                                                    End If


                                                ElseIf BasicPermissions.Contains(READ) Then


                                                    If Not denybasic.Contains(WRITE) Then

                                                        denybasic.Add(WRITE)
                                                    End If


                                                    If Not allowbasic.Contains(READ) Then

                                                        allowbasic.Add(READ)
                                                    End If

                                                ElseIf BasicPermissions.Contains(WRITE) Then


                                                    If Not denybasic.Contains(READ) Then

                                                        denybasic.Add(READ)
                                                    End If


                                                    If Not allowbasic.Contains(WRITE) Then

                                                        allowbasic.Add(WRITE)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' The string is cleared before it is reused for the "$AllowNI" lookup.
                            Allow_Basic_PermString = String.Empty

                            ' Same steps as the ALLOW key, but the results land in allownpermdict
                            ' and denynpermdict. This lets the advanced search tell these entries
                            ' apart from the plain ALLOW ones.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + "$AllowNI") Then

                                ' if principal has $AllowNI add all the permissions
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + "$AllowNI", Allow_Basic_PermString)

                                If Not [String].IsNullOrEmpty(Allow_Basic_PermString) Then

                                    Dim seperatedAllowPerms As List(Of [String]) = New List(Of [String])()
                                    seperatedAllowPerms = GetSeperatedBasicPermissions(Allow_Basic_PermString)
                                    If IsBasicPermission1(seperatedAllowPerms) Then

                                        For Each BasicPermAllow As [String] In seperatedAllowPerms

                                            ' As above, a stored READ_AND_WRITE sends every
                                            ' element to the combined READ/WRITE handling.
                                            If Allow_Basic_PermString <> READ_AND_WRITE Then


                                                If BasicPermissions.Contains(BasicPermAllow) Then


                                                    If Not (allownpermdict.Contains(BasicPermAllow)) Then

                                                        allownpermdict.Add(BasicPermAllow)
                                                    End If


                                                End If


                                            Else


                                                ' This uses the same mapping as the ALLOW key. For
                                                ' example, searching only WRITE against a stored
                                                ' READ_AND_WRITE gives allownpermdict = {WRITE} and
                                                ' denynpermdict = {READ}.
                                                If BasicPermissions.Contains(READ) And BasicPermissions.Contains(WRITE) Then


                                                    If Not allownpermdict.Contains(READ) Then

                                                        allownpermdict.Add(READ)
                                                    End If

                                                    If Not allownpermdict.Contains(WRITE) Then

                                                        allownpermdict.Add(WRITE)
                                                    End If


                                                ElseIf BasicPermissions.Contains(READ) Then


                                                    If Not denynpermdict.Contains(WRITE) Then

                                                        denynpermdict.Add(WRITE)
                                                    End If


                                                    If Not allownpermdict.Contains(READ) Then

                                                        allownpermdict.Add(READ)
                                                    End If

                                                ElseIf BasicPermissions.Contains(WRITE) Then


                                                    If Not denynpermdict.Contains(READ) Then

                                                        denynpermdict.Add(READ)
                                                    End If

                                                    If Not allownpermdict.Contains(WRITE) Then

                                                        allownpermdict.Add(WRITE)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ' search all the items for the permissions given

                            SearchAllItemsForAdvancedPermissions(allowbasic, allownpermdict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID _
                                , ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType, denybasic, denynpermdict)
                            ' The advanced search receives the allow lists first and the
                            ' complementary deny lists as its last two arguments, with ALLOW_ONLY
                            ' as the mode. The full-control search reads the dictionaries directly
                            ' rather than the lists built here.
                            SearchAllItemsForFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath _
                                , SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType)

                            Exit Select


                            ' Check With deny option----------------------
                        Case DENY_ONLY

                            ' Declared per branch; it plays the same role as
                            ' Allow_Basic_PermString does for ALLOW_ONLY.
                            Dim Deny_Basic_PermString As [String] = String.Empty


                            ' This mirrors the ALLOW key with the roles swapped. Requested
                            ' permissions go into denybasicrw, and in the READ_AND_WRITE case the
                            ' permission that is not searched goes into allowbasicrw.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + DENY) Then

                                ' if principal has $deny add all the permissions
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + DENY, Deny_Basic_PermString)
                                Dim seperatedDenyPerms As List(Of [String]) = New List(Of [String])()
                                seperatedDenyPerms = GetSeperatedBasicPermissions(Deny_Basic_PermString)


                                If IsBasicPermission1(seperatedDenyPerms) Then
                                    For Each denyPerm As [String] In seperatedDenyPerms

                                        ' The whole stored string decides the branch here too, not
                                        ' the current element.
                                        If Deny_Basic_PermString <> READ_AND_WRITE Then


                                            If BasicPermissions.Contains(denyPerm) Then

                                                If Not denybasicrw.Contains(denyPerm) Then

                                                    denybasicrw.Add(denyPerm)
                                                End If

                                            End If


                                        Else


                                            ' Example: BasicPermissions = {WRITE} with a stored
                                            ' READ_AND_WRITE gives allowbasicrw = {READ} and
                                            ' denybasicrw = {WRITE}, the reverse of the ALLOW
                                            ' mapping.
                                            If BasicPermissions.Contains(READ) And BasicPermissions.Contains(WRITE) Then


                                                If Not denybasicrw.Contains(READ) Then

                                                    denybasicrw.Add(READ)
                                                End If

                                                If Not denybasicrw.Contains(WRITE) Then

                                                    denybasicrw.Add(WRITE)
                                                End If
                                            ElseIf BasicPermissions.Contains(READ) Then


                                                If Not allowbasicrw.Contains(WRITE) Then

                                                    allowbasicrw.Add(WRITE)
                                                End If

                                                If Not denybasicrw.Contains(READ) Then

                                                    denybasicrw.Add(READ)
                                                End If

                                            ElseIf BasicPermissions.Contains(WRITE) Then

                                                If Not allowbasicrw.Contains(READ) Then

                                                    allowbasicrw.Add(READ)
                                                End If


                                                If Not denybasicrw.Contains(WRITE) Then

                                                    denybasicrw.Add(WRITE)
                                                End If
                                            End If
                                        End If
                                    Next
                                End If

                            End If
                            ' Cleared before reuse for the "$DenyNI" lookup.
                            Deny_Basic_PermString = String.Empty

                            ' "$DenyNI" results go into DenyNPermNewDict, with complementary
                            ' permissions placed in AllowNPermNewDict.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID + "$DenyNI") Then

                                ' if principal has $DenyNI add all the permissions
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID + "$DenyNI", Deny_Basic_PermString)

                                ' An empty stored value is skipped before splitting.
                                If (Not [String].IsNullOrEmpty(Deny_Basic_PermString)) Then

                                    Dim seperatedDenyPerms As List(Of [String]) = New List(Of [String])()
                                    seperatedDenyPerms = GetSeperatedBasicPermissions(Deny_Basic_PermString)


                                    If IsBasicPermission1(seperatedDenyPerms) Then
                                        For Each denyPerm As [String] In seperatedDenyPerms

                                            If Deny_Basic_PermString <> READ_AND_WRITE Then


                                                If BasicPermissions.Contains(denyPerm) Then

                                                    If Not DenyNPermNewDict.Contains(denyPerm) Then

                                                        DenyNPermNewDict.Add(denyPerm)
                                                    End If

                                                End If


                                            Else


                                                ' This uses the same swapped mapping as the DENY
                                                ' key, applied to the "$DenyNI" lists.
                                                If BasicPermissions.Contains(READ) And BasicPermissions.Contains(WRITE) Then


                                                    If Not DenyNPermNewDict.Contains(READ) Then

                                                        DenyNPermNewDict.Add(READ)
                                                    End If

                                                    If Not DenyNPermNewDict.Contains(WRITE) Then

                                                        DenyNPermNewDict.Add(WRITE)
                                                    End If
                                                ElseIf BasicPermissions.Contains(READ) Then


                                                    If Not AllowNPermNewDict.Contains(WRITE) Then

                                                        AllowNPermNewDict.Add(WRITE)
                                                    End If

                                                    If Not DenyNPermNewDict.Contains(READ) Then

                                                        DenyNPermNewDict.Add(READ)
                                                    End If

                                                ElseIf BasicPermissions.Contains(WRITE) Then

                                                    If Not AllowNPermNewDict.Contains(READ) Then

                                                        AllowNPermNewDict.Add(READ)
                                                    End If


                                                    If Not DenyNPermNewDict.Contains(WRITE) Then

                                                        DenyNPermNewDict.Add(WRITE)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ' search all the items for the permissions given

                            SearchAllItemsForAdvancedPermissions(denybasicrw, DenyNPermNewDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID _
                                                           , DENY_ONLY, strShareName, strShareFolderName, strServerName, objectType, allowbasicrw, AllowNPermNewDict)
                            ' In this branch the deny lists are passed first and the allow lists
                            ' trail as the complementary pair, with DENY_ONLY as the mode.
                            SearchAllItemsForFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath _
                                , SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, objectType)

                            Exit Select


                    End Select
                End If
            Next

        Catch ex As Exception
            ' Any exception ends processing of all remaining Acetypes entries. Only the error
            ' number and description are logged, under the method name without its suffix.
            mGlob.WriteToLog(Err().Number, Err().Description, "Built-in Reports", "SearchAllItemsForPrincipalPermissions")
        End Try
        Return succContainsBasicPerms
    End Function

    ''' <summary>
    ''' The four Object arrays are read in parallel by the same index: path, subfolder-enumeration
    ''' flag, subfolder depth and domain. The two table names are stored in fields, and
    ''' IsAuditReport is set before any folder is scanned.
    ''' </summary>
    Public Sub SearchSharedFolderAuditPermissions(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList As Object())
        Dim strServerName As String = [String].Empty
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
            _firstTableName = strTableName1
            _secondTableName = strTableName2
            IsAuditReport = True
            ' Indices run from 0 to one below the upper bound. For example, arrays whose upper
            ' bound is 3 have indices 0, 1 and 2 visited.
            For intFolderCount As Integer = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ' Cancellation is checked once per share. A folder already being scanned finishes
                ' before the loop exits.
                If _cancelRequested = False Then

                    strServerName = GetServerNameFromUNCPath(CStr(varShareFoldersList(intFolderCount)))

                    ' if the folder and the previous folder servers are different, then variables used for permission scanning which are cached need to be cleared
                    ' other wise previous folder server admin credentials are used for the folder on different server which fails..
                    If [String].Compare(strServerName, AssignedServerName) <> 0 Then
                        ' String.Compare here is case-sensitive, so "\\SRV" and "\\srv" count as
                        ' different servers and clear the cached values.
                        AssignedDomainController = [String].Empty
                        AssignedServerName = [String].Empty
                        AssignedDomainName = [String].Empty
                        _cachedDomainName = [String].Empty
                        _cachedDomainController = [String].Empty
                    End If

                    ' The account list is recomputed from ReportName and stored in
                    ' _permissionGroups before each share is scanned.
                    _permissionGroups = GetAccountsToSearch(ReportName)
                    ' The CBool and CLng conversions on the Object elements throw if an element is
                    ' not convertible. The Catch below then stops the whole share loop.
                    SearchSubFolderAuditPermissions(strServerName, CStr(varShareFoldersList(intFolderCount)), CBool(varEnumShareFolderslevel(intFolderCount)) _
                        , CLng(varSubFolderlevelList(intFolderCount)), blnHideIdenticalPermissons, CStr(varShareDomainList(intFolderCount)))
                Else
                    Exit For
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "Built-in Reports", "SearchShareFoldersAuditPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' The root folder is always read first. A depth of 0 hands traversal to
    ''' ProcessDirectoryForAudit with bEnumSubFolder. Any other depth collects subfolder paths
    ''' through GetSubFolderList and reads each one.
    ''' </summary>
    Public Sub SearchSubFolderAuditPermissions(ByVal strServerName As String, ByVal strFolderPath As String, ByVal bEnumSubFolder As Boolean, ByVal lSubFolderLevel As Long, ByVal bhidesameperm As Boolean, ByVal DomainName As String)
        Dim blnFolderListCollectionCanceled As Boolean = False
        Dim varItemList As Object = Nothing
        Dim varPermList As Object = Nothing
        Dim varattribList As Object = Nothing
        Dim strPath As String = String.Empty
        Dim _FolderPaths As New List(Of [String])()

        Try
            ' _statusText keeps the root path while the subfolder loop runs; the loop compares
            ' each path against it.
            _statusText = strFolderPath

            SetStausText(_statusText, _statusText, "")
            ' get the permission for the selected folder
            GetFolderListedAuditPermissions(strServerName, _statusText, bhidesameperm)

            ' With a depth of 0, whether subfolders are visited at all is left to bEnumSubFolder
            ' inside ProcessDirectoryForAudit.
            If lSubFolderLevel = 0 Then
                'Call ProcessDirectory if there is no SubFolderLevel
                ProcessDirectoryForAudit(bEnumSubFolder, _statusText, strServerName, bhidesameperm)
            Else
                ' Collecting the folderpaths inside the selected folder
                GetSubFolderList(strFolderPath, lSubFolderLevel, _FolderPaths)
                For Each _FolderPath As [String] In _FolderPaths
                    ' The status line shows only the last path segment of the folder being read.
                    SetStausText(_statusText, Path.GetFileName(_FolderPath), "")
                    ' The root was already read above. The case-insensitive compare makes
                    ' "\\srv\share" and "\\SRV\Share" equal, so the root is not read twice when
                    ' GetSubFolderList includes it.
                    If String.Equals(_FolderPath, _statusText, StringComparison.InvariantCultureIgnoreCase) <> True Then
                        GetFolderListedAuditPermissions(strServerName, _FolderPath, bhidesameperm)
                    End If
                Next
            End If
        Catch ex As Exception
            ' Error number 5 is logged with a fixed message instead of the exception description.
            If Err.Number = 5 Then
                mGlob.WriteToLog(Err().Number, "Acess is denied", "Built-in Reports", "SearchSubFolderAuditPermissions")
            Else
                mGlob.WriteToLog(Err().Number, Err().Description, "Built-in Reports", "SearchSubFolderAuditPermissions")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the folder's audit and owner security and derives display names from the root and
    ''' current paths. It then stores either a full row with separated audit entries or a "Same as
    ''' parent" row when the folder has no audit entries of its own.
    ''' </summary>
    Private Sub GetFolderListedAuditPermissions(strServerName As String, strDirName As String, bHideSamePermsInSharing As Boolean)
        Dim accesscontrollist As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
        Dim dsec As System.Security.AccessControl.DirectorySecurity = Nothing
        Dim fsec As System.Security.AccessControl.FileSecurity = Nothing

        Dim accuser As String = String.Empty
        Dim folderName As String = String.Empty
        Dim FolderNameWithSlash As String = String.Empty
        Dim folderPath As String = String.Empty
        Dim accAccess As String = String.Empty
        Dim attribute As String = String.Empty
        Dim SPerm As String = String.Empty
        Dim accattributes As String = String.Empty

        Try

            ' Only the Audit and Owner sections are requested. Reading the audit section needs the
            ' Windows security privilege, and a failure here is handled by the Catch.
            dsec = System.IO.Directory.GetAccessControl(strDirName, AccessControlSections.Audit Or AccessControlSections.Owner)
            ' Includes both explicit and inherited audit rules, with identities returned as
            ' SecurityIdentifier values rather than account names.
            accesscontrollist = dsec.GetAuditRules(True, True, GetType(SecurityIdentifier))

            ' accAccess is passed to both store calls below in the owner position.
            GetDirectoryOwnerName(dsec, strServerName, accAccess)

            ' FolderNameWithSlash is always derived from StatusText, the root, so rows for
            ' subfolders carry the root's last path segment in this column.
            FolderNameWithSlash = GetShareFolderNameFromUNCPath(StatusText)
            FolderNameWithSlash = System.IO.Path.GetFileName(FolderNameWithSlash)
            ' This is an ordinal, case-sensitive comparison. For the root, folderPath is the root
            ' path itself. For a subfolder, it is the parent directory of
            ' GetShareFolderNameFromUNCPath's result with "\\" prepended.
            If String.Equals(StatusText, strDirName) Then
                folderPath = StatusText
                folderName = GetShareFolderNameFromUNCPath(strDirName)
                folderName = System.IO.Path.GetFileName(folderName)
            Else
                folderPath = GetShareFolderNameFromUNCPath(strDirName)
                folderPath = System.IO.Path.GetDirectoryName(folderPath)
                folderPath = "\\" + folderPath
                folderName = GetShareFolderNameFromUNCPath(strDirName)
                folderName = System.IO.Path.GetFileName(folderName)
            End If

            ' Folders with their own audit entries get a properties row. Their entries are
            ' separated only when StoreSearchProperties returns True.
            If Not (IsDirectoryAuditEmpty(strDirName)) Then
                If (StoreSearchProperties(MainTable, strServerName, FolderNameWithSlash, folderName, strDirName, accAccess, "", "")) Then

                    SeparateAuditPermissionsForFolder(FolderNameWithSlash, folderName, strDirName, strServerName, accAccess)
                End If
            Else
                ' When hiding identical permissions, a folder without its own audit entries stores
                ' nothing at all.
                If bHideSamePermsInSharing = False Then

                    ' The fixed text, the SAME_AS_PARENT attribute and YES are written to both the
                    ' properties row and the basic-permissions row for this folder.
                    SPerm = "Same as parent"
                    attribute = SAME_AS_PARENT
                    accuser = YES
                    StoreSearchProperties(MainTable, strServerName, FolderNameWithSlash, folderName, strDirName, accAccess, "", attribute)
                    StoreSearchBasicPermissions(attribute, FolderNameWithSlash, folderName, strDirName, strServerName, SPerm, "", "", accuser, TYPE_FOLDER)


                End If
            End If

        Catch objException As Exception
            ' As in the caller, error 5 is logged with a fixed access-denied message.
            If Err.Number = 5 Then
                mGlob.WriteToLog(Err().Number, "Access is denied", "Built-in Reports", "GetFolderListedAuditPermissions")
            Else
                mGlob.WriteToLog(Err().Number, Err().Description, "Built-in Reports", "GetFolderListedAuditPermissions")
            End If
        Finally
            dsec = Nothing
            accesscontrollist = Nothing
            folderName = Nothing
            folderPath = Nothing
            attribute = Nothing
            accuser = Nothing
            accattributes = Nothing
            SPerm = Nothing
        End Try
    End Sub
#End Region

End Class
