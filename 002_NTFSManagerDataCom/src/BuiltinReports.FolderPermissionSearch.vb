' Reads NTFS access control lists of a folder tree over UNC paths and records them, through
' helpers of the partial class, in a per-computer SQL Server report database.
' SearchSubFolderPermissions is the entry point: it stores the root folder with
' ProcessFolderPermissions, then visits either every subfolder through ProcessDirectory when the
' level is 0, or only the paths GetSubFolderList returns for the given depth.
' ProcessFolderPermissions reads one folder's security, derives the main-folder and object names,
' and writes either a folder row with its permissions or a same-as-parent row.
' SeparatePrincipalsFromAceList sorts one folder's access rules into nine dictionaries by account
' kind, allow or deny, and inheritance, then hands them to one of two storing routines.
' ExecuteTableCommand runs arbitrary SQL text against the same database. Each method catches its
' own exceptions and logs them through WriteToLog instead of passing them to the caller.
Imports System.Text
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Data.SqlClient
Imports NTFSManagerCommon

Partial Public Class BuiltinReports

#Region "Global"


#End Region

#Region "Filesystem Permissions"
    'The following function executes the given command against the report database of this computer.
    'It takes 2 parameters:
    'First parameter is the name of the table.
    'Second parameter is the command text which is executed.
    Private Function ExecuteTableCommand(ByVal TableName As String, ByVal sp As String) As Boolean
        ' Starts False so the function reports failure when OpenSQLConnection returns False or
        ' when an exception is thrown before the success assignment is reached.
        Dim bRetStatus As Boolean = False
        ' Created unopened; OpenSQLConnection opens it against the database named for this
        ' computer, and the Finally block disposes it on every path, including when opening
        ' failed.
        Dim sqlconRM As New SqlConnection

        ' Stays Nothing until the connection opens, which is why the Finally block tests it before
        ' calling Dispose.
        Dim mssqlcmd As SqlCommand
        Dim SelectQuery As String = String.Empty
        Dim ObjectName As String = String.Empty


        Try
            ' The database name is "NTFSSecurityManager-" plus My.Computer.Name, so on a computer
            ' named HOST1 the text reads from [NTFSSecurityManager-HOST1].dbo. followed by
            ' TableName; the 1=2 condition matches no row, so such a select would return only the
            ' column layout.
            SelectQuery = "SELECT * FROM [NTFSSecurityManager-" & My.Computer.Name & "].dbo." & TableName & " Where 1=2"
            'Checks whether connection is openend
            If (AppConstants.DataAccessHelpers.OpenSQLConnection(sqlconRM, "NTFSSecurityManager-" & My.Computer.Name) = True) Then

                ' The sp argument is sent as the command text unchanged, so the caller must supply
                ' a complete statement that is valid against the per-computer database opened
                ' above.
                mssqlcmd = New SqlCommand(sp, sqlconRM)
                'Executes the command
                mssqlcmd.ExecuteNonQuery()
                'Cheks whether error occurred or not
                If Err.Number <> 0 Then
                    'if error occurred sets this to be flase
                    bRetStatus = False
                    'cancels the execution
                    mssqlcmd.Cancel()
                    'Prints the error message to the Log file
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertBulkFileSecurity(Storedata)")
                End If
                'sets the return value to be True to indicate that everything happend successfully.
                bRetStatus = True


            End If
            'Closes the connection
            AppConstants.DataAccessHelpers.CloseSQLConnection(sqlconRM, True)
            ' Exit Try leaves the block early, but the Finally block still runs, so the command
            ' and connection are disposed on the success path as well.
            Exit Try
        Catch ex As Exception

            ' Reached when opening, executing or closing throws; only a log entry is written,
            ' under the label InsertBulkFileSecurity, and the return value keeps whatever it held
            ' when the exception occurred.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertBulkFileSecurity")
        Finally
            'Destroy All buffers

            If mssqlcmd IsNot Nothing Then mssqlcmd.Dispose()
            ' Disposing here also releases the connection when an exception skipped the
            ' CloseSQLConnection call above.
            If sqlconRM IsNot Nothing Then sqlconRM.Dispose()
            sqlconRM = Nothing
            mssqlcmd = Nothing

            SelectQuery = Nothing
            ObjectName = Nothing


        End Try
        ' True means the connection opened and ExecuteNonQuery returned without throwing; False
        ' covers a failed open and any exception raised before the success flag was set.
        Return bRetStatus
    End Function

    'The following function searches subfolder permissions.
    'It takes 6 parameters
    'First parameter is strServername, this indicates the UNC path of the server name where the given folder path resides 
    'Second parameter is folderPath. It takes the folder path in UNC format
    'Third parameter is boolean type value. It is passed on when all the subfolders are processed. 
    'Fourth parameter is Long value. It indcates upto which level we want to find the permissions. 0 processes all subfolders.
    'Fifth parameter is boolean type value. It takes true value if the same as parent permission should not be stored.
    'Sixth parameter is DomainName. In Case of files and folders domain name may be empty.
    Public Sub SearchSubFolderPermissions _
         (ByVal strServerName As String, _
          ByVal strFolderPath As String, _
          ByVal bEnumSubFolder As Boolean, _
          ByVal lSubFolderLevel As Long, _
          ByVal bhidesameperm As Boolean, _
          ByVal DomainName As String)

        'Creates the folder list
        Dim DirList As New List(Of String)

        Dim bOnlySameAsParent As Boolean = False
        Dim oFileSecurity As Object = Nothing
        Dim oAccessrules As Object = Nothing
        Dim MaxFilesToLoad As Object = Nothing

        Dim FolderPath As String = String.Empty

        Try
            ' The root path is kept in _statusText, and both the root ProcessFolderPermissions
            ' call and ProcessDirectory receive that field; ProcessFolderPermissions compares
            ' StatusText with the path it is given to tell the root from a subfolder, so the field
            ' has to be set before the first call below.
            _statusText = strFolderPath

            ' Shows the root path in the status before any security is read, so a failure on the
            ' root leaves it as the last reported item.
            SetStausText(_statusText, _statusText, "")
            'get the folder permissions and store the value into database
            ProcessFolderPermissions(strServerName, _statusText, bhidesameperm)

            'Gets the subfolder permission from the given folder path
            If lSubFolderLevel = 0 Then
                'gets all the subfolderpermissions
                ProcessDirectory(bEnumSubFolder, _statusText, strServerName, bhidesameperm)
            Else

                'calls the getsubfolder function by passig the level and folder path it returns the sub folder path 
                'till which we require
                GetSubFolderList(strFolderPath, lSubFolderLevel, DirList)

                ' Only the paths GetSubFolderList placed in DirList are visited, one at a time in
                ' list order; bEnumSubFolder is not consulted on this branch and only reaches
                ' ProcessDirectory when the level is 0.
                For Each dir As String In DirList
                    ' Only the last path segment is shown, for example "Sub" for
                    ' \\HOST1\Share\Data\Sub.
                    SetStausText(_statusText, System.IO.Path.GetFileName(dir), "")
                    ' The root was already stored before the branch, so an entry equal to it is
                    ' skipped; the invariant-culture, case-insensitive test treats
                    ' \\HOST1\SHARE\Data and \\host1\share\data as the same folder, which keeps it
                    ' from being stored twice.
                    If Not String.Equals(dir, _statusText, StringComparison.InvariantCultureIgnoreCase) Then
                        'get the folder permissions and store the value into database
                        ProcessFolderPermissions(strServerName, dir, bhidesameperm)
                    End If
                Next

            End If
        Catch ex As Exception
            ' ProcessFolderPermissions catches its own exceptions, so what reaches here comes from
            ' the other calls in the Try block and stops the rest of the walk; error number 5 is
            ' logged with a fixed access-denied text instead of Err.Description.
            If Err.Number = 5 Then
                'The logfile logs out the errormessage if access is denied
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "SearchSubFolderPermissions")
            Else
                'The logfile logs out the errormessage if any error occured
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchSubFolderPermissions")
            End If
        End Try
    End Sub


    'The Following function gets the folder permissions of the given folder.It will not get the subfolder permission 
    'It takes 3 parameter 
    'First Parameter is server name which is in UNC path format
    'Second Parameter is Folder path. 
    'Thirde Parameter is boolen datatype.It takes true value if the same as parent 
    'permission should not be stored in the report. Otherwise it takes false value.
    '
    Private Sub ProcessFolderPermissions(ByVal strServername As String, ByVal strFolderPath As String, ByVal bhidesameperm As Boolean)

        Dim strDACL As AuthorizationRuleCollection = Nothing
        Dim oDirSecurity As DirectorySecurity = Nothing

        Dim ObjectName As String = String.Empty
        Dim FolderName As String = String.Empty
        Dim s As String = String.Empty
        Dim SameAsParentInheritance As String = String.Empty
        Dim isInherited As String = String.Empty
        Dim strfoldername As String = String.Empty
        Dim SameParentStatus As String = String.Empty
        Dim DirectoryContainerObject As String = String.Empty
        Dim oFileSecurity As FileSecurity = Nothing

        Try
            ' Reading the security descriptor throws for a missing or unreadable path; the Catch
            ' below then logs it, and nothing is stored or written to the status file for this
            ' folder.
            oDirSecurity = Directory.GetAccessControl(strFolderPath)
            ' Passing True for both flags includes explicit and inherited rules, and asking for
            ' SecurityIdentifier returns every identity as a SID rather than an account name.
            strDACL = oDirSecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))

            'get the owner name of the folder
            GetDirectoryOwnerName(oDirSecurity, strServername, DirectoryContainerObject)

            'Gets the foldername form the UNC path
            FolderName = GetShareFolderNameFromUNCPath(StatusText)

            ' FolderName comes from StatusText, the root path, not from strFolderPath, so every
            ' row stored for a subfolder carries the root folder's name as its main folder;
            ' Path.GetFileName keeps only the text after the last separator of the helper's
            ' result.
            FolderName = System.IO.Path.GetFileName(FolderName)

            'assignes the value to display in MainFolder in the reports
            If String.Equals(StatusText, strFolderPath) Then
                ' For the root folder the object name is the root path itself; this String.Equals
                ' is ordinal and case-sensitive, unlike the case-insensitive skip test in
                ' SearchSubFolderPermissions.
                ObjectName = StatusText
                s = GetShareFolderNameFromUNCPath(strFolderPath)
                ' s is the last segment of the folder being processed; both branches derive it the
                ' same way from strFolderPath.
                s = System.IO.Path.GetFileName(s)
            Else
                ' For a subfolder the object name is its parent: Path.GetDirectoryName drops the
                ' last segment, so if the helper returns HOST1\Share\Data\Sub the name becomes
                ' HOST1\Share\Data.
                ObjectName = GetShareFolderNameFromUNCPath(strFolderPath)
                ObjectName = System.IO.Path.GetDirectoryName(ObjectName)
                ' Prefixing two backslashes restores the UNC form, giving \\HOST1\Share\Data in
                ' that example.
                ObjectName = "\\" & ObjectName
                s = GetShareFolderNameFromUNCPath(strFolderPath)
                s = System.IO.Path.GetFileName(s)
            End If

            ' IsInteractive "N" marks a non-interactive run; there the path is appended to
            ' ValidatorInfo.OpenStream and to the status file before any database write, so it is
            ' recorded even if storing later fails.
            If IsInteractive = "N" Then 'Non-interactive

                'Writes the folderpath to the temp file
                ValidatorInfo.OpenStream.WriteLine(strFolderPath)
                'Writes the current scanning path to the Status file
                WriteToStatusFile(ValidatorInfo, strFolderPath)

            End If


            ' IsDirectoryAclEmpty selects between two outcomes: on False a folder row is stored
            ' and, only if StoreSearchProperties returns True, its basic and special permissions
            ' follow; on True the folder is treated as same as parent.
            If IsDirectoryAclEmpty(strFolderPath) = False Then

                'Stores the folder details into the table
                If (StoreSearchProperties(MainTable, strServername, FolderName, s, strFolderPath, DirectoryContainerObject, "", "")) Then
                    'If data is stored successfully then we are storing the basic and special permissions
                    SeparateBasicAndSpecialPermissionsForFolder(FolderName, s, strFolderPath, strServername, DirectoryContainerObject)
                End If
            Else

                'If bhidesameperm is false then this block stores the same as parent permission into 
                'database.
                If bhidesameperm = False Then
                    ' The status and inheritance columns both get SAME_AS_PARENT and isInherited
                    ' gets YES, so the row says the folder only carries what its parent grants;
                    ' when bhidesameperm is True nothing at all is stored for such a folder.
                    SameParentStatus = SAME_AS_PARENT
                    SameAsParentInheritance = SAME_AS_PARENT
                    ' In this branch StoreSearchBasicPermissions runs whatever
                    ' StoreSearchProperties returns, and the row is typed TYPE_FOLDER.
                    isInherited = YES
                    'storing same permission into the table
                    StoreSearchProperties(MainTable, strServername, FolderName, s, strFolderPath, DirectoryContainerObject, "", SameAsParentInheritance)

                    'storing the same as parent permission
                    StoreSearchBasicPermissions(SameAsParentInheritance, FolderName, s, strFolderPath, strServername, SameParentStatus, "", "", isInherited, TYPE_FOLDER)
                End If

            End If
        Catch ex As Exception
            ' The exception is not rethrown, so a caller looping over subfolders moves on to the
            ' next one; entries are logged under the label GetFolderListedPermissions, and number
            ' 5 gets a fixed access-denied text.
            If Err.Number = 5 Then
                'Access is denied
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFolderListedPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderListedPermissions")
            End If
        Finally
            'Destroys all buffers

            oDirSecurity = Nothing
            strDACL = Nothing

            ObjectName = Nothing
            s = Nothing

            SameParentStatus = Nothing
            strfoldername = Nothing
            isInherited = Nothing
            SameAsParentInheritance = Nothing
        End Try

    End Sub

    'The Following function seperate the principals from the ace list into Dictionaries
    'It takes 5 parameter
    'The third parameter is the folder path whose access rules are read.
    'All the parameters are passed on when the collected permissions are stored.
    Private Sub SeparatePrincipalsFromAceList(ByRef MainFolderName As String, _
                                              ByRef objectname As String, _
                                              ByRef strfolderpath As String, _
                                              ByRef ServerName As String, _
                                              ByRef objectowner As String)

        ' This method reads the folder's security itself from strfolderpath; MainFolderName,
        ' objectname, ServerName and objectowner are not changed here and are only passed on to
        ' the storing routine at the end.
        Dim oaclDirSec As DirectorySecurity = Nothing
        Dim oAccessRules As AuthorizationRuleCollection = Nothing
        ' Set by TranslateAccountSid for each rule; only "Alias", "Group", "User" and "Well Known
        ' Sid" are handled, and a rule with any other value adds nothing to any dictionary.
        Dim stringtype As String = String.Empty
        Dim strdomname As String = String.Empty
        Dim ObjectServer As String = String.Empty
        ' Holds the InterpretAccessMask return value for the current rule and is stored for deny
        ' rules as well as allow rules; the key suffix, not this variable, tells them apart.
        Dim finalallowedpermission As String = String.Empty
        Dim AceSid As String = String.Empty
        Dim finaldeniedpermission As String = String.Empty
        Dim strACEList As String = String.Empty

        'Declares the permission dictionaries
        Dim UserExplicitDictList As New Dictionary(Of String, String)
        ' The explicit dictionaries receive the InterpretAccessMask return value whenever its
        ' isinherited flag stays False; keys are the SID string plus a suffix, so one SID can hold
        ' up to four entries, for ALLOW, DENY, "$AllowNI" and "$DenyNI".
        Dim AliasExplicitDictList As New Dictionary(Of String, String)
        Dim WellKnownExplicitDictList As New Dictionary(Of String, String)

        'Declares the user, alias/group and well known sid dictionaries
        Dim UserDictList As New Dictionary(Of String, String)
        ' The account dictionaries map each SID to itself and act as sets of the distinct
        ' principals seen; Alias and Group accounts share AliasDictList.
        Dim AliasDictList As New Dictionary(Of String, String)
        Dim WellKnownSidDictList As New Dictionary(Of String, String)

        ' The inherited dictionaries receive the permissions text InterpretAccessMask leaves in
        ' its third argument when isinherited comes back True, using the same key scheme as the
        ' explicit ones.
        Dim UserInheritedDictList As New Dictionary(Of String, String)
        Dim AliasInheritedDictList As New Dictionary(Of String, String)
        Dim WellKnownInheritedDictList As New Dictionary(Of String, String)

        Try

            'gets the server name from UNC path
            ObjectServer = GetServerNameFromUNCPath(strfolderpath)
            ' ObjectServer goes to TranslateAccountSid for every rule, and the same value is
            ' stored in AssignedServerName before any rule is processed.
            AssignedServerName = ObjectServer

            'Gets the acl of the specified folder
            oaclDirSec = Directory.GetAccessControl(strfolderpath)
            'Gets the Accessrules of the specified folder
            oAccessRules = oaclDirSec.GetAccessRules(True, True, GetType(SecurityIdentifier))

            ' Each rule from a DirectorySecurity is a FileSystemAccessRule; casting its
            ' IdentityReference to SecurityIdentifier is valid because the rules were requested as
            ' SIDs.
            For Each FRule As System.Security.AccessControl.FileSystemAccessRule In oAccessRules

                'Converts Sid to username or groupname
                TranslateAccountSid(CType(FRule.IdentityReference, SecurityIdentifier), ObjectServer, strdomname, stringtype)
                ' Declared inside the loop so every rule starts with empty permissions and
                ' isinherited False; otherwise a value from the previous rule could be stored
                ' under the next one.
                Dim permissions As String = String.Empty
                Dim isinherited As Boolean = False
                'gets the fileright permission
                finalallowedpermission = InterpretAccessMask(FRule.FileSystemRights, isinherited, permissions)
                finaldeniedpermission = finalallowedpermission

                'Checks whether access rule is allow or deny
                If FRule.AccessControlType = System.Security.AccessControl.AccessControlType.Allow Then

                    'checks whether strtype is Alias or group
                    If stringtype = "Alias" Or stringtype = "Group" Then

                        ' The ContainsKey guard matters because Dictionary.Add throws on a
                        ' duplicate key, which would jump to the Catch and leave the remaining
                        ' rules and the storing call unprocessed.
                        If Not AliasDictList.ContainsKey(FRule.IdentityReference.Value) Then
                            AliasDictList.Add(FRule.IdentityReference.Value, FRule.IdentityReference.Value)
                        End If

                        ' FRule.IsInherited, taken from the rule itself, picks the key suffix:
                        ' True gives SID & ALLOW, False gives SID & "$AllowNI".
                        If FRule.IsInherited = True Then

                            ' The isinherited flag set by InterpretAccessMask is a separate test;
                            ' it picks the explicit or the inherited dictionary and which of the
                            ' two strings is stored.
                            If isinherited = False Then

                                If Not AliasExplicitDictList.ContainsKey(FRule.IdentityReference.Value & ALLOW) Then
                                    ' The first rule for a key stores its text as is.
                                    AliasExplicitDictList.Add(FRule.IdentityReference.Value & ALLOW, finalallowedpermission)
                                Else
                                    'if dictionary contains the key the permissions are appended
                                    Dim VExistingSid As String = String.Empty
                                    ' A second rule with the same SID, suffix and flag is merged
                                    ' into the existing entry rather than added, since the key
                                    ' already exists.
                                    Dim AliasAllowPermissions As New StringBuilder
                                    AliasExplicitDictList.TryGetValue(FRule.IdentityReference.Value & ALLOW, VExistingSid)
                                    ' The new text goes in front of the old one with no separator
                                    ' inserted: an existing "R" followed by a new "W" becomes
                                    ' "WR", so any separator must already be part of the returned
                                    ' strings.
                                    AliasAllowPermissions.Append(finalallowedpermission).Append(VExistingSid)
                                    ' Assigning through Item replaces the value; TryGetValue above
                                    ' always finds the key because ContainsKey was true on this
                                    ' branch.
                                    AliasExplicitDictList.Item(FRule.IdentityReference.Value & ALLOW) = AliasAllowPermissions.ToString
                                    AliasAllowPermissions = Nothing
                                    VExistingSid = Nothing
                                End If
                            Else

                                ' Unlike the explicit case, the stored value here is the
                                ' permissions text, not the InterpretAccessMask return value.
                                If AliasInheritedDictList.ContainsKey(FRule.IdentityReference.Value & ALLOW) = False Then
                                    AliasInheritedDictList.Add(FRule.IdentityReference.Value & ALLOW, permissions)
                                Else
                                    Dim VExistingSid As String = String.Empty
                                    Dim AliasAllowPermissions As New StringBuilder
                                    AliasInheritedDictList.TryGetValue(FRule.IdentityReference.Value & ALLOW, VExistingSid)
                                    ' Same front-insert merge as for explicit entries, applied to
                                    ' the permissions text.
                                    AliasAllowPermissions.Append(permissions).Append(VExistingSid)

                                    AliasInheritedDictList.Item(FRule.IdentityReference.Value & ALLOW) = AliasAllowPermissions.ToString
                                    AliasAllowPermissions = Nothing
                                    VExistingSid = Nothing
                                End If

                            End If
                        Else

                            If isinherited = False Then
                                ' Rules set directly on this folder (FRule.IsInherited False) get
                                ' the "$AllowNI" suffix, so for a SID S-1-5-21-1-2-3-1001 the key
                                ' is "S-1-5-21-1-2-3-1001$AllowNI".
                                If Not AliasExplicitDictList.ContainsKey(FRule.IdentityReference.Value & "$AllowNI") Then
                                    AliasExplicitDictList.Add(FRule.IdentityReference.Value & "$AllowNI", finalallowedpermission)
                                Else
                                    Dim VExistingSid As String = String.Empty
                                    Dim NoninheritedAliasAllowPermissions As New StringBuilder


                                    AliasExplicitDictList.TryGetValue(FRule.IdentityReference.Value & "$AllowNI", VExistingSid)
                                    ' Merging keeps the latest rule's text first, matching the
                                    ' order used for the ALLOW keys.
                                    NoninheritedAliasAllowPermissions.Append(finalallowedpermission).Append(VExistingSid)
                                    AliasExplicitDictList.Item(FRule.IdentityReference.Value & "$AllowNI") = NoninheritedAliasAllowPermissions.ToString
                                    NoninheritedAliasAllowPermissions = Nothing
                                    VExistingSid = Nothing

                                End If
                            Else

                                ' The rule is set on this folder, but InterpretAccessMask reported
                                ' isinherited True, so its permissions text goes to the inherited
                                ' dictionary under the "$AllowNI" key.
                                If AliasInheritedDictList.ContainsKey(FRule.IdentityReference.Value & "$AllowNI") = False Then
                                    AliasInheritedDictList.Add(FRule.IdentityReference.Value & "$AllowNI", permissions)
                                Else
                                    Dim VExistingSid As String = String.Empty
                                    Dim NoninheritedGroupsAliasAllow As New StringBuilder


                                    AliasInheritedDictList.TryGetValue(FRule.IdentityReference.Value & "$AllowNI", VExistingSid)
                                    NoninheritedGroupsAliasAllow.Append(permissions).Append(VExistingSid)
                                    AliasInheritedDictList.Item(FRule.IdentityReference.Value & "$AllowNI") = NoninheritedGroupsAliasAllow.ToString
                                    NoninheritedGroupsAliasAllow = Nothing
                                    VExistingSid = Nothing
                                End If
                            End If
                        End If

                    ElseIf stringtype = "User" Then

                        'Checks whether userdictionary contains value
                        If Not UserDictList.ContainsKey(FRule.IdentityReference.Value) Then
                            'if it is not contains
                            UserDictList.Add(FRule.IdentityReference.Value, FRule.IdentityReference.Value)
                        End If

                        ' User accounts follow the same four-way split as groups, with
                        ' UserExplicitDictList and UserInheritedDictList holding the values.
                        If FRule.IsInherited = True Then
                            If isinherited = False Then
                                If Not UserExplicitDictList.ContainsKey(FRule.IdentityReference.Value & ALLOW) Then
                                    UserExplicitDictList.Add(FRule.IdentityReference.Value & ALLOW, finalallowedpermission)


                                Else

                                    Dim VExistingSid As String = String.Empty
                                    Dim UserAllowPermissions As New StringBuilder


                                    UserExplicitDictList.TryGetValue(FRule.IdentityReference.Value & ALLOW, VExistingSid)
                                    ' For two inherited allow rules of one user whose texts are
                                    ' "A" then "B", the entry ends as "BA".
                                    UserAllowPermissions.Append(finalallowedpermission).Append(VExistingSid)
                                    UserExplicitDictList.Item(FRule.IdentityReference.Value & ALLOW) = UserAllowPermissions.ToString
                                    UserAllowPermissions = Nothing
                                    VExistingSid = Nothing
                                End If
                            Else

                                If UserInheritedDictList.ContainsKey(FRule.IdentityReference.Value & ALLOW) = False Then
                                    UserInheritedDictList.Add(FRule.IdentityReference.Value & ALLOW, permissions)

                                Else

                                    Dim VExistingSid As String = String.Empty
                                    Dim UserAllowPermissions As New StringBuilder


                                    UserInheritedDictList.TryGetValue(FRule.IdentityReference.Value & ALLOW, VExistingSid)
                                    UserAllowPermissions.Append(permissions).Append(VExistingSid)
                                    UserInheritedDictList.Item(FRule.IdentityReference.Value & ALLOW) = UserAllowPermissions.ToString
                                    UserAllowPermissions = Nothing
                                    VExistingSid = Nothing
                                End If
                            End If
                        Else


                            If isinherited = False Then
                                ' The "$AllowNI" suffix keeps a user's own allow entries apart
                                ' from those inherited from a parent, even when the mask text is
                                ' identical.
                                If Not UserExplicitDictList.ContainsKey(FRule.IdentityReference.Value & "$AllowNI") Then
                                    'If the dictionary does not contain the key then it is added into dictionary
                                    UserExplicitDictList.Add(FRule.IdentityReference.Value & "$AllowNI", finalallowedpermission)
                                Else
                                    Dim VExistingSid As String = String.Empty
                                    Dim ExplicitUserAllowPermissions As New StringBuilder


                                    UserExplicitDictList.TryGetValue(FRule.IdentityReference.Value & "$AllowNI", VExistingSid)
                                    ExplicitUserAllowPermissions.Append(finalallowedpermission).Append(VExistingSid)
                                    UserExplicitDictList.Item(FRule.IdentityReference.Value & "$AllowNI") = ExplicitUserAllowPermissions.ToString
                                    ExplicitUserAllowPermissions = Nothing
                                    VExistingSid = Nothing
                                End If
                            Else

                                ' A rule set on this folder with isinherited True stores its
                                ' permissions text under "$AllowNI" in the user inherited
                                ' dictionary.
                                If Not UserInheritedDictList.ContainsKey(FRule.IdentityReference.Value & "$AllowNI") Then
                                    UserInheritedDictList.Add(FRule.IdentityReference.Value & "$AllowNI", permissions)
                                Else

                                    Dim VExistingSid As String = String.Empty
                                    Dim UserAllowPermissions As New StringBuilder


                                    UserInheritedDictList.TryGetValue(FRule.IdentityReference.Value & "$AllowNI", VExistingSid)
                                    UserAllowPermissions.Append(permissions).Append(VExistingSid)
                                    UserInheritedDictList.Item(FRule.IdentityReference.Value & "$AllowNI") = UserAllowPermissions.ToString
                                    UserAllowPermissions = Nothing
                                    VExistingSid = Nothing
                                End If
                            End If
                        End If

                    ElseIf stringtype = "Well Known Sid" Then

                        'Checks whether Wellknownsidlist contains the identity value 
                        If Not WellKnownSidDictList.ContainsKey(FRule.IdentityReference.Value) Then
                            ' The SID is added to the set even when IsPermissionAppllicable later
                            ' rejects every one of its rules, so it can appear in
                            ' WellKnownSidDictList with no permission entries.
                            WellKnownSidDictList.Add(FRule.IdentityReference.Value, FRule.IdentityReference.Value)
                        End If

                        If FRule.IsInherited = True Then

                            If isinherited = False Then
                                ' Only well-known SIDs pass through IsPermissionAppllicable; a
                                ' rule it rejects contributes nothing to either well-known
                                ' permission dictionary, while user and group rules are not
                                ' filtered this way.
                                If IsPermissionAppllicable(FRule) = True Then

                                    If Not WellKnownExplicitDictList.ContainsKey(FRule.IdentityReference.Value & ALLOW) Then
                                        WellKnownExplicitDictList.Add(FRule.IdentityReference.Value & ALLOW, finalallowedpermission)
                                    Else

                                        Dim VExistingSid As String = String.Empty
                                        Dim WellKnownAllowPermissions As New StringBuilder


                                        WellKnownExplicitDictList.TryGetValue(FRule.IdentityReference.Value & ALLOW, VExistingSid)
                                        WellKnownAllowPermissions.Append(finalallowedpermission).Append(VExistingSid)
                                        WellKnownExplicitDictList.Item(FRule.IdentityReference.Value & ALLOW) = WellKnownAllowPermissions.ToString
                                        WellKnownAllowPermissions = Nothing
                                        VExistingSid = Nothing

                                    End If
                                End If
                            Else

                                ' The same filter applies before an entry is written to the
                                ' well-known inherited dictionary.
                                If IsPermissionAppllicable(FRule) = True Then

                                    If WellKnownInheritedDictList.ContainsKey(FRule.IdentityReference.Value & ALLOW) = False Then
                                        WellKnownInheritedDictList.Add(FRule.IdentityReference.Value & ALLOW, permissions)
                                    Else

                                        Dim VExistingSid As String = String.Empty
                                        Dim WellKnownAllowPermissions As New StringBuilder


                                        WellKnownInheritedDictList.TryGetValue(FRule.IdentityReference.Value & ALLOW, VExistingSid)
                                        WellKnownAllowPermissions.Append(permissions).Append(VExistingSid)
                                        WellKnownInheritedDictList.Item(FRule.IdentityReference.Value & ALLOW) = WellKnownAllowPermissions.ToString
                                        WellKnownAllowPermissions = Nothing
                                        VExistingSid = Nothing
                                    End If
                                End If
                            End If
                        Else

                            If isinherited = False Then
                                If IsPermissionAppllicable(FRule) = True Then
                                    If Not WellKnownExplicitDictList.ContainsKey(FRule.IdentityReference.Value & "$AllowNI") Then
                                        WellKnownExplicitDictList.Add(FRule.IdentityReference.Value & "$AllowNI", finalallowedpermission)
                                    Else

                                        Dim VExistingSid As String = String.Empty
                                        Dim WellKnownAllowPermissions As New StringBuilder


                                        WellKnownExplicitDictList.TryGetValue(FRule.IdentityReference.Value & "$AllowNI", VExistingSid)
                                        WellKnownAllowPermissions.Append(finalallowedpermission).Append(VExistingSid)
                                        WellKnownExplicitDictList.Item(FRule.IdentityReference.Value & "$AllowNI") = WellKnownAllowPermissions.ToString
                                        WellKnownAllowPermissions = Nothing
                                        VExistingSid = Nothing
                                    End If
                                End If
                            Else

                                If IsPermissionAppllicable(FRule) = True Then

                                    If WellKnownInheritedDictList.ContainsKey(FRule.IdentityReference.Value & "$AllowNI") = False Then
                                        WellKnownInheritedDictList.Add(FRule.IdentityReference.Value & "$AllowNI", permissions)
                                    Else

                                        Dim VExistingSid As String = String.Empty
                                        Dim WellKnownAllowPermissions As New StringBuilder


                                        WellKnownInheritedDictList.TryGetValue(FRule.IdentityReference.Value & "$AllowNI", VExistingSid)
                                        WellKnownAllowPermissions.Append(permissions).Append(VExistingSid)
                                        WellKnownInheritedDictList.Item(FRule.IdentityReference.Value & "$AllowNI") = WellKnownAllowPermissions.ToString
                                        WellKnownAllowPermissions = Nothing
                                        VExistingSid = Nothing
                                    End If
                                End If
                            End If
                        End If
                    End If 'End of the checking whethe it is user or group


                Else

                    'if the access rule is deny access control

                    'checks whether strtype is Alias or group
                    If stringtype = "Alias" Or stringtype = "Group" Then

                        ' Deny rules follow the allow structure and share the same dictionaries;
                        ' only the suffix differs, DENY for inherited rules and "$DenyNI" for
                        ' rules set on this folder.
                        If Not AliasDictList.ContainsKey(FRule.IdentityReference.Value) Then
                            AliasDictList.Add(FRule.IdentityReference.Value, FRule.IdentityReference.Value)

                        End If

                        ' A group with both inherited allow and inherited deny rules therefore
                        ' gets two separate keys, SID & ALLOW and SID & DENY, in the same
                        ' dictionary.
                        If FRule.IsInherited = True Then

                            If isinherited = False Then

                                If Not AliasExplicitDictList.ContainsKey(FRule.IdentityReference.Value & DENY) Then
                                    ' The value stored for a deny rule is still the
                                    ' InterpretAccessMask return value held in
                                    ' finalallowedpermission.
                                    AliasExplicitDictList.Add(FRule.IdentityReference.Value & DENY, finalallowedpermission)
                                Else
                                    'if dictionary contains the key the permissions are appended
                                    Dim VExistingSid As String = String.Empty
                                    Dim AliasDenyPermissions As New StringBuilder
                                    AliasExplicitDictList.TryGetValue(FRule.IdentityReference.Value & DENY, VExistingSid)
                                    ' Repeated deny rules for one group are merged with the newest
                                    ' text in front, as for allow rules.
                                    AliasDenyPermissions.Append(finalallowedpermission).Append(VExistingSid)
                                    AliasExplicitDictList.Item(FRule.IdentityReference.Value & DENY) = AliasDenyPermissions.ToString
                                    AliasDenyPermissions = Nothing
                                    VExistingSid = Nothing
                                End If
                            Else

                                If AliasInheritedDictList.ContainsKey(FRule.IdentityReference.Value & DENY) = False Then
                                    ' When isinherited comes back True, the deny permissions text
                                    ' goes to the alias inherited dictionary under SID & DENY.
                                    AliasInheritedDictList.Add(FRule.IdentityReference.Value & DENY, permissions)
                                Else
                                    Dim VExistingSid As String = String.Empty
                                    Dim AliasDenyPermissions As New StringBuilder
                                    AliasInheritedDictList.TryGetValue(FRule.IdentityReference.Value & DENY, VExistingSid)
                                    AliasDenyPermissions.Append(permissions).Append(VExistingSid)

                                    AliasInheritedDictList.Item(FRule.IdentityReference.Value & DENY) = AliasDenyPermissions.ToString
                                    AliasDenyPermissions = Nothing
                                    VExistingSid = Nothing
                                End If

                            End If
                        Else

                            If isinherited = False Then
                                ' "$DenyNI" keys hold deny rules written on this folder itself;
                                ' for SID S-1-5-21-1-2-3-1001 the key is
                                ' "S-1-5-21-1-2-3-1001$DenyNI".
                                If Not AliasExplicitDictList.ContainsKey(FRule.IdentityReference.Value & "$DenyNI") Then
                                    AliasExplicitDictList.Add(FRule.IdentityReference.Value & "$DenyNI", finalallowedpermission)
                                Else
                                    Dim VExistingSid As String = String.Empty
                                    Dim NoninheritedAliasDenyPermissions As New StringBuilder

                                    AliasExplicitDictList.TryGetValue(FRule.IdentityReference.Value & "$DenyNI", VExistingSid)
                                    NoninheritedAliasDenyPermissions.Append(finalallowedpermission).Append(VExistingSid)
                                    AliasExplicitDictList.Item(FRule.IdentityReference.Value & "$DenyNI") = NoninheritedAliasDenyPermissions.ToString
                                    NoninheritedAliasDenyPermissions = Nothing
                                    VExistingSid = Nothing

                                End If
                            Else

                                ' Permissions text for a deny rule set on this folder but reported
                                ' with isinherited True goes here under "$DenyNI".
                                If AliasInheritedDictList.ContainsKey(FRule.IdentityReference.Value & "$DenyNI") = False Then
                                    AliasInheritedDictList.Add(FRule.IdentityReference.Value & "$DenyNI", permissions)
                                Else
                                    Dim VExistingSid As String = String.Empty
                                    Dim NoninheritedGroupsAliasDeny As New StringBuilder


                                    AliasInheritedDictList.TryGetValue(FRule.IdentityReference.Value & "$DenyNI", VExistingSid)
                                    NoninheritedGroupsAliasDeny.Append(permissions).Append(VExistingSid)
                                    AliasInheritedDictList.Item(FRule.IdentityReference.Value & "$DenyNI") = NoninheritedGroupsAliasDeny.ToString
                                    NoninheritedGroupsAliasDeny = Nothing
                                    VExistingSid = Nothing
                                End If
                            End If
                        End If

                    ElseIf stringtype = "User" Then

                        'Checks whether userdictionary contains value
                        If Not UserDictList.ContainsKey(FRule.IdentityReference.Value) Then
                            'if it is not contains
                            UserDictList.Add(FRule.IdentityReference.Value, FRule.IdentityReference.Value)
                        End If

                        ' User deny rules mirror the user allow rules, using DENY and "$DenyNI"
                        ' keys.
                        If FRule.IsInherited = True Then
                            If isinherited = False Then
                                If Not UserExplicitDictList.ContainsKey(FRule.IdentityReference.Value & DENY) Then
                                    'if it does not contains then we r adding it into dictionary
                                    UserExplicitDictList.Add(FRule.IdentityReference.Value & DENY, finalallowedpermission)


                                Else
                                    'if already contains we r getting the existing value from the dictionary and appending it
                                    Dim VExistingSid As String = String.Empty
                                    Dim UserDenyPermissions As New StringBuilder


                                    UserExplicitDictList.TryGetValue(FRule.IdentityReference.Value & DENY, VExistingSid)
                                    ' Two inherited deny rules for one user with texts "X" then
                                    ' "Y" end as "YX".
                                    UserDenyPermissions.Append(finalallowedpermission).Append(VExistingSid)
                                    UserExplicitDictList.Item(FRule.IdentityReference.Value & DENY) = UserDenyPermissions.ToString
                                    UserDenyPermissions = Nothing
                                    VExistingSid = Nothing
                                End If
                            Else

                                If UserInheritedDictList.ContainsKey(FRule.IdentityReference.Value & DENY) = False Then
                                    UserInheritedDictList.Add(FRule.IdentityReference.Value & DENY, permissions)

                                Else

                                    Dim VExistingSid As String = String.Empty
                                    Dim UserDenyPermissions As New StringBuilder


                                    UserInheritedDictList.TryGetValue(FRule.IdentityReference.Value & DENY, VExistingSid)
                                    UserDenyPermissions.Append(permissions).Append(VExistingSid)
                                    UserInheritedDictList.Item(FRule.IdentityReference.Value & DENY) = UserDenyPermissions.ToString
                                    UserDenyPermissions = Nothing
                                    VExistingSid = Nothing
                                End If
                            End If
                        Else


                            ' A user's own deny rules under "$DenyNI" stay apart from that user's
                            ' inherited deny rules under DENY.
                            If isinherited = False Then
                                If Not UserExplicitDictList.ContainsKey(FRule.IdentityReference.Value & "$DenyNI") Then
                                    'If the dictionary does not contain the key then it is added into dictionary
                                    UserExplicitDictList.Add(FRule.IdentityReference.Value & "$DenyNI", finalallowedpermission)
                                Else
                                    Dim VExistingSid As String = String.Empty
                                    Dim ExplicitUserDenyPermissions As New StringBuilder

                                    UserExplicitDictList.TryGetValue(FRule.IdentityReference.Value & "$DenyNI", VExistingSid)
                                    ExplicitUserDenyPermissions.Append(finalallowedpermission).Append(VExistingSid)
                                    UserExplicitDictList.Item(FRule.IdentityReference.Value & "$DenyNI") = ExplicitUserDenyPermissions.ToString
                                    ExplicitUserDenyPermissions = Nothing
                                    VExistingSid = Nothing
                                End If
                            Else

                                If UserInheritedDictList.ContainsKey(FRule.IdentityReference.Value & "$DenyNI") = False Then
                                    UserInheritedDictList.Add(FRule.IdentityReference.Value & "$DenyNI", permissions)
                                Else

                                    Dim VExistingSid As String = String.Empty
                                    Dim UserDenyPermissions As New StringBuilder


                                    UserInheritedDictList.TryGetValue(FRule.IdentityReference.Value & "$DenyNI", VExistingSid)
                                    UserDenyPermissions.Append(permissions).Append(VExistingSid)
                                    UserInheritedDictList.Item(FRule.IdentityReference.Value & "$DenyNI") = UserDenyPermissions.ToString
                                    UserDenyPermissions = Nothing
                                    VExistingSid = Nothing
                                End If
                            End If
                        End If

                    ElseIf stringtype = "Well Known Sid" Then

                        'Checks whether Wellknownsidlist contains the identity value 
                        If Not WellKnownSidDictList.ContainsKey(FRule.IdentityReference.Value) Then
                            ' As with allow rules, the SID is recorded even if every deny rule for
                            ' it is rejected by IsPermissionAppllicable.
                            WellKnownSidDictList.Add(FRule.IdentityReference.Value, FRule.IdentityReference.Value)
                        End If

                        If FRule.IsInherited = True Then

                            If isinherited = False Then
                                ' Well-known deny rules must also pass IsPermissionAppllicable
                                ' before anything is stored for them.
                                If IsPermissionAppllicable(FRule) = True Then

                                    If Not WellKnownExplicitDictList.ContainsKey(FRule.IdentityReference.Value & DENY) Then
                                        WellKnownExplicitDictList.Add(FRule.IdentityReference.Value & DENY, finalallowedpermission)
                                    Else

                                        Dim VExistingSid As String = String.Empty
                                        Dim WellKnownDenyPermissions As New StringBuilder


                                        WellKnownExplicitDictList.TryGetValue(FRule.IdentityReference.Value & DENY, VExistingSid)
                                        WellKnownDenyPermissions.Append(finalallowedpermission).Append(VExistingSid)
                                        WellKnownExplicitDictList.Item(FRule.IdentityReference.Value & DENY) = WellKnownDenyPermissions.ToString
                                        WellKnownDenyPermissions = Nothing
                                        VExistingSid = Nothing

                                    End If
                                End If
                            Else

                                If IsPermissionAppllicable(FRule) = True Then

                                    If WellKnownInheritedDictList.ContainsKey(FRule.IdentityReference.Value & DENY) = False Then
                                        WellKnownInheritedDictList.Add(FRule.IdentityReference.Value & DENY, permissions)
                                    Else

                                        Dim VExistingSid As String = String.Empty
                                        Dim WellKnownDenyPermissions As New StringBuilder


                                        WellKnownInheritedDictList.TryGetValue(FRule.IdentityReference.Value & DENY, VExistingSid)
                                        WellKnownDenyPermissions.Append(permissions).Append(VExistingSid)
                                        WellKnownInheritedDictList.Item(FRule.IdentityReference.Value & DENY) = WellKnownDenyPermissions.ToString
                                        WellKnownDenyPermissions = Nothing
                                        VExistingSid = Nothing
                                    End If
                                End If
                            End If
                        Else

                            If isinherited = False Then
                                If IsPermissionAppllicable(FRule) = True Then
                                    If Not WellKnownExplicitDictList.ContainsKey(FRule.IdentityReference.Value & "$DenyNI") Then
                                        WellKnownExplicitDictList.Add(FRule.IdentityReference.Value & "$DenyNI", finalallowedpermission)
                                    Else

                                        Dim VExistingSid As String = String.Empty
                                        Dim WellKnownDenyPermissions As New StringBuilder


                                        WellKnownExplicitDictList.TryGetValue(FRule.IdentityReference.Value & "$DenyNI", VExistingSid)
                                        WellKnownDenyPermissions.Append(finalallowedpermission).Append(VExistingSid)
                                        WellKnownExplicitDictList.Item(FRule.IdentityReference.Value & "$DenyNI") = WellKnownDenyPermissions.ToString
                                        WellKnownDenyPermissions = Nothing
                                        VExistingSid = Nothing
                                    End If
                                End If
                            Else

                                If IsPermissionAppllicable(FRule) = True Then

                                    If WellKnownInheritedDictList.ContainsKey(FRule.IdentityReference.Value & "$DenyNI") = False Then
                                        WellKnownInheritedDictList.Add(FRule.IdentityReference.Value & "$DenyNI", permissions)
                                    Else

                                        Dim VExistingSid As String = String.Empty
                                        Dim WellKnownDenyPermissions As New StringBuilder


                                        WellKnownInheritedDictList.TryGetValue(FRule.IdentityReference.Value & "$DenyNI", VExistingSid)
                                        WellKnownDenyPermissions.Append(permissions).Append(VExistingSid)
                                        WellKnownInheritedDictList.Item(FRule.IdentityReference.Value & "$DenyNI") = WellKnownDenyPermissions.ToString
                                        WellKnownDenyPermissions = Nothing
                                        VExistingSid = Nothing
                                    End If
                                End If
                            End If
                        End If

                    End If 'Checks whether Usertype is Group Or User 


                End If 'End Of Checks whether Acces rule is Deny Or Allow 

            Next FRule

            'Stores the collected permissions
            If _permissionGroups.Count > 0 Then
                ' A non-empty _permissionGroups sends the nine dictionaries to
                ' SearchSpecificUserPermissionsFromDictionary; both routines get the same
                ' arguments ending with TYPE_FOLDER, so only the choice of routine depends on that
                ' count.
                SearchSpecificUserPermissionsFromDictionary(UserDictList, UserExplicitDictList, UserInheritedDictList, _
                                                            AliasDictList, AliasExplicitDictList, AliasInheritedDictList, _
                                                            WellKnownSidDictList, WellKnownExplicitDictList, WellKnownInheritedDictList, _
                                                            MainFolderName, objectname, strfolderpath, ServerName, objectowner, TYPE_FOLDER)
            Else
                ' With no entries in _permissionGroups all collected principals go to
                ' SearchAllItemsPermissionFromDictionary; an ACL whose rules all fall outside the
                ' handled account kinds still reaches here with empty dictionaries.
                SearchAllItemsPermissionFromDictionary(UserDictList, UserExplicitDictList, UserInheritedDictList, _
                                                        AliasDictList, AliasExplicitDictList, AliasInheritedDictList, _
                                                        WellKnownSidDictList, WellKnownExplicitDictList, WellKnownInheritedDictList, _
                                                        MainFolderName, objectname, strfolderpath, ServerName, objectowner, TYPE_FOLDER)
            End If

        Catch ex As Exception
            ' Any exception, such as a failing SID translation or cast, abandons the remaining
            ' rules and skips the storing call, so nothing is stored for this folder; the log
            ' label differs from this method's name.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperatePrincipalsFromAceListUsingDictionary")
        Finally

            'Destroy All Buffers
            WellKnownExplicitDictList = Nothing
            WellKnownSidDictList = Nothing
            UserExplicitDictList = Nothing
            UserDictList = Nothing
            AliasExplicitDictList = Nothing
            AliasDictList = Nothing

            oaclDirSec = Nothing
            oAccessRules = Nothing

            stringtype = Nothing
            strdomname = Nothing
            ObjectServer = Nothing
            finalallowedpermission = Nothing
            finaldeniedpermission = Nothing
            strACEList = Nothing

        End Try

    End Sub

#End Region


End Class
