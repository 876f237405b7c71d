' Builds an audit report for shared folders by reading the audit entries and owner of each share
' root and of the files or subfolders under it, then writing rows into report tables.
' SearchShareFileAuditPermissions walks parallel arrays of share paths and options, clears domain
' details whenever the server changes, and passes each share to SearchSharePermissions. That
' method reads the share root first. It then either hands the full walk to
' ProcessDirectoryWithFileForAudit or reads each path that GetSubFolderFiles collects up to the
' given depth. ReadFileAuditPermissions does the work for each item and derives names from
' StatusText, which is read after _statusText is set to the share root. Every method logs its
' errors instead of rethrowing them.
Imports System.IO
Imports System.Security.AccessControl
Imports NTFSManagerCommon.mGlob

''' <summary>
''' This is class used to get Folder Permissions.
''' </summary>
''' <remarks>
''' BuiltinReports.BuiltinReports
''' </remarks>
Partial Public Class BuiltinReports

#Region "Decalration and Constructor"

#End Region

    ''' <summary>
    ''' Searches the share file audit permissions.
    ''' </summary>
    ''' <param name="varShareFoldersList">The var share folders list.</param>
    ''' <param name="varEnumShareFolderslevel">The var enum share folderslevel.</param>
    ''' <param name="varSubFolderlevelList">The var sub folderlevel list.</param>
    ''' <param name="strTableName1">The STR table name1.</param>
    ''' <param name="strTableName2">The STR table name2.</param>
    ''' <param name="blnHideIdenticalPermissons">if set to <c>true</c> [BLN hide identical permissons].</param>
    ''' <param name="varShareDomainList">The var share domain list.</param>
    ''' <remarks></remarks>
    Public Sub SearchShareFileAuditPermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object)
        Dim shareServerName As String = String.Empty
        Try
            ' The table names and IsAuditReport are set once, before any share is read, so every
            ' call made later in this run sees the same values.
            _firstTableName = strTableName1
            _secondTableName = strTableName2
            Me.IsAuditReport = True
            ' The four arrays are indexed in parallel by i, so a share's level flag, depth and
            ' domain value must sit at the same index as its path.
            For i As Integer = 0 To varShareFoldersList.GetUpperBound(0) - 1
                shareServerName = GetServerNameFromUNCPath(CStr(varShareFoldersList(i)))
                ' String.Compare is case-sensitive here, so the same server written in different
                ' case also counts as a change. On a change, the assigned and cached domain
                ' details are cleared so that values tied to the previous server are not reused
                ' for this share.
                If String.Compare(shareServerName, AssignedServerName) <> 0 Then
                    AssignedDomainController = String.Empty
                    AssignedServerName = String.Empty
                    AssignedDomainName = String.Empty
                    _cachedDomainName = String.Empty
                    _cachedDomainController = String.Empty
                End If
                ' The account list is fetched again for every share, after any reset above.
                _permissionGroups = GetAccountsToSearch(ReportName)
                ' The domain list entry arrives as strDbID. CBool and CLng throw if an entry
                ' cannot be converted, and that ends the whole loop through the catch below.
                SearchSharePermissions(shareServerName, CStr(varShareFoldersList(i)), CBool(varEnumShareFolderslevel(i)), CLng(varSubFolderlevelList(i)), blnHideIdenticalPermissons, CStr(varShareDomainList(i)))
            Next
        Catch ex As Exception
            ' Any exception stops the remaining shares. The log entry is labelled
            ' SearchShareFilePermissions, not this method's name.
            WriteToLog(Err().Number, Err().Description, "Built-in Reports", "SearchShareFilePermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Searches the file audit directory structure.
    ''' </summary>
    ''' <param name="strServerNameOrAD_Domain">The STR server name or AD_ domain.</param>
    ''' <param name="strCurSourceFolder">The STR cur source folder.</param>
    ''' <param name="blnIncludeSubfolders">if set to <c>true</c> [BLN include subfolders].</param>
    ''' <param name="slCounter">The sl counter.</param>
    ''' <param name="blnHideSamePermissions">if set to <c>true</c> [BLN hide same permissions].</param>
    ''' <remarks></remarks>
    Private Sub SearchSharePermissions(ByVal strServerNameOrAD_Domain As String, ByVal strCurSourceFolder As String, ByVal blnIncludeSubfolders As Boolean, ByVal slCounter As Long, ByVal blnHideSamePermissions As Boolean, ByVal strDbID As String)
        Dim socSubDirectories As New System.Collections.Generic.List(Of String)
        Dim blnErrorNoAccess As Boolean = False
        Dim objfsoSubFolder As Object = Nothing, objSectionFolder As Object = Nothing
        Dim objSubFolder As Object = Nothing
        Dim strSubFolderObjectName As String = String.Empty
        Try
            ' _statusText holds the share root before any read. ReadFileAuditPermissions later
            ' compares items with StatusText to tell the root apart from deeper items.
            _statusText = strCurSourceFolder
            SetStausText(_statusText, _statusText, "")
            ' The starting folder is read first, whatever the depth setting.
            ReadFileAuditPermissions(strServerNameOrAD_Domain, _statusText, blnHideSamePermissions)
            ' A depth of zero hands the whole walk, including the include-subfolders choice, to
            ' ProcessDirectoryWithFileForAudit. Any other depth limits the walk to what
            ' GetSubFolderFiles collects, and in that case blnIncludeSubfolders is not consulted.
            If slCounter = 0 Then
                ProcessDirectoryWithFileForAudit(_statusText, strServerNameOrAD_Domain, blnHideSamePermissions, blnIncludeSubfolders)
            Else
                GetSubFolderFiles(strCurSourceFolder, slCounter, socSubDirectories)
                For Each strSubFolderInList As String In socSubDirectories
                    SetStausText(_statusText, Path.GetFileName(strSubFolderInList), "")
                    ' An entry equal to _statusText is skipped. While _statusText still holds the
                    ' starting folder, that folder was already read above and would otherwise be
                    ' stored twice.
                    If String.Equals(_statusText, strSubFolderInList) Then
                        Continue For
                    End If
                    ReadFileAuditPermissions(strServerNameOrAD_Domain, strSubFolderInList, blnHideSamePermissions)
                Next
            End If
        Catch ex As Exception
            ' Error number 5 is logged with a fixed access-denied text, and other errors keep
            ' their own description. A failure stops the remaining subfolders of this share but
            ' not the caller's loop over shares.
            If Err().Number = 5 Then
                WriteToLog(Err().Number, "Access is denied", "Built-in Reports", "SearchSubFilePermissions")
            Else
                WriteToLog(Err().Number, Err().Description, "Built-in Reports", "SearchSubFilePermissions")
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Reads the audit permissions of a file or folder and stores them.
    ''' </summary>
    ''' <param name="strServerNameOrAD_Domain">The STR server name or AD_ domain.</param>
    ''' <param name="strFolderName">Name of the STR folder.</param>
    ''' <param name="blnHideSamePermissions">if set to <c>true</c> [BLN hide same permissions].</param>
    ''' <remarks></remarks>
    Private Sub ReadFileAuditPermissions(ByVal strServerNameOrAD_Domain As String, ByVal strFolderName As String, ByVal blnHideSamePermissions As Boolean)
        Dim objAuditRules As AuthorizationRuleCollection
        Dim varFolderPermissions As Object
        Dim objFileSecurity As FileSecurity = Nothing
        objAuditRules = Nothing
        varFolderPermissions = Nothing
        Dim objSubFolder As Object = Nothing
        Dim strOwnerOrParent, strCreationTime, varOwner, strPermissionsLastEditedDate As String
        Dim strFolderObjectName As String = String.Empty
        Dim strFileName As String
        Dim strParentFolder As String = String.Empty
        Dim strSubFolderName As String = String.Empty
        strFileName = String.Empty
        Dim strTypeOfFolder As String
        Dim strSectionFolderObjectName As String = String.Empty
        strPermissionsLastEditedDate = String.Empty
        strCreationTime = String.Empty
        strOwnerOrParent = String.Empty
        strTypeOfFolder = String.Empty
        varOwner = String.Empty
        Try
            ' Requesting the Audit section needs the Windows security privilege. Without it this
            ' call throws and the item is only logged.
            objFileSecurity = File.GetAccessControl(strFolderName, AccessControlSections.Audit Or AccessControlSections.Owner)
            ' Rules include both explicit and inherited entries, with identities given as SIDs,
            ' not account names.
            objAuditRules = objFileSecurity.GetAuditRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            GetFileOwnerName(objFileSecurity, strServerNameOrAD_Domain, varOwner)
            'getting file type.
            CheckResourceType(strFolderName, strTypeOfFolder)
            ' strSubFolderName is the last segment of the share root's path, taken from
            ' StatusText, so every row stored for this share carries the same value.
            strSubFolderName = GetShareFolderNameFromUNCPath(StatusText)
            strSubFolderName = Path.GetFileName(strSubFolderName)
            ' Items that are neither a file nor a folder keep an empty strFileName.
            If strTypeOfFolder = TYPE_FILE Then
                GetShareFolderNameFromUNCPathForFile(strFolderName, strParentFolder)
                strFileName = Path.GetFileName(strParentFolder)
            ElseIf strTypeOfFolder = TYPE_FOLDER Then
                ' When the item is the share root itself, its parent is recorded as the root path.
                If String.Equals(StatusText, strFolderName) Then
                    strParentFolder = StatusText
                    strFileName = GetShareFolderNameFromUNCPath(strFolderName)
                    strFileName = Path.GetFileName(strFileName)
                Else
                    ' For a deeper folder, the parent is the directory part of the share-relative
                    ' path with a leading \\ added. For example, if the helper returns
                    ' server\share\a\b, the parent becomes \\server\share\a and the name becomes
                    ' b.
                    strParentFolder = GetShareFolderNameFromUNCPath(strFolderName)
                    strParentFolder = Path.GetDirectoryName(strParentFolder)
                    strParentFolder = "\\" & strParentFolder
                    strFileName = GetShareFolderNameFromUNCPath(strFolderName)
                    strFileName = Path.GetFileName(strFileName)
                End If
            End If

            ' Items with audit entries get a properties row, and then their rules are split into
            ' rows by the file or folder routine. The split only happens when
            ' StoreSearchProperties returns True.
            If Not IsFileAuditEmpty(strFolderName) Then
                If StoreSearchProperties(MainTable, strServerNameOrAD_Domain, strSubFolderName, strFileName, strFolderName, varOwner, strTypeOfFolder, "") Then
                    If strTypeOfFolder = TYPE_FILE Then
                        SeparateBasicAndSpecialPermsForFile2(strSubFolderName, strFileName, strFolderName, strServerNameOrAD_Domain, varOwner)
                    Else
                        SeparateAuditPermissionsForFolder(strSubFolderName, strFileName, strFolderName, strServerNameOrAD_Domain, varOwner)
                    End If
                End If
            ElseIf Not blnHideSamePermissions Then
                ' An item with no audit entries gets a row marked SAME_AS_PARENT, unless
                ' blnHideSamePermissions is set; in that case the item produces no rows at all.
                strOwnerOrParent = SAME_AS_PARENT
                strSectionFolderObjectName = SAME_AS_PARENT
                strPermissionsLastEditedDate = YES
                ' Unlike the branch above, the result of StoreSearchProperties is not checked
                ' before the marker row is stored.
                StoreSearchProperties(MainTable, strServerNameOrAD_Domain, strSubFolderName, strFileName, strFolderName, varOwner, strTypeOfFolder, "")
                StoreSearchBasicPermissions(strSectionFolderObjectName, strSubFolderName, strFileName, strFolderName, strServerNameOrAD_Domain, strOwnerOrParent, "", "", strPermissionsLastEditedDate, strTypeOfFolder)
            End If
            Return
        Catch ex As Exception
            ' Errors here are logged under GetFileListedPermission and swallowed, so the caller
            ' goes on to the next item.
            If Err().Number = 5 Then
                WriteToLog(Err().Number, "Access is denied", "Built-in Reports", "GetFileListedPermission")
            Else
                WriteToLog(Err().Number, Err().Description, "Built-in Reports", " GetFileListedPermission")
            End If
        Finally
            objFileSecurity = Nothing
            objAuditRules = Nothing
            strParentFolder = Nothing
            strFileName = Nothing
            strOwnerOrParent = Nothing
            strCreationTime = Nothing
            strPermissionsLastEditedDate = Nothing
            strSectionFolderObjectName = Nothing
        End Try
    End Sub

End Class
