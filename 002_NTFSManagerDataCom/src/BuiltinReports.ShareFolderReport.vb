' Builds the share-folder section of the built-in permission report.
' GetSharesPermissionsForFolders walks a set of share paths. For each share, ProcessSharePath
' resolves the domain controller and connection credentials, then sends the share root and its
' subfolders to ProcessFolderPermissions, either through the recursive TraverseDirectory or
' through a depth-limited list from GetSubFolderList. ProcessFolderPermissions reads each folder's
' ACL and owner and writes rows through the Store helpers, or writes a single same-as-parent row
' when IsDirectoryAclEmpty reports true. Class fields carry state between these calls (the cancel
' flag, the status text holding the share root, the assigned domain and controller, and the cached
' credentials), so a share's domain setup must run before its folders are processed. The remaining
' helpers split stored advanced permission strings per SID and turn flag pairs into "Apply to"
' text.
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Data.OleDb
Imports System
Imports System.ComponentModel
Imports System.Security.AccessControl
Imports System.DirectoryServices
Imports System.Windows.Forms
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon
Imports NTFSManagerCommon.ConnectionManager

Partial Public Class BuiltinReports

#Region "varriables used local and global scope in the class "

#End Region

#Region "Functions of  the Built-reports  Class"

    ''' <summary>
    ''' Stores the advanced permissions held for one SID. InheritanceType picks the allow or the
    ''' deny pair of lookups. Each lookup's stored string goes through SearchForEqualityPermissions,
    ''' and every resulting entry becomes a row via StoreSearchBasicPermissions. The inherited
    ''' lookup is stored with YES and the not-inherited one with NO. Any other InheritanceType
    ''' stores nothing, and errors are logged rather than rethrown.
    ''' </summary>
    Function SearchForAdvancedPermissions_backup(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, _
                                            ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObejectType As String) As Boolean
        Dim AdvancedPermField As String = String.Empty

        Dim HoldingAdvancedPermissionsStringArray As New List(Of String)
        Dim HoldingRemining_Permissions_StringArray As New List(Of String)

        Try
            Select Case InheritanceType
                Case Is = ALLOW_ONLY


                    ' The inherited allow entry is keyed by the SID followed by the ALLOW
                    ' constant; a missing key or an empty string skips this pass.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, AdvancedPermField)
                        If Not String.IsNullOrEmpty(AdvancedPermField) Then

                            ' SearchForEqualityPermissions fills the two lists: entries matched
                            ' against the AdvancedPermissions set, and the remaining ones.
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, AdvancedPermField, HoldingAdvancedPermissionsStringArray, HoldingRemining_Permissions_StringArray)
                            If HoldingAdvancedPermissionsStringArray.Count > 0 Then
                                For Each StrPerm In HoldingAdvancedPermissionsStringArray
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, StrPerm, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType)
                                Next
                            End If

                            ' Unmatched leftovers are written only when ExactPermissions is False,
                            ' so an exact search reports just the matched set.
                            If HoldingRemining_Permissions_StringArray.Count > 0 And ExactPermissions = False Then
                                For Each Strperm In HoldingRemining_Permissions_StringArray
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, Strperm, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType)

                                Next
                            End If


                        End If
                    End If
                    ' Both lists and the field are reset so the not-inherited pass starts empty
                    ' instead of building on the inherited pass.
                    HoldingAdvancedPermissionsStringArray.Clear()
                    HoldingRemining_Permissions_StringArray.Clear()
                    AdvancedPermField = String.Empty
                    ' Not-inherited allow entries use the literal suffix "$AllowNI"; for SID
                    ' S-1-5-32-544 the key is "S-1-5-32-544$AllowNI". These rows are stored with
                    ' NO instead of YES.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$" & "AllowNI") = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$" & "AllowNI", AdvancedPermField)
                        If Not String.IsNullOrEmpty(AdvancedPermField) Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, AdvancedPermField, HoldingAdvancedPermissionsStringArray, HoldingRemining_Permissions_StringArray)
                            If HoldingAdvancedPermissionsStringArray.Count > 0 Then
                                For Each StrPerm In HoldingAdvancedPermissionsStringArray
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, StrPerm, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType)

                                Next
                            End If

                            If HoldingRemining_Permissions_StringArray.Count > 0 And ExactPermissions = False Then
                                For Each strPerm In HoldingRemining_Permissions_StringArray
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strPerm, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType)

                                Next
                            End If

                        End If
                    End If
                ' The deny branch mirrors the allow branch, using the DENY key, the "$DenyNI"
                ' suffix and DENY_ONLY in every stored row.
                Case Is = DENY_ONLY


                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, AdvancedPermField)
                        If Not String.IsNullOrEmpty(AdvancedPermField) = True Then


                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, AdvancedPermField, HoldingAdvancedPermissionsStringArray, HoldingRemining_Permissions_StringArray)
                            If HoldingAdvancedPermissionsStringArray.Count > 0 Then
                                For Each StrPerm In HoldingAdvancedPermissionsStringArray
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, StrPerm, strCurrentSID, DENY_ONLY, YES, ItemObejectType)

                                Next
                            End If

                            If HoldingRemining_Permissions_StringArray.Count > 0 And ExactPermissions = False Then
                                For Each strperm In HoldingRemining_Permissions_StringArray
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strperm, strCurrentSID, DENY_ONLY, YES, ItemObejectType)

                                Next
                            End If

                        End If

                    End If
                    HoldingAdvancedPermissionsStringArray.Clear()
                    HoldingRemining_Permissions_StringArray.Clear()
                    AdvancedPermField = String.Empty
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$" & "DenyNI") = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$" & "DenyNI", AdvancedPermField)
                        If Not String.IsNullOrEmpty(AdvancedPermField) = True Then

                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, AdvancedPermField, HoldingAdvancedPermissionsStringArray, HoldingRemining_Permissions_StringArray)
                            If HoldingAdvancedPermissionsStringArray.Count > 0 Then
                                For Each StrPerm In HoldingAdvancedPermissionsStringArray
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, StrPerm, strCurrentSID, DENY_ONLY, NO, ItemObejectType)


                                Next
                            End If

                            If HoldingRemining_Permissions_StringArray.Count > 0 And ExactPermissions = False Then
                                For Each strPerm In HoldingRemining_Permissions_StringArray
                                    StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strPerm, strCurrentSID, DENY_ONLY, NO, ItemObejectType)

                                Next
                            End If

                        End If
                    End If
            End Select
        Catch objErr As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForAdvancedPermissions")
        End Try


    End Function

    ''' <summary>
    ''' Runs the same four keyed lookups as the function above, but stores through
    ''' StoreSearchAdvancedPermissions, which takes both lists in one call. Only the not-inherited
    ''' deny lookup hands its lists to that call; each of the other searches is followed by clearing
    ''' the lists.
    ''' </summary>
    Function SearchAllItemsForAdvancedPermissions_BACK(ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, _
                                        ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ObjectType As String) As Boolean


        Dim AdvancedPermField As String = String.Empty

        Dim HoldingAdvancedPermissionsStringArray As New List(Of String)
        Dim HoldingRemining_Permissions_StringArray As New List(Of String)

        Try


            Select Case InheritanceType
                Case Is = ALLOW_ONLY


                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, AdvancedPermField)
                        If Not String.IsNullOrEmpty(AdvancedPermField) Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, AdvancedPermField, HoldingAdvancedPermissionsStringArray, HoldingRemining_Permissions_StringArray)

                        End If
                    End If
                    HoldingAdvancedPermissionsStringArray.Clear()
                    HoldingRemining_Permissions_StringArray.Clear()
                    AdvancedPermField = String.Empty
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$" & "AllowNI") = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$" & "AllowNI", AdvancedPermField)
                        If Not String.IsNullOrEmpty(AdvancedPermField) Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, AdvancedPermField, HoldingAdvancedPermissionsStringArray, HoldingRemining_Permissions_StringArray)

                        End If
                    End If
                Case Is = DENY_ONLY


                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, AdvancedPermField)
                        If Not String.IsNullOrEmpty(AdvancedPermField) = True Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, AdvancedPermField, HoldingAdvancedPermissionsStringArray, HoldingRemining_Permissions_StringArray)

                        End If

                    End If
                    HoldingAdvancedPermissionsStringArray.Clear()
                    HoldingRemining_Permissions_StringArray.Clear()
                    AdvancedPermField = String.Empty
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$" & "DenyNI") = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$" & "DenyNI", AdvancedPermField)
                        If Not String.IsNullOrEmpty(AdvancedPermField) = True Then

                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, AdvancedPermField, HoldingAdvancedPermissionsStringArray, HoldingRemining_Permissions_StringArray)

                            ' ExactPermissions is not checked here; the matched and the leftover
                            ' lists are passed together as they are, with DENY_ONLY and NO.
                            StoreSearchAdvancedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, HoldingAdvancedPermissionsStringArray, HoldingRemining_Permissions_StringArray, strCurrentSID, DENY_ONLY, NO, ObjectType)


                        End If
                    End If
            End Select
        Catch objErr As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAlItemsForAdvancedPermissions")
        End Try


    End Function

    ''' <summary>
    ''' Returns through BasicExtraPermissions the ACE permissions that are not among the selected
    ''' basic ones, keeping first-seen order and dropping duplicates. For ACE list {Read, Write,
    ''' Read, Delete} and selection {Read}, the result is {Write, Delete}.
    ''' </summary>
    Sub GetExtraBasicPermissions(ByVal HoldingPermisisonsFromACE As List(Of String), ByVal SelectedBasicPermissions As List(Of String), ByRef BasicExtraPermissions As List(Of String))
        Dim ExtraBasicPerms As New List(Of String)
        Try

            For Each Str As String In HoldingPermisisonsFromACE


                If SelectedBasicPermissions.Contains(Str) = False Then
                    If ExtraBasicPerms.Contains(Str) = False Then
                        ExtraBasicPerms.Add(Str)
                    End If
                End If
            Next
            ' Assigned only after the loop finishes, so when an exception is logged the caller's
            ' list is left as it was.
            BasicExtraPermissions = ExtraBasicPerms

        Catch objErr As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetExtraBasicPermissions")
        End Try

    End Sub
    ''' <summary>
    ''' Maps a pair of flag values to "Apply to" text. iFlag 1 means subfolders, 2 means files and 3
    ''' means both. PFlag 0 and 1 give the same text, while 2 and 3 drop "This folder". For iFlag 3
    ''' and PFlag 2 the result is "Subfolders and files only". Any pair not listed, such as iFlag 0
    ''' with PFlag 1, returns an empty string. The return type is undeclared, so callers receive an
    ''' Object holding the string.
    ''' </summary>
    Function GetApplyTo(ByVal iFlag As Short, ByVal PFlag As Short, ByVal path As String)
        Dim tempgetstring As String = String.Empty
        Select Case True
            Case (iFlag = 0) And (PFlag = 0)
                ' With both flags 0 the wording depends on the item itself: a path that is not an
                ' existing directory, including one that cannot be reached, is reported as a file.
                If Directory.Exists(path) Then
                    tempgetstring = "This folder only"
                Else
                    tempgetstring = "This file only"
                End If
            Case (iFlag = 3) And (PFlag = 0), (iFlag = 3) And (PFlag = 1)
                tempgetstring = "This folder, subfolders and files"
            Case (iFlag = 1) And (PFlag = 0), (iFlag = 1) And (PFlag = 1)
                tempgetstring = "This folder and subfolders"
            Case (iFlag = 2) And (PFlag = 0), (iFlag = 2) And (PFlag = 1)
                tempgetstring = "This folder and files"
            Case (iFlag = 3) And (PFlag = 2), (iFlag = 3) And (PFlag = 3)
                tempgetstring = "Subfolders and files only"
            Case (iFlag = 1) And (PFlag = 2), (iFlag = 1) And (PFlag = 3)
                tempgetstring = "Subfolders only"
            Case (iFlag = 2) And (PFlag = 2), (iFlag = 2) And (PFlag = 3)
                tempgetstring = "Files only"
        End Select
        Return (tempgetstring)
    End Function

    ''' <summary>
    ''' Entry point for the share-folder report. The Object arrays are parallel: index x of each
    ''' gives one share's path, whether to recurse, its subfolder depth and its domain. The table
    ''' names are kept in fields for the later store calls, and the cancel flag is checked before
    ''' each share starts.
    ''' </summary>
    Sub GetSharesPermissionsForFolders(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList As Object())

        Dim varServerName As String = String.Empty
        Dim x As Integer


        Try

            Cursor.Current = Cursors.Arrow

            _firstTableName = strTableName1
            _secondTableName = strTableName2

            DatabaseName = "NTFSManagerBR.ark"

            ' The loop stops one short of the upper bound, so for arrays with upper bound 3 only
            ' indices 0, 1 and 2 are processed; every array must have at least that many entries.
            For x = 0 To varShareFoldersList.GetUpperBound(0) - 1
                If Not _cancelRequested Then
                    ' The server name is taken from each UNC path and passed down, so owner lookup
                    ' and stored rows refer to the share's host.
                    varServerName = GetServerNameFromUNCPath(varShareFoldersList(x))
                    ProcessSharePath(varServerName, varShareFoldersList(x), varEnumShareFolderslevel(x), varSubFolderlevelList(x), blnHideIdenticalPermissons, varShareDomainList(x))
                Else
                    Exit For
                End If
            Next

        Catch objErr As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSharePermissionsForFolders")
        End Try

    End Sub

    ''' <summary>
    ''' Processes one share. When group membership is included, it first sets up domain data and
    ''' credentials, then reports the share root and its subfolders. lFolderDepth 0 walks the tree
    ''' with TraverseDirectory, recursing only when levelEnum is True; any other value takes the
    ''' folder list from GetSubFolderList for that depth.
    ''' </summary>
    Private Sub ProcessSharePath(ByVal strServerName As String, ByVal lfolderlist As String, ByVal levelEnum As Boolean, ByVal lFolderDepth As Long, ByVal hideIdenticalPerms As Boolean, ByVal lDomainName As String)
        'enumerate sub folders
        Dim FolderList As New List(Of String)
        Dim itemobjPath As String
        Dim connectionstatus As Object
        Dim retconstatus As Object
        Dim isSameDomain As Boolean = False
        Dim objConMGROptions As Object = Nothing
        Dim conMgrConMgrConObj As AppConstants.AppDefinitions.ConnectionStatus
        Dim ConmgrRetStatus As Boolean = False
        Dim NTFSConmgr As Object = Nothing
        Dim NTFSConmgrChanged As Object = Nothing

        Dim boolChangeConStatus As Boolean


        Try


            ' _statusText is set to the share root and later passed to ProcessFolderPermissions
            ' and TraverseDirectory as the starting folder.
            _statusText = lfolderlist
            ' isSameDomain is True only when the previous share used the same domain, compared
            ' case-insensitively. In that case the controller lookup below is skipped and the
            ' controller found for that share is kept.
            If Not String.IsNullOrEmpty(AssignedDomainName) Then
                If String.Equals(lDomainName, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                    isSameDomain = True
                End If
            End If

            ' Cached credentials are cleared for every share, even within the same domain, so they
            ' are fetched again below.
            AssignedDomainName = lDomainName
            _cachedDomainName = String.Empty
            _cachedDomainController = String.Empty

            If IncludeMembership Then
                If Not String.IsNullOrEmpty(lDomainName) Then
                    'for password validation
                    If Not isSameDomain Then

                        ' The domain controller lookup runs through a late-bound COM object
                        ' created from its ProgID; GetDCName fills AssignedDomainController from
                        ' lDomainName and strServerName.
                        Dim declarationARKStandardReports = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")
                        declarationARKStandardReports.WndHandle = 0
                        declarationARKStandardReports.ErrorLogFileName() = CurrentPath("NTFSSecurityManagerErrorLog.Log")
                        declarationARKStandardReports.DBFileName() = CurrentPath("Reports")
                        Dim UserDomainList() As String = lDomainName.Split("\")

                        If UserDomainList.Length > 0 Then
                        End If
                        AssignedDomainName = lDomainName
                        _cachedDomainName = String.Empty
                        _cachedDomainController = String.Empty


                        declarationARKStandardReports.GetDCName(lDomainName, strServerName, AssignedDomainController)

                        declarationARKStandardReports = Nothing

                        ' The "\\" pairs are removed and the result trimmed so the controller is a
                        ' plain host name; an empty result is only logged, and the report carries
                        ' on.
                        AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim()


                        If AssignedDomainController = "" Then
                            WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "FindSubFolderPermissions")
                        End If

                    End If
                End If
            End If


            ' In interactive mode, stored credentials for the domain are read first. If the user
            ' lacks rights and nothing was stored, the connection manager's saved object is tried,
            ' and unless its status is login-cancelled, ConnectToComputer opens a connection to
            ' root\cimv2 on the domain controller. In non-interactive mode only HasRights is
            ' recorded.
            If IncludeMembership Then
                conMgrConMgrConObj = AppConstants.AppDefinitions.ConnectionStatus.ConMGRConnectionStatusNotConnected
                ConmgrRetStatus = True

                If IsInteractive = "Y" Then

                    If Not String.IsNullOrEmpty(AssignedDomainName) Then
                        NTFSManagerCommon.ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, _cachedDomainName, _cachedDomainController)
                    End If
                    If Not HasRights() And String.IsNullOrEmpty(_cachedDomainName) And String.IsNullOrEmpty(_cachedDomainController) Then
                        retconstatus = _connectionManager.GetConnectionStatus(AssignedDomainName)
                        connectionstatus = Nothing
                        If _connectionManager.GetConnectionObject(AssignedDomainName, connectionstatus) Then
                            ' Despite the field names, _cachedDomainName receives the user name
                            ' and _cachedDomainController the password from the connection object.
                            _cachedDomainName = connectionstatus.GetInfo(AppConstants.AppDefinitions.ConnectionProperty.ConMGRPropertyUserName)
                            _cachedDomainController = connectionstatus.GetInfo(AppConstants.AppDefinitions.ConnectionProperty.ConMGRPropertyPassword)
                            connectionstatus = Nothing
                        End If
                        If Not retconstatus = AppConstants.AppDefinitions.ConnectionProperty.ConMGRPropertyLoginCanceled Then
                            _connectionEstablished = AppConstants.DataAccessHelpers.ConnectToComputer(_connectionManager, AssignedDomainName, AssignedDomainController, "root\cimv2", _cachedDomainName, _cachedDomainController, NTFSConmgr, ConmgrRetStatus, MainWindowHandle, conMgrConMgrConObj, boolChangeConStatus, objConMGROptions)

                            ' When ConnectToComputer reports a changed connection status, the
                            ' credentials are read again from the updated connection object so
                            ' later calls use those.
                            If boolChangeConStatus Then
                                If _connectionManager.GetConnectionObject(AssignedDomainName, NTFSConmgrChanged) Then

                                    _cachedDomainName = NTFSConmgrChanged.GetInfo(AppConstants.AppDefinitions.ConnectionProperty.ConMGRPropertyUserName)
                                    _cachedDomainController = NTFSConmgrChanged.GetInfo(AppConstants.AppDefinitions.ConnectionProperty.ConMGRPropertyPassword)
                                    NTFSConmgrChanged = Nothing
                                End If
                            End If


                        End If
                    Else
                        ' With rights or stored credentials present, no connection is opened here
                        ' and the connection is simply marked established.
                        Me._connectionEstablished = True
                    End If
                Else
                    Me._hasRights = HasRights()
                End If

            End If

            SetStausText(_statusText, _statusText, "")


            ' The share root is always processed first, before any subfolder.
            ProcessFolderPermissions(strServerName, _statusText, hideIdenticalPerms, lDomainName)

            'enumerate sub sub folders.
            If lFolderDepth = 0 Then
                TraverseDirectory(levelEnum, _statusText, strServerName, hideIdenticalPerms)
            Else
                GetSubFolderList(lfolderlist, lFolderDepth, FolderList)
                For Each itemobjPath In FolderList
                    SetStausText(_statusText, Path.GetFileName(itemobjPath), "")
                    ' The root can appear in the list from GetSubFolderList; it is skipped here
                    ' because it was already processed above.
                    If Not String.Equals(itemobjPath, _statusText) Then
                        ProcessFolderPermissions(strServerName, itemobjPath, hideIdenticalPerms, lDomainName)
                    End If
                Next
            End If

            Exit Sub

        Catch ex As Exception
            ' Error number 5 is logged with a fixed access-denied message, and other errors keep
            ' their own description; either way this share ends and the caller moves on to the
            ' next one.
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetListedSubFolderPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetListedSubFolderPermissions")
            End If

        Finally


        End Try


    End Sub

    ''' <summary>
    ''' Reports one folder: it reads the ACL and owner, works out the share-relative names, and
    ''' writes rows. When IsDirectoryAclEmpty returns False, the folder gets a properties row and
    ''' then ACE rows via ProcessUserAndGroupsFromAceList. Otherwise it gets one SAME_AS_PARENT row
    ''' in each table, or nothing at all when lbhidesamperm is True.
    ''' </summary>
    Private Sub ProcessFolderPermissions(ByVal StrServerName As String, ByVal targetDirectory As String, ByVal lbhidesamperm As Boolean, ByVal strDomainName As String)

        Dim objacl As DirectorySecurity = Nothing
        Dim rules As AuthorizationRuleCollection = Nothing
        Dim strPath As String = String.Empty
        Dim filename As String = String.Empty
        Dim NAMEOnly As String = String.Empty
        Dim attributes As String = String.Empty
        Dim strPermEnumType As String = String.Empty
        Dim strFolderType As String = String.Empty
        Dim strApplyto As String = String.Empty
        Dim fldrInheritancetype As String = String.Empty
        Dim strFolderOwner As String = String.Empty

        Try
            ' Reading the ACL first means an unreadable folder fails here, before any row is
            ' stored, and the failure is logged in the Catch.
            objacl = System.IO.Directory.GetAccessControl(targetDirectory)
            rules = objacl.GetAccessRules(True, True, GetType(Security.Principal.SecurityIdentifier))

            ' GetDirectoryOwnerName fills strFolderOwner, which is stored with the folder
            ' properties and passed on to the ACE processing.
            GetDirectoryOwnerName(objacl, StrServerName, strFolderOwner)

            ' filename is derived from the share root in StatusText, so all folders of one share
            ' are stored with the same share folder name. NAMEOnly is the last segment of the
            ' folder being processed.
            filename = GetShareFolderNameFromUNCPath(StatusText)
            filename = System.IO.Path.GetFileName(filename)
            If String.Equals(StatusText, targetDirectory) Then
                strPath = StatusText
                NAMEOnly = GetShareFolderNameFromUNCPath(targetDirectory)
                NAMEOnly = System.IO.Path.GetFileName(NAMEOnly)
            Else
                strPath = GetShareFolderNameFromUNCPath(targetDirectory)
                strPath = System.IO.Path.GetDirectoryName(strPath)
                strPath = "\\" & strPath
                NAMEOnly = GetShareFolderNameFromUNCPath(targetDirectory)
                NAMEOnly = System.IO.Path.GetFileName(NAMEOnly)
            End If

            ' In non-interactive mode each processed path is written to the validator stream and
            ' the status file before its ACL is examined, giving a progress trace.
            If Me.IsInteractive = "N" Then

                ValidatorInfo.OpenStream.WriteLine(targetDirectory)
                WriteToStatusFile(ValidatorInfo, targetDirectory)
            End If
            If Not IsDirectoryAclEmpty(targetDirectory) Then
                ' ACE rows are written only when the properties row was stored successfully, so
                ' they do not follow a failed properties write.
                If StoreBasicFolderProperties(Me.MainTable, StrServerName, filename, NAMEOnly, targetDirectory, strFolderOwner, "", "") Then
                    ProcessUserAndGroupsFromAceList(filename, NAMEOnly, targetDirectory, StrServerName, strFolderOwner)

                End If
            Else
                If lbhidesamperm = False Then
                    fldrInheritancetype = SAME_AS_PARENT
                    strPermEnumType = SAME_AS_PARENT
                    strFolderType = YES

                    StoreBasicFolderProperties(Me.MainTable, StrServerName, filename, NAMEOnly, targetDirectory, strFolderOwner, "", strPermEnumType)

                    ' The same SAME_AS_PARENT marker is passed as both the permission type and the
                    ' inheritance type, with YES as the folder type and empty apply-to and
                    ' attribute values.
                    StoreBasicFolderSecurity(Me._secondTableName, StrServerName, filename, NAMEOnly, targetDirectory, strPermEnumType, fldrInheritancetype, strFolderType, strApplyto, attributes, "", "", "")


                End If
            End If

        Catch ex As Exception
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFolderObjectPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectPermissions")
            End If
        Finally

            objacl = Nothing
            rules = Nothing

            strPath = Nothing
            NAMEOnly = Nothing
            fldrInheritancetype = Nothing
            strApplyto = Nothing
            strFolderType = Nothing
            strPermEnumType = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Depth-first walk under targetDirectory: each child folder is reported before its own
    ''' children, and recursion happens only when blnEnumSubFolder is True. On Error Resume Next
    ''' keeps an unreadable folder from stopping the walk; if GetDirectories fails, subdirectories
    ''' stays Nothing and that folder is skipped.
    ''' </summary>
    Sub TraverseDirectory(ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean)
        On Error Resume Next
        Dim fileNames As String
        Dim subdirectories As String() = System.IO.Directory.GetDirectories(targetDirectory)
        ' Any non-blank text in the cancel text box signals cancellation. It sets
        ' _cancelRequested, which this loop, deeper calls and the share loop all check, so the
        ' whole report stops.
        If Not _cancelTextBox Is Nothing Then
            If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim) Then
                _cancelRequested = True
                Exit Sub

            End If
        End If
        If Not subdirectories Is Nothing Then
            For Each fileNames In subdirectories
                If Not String.IsNullOrEmpty(fileNames) Then
                    If Not _cancelRequested Then
                        SetStausText(_statusText, Path.GetFileName(fileNames), String.Empty)
                        ' Child folders are passed with AssignedDomainName, the domain set for the
                        ' current share in ProcessSharePath.
                        ProcessFolderPermissions(StrServerName, fileNames, lbhidesamperm, AssignedDomainName)

                        If blnEnumSubFolder = True Then
                            TraverseDirectory(blnEnumSubFolder, fileNames, StrServerName, lbhidesamperm)
                        End If
                    Else
                        Exit For
                    End If
                End If
                ' Errors raised while handling a child are logged here, and the loop continues
                ' with the next child.
                If Err.Number <> 0 Then
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectory")

                End If
            Next
        End If

    End Sub

#End Region

End Class
