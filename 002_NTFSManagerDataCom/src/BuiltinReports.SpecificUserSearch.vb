#Region "Imports"
Imports System.Security.Principal
#End Region

''' <summary>
''' Built-in reports of the NTFS Manager data module
''' </summary>
Partial Public Class BuiltinReports

#Region "Class Level Variables"

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Store basic search details into database
    ''' </summary>
    ''' <param name="SecTraxAccountName">Filered User/Group Name</param>
    ''' <param name="SecShareFolderName">Filtered Share/Folder Name</param>
    ''' <param name="SecFolderName">Filtered Folder/File Name</param>
    ''' <param name="SecFolderPath">Filtered Folder/File Path</param>
    ''' <param name="HostName">ServerName/Local Host</param>
    ''' <param name="BsicPermissions">Combined Basic permissions string</param>
    ''' <param name="BasicSID">SID of selected Account</param>
    ''' <param name="ACEtype">Type of AccessControlType</param>
    ''' <param name="IsInherited">Flag which indicates whether Permission is inherited or not</param>
    ''' <param name="ObjectType">Selected Object type</param>
    ''' <remarks></remarks>
    Private Sub StoreSearchBasicPermissions(ByVal SecTraxAccountName As String, ByRef SecShareFolderName As String, _
                                               ByRef SecFolderName As String, ByRef SecFolderPath As String, _
                                               ByVal HostName As String, ByVal BsicPermissions As String, _
                                               ByVal BasicSID As String, ByVal ACEtype As String, _
                                               ByVal IsInherited As String, ByVal ObjectType As String)
        ' Saves one permission entry as a single new row. Any exception is logged by the Catch
        ' below and not rethrown, so the caller cannot tell whether the row was written.
        Dim Status As Boolean = False
        Dim SQLCmdDB As Object = Nothing
        Dim SQLRsDB As Object = Nothing
        Dim tempSQLRsDB As String = String.Empty
        Dim SQLServer As String
        Dim pathvalue As String = String.Empty
        Dim bOpen As Boolean = False
        Dim bReturn As Boolean = False
        Try
            ' BackEndDatabase = 0 selects the local PowerSearch.dat store. Any other value
            ' selects the named connection "NTFSSecurityManager-" plus this machine's name.
            ' The same flag picks the matching recordset and connection close calls further
            ' down, so all three choices must stay in step.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                bOpen = AppConstants.DataAccessHelpers.OpenConnection(SQLCmdDB, CurrentPath("PowerSearch.dat"))
            Else
                bOpen = AppConstants.DataAccessHelpers.OpenDBConnectionEx(SQLCmdDB, "NTFSSecurityManager-" + My.Computer.Name)
            End If
            ' The path is converted before the connection check. The converted pathvalue, not
            ' SecFolderPath, is what ends up in "SecFolder/FilePath".
            GetSharePathForStoring(SecFolderPath, pathvalue)
            If bOpen = True Then
                SQLServer = Me.FolderSecurityTable
                ' Brackets are stripped because the query adds its own. For example,
                ' "[Report1]" becomes "Report1" and is queried as "[Report1]", not
                ' "[[Report1]]".
                SQLServer = SQLServer.Replace("[", "").Trim
                SQLServer = SQLServer.Replace("]", "").Trim

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The condition 1=2 is never true, so the recordset opens with the table's
                    ' columns and no rows. That is all AddNew needs, and no existing report
                    ' data is read.
                    tempSQLRsDB = "SELECT * FROM  [" & SQLServer & "] Where 1=2"
                    ' The lock type must allow writes, because the new row is added and saved
                    ' through this same recordset.
                    bReturn = AppConstants.DataAccessHelpers.OpenRecordSet(SQLRsDB, tempSQLRsDB, SQLCmdDB, AppConstants.AppDefinitions.CursorType.adOpenForwardOnly, AppConstants.AppDefinitions.RecordLockType.adLockOptimistic, AppConstants.AppDefinitions.CursorLocation.adUseServer)
                Else
                    tempSQLRsDB = "SELECT * FROM  [" & SQLServer & "] Where 1=2"
                    bReturn = AppConstants.DataAccessHelpers.OpenRecordsetEx(SQLCmdDB, SQLRsDB, tempSQLRsDB)
                End If

                ' When the recordset cannot be opened, nothing is stored, and the closes in the
                ' Finally still run.
                If bReturn = True Then
                    ' SQLRsDB is late bound, so the column names below must match the table
                    ' exactly. A misspelt name fails only at run time, and the Catch then logs
                    ' it.
                    SQLRsDB.AddNew()
                    ' TaskName ties the stored row to the report being built, so rows of
                    ' different reports can share one table.
                    SQLRsDB("TaskName") = Me.ReportName
                    SQLRsDB("Host Name") = HostName
                    SQLRsDB("SecShareName") = SecShareFolderName
                    SQLRsDB("SecFolder/FileName") = SecFolderName
                    SQLRsDB("SecFolder/FilePath") = pathvalue
                    SQLRsDB("User/Group Name") = SecTraxAccountName
                    ' Only one trailing "#" is dropped, then the text is trimmed. For example,
                    ' "Read#Write#" becomes "Read#Write", while "Read##" becomes "Read#".
                    If BsicPermissions.EndsWith("#") Then
                        BsicPermissions = BsicPermissions.Remove(BsicPermissions.Length - 1, 1).Trim
                    End If
                    SQLRsDB("Permissions") = BsicPermissions

                    SQLRsDB("SID") = BasicSID
                    SQLRsDB("Access Control Type") = ACEtype
                    SQLRsDB("Inherited") = IsInherited
                    SQLRsDB("Object Type") = ObjectType
                    If Err.Number <> 0 Then
                        Status = False
                        SQLRsDB.CancelUpdate()
                        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchbasicpermissions-Storedata")

                    Else
                        ' The row is written only here. A failure in Update goes to the outer
                        ' Catch.
                        SQLRsDB.Update()
                        Status = True
                    End If
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchBasicPermission")
        Finally
            ' Runs on both paths, after the Catch has logged. The recordset (still Nothing when
            ' the connection did not open) is closed before the connection, whether or not the
            ' open succeeded, with the same BackEndDatabase choice as the open.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                AppConstants.DataAccessHelpers.CloseRecordset(SQLRsDB, True)
                AppConstants.DataAccessHelpers.CloseConnection(SQLCmdDB)
            Else
                AppConstants.DataAccessHelpers.CloseRecordsetEx(SQLRsDB)
                AppConstants.DataAccessHelpers.CloseDBConnectionEx(SQLCmdDB)
            End If
        End Try
    End Sub

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Search the permissions of the selected accounts with their basic, advanced and common permissions
    ''' </summary>
    ''' <param name="userSidDict">Dictionary of user SIDs</param>
    ''' <param name="userBasicPermDict">Dictionary of basic permissions of users</param>
    ''' <param name="userAdvancedPermDict">Dictionary of advanced permissions of users</param>
    ''' <param name="groupSidDict">Dictionary of group/alias SIDs</param>
    ''' <param name="groupBasicPermDict">Dictionary of basic permissions of groups</param>
    ''' <param name="groupAdvancedPermDict">Dictionary of advanced permissions of groups</param>
    ''' <param name="wellKnownSidDict">Dictionary of well known SIDs</param>
    ''' <param name="wellKnownBasicPermDict">Dictionary of basic permissions of well known SIDs</param>
    ''' <param name="wellKnownAdvancedPermDict">Dictionary of advanced permissions of well known SIDs</param>
    ''' <param name="strFoldername">Folder Name</param>
    ''' <param name="strShareFolderName">Share/Folder Name</param>
    ''' <param name="strFolderpath">Path of the folder to search</param>
    ''' <param name="strServerName">name of the server to search</param>
    ''' <param name="strUserName">Name of user group/user</param>
    ''' <param name="ItemObjectType">Object type of item to be search</param>
    ''' <remarks></remarks>
    Private Sub SearchSpecificUserPermissionsFromDictionary(ByRef userSidDict As Dictionary(Of String, String), _
                                        ByRef userBasicPermDict As Dictionary(Of String, String), _
                                        ByRef userAdvancedPermDict As Dictionary(Of String, String), _
                                        ByRef groupSidDict As Dictionary(Of String, String), _
                                        ByRef groupBasicPermDict As Dictionary(Of String, String), _
                                        ByRef groupAdvancedPermDict As Dictionary(Of String, String), _
                                        ByRef wellKnownSidDict As Dictionary(Of String, String), _
                                        ByRef wellKnownBasicPermDict As Dictionary(Of String, String), _
                                        ByRef wellKnownAdvancedPermDict As Dictionary(Of String, String), _
                                        ByRef strFoldername As String, ByRef strShareFolderName As String, _
                                        ByVal strFolderpath As String, ByVal strServerName As String, _
                                        ByVal strUserName As String, ByVal ItemObjectType As String)
        ' Walks every selected account in _permissionGroups and resolves its SID. Only
        ' accounts whose translated name equals the key, ignoring case, and whose SID is in
        ' the dictionary for its account type are searched further.
        Dim ACEtypeHH As String = String.Empty
        Dim ACEtypeHH2 As String = String.Empty
        Dim BasicPermissionsHH As String = String.Empty
        Dim ACLPermissionsHH As String = String.Empty

        '' The variable which holds name of user or group or alias
        Dim StoredAccountName As String

        '' The variable which holds user/group/alias/well known ID type
        Dim StoredAccountType As String

        Dim AccName As String

        '' The variable which holds basic or advanced permissions value
        Dim PermString As String

        '' List variable which holds the values stored for the account
        Dim PermList As List(Of String)

        Dim SelectedSID As String

        Dim sidObj As SecurityIdentifier

        Try
            ' One exception anywhere in the loop goes to the outer Catch and ends the search
            ' for all remaining keys.
            For Each key As String In _permissionGroups.Keys

                AccName = String.Empty
                StoredAccountName = String.Empty
                StoredAccountType = String.Empty
                PermString = String.Empty
                PermList = New List(Of String)
                SelectedSID = String.Empty
                SelectedSID = key

                '' get the value from dictionary based on key
                _permissionGroups.TryGetValue(key, PermList)

                ' In both modes the lookup order is the same: first PermList(0) is tried in
                ' the place of the server name, then strServerName itself.
                If Not IsInteractive = "Y" Then

                    '' get account sid string based on the account name.
                    If PermList.Count > 0 Then
                        If Not String.IsNullOrEmpty(PermList(0).ToString) Then
                            AccName = GetAccountSid(key, PermList(0).ToString)
                        End If

                        '' get account sid based on the server name
                        If String.IsNullOrEmpty(AccName) Then
                            AccName = GetAccountSid(key, strServerName)
                        End If

                    End If
                Else
                    If PermList.Count > 0 Then
                        If Not String.IsNullOrEmpty(PermList(0).ToString) Then
                            AccName = GetAccountSid(key, PermList(0).ToString)
                        End If
                        If String.IsNullOrEmpty(AccName) Then
                            AccName = GetAccountSid(key, strServerName)
                        End If
                    End If
                End If

                '' condition to check whether account sid is empty or not
                If Not String.IsNullOrEmpty(AccName) Then

                    ' A string that is not a valid SID makes this constructor throw, which
                    ' ends the whole loop through the outer Catch.
                    sidObj = New SecurityIdentifier(AccName)

                    TranslateAccountSid(sidObj, strServerName, StoredAccountName, StoredAccountType)

                    ' An untranslatable SID is only logged here. Its name then differs from
                    ' the key, so the account is skipped below.
                    If String.Equals(StoredAccountName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then

                        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & SelectedSID & Space(1) & "on" & Space(1) & strServerName, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")

                    End If

                Else

                    ' With no SID, StoredAccountName stays empty. The name check below then
                    ' skips this account, unless the key is itself empty.
                    NTFSManagerCommon.mGlob.WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & SelectedSID & Space(1) & "on" & Space(1) & strServerName, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")

                End If

                '' cases to handle each account type
                If String.Equals(SelectedSID, StoredAccountName, StringComparison.InvariantCultureIgnoreCase) Then

                    ' The cases must match exactly the type text that TranslateAccountSid
                    ' produces. Any other type, or no type, searches nothing.
                    Select Case StoredAccountType

                        Case "User"

                            ' The SID dictionaries are keyed by SID string. An account whose
                            ' SID is not in the dictionary for its type is skipped.
                            If userSidDict.ContainsKey(AccName) Then
                                ' If any basic, advanced or common permission is selected,
                                ' only those are searched; otherwise every permission of the
                                ' account is reported. Or does not short-circuit, so all three
                                ' lists are read and none may be Nothing.
                                If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                                    SearchEntriesForPrincipalPermissions(userBasicPermDict, userAdvancedPermDict, SelectedAceTypes, AccName, StoredAccountName, strFolderpath, StoredAccountType, strFoldername, strShareFolderName, strServerName, ItemObjectType)
                                Else
                                    SearchEntriesForAllPrincipalPermissions(userBasicPermDict, userAdvancedPermDict, SelectedAceTypes, AccName, StoredAccountName, strFolderpath, StoredAccountType, strFoldername, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                                End If
                            End If

                        ' Aliases are searched in the group dictionaries.
                        Case "Group", "Alias"

                            If groupSidDict.ContainsKey(AccName) Then
                                If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                                    SearchEntriesForPrincipalPermissions(groupBasicPermDict, groupAdvancedPermDict, SelectedAceTypes, AccName, StoredAccountName, strFolderpath, StoredAccountType, strFoldername, strShareFolderName, strServerName, ItemObjectType)
                                Else
                                    SearchEntriesForAllPrincipalPermissions(groupBasicPermDict, groupAdvancedPermDict, SelectedAceTypes, AccName, StoredAccountName, strFolderpath, StoredAccountType, strFoldername, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                                End If
                            End If

                        ' Built-in accounts are searched in their own dictionaries, keyed by
                        ' SID like the others.
                        Case "Well Known Sid"

                            If wellKnownSidDict.ContainsKey(AccName) Then
                                If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                                    SearchEntriesForPrincipalPermissions(wellKnownBasicPermDict, wellKnownAdvancedPermDict, SelectedAceTypes, AccName, StoredAccountName, strFolderpath, StoredAccountType, strFoldername, strShareFolderName, strServerName, ItemObjectType)
                                Else
                                    SearchEntriesForAllPrincipalPermissions(wellKnownBasicPermDict, wellKnownAdvancedPermDict, SelectedAceTypes, AccName, StoredAccountName, strFolderpath, StoredAccountType, strFoldername, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                                End If
                            End If

                    End Select

                End If

            Next
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")
        Finally
            ACEtypeHH = Nothing
            ACEtypeHH2 = Nothing
            ACLPermissionsHH = Nothing
            BasicPermissionsHH = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Search the permissions of the selected accounts with their basic and advanced permissions
    ''' </summary>
    ''' <param name="userSidDict">Dictionary of user SIDs</param>
    ''' <param name="userBasicPermDict">Dictionary of basic permissions of users</param>
    ''' <param name="userAdvancedPermDict">Dictionary of advanced permissions of users</param>
    ''' <param name="groupSidDict">Dictionary of group/alias SIDs</param>
    ''' <param name="groupBasicPermDict">Dictionary of basic permissions of groups</param>
    ''' <param name="groupAdvancedPermDict">Dictionary of advanced permissions of groups</param>
    ''' <param name="wellKnownSidDict">Dictionary of well known SIDs</param>
    ''' <param name="wellKnownBasicPermDict">Dictionary of basic permissions of well known SIDs</param>
    ''' <param name="wellKnownAdvancedPermDict">Dictionary of advanced permissions of well known SIDs</param>
    ''' <param name="strFoldername">Folder Name</param>
    ''' <param name="strShareFolderName">Share/Folder Name</param>
    ''' <param name="strFolderpath">Path of the folder to search</param>
    ''' <param name="strServerName">name of the server to search</param>
    ''' <param name="strUserName">Name of user group/user</param>
    ''' <param name="ItemObjectType">Object type of item to be search</param>
    ''' <remarks></remarks>
    Private Sub SearchSpecificUserPermissionsWithoutCommon(ByRef userSidDict As Dictionary(Of String, String), _
                                        ByRef userBasicPermDict As Dictionary(Of String, String), _
                                        ByRef userAdvancedPermDict As Dictionary(Of String, String), _
                                        ByRef groupSidDict As Dictionary(Of String, String), _
                                        ByRef groupBasicPermDict As Dictionary(Of String, String), _
                                        ByRef groupAdvancedPermDict As Dictionary(Of String, String), _
                                        ByRef wellKnownSidDict As Dictionary(Of String, String), _
                                        ByRef wellKnownBasicPermDict As Dictionary(Of String, String), _
                                        ByRef wellKnownAdvancedPermDict As Dictionary(Of String, String), _
                                        ByRef strFoldername As String, ByRef strShareFolderName As String, _
                                        ByVal strFolderpath As String, ByVal strServerName As String, _
                                        ByVal strUserName As String, ByVal ItemObjectType As String)
        ' Same walk as SearchSpecificUserPermissionsFromDictionary, except that
        ' CommonPermissions takes no part in choosing between the filtered and the full
        ' search.
        Dim ACEtypeHH As String = String.Empty
        Dim ACEtypeHH2 As String = String.Empty
        Dim BasicPermissionsHH As String = String.Empty
        Dim ACLPermissionsHH As String = String.Empty

        '' The variable which holds name of user or group or alias
        Dim StoredAccountName As String

        '' The variable which holds user/group/alias/well known ID type
        Dim StoredAccountType As String

        Dim AccName As String

        '' The variable which holds basic or advanced permissions value
        Dim PermString As String

        '' List variable which holds the values stored for the account
        Dim PermList As List(Of String)

        Dim SelectedSID As String

        Dim sidObj As SecurityIdentifier

        Try
            ' One exception anywhere in the loop ends the search for all remaining keys.
            For Each key As String In _permissionGroups.Keys

                AccName = String.Empty
                StoredAccountName = String.Empty
                StoredAccountType = String.Empty
                PermString = String.Empty
                PermList = New List(Of String)
                SelectedSID = String.Empty
                SelectedSID = key

                '' get the value from dictionary based on key
                _permissionGroups.TryGetValue(key, PermList)

                ' In both modes PermList(0) is tried first, then strServerName.
                If Not IsInteractive = "Y" Then

                    '' get account sid string based on the account name.
                    If PermList.Count > 0 Then
                        If Not String.IsNullOrEmpty(PermList(0).ToString) Then
                            AccName = GetAccountSid(key, PermList(0).ToString)
                        End If

                        '' get account sid based on the server name
                        If String.IsNullOrEmpty(AccName) Then
                            AccName = GetAccountSid(key, strServerName)
                        End If

                    End If
                Else
                    If PermList.Count > 0 Then
                        If Not String.IsNullOrEmpty(PermList(0).ToString) Then
                            AccName = GetAccountSid(key, PermList(0).ToString)
                        End If
                        If String.IsNullOrEmpty(AccName) Then
                            AccName = GetAccountSid(key, strServerName)
                        End If
                    End If
                End If

                '' condition to check whether account sid is empty or not
                If Not String.IsNullOrEmpty(AccName) Then

                    ' A string that is not a valid SID throws here and ends the loop through
                    ' the outer Catch.
                    sidObj = New SecurityIdentifier(AccName)

                    TranslateAccountSid(sidObj, strServerName, StoredAccountName, StoredAccountType)

                    ' An untranslatable account is logged and then skipped by the name check
                    ' below.
                    If String.Equals(StoredAccountName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then

                        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & SelectedSID & Space(1) & "on" & Space(1) & strServerName, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")

                    End If

                Else

                    NTFSManagerCommon.mGlob.WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & SelectedSID & Space(1) & "on" & Space(1) & strServerName, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")

                End If

                '' cases to handle each account type
                If String.Equals(SelectedSID, StoredAccountName, StringComparison.InvariantCultureIgnoreCase) Then

                    ' The cases must match the type text that TranslateAccountSid produces;
                    ' any other type searches nothing.
                    Select Case StoredAccountType

                        Case "User"

                            If userSidDict.ContainsKey(AccName) Then
                                ' A selection made only of common permissions counts as no
                                ' selection here, so it leads to the full search.
                                If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Then
                                    SearchEntriesForPrincipalPermissions(userBasicPermDict, userAdvancedPermDict, SelectedAceTypes, AccName, StoredAccountName, strFolderpath, StoredAccountType, strFoldername, strShareFolderName, strServerName, ItemObjectType)
                                Else
                                    SearchEntriesForAllPrincipalPermissions(userBasicPermDict, userAdvancedPermDict, SelectedAceTypes, AccName, StoredAccountName, strFolderpath, StoredAccountType, strFoldername, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                                End If
                            End If

                        ' Aliases are searched in the group dictionaries.
                        Case "Group", "Alias"

                            If groupSidDict.ContainsKey(AccName) Then
                                If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Then
                                    SearchEntriesForPrincipalPermissions(groupBasicPermDict, groupAdvancedPermDict, SelectedAceTypes, AccName, StoredAccountName, strFolderpath, StoredAccountType, strFoldername, strShareFolderName, strServerName, ItemObjectType)
                                Else
                                    SearchEntriesForAllPrincipalPermissions(groupBasicPermDict, groupAdvancedPermDict, SelectedAceTypes, AccName, StoredAccountName, strFolderpath, StoredAccountType, strFoldername, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                                End If
                            End If

                        Case "Well Known Sid"

                            If wellKnownSidDict.ContainsKey(AccName) Then
                                If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Then
                                    SearchEntriesForPrincipalPermissions(wellKnownBasicPermDict, wellKnownAdvancedPermDict, SelectedAceTypes, AccName, StoredAccountName, strFolderpath, StoredAccountType, strFoldername, strShareFolderName, strServerName, ItemObjectType)
                                Else
                                    SearchEntriesForAllPrincipalPermissions(wellKnownBasicPermDict, wellKnownAdvancedPermDict, SelectedAceTypes, AccName, StoredAccountName, strFolderpath, StoredAccountType, strFoldername, strShareFolderName, strServerName, ItemObjectType, IsBasic)
                                End If
                            End If

                    End Select

                End If

            Next
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")
        Finally
            ACEtypeHH = Nothing
            ACEtypeHH2 = Nothing
            ACLPermissionsHH = Nothing
            BasicPermissionsHH = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Search for Entries with Principal Permissions from Dictionary
    ''' </summary>
    ''' <param name="ExistingBasicPermDict">dictionary variable which holds basic permissions</param>
    ''' <param name="ExistingAdvancedPermsDict">dictionary variable which holds advanced permissions</param>
    ''' <param name="Acetypes">List of Access Control Types</param>
    ''' <param name="SearchObjectSID">Account SID</param>
    ''' <param name="strUserName">Name of user group/user</param>
    ''' <param name="strFolderpath">Path of the folder to search</param>
    ''' <param name="PrincipalobjectType">Object type of selected Account</param>
    ''' <param name="strFoldername">Folder Name</param>
    ''' <param name="strShareFolderName">Share/Folder Name</param>
    ''' <param name="strServerName">name of the server to search</param>
    ''' <param name="ItemObjectType">Object type of item to be search</param>
    ''' <remarks></remarks>
    Public Function SearchEntriesForPrincipalPermissions1(ByRef ExistingBasicPermDict As Dictionary(Of String, String), _
                                                          ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), _
                                                          ByVal Acetypes As List(Of String), _
                                                          ByVal SearchObjectSID As String, ByVal strUserName As String, _
                                                          ByVal strFolderpath As String, ByVal PrincipalobjectType As String, _
                                                          ByVal strFoldername As String, ByVal strShareFolderName As String, _
                                                          ByVal strServerName As String, ByVal ItemObjectType As String) As Boolean

        ' Runs once per entry in Acetypes; only "Allow" and "Deny" do anything. Dictionary
        ' keys are the SID with a suffix appended. For example, "S-1-5-32-545" is looked up as
        ' "S-1-5-32-545$Allow" and "S-1-5-32-545$AllowNI".
        Dim Result As Boolean
        '' list object which is not used further
        Dim tempItems_allow As New List(Of String)
        '' basic permissions of allow ACEs, not inherited
        Dim tempItems_allow_only As New List(Of String)
        '' basic permissions of allow ACEs, inherited
        Dim tempItems_ni_allow As New List(Of String)
        '' basic permissions of deny ACEs, not inherited
        Dim tempItems_deny As New List(Of String)
        '' basic permissions of deny ACEs, inherited
        Dim tempItems_ni_deny As New List(Of String)
        '' other permissions of allow ACEs, not inherited
        Dim tempItems_ni_allowonly As New List(Of String)
        '' other permissions of allow ACEs, inherited
        Dim tempItems_ni_allow_adv As New List(Of String)
        '' other permissions of deny ACEs, not inherited
        Dim tempItems_deny_only As New List(Of String)
        '' other permissions of deny ACEs, inherited
        Dim tempItems_ni_denyonly As New List(Of String)

        ' The lists above are created once per call and are not reset between ACE types,
        ' except tempItems_ni_allow. A repeated "Allow" entry therefore passes the earlier
        ' allow values again.
        Dim tempACEvalue As String

        Try
            ' Acetypes entries are compared with ALLOW_ONLY and DENY_ONLY as written; an entry
            ' in any other form searches nothing.
            For Each ACEtype As String In Acetypes

                tempACEvalue = String.Empty

                ' An empty SID is logged once for each ACE type, and nothing is searched.
                If Not String.IsNullOrEmpty(SearchObjectSID) Then
                    Select Case ACEtype

                        Case ALLOW_ONLY

                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW) Then

                                '' search with  Allow_Only ACEs and not inerited
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW, tempACEvalue)

                                If Not String.IsNullOrEmpty(tempACEvalue) Then

                                    Dim IsBasicpermItemsAllow As New List(Of String)

                                    ' The stored value is split into single permissions. If
                                    ' IsBasicPermission rejects the split list, the whole
                                    ' value is ignored and neither list gets entries.
                                    IsBasicpermItemsAllow = GetSeperatedBasicPermissions(tempACEvalue)

                                    If IsBasicPermission1(IsBasicpermItemsAllow) Then

                                        For Each ExistingBasicPermValue As String In IsBasicpermItemsAllow

                                            ' Values in BasicPermissions go to the basic list.
                                            ' Every other value goes to the second list, whether
                                            ' or not it is an advanced permission. Duplicates
                                            ' are kept out of both lists.
                                            If BasicPermissions.Contains(ExistingBasicPermValue) Then

                                                If Not tempItems_allow_only.Contains(ExistingBasicPermValue) Then

                                                    '' add basic permission value into list object
                                                    tempItems_allow_only.Add(ExistingBasicPermValue)

                                                End If
                                            Else

                                                '' add advanced permissions value into list object
                                                If Not BasicPermissions.Contains(ExistingBasicPermValue) AndAlso Not tempItems_ni_allowonly.Contains(ExistingBasicPermValue) Then

                                                    tempItems_ni_allowonly.Add(ExistingBasicPermValue)

                                                End If

                                            End If

                                        Next

                                    End If

                                End If

                            End If

                            '' search with  Allow_Only ACEs and inherited
                            tempACEvalue = String.Empty
                            ' This list is emptied before the second key is read, so it holds
                            ' only values from the "$AllowNI" entry of this pass.
                            tempItems_ni_allow.Clear()

                            ' This key is checked even when the "$Allow" key was missing, so
                            ' either entry alone is enough to collect values.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$AllowNI") Then

                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$AllowNI", tempACEvalue)

                                If Not String.IsNullOrEmpty(tempACEvalue) Then

                                    Dim IsBasicpermItemsAllowNI As New List(Of String)

                                    IsBasicpermItemsAllowNI = GetSeperatedBasicPermissions(tempACEvalue)

                                    If IsBasicPermission1(IsBasicpermItemsAllowNI) Then

                                        For Each ExistingBasicPermValue As String In IsBasicpermItemsAllowNI

                                            If BasicPermissions.Contains(ExistingBasicPermValue) Then

                                                If Not tempItems_ni_allow.Contains(ExistingBasicPermValue) Then

                                                    tempItems_ni_allow.Add(ExistingBasicPermValue)

                                                End If
                                            Else

                                                '' add advanced permissions value into list object
                                                If Not BasicPermissions.Contains(ExistingBasicPermValue) AndAlso Not tempItems_ni_allow_adv.Contains(ExistingBasicPermValue) Then

                                                    tempItems_ni_allow_adv.Add(ExistingBasicPermValue)

                                                End If

                                            End If

                                        Next

                                    End If

                                End If

                            End If

                            '' search Advanced permissions for allow_only ACes
                            SearchForAdvancedPermissions(tempItems_allow_only, tempItems_ni_allow, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, tempItems_ni_allowonly, tempItems_ni_allow_adv)
                            ' This check runs even when neither key was found, and it reads
                            ' the whole dictionaries rather than the lists collected above.
                            SearchAllItemsForFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType)

                        Case DENY_ONLY

                            ' The deny branch mirrors the allow branch, using the "$Deny" and
                            ' "$DenyNI" keys.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY) Then

                                '' search with  deny_only ACEs and not inherited
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY, tempACEvalue)

                                If Not String.IsNullOrEmpty(tempACEvalue) Then

                                    Dim IsBasicpermItemsDeny As New List(Of String)

                                    IsBasicpermItemsDeny = GetSeperatedBasicPermissions(tempACEvalue)

                                    If IsBasicPermission1(IsBasicpermItemsDeny) Then

                                        For Each ExistingBasicPermValue As String In IsBasicpermItemsDeny

                                            ' Values in BasicPermissions go to the deny basic
                                            ' list; all others go to tempItems_deny_only.
                                            If BasicPermissions.Contains(ExistingBasicPermValue) Then

                                                If Not tempItems_deny.Contains(ExistingBasicPermValue) Then

                                                    tempItems_deny.Add(ExistingBasicPermValue)

                                                End If

                                            Else

                                                '' add advanced permissions value into list object
                                                If Not BasicPermissions.Contains(ExistingBasicPermValue) AndAlso Not tempItems_deny_only.Contains(ExistingBasicPermValue) Then

                                                    tempItems_deny_only.Add(ExistingBasicPermValue)

                                                End If

                                            End If

                                        Next

                                    End If

                                End If

                            End If
                            ' The reset keeps the "$Deny" value from being read again as the
                            ' "$DenyNI" value.
                            tempACEvalue = String.Empty

                            '' search with  deny_only ACEs and inherited
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$DenyNI") Then

                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$DenyNI", tempACEvalue)

                                If Not String.IsNullOrEmpty(tempACEvalue) Then

                                    Dim IsBasicpermItemsDenyNI As New List(Of String)

                                    IsBasicpermItemsDenyNI = GetSeperatedBasicPermissions(tempACEvalue)

                                    If IsBasicPermission1(IsBasicpermItemsDenyNI) Then

                                        For Each ExistingBasicPermValue As String In IsBasicpermItemsDenyNI

                                            If BasicPermissions.Contains(ExistingBasicPermValue) Then

                                                If Not tempItems_ni_deny.Contains(ExistingBasicPermValue) Then

                                                    tempItems_ni_deny.Add(ExistingBasicPermValue)

                                                End If

                                            Else

                                                '' add advanced permissions value into list object
                                                If Not BasicPermissions.Contains(ExistingBasicPermValue) AndAlso Not tempItems_ni_denyonly.Contains(ExistingBasicPermValue) Then

                                                    tempItems_ni_denyonly.Add(ExistingBasicPermValue)

                                                End If

                                            End If

                                        Next

                                    End If

                                End If

                            End If

                            '' search Advanced permissions for deny_only ACes
                            SearchForAdvancedPermissions(tempItems_deny, tempItems_ni_deny, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, tempItems_deny_only, tempItems_ni_denyonly)
                            ' This full-control check runs whether or not any deny values were
                            ' found.
                            SearchAllItemsForFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType)

                    End Select

                Else
                    ' This runs once for each ACE type in Acetypes, so an empty SID can log
                    ' the same message more than once.
                    NTFSManagerCommon.mGlob.WriteToLog(Err.Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")
                End If

            Next

        Catch ex As Exception
            ' An exception here ends the search for the remaining ACE types as well.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchEntriesForPrincipalPermissions")
        End Try
        Return Result
    End Function

#End Region

End Class
