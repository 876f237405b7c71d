' Checks Windows group membership through the NetAPI and Active Directory, and writes folder and
' file report rows into a per-machine SQL Server database named NTFSSecurityManager- plus the
' local machine name. The two NetAPI checks follow one pattern: query once, and on status 5
' (access denied) retry only if the session and registry checks pass; otherwise free the buffer
' and query again, then walk the returned array entry by entry comparing names. The single-row
' store methods open a connection per call, bind values positionally through CreateInsertCommand,
' and close it in Finally. The bulk helpers instead build complete INSERT text with SqlTextLiteral
' and append it to a caller's list for InsertBulkFolderSecuritySQL to run. Every method catches
' its own exceptions, logs them through WriteToLog, and returns its default result.
Imports System
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.IO
Imports System.Runtime.InteropServices

Imports System.Security.Cryptography
Imports System.Security.Permissions
Imports System.Text.RegularExpressions

Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon.MiscRoutines
Imports AppConstants

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Returns True only when NetGroupGetUsers succeeds and one returned entry's name equals
    ''' UserName exactly; every failure path, including a logged exception, returns False.
    ''' </summary>
    Public Function CheckLocalCustomGroupMemberhip(ByVal ServerName As String, ByVal GroupName As String, ByVal UserName As String) As Boolean
        Dim lpBuffer As IntPtr
        lpBuffer = Nothing
        Dim IsUserMemberofGroup As Boolean
        Dim totalentries, entriesread As Integer
        Dim nStatus As Integer
        Try
            ' A preferred maximum length of -1 lets the API allocate a buffer large enough for all
            ' entries, so entriesread normally equals totalentries.
            nStatus = NetGroupGetUsers(ServerName, GroupName, 0, lpBuffer, -1, entriesread, totalentries, Nothing)
            ' Status 5 is the Win32 access-denied code; the retry below happens only when both
            ' helper checks report that the remote server is reachable and its registry can be
            ' read.
            If nStatus = 5 Then
                If DataAccessHelpers.CheckSessionStatus(ServerName, IsInteractive) Then
                    If DataAccessHelpers.IsRegistryAccessAllowed(ServerName, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") = True Then
                        Dim pos As Integer = 0
                        nStatus = NetGroupGetUsers(ServerName, GroupName, 0, lpBuffer, -1, entriesread, totalentries, Nothing)
                        If nStatus = 0 Then
                            For i As Integer = 0 To entriesread - 1
                                ' Entries are laid out back to back, so entry i starts at i times
                                ' Marshal.SizeOf of the structure; with entriesread 3 the offsets
                                ' are 0, s and 2s.
                                Dim ptr As New IntPtr(lpBuffer.ToInt64() + pos)
                                Dim member As LOCALGROUP_MEMBERS_INFO_3 = Marshal.PtrToStructure(ptr, _
                                        GetType(LOCALGROUP_MEMBERS_INFO_3))
                                pos += Marshal.SizeOf(GetType(LOCALGROUP_MEMBERS_INFO_3))
                                ' String.Equals with no comparison option is ordinal and
                                ' case-sensitive, so "admin" does not match "Admin".
                                If String.Equals(member.strname, UserName) Then
                                    IsUserMemberofGroup = True
                                    Exit For
                                End If
                            Next
                        End If
                        ' Frees the buffer from the retry whether or not that call returned status
                        ' 0.
                        NetApiBufferFree(lpBuffer)
                    End If       ' End Registry Access Check
                End If
            Else
                Dim pos As Integer = 0
                ' For any first status other than 5, including other failures, the first call's
                ' buffer is released and the same query is issued again; only a status of 0 from
                ' this second call is scanned.
                NetApiBufferFree(lpBuffer)
                nStatus = NetGroupGetUsers(ServerName, GroupName, 0, lpBuffer, -1, entriesread, totalentries, Nothing)
                If nStatus = 0 Then
                    For i As Integer = 0 To entriesread - 1
                        Dim ptr As New IntPtr(lpBuffer.ToInt64() + pos)
                        Dim member As LOCALGROUP_MEMBERS_INFO_3 = Marshal.PtrToStructure(ptr, _
                                GetType(LOCALGROUP_MEMBERS_INFO_3))
                        pos += Marshal.SizeOf(GetType(LOCALGROUP_MEMBERS_INFO_3))
                        If String.Equals(member.strname, UserName) Then
                            IsUserMemberofGroup = True
                            Exit For
                        End If
                    Next
                End If
                NetApiBufferFree(lpBuffer)
            End If       '  End If for Remoteserver check 
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckLocalCustomGroupMemberhip")
        End Try
        Return IsUserMemberofGroup
    End Function
    ''' <summary>
    ''' Uses NetUserGetLocalGroups to list the local groups of username on Servername and reports
    ''' whether tempgroupname is among them; ReferenceGroupName takes no part in the result.
    ''' </summary>
    Public Function CheckBultinGroupMembership(ByVal Servername As String, ByVal username As String, _
                                                 ByVal ReferenceGroupName As String, ByVal tempgroupname As String) As Boolean
        Dim lpBuffer As IntPtr = Nothing
        Dim entriesread As Integer
        Dim memberinfo As LOCALGROUP_USERS_INFO_0
        Dim pos As Integer = 0
        Dim ismember As Boolean = False
        Dim nStatus As Integer
        Dim totalentries As Integer
        Dim ptr As IntPtr
        Try
            ' Level 0 returns only group names; the buffer is capped at 1024 bytes, so a user with
            ' many groups may get a partial list.
            nStatus = NetUserGetLocalGroups(Servername, username, 0, 1, lpBuffer, 1024, entriesread, totalentries)
            If nStatus = 5 Then
                If DataAccessHelpers.CheckSessionStatus(Servername, IsInteractive) Then
                    If DataAccessHelpers.IsRegistryAccessAllowed(Servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") = True Then
                        nStatus = NetUserGetLocalGroups(Servername, username, 0, 1, lpBuffer, 1024, entriesread, totalentries)
                        ' Status 234 is the Win32 more-data code; it is accepted, and only the
                        ' entries that fit in the capped buffer are examined.
                        If nStatus = 0 OrElse nStatus = 234 Then
                            ' For the group name "Users" any successful call counts as membership,
                            ' with no scan of the returned names.
                            If tempgroupname = "Users" Then
                                ismember = True
                                ' Exit Try skips the free after the loop, so the buffer is
                                ' released here first.
                                NetApiBufferFree(lpBuffer)
                                Exit Try
                            Else
                                For i As Integer = 0 To entriesread - 1
                                    ptr = New IntPtr(lpBuffer.ToInt64() + pos)
                                    memberinfo = Marshal.PtrToStructure(ptr, _
                                           GetType(LOCALGROUP_USERS_INFO_0))
                                    pos += Marshal.SizeOf(GetType(LOCALGROUP_USERS_INFO_0))
                                    If tempgroupname = "Users" Then
                                        ismember = True
                                        Exit For
                                    Else
                                        ' Ordinal, case-sensitive comparison of each returned
                                        ' group name against tempgroupname.
                                        If String.Equals(memberinfo.GroupName, tempgroupname) Then
                                            ismember = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                            NetApiBufferFree(lpBuffer)
                        End If
                    End If    ' End Registry Access Check
                End If
            Else
                NetApiBufferFree(lpBuffer)
                ' Same non-access-denied path as in CheckLocalCustomGroupMemberhip: the first
                ' buffer is freed and the query repeated before scanning.
                nStatus = NetUserGetLocalGroups(Servername, username, 0, 1, lpBuffer, 1024, entriesread, totalentries)
                If nStatus = 0 OrElse nStatus = 234 Then
                    If tempgroupname = "Users" Then
                        ismember = True
                        NetApiBufferFree(lpBuffer)
                        Exit Try
                    Else
                        For i As Integer = 0 To entriesread - 1
                            ptr = New IntPtr(lpBuffer.ToInt64() + pos)
                            memberinfo = Marshal.PtrToStructure(ptr, _
                                   GetType(LOCALGROUP_USERS_INFO_0))
                            pos += Marshal.SizeOf(GetType(LOCALGROUP_USERS_INFO_0))
                            If tempgroupname = "Users" Then
                                ismember = True
                                Exit For
                            Else
                                If String.Equals(memberinfo.GroupName, tempgroupname) Then
                                    ismember = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    NetApiBufferFree(lpBuffer)
                End If
            End If         ' End if For Remote Server
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckBultinGroupMembership")
        End Try
        Return ismember
    End Function
    ''' <summary>
    ''' Runs when the processing dialog raises its cancel event and only sets _cancelRequested;
    ''' stopping the work is left to code that reads that flag.
    ''' </summary>
    Private Sub MarkInitialized() Handles objProcessingDlg.onReportCollectionCanceled
        _cancelRequested = True
    End Sub
    ''' <summary>
    ''' Decides whether the group whose SID is given is the domain's built-in Administrators group
    ''' or a member of it, and returns False whenever any lookup yields an empty path or an
    ''' exception is logged.
    ''' </summary>
    Public Function IsGroupMemberOfAdminstrator(ByVal CurrentGroupSID As String) As Boolean
        Dim BuiltinAdministratorsLocalGruopPath As String = String.Empty
        Dim CurrentBuiltInDomainName As String = String.Empty
        Dim ADgroupPath As String = String.Empty
        Dim ADgruopToken As Integer = Nothing
        Dim GroupNameToken As Integer = Nothing
        Dim ADGroupName As String = String.Empty
        Dim OBjLocalGroup As DirectoryEntry
        Dim result As Object
        Dim IsMemberOfAdmin As Boolean = False
        Dim GroupTypeCheck As Integer
        Try
            ' The check runs only when the assigned server is the assigned domain controller; for
            ' any other server the method returns False without a lookup.
            If AssignedServerName = AssignedDomainController Then
                TranslateAccountSidWithoutType(CurrentGroupSID, AssignedServerName, ADGroupName)
                ' Despite the names, CurrentBuiltInDomainName receives the path of
                ' BUILTIN/ADMINISTRATORS and BuiltinAdministratorsLocalGruopPath receives the path
                ' of the group translated from the SID.
                GetGroupPathInDomainController("BUILTIN/ADMINISTRATORS", CurrentBuiltInDomainName)
                If CurrentBuiltInDomainName <> "" Then
                    GetGroupPathInDomainController(ADGroupName, BuiltinAdministratorsLocalGruopPath)
                    If BuiltinAdministratorsLocalGruopPath <> "" Then
                        GetGroupTokenFrompath(CurrentBuiltInDomainName, ADgruopToken) ' GET TAZOKEN OF ADMINISTRATOR GROUP
                        GetGroupTokenFrompath(BuiltinAdministratorsLocalGruopPath, GroupNameToken) 'GETTING TOKEN OF CURRETNT GROUP NAME
                        ' When both tokens are 0 the equality test is skipped, so two unread
                        ' tokens never count as a match and the ADSI check below decides.
                        If ADgruopToken = 0 And GroupNameToken = 0 Then
                        Else
                            If ADgruopToken = GroupNameToken Then
                                IsMemberOfAdmin = True
                                ' Equal non-zero tokens mean the group is Administrators itself;
                                ' Exit Try still runs the Finally block before returning True.
                                Exit Try
                            End If
                        End If ' End If Token Null
                        GetGroupTypeFromPath(CurrentBuiltInDomainName, GroupTypeCheck)
                        ' Membership is asked through ADSI only when the Administrators path's
                        ' group type is not 2; with type 2 the result stays False.
                        If GroupTypeCheck <> 2 Then
                            ' With _hasRights the entry binds under the current process identity;
                            ' otherwise _cachedDomainName and _cachedDomainController are passed
                            ' as the constructor's second and third arguments.
                            If _hasRights Then
                                OBjLocalGroup = New DirectoryEntry(CurrentBuiltInDomainName)
                            Else
                                OBjLocalGroup = New DirectoryEntry(CurrentBuiltInDomainName, _cachedDomainName, _cachedDomainController)
                            End If
                            ' Invokes the directory group's ismember method with the translated
                            ' group's path; the late-bound result is compared to True.
                            result = OBjLocalGroup.Invoke("ismember", BuiltinAdministratorsLocalGruopPath)
                            If result = True Then
                                IsMemberOfAdmin = True
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsGroupMemberOfAdminstrator")
        Finally                             ' Code that always executes
            result = Nothing
            BuiltinAdministratorsLocalGruopPath = Nothing
            CurrentBuiltInDomainName = Nothing
            ADgroupPath = Nothing
            OBjLocalGroup = Nothing
        End Try
        Return IsMemberOfAdmin
    End Function
    'Created to remove the specific string as implemented in Localizaiton Module
    Public Function RemoveFirstOccurence(ByVal inputstring As String, ByVal sourcestring As String, ByVal DestinationString As String) As String
        ' Removes the first case-insensitive occurrence of sourcestring from inputstring, only for
        ' paths that contain a slash or backslash but do not begin with one; DestinationString is
        ' not used.
        Dim ReplacedString As String = String.Empty
        Dim convertedstring As String = String.Empty
        Dim resstr() As String
        Dim tilde As String
        Try
            convertedstring = inputstring
            ' Leading-separator paths such as "\\server\share" or "/x" are left untouched and fall
            ' through to the fallback below.
            If convertedstring.Contains("\") Or convertedstring.Contains("/") Then
                If Not convertedstring.StartsWith("\") And Not convertedstring.StartsWith("/") Then
                    resstr = Split(convertedstring, sourcestring, 2, CompareMethod.Text)
                    If Not resstr Is Nothing Then
                        If (resstr.Length = 0) Then
                            ReplacedString = resstr(0)
                        Else
                            tilde = String.Empty
                            ' Joining the non-empty pieces drops the matched text: {"", "user"}
                            ' becomes "user", and {"a", "b\c"} becomes "ab\c"; when no match
                            ' exists the single piece is the input itself.
                            For i As Integer = 0 To resstr.Length - 1
                                If Not String.IsNullOrEmpty(resstr(i)) Then
                                    tilde = tilde + resstr(i)
                                End If
                            Next
                            ReplacedString = tilde
                        End If
                    End If
                End If
            End If
            ' An empty result, from an unmatched guard or a source string equal to the whole
            ' input, falls back to the original input.
            If String.IsNullOrEmpty(ReplacedString) Then
                ReplacedString = inputstring
            End If
        Catch ex As Exception
            ' A Nothing inputstring throws at Contains, so the method logs and returns
            ' String.Empty rather than Nothing.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "RemoveFirstOccurence")
        End Try
        Return ReplacedString
    End Function
    ''' <summary>
    ''' Inserts one folder-properties row through the Master connection, using a fully qualified
    ''' table name; the creation and last-write times are not part of the insert.
    ''' </summary>
    Private Function StoreFolderPropertiesInSQL(ByVal strFPTableName As String, ByVal strHostName As String, ByVal strDirPath As String, ByVal foldersize As String, _
                                        ByVal strSharePath As String, ByVal strDriveType As String, _
                                      ByVal strCreationTime As String, ByVal strLastWriteTime As String) As Boolean

        Dim SQLConn As SqlConnection = New SqlConnection
        Dim strSQLQuery As String
        Dim FPSelectString As String = String.Empty
        Dim sqlCommand As SqlCommand
        Dim result As Boolean
        Dim tmpVal As String = String.Empty
        Try

            ' The path column stores tmpVal as filled by GetSharePathForStoring, not the
            ' strSharePath argument itself.
            Call GetSharePathForStoring(strSharePath, tmpVal)
            FPSelectString = "SELECT * FROM [NTFSSecurityManager-" & Environment.MachineName & "].dbo." & _
                strFPTableName & " Where 1=2"
            ' The database in the table name is spelled out, so the insert targets the per-machine
            ' database even though the connection opens on Master.
            If DataAccessHelpers.OpenSQLConnection(SQLConn, "Master") Then
                strSQLQuery = "Insert into [NTFSSecurityManager-" & Environment.MachineName & "].dbo." & _
                strFPTableName
                ' With no column list, the five values map onto the table's columns in declared
                ' order: host, directory path, size, converted share path, drive type.
                sqlCommand = CreateInsertCommand(strSQLQuery, SQLConn, strHostName, strDirPath, foldersize, tmpVal, strDriveType)
                sqlCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    sqlCommand.Cancel()
                    result = False
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderPropertiesInSQL")
                End If
                ' Reaching this line means ExecuteNonQuery returned without throwing; a failure
                ' jumps to Catch, which sets False.
                result = True
            End If
        Catch ex As Exception
            result = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderPropertiesInSQL")
        Finally                             ' Code that always executes
            ' Runs even when OpenSQLConnection returned False, so CloseSQLConnection receives a
            ' connection that may never have opened.
            DataAccessHelpers.CloseSQLConnection(SQLConn, True)
            SQLConn = Nothing
            sqlCommand = Nothing
            tmpVal = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Inserts one folder-security row; strAccessType and strAppliesTo are accepted but not
    ''' written, and result stays False if the connection fails to open or an exception is logged.
    ''' </summary>
    Private Function StoreFolderSecuritySQL(ByVal strFSTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strFolderName As String, _
                                                   ByVal strFolderPath As String, ByVal strFolderUserName As String, ByVal strEffective As String, _
                                                   ByVal strAccessType As String, ByVal strAppliesTo As String, ByVal strType As String) As Boolean

        Dim result As Boolean = False
        Dim SQLConn As SqlConnection = New SqlConnection
        Dim strSQLQuery As String
        Dim FSSelectString As String = String.Empty
        Dim tmpVal As String = String.Empty
        Dim sqlCommand As SqlCommand
        strSQLQuery = String.Empty
        Try
            Call GetSharePathForStoring(strFolderPath, tmpVal)
            FSSelectString = "SELECT * FROM [NTFSSecurityManager-" & Environment.MachineName & "].dbo." & _
                strFSTableName & " Where 1=2"
            If DataAccessHelpers.OpenSQLConnection(SQLConn, "NTFSSecurityManager-" & Environment.MachineName) Then
                ' strFSTableName is concatenated into the statement text as is, so it must already
                ' be a valid table identifier.
                strSQLQuery = "Insert into [NTFSSecurityManager-" & Environment.MachineName & "].dbo." & _
                strFSTableName & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User/Group Name],[Effective Permissions] ,[Type (Inherited & Explicit)])"
                ' Seven values bind in order to the seven listed columns as @p0 through @p6, with
                ' tmpVal in the SecFolderPath position.
                sqlCommand = CreateInsertCommand(strSQLQuery, SQLConn, strHostName, strShareName, strFolderName, tmpVal, strFolderUserName, strEffective, strType)
                sqlCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    result = False
                    sqlCommand.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuritySQL")
                End If
                result = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuritySQL")
        Finally                             ' Code that always executes
            DataAccessHelpers.CloseSQLConnection(SQLConn, True)
            SQLConn = Nothing
            sqlCommand = Nothing
            tmpVal = Nothing
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Inserts one file-properties row into the per-machine database and returns True once the
    ''' insert completes without an exception.
    ''' </summary>
    Private Function StoreFilePropertiesSQL(ByVal strFPTableName As String, ByVal strHostName As String, ByVal strShareName As String, _
                                                 ByVal strFileName As String, ByVal FileType As String, _
                                                 ByVal strFilePath As String, ByVal strOwner As String) As Boolean

        Dim SQLConn As SqlConnection = New SqlConnection
        Dim strSQLQuery As String
        Dim FPSelectString As String = String.Empty
        Dim sqlCommand As SqlCommand
        Dim result As Boolean
        Dim tmpVal As String = String.Empty
        strSQLQuery = String.Empty
        Try
            Call GetSharePathForStoring(strFilePath, tmpVal)
            FPSelectString = "SELECT * FROM [NTFSSecurityManager-" & Environment.MachineName & "].dbo." & _
                  strFPTableName & " Where 1=2"
            If DataAccessHelpers.OpenSQLConnection(SQLConn, "NTFSSecurityManager-" & Environment.MachineName) Then
                strSQLQuery = "Insert into [NTFSSecurityManager-" & Environment.MachineName & "].dbo." & _
                strFPTableName & "([Host Name],[Share Name],[Folder/File Name],[Folder/File Type],[Folder/File Path],[Owner] )"

                ' Order must match the column list: host, share, name, type, converted path,
                ' owner.
                sqlCommand = CreateInsertCommand(strSQLQuery, SQLConn, strHostName, strShareName, strFileName, FileType, tmpVal, strOwner)
                sqlCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    sqlCommand.Cancel()
                    result = False
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFilePropertiesSQL-recorsetstore")
                End If
                result = True
            End If
        Catch ex As Exception
            result = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFilePropertiesSQL")
        Finally                             ' Code that always executes
            DataAccessHelpers.CloseSQLConnection(SQLConn, True)
            SQLConn = Nothing
            sqlCommand = Nothing
            tmpVal = Nothing
        End Try
        Return result
    End Function
    ''' <summary>
    ''' File-level counterpart of StoreFolderSecuritySQL, writing to the SecFolder/FileName and
    ''' SecFolder/FilePath columns with the same seven-value order.
    ''' </summary>
    Private Function StoreFileSecuritySQL(ByVal strFSTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strFolderName As String, _
                                                             ByVal strFolderPath As String, ByVal strFolderUserName As String, ByVal strEffective As String, _
                                                             ByVal strAccessType As String, ByVal strAppliesTo As String, ByVal strType As String) As Boolean

        Dim result As Boolean = False
        Dim SQLConn As SqlConnection = New SqlConnection
        Dim strSQLQuery As String
        Dim FSSelectString As String = String.Empty
        Dim tmpVal As String = String.Empty
        Dim sqlCommand As SqlCommand
        strSQLQuery = String.Empty
        Try
            Call GetSharePathForStoring(strFolderPath, tmpVal)
            FSSelectString = "SELECT * FROM [NTFSSecurityManager-" & Environment.MachineName & "].dbo." & _
                strFSTableName & " Where 1=2"
            If DataAccessHelpers.OpenSQLConnection(SQLConn, "NTFSSecurityManager-" & Environment.MachineName) Then
                strSQLQuery = "Insert into [NTFSSecurityManager-" & Environment.MachineName & "].dbo." & _
                strFSTableName & "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Effective Permissions] ,[Type (Inherited & Explicit)])"
                sqlCommand = CreateInsertCommand(strSQLQuery, SQLConn, strHostName, strShareName, strFolderName, tmpVal, strFolderUserName, strEffective, strType)
                sqlCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    result = False
                    sqlCommand.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecuirtySQl(Storedata)")
                End If
                result = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecuirtySQl")
        Finally                             ' Code that always executes
            DataAccessHelpers.CloseSQLConnection(SQLConn, True)
            SQLConn = Nothing
            sqlCommand = Nothing
            FSSelectString = Nothing
            tmpVal = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds, without touching the database, a complete folder-security INSERT statement with
    ''' inline literals and appends it to reporterrorstatus; returns False if building or appending
    ''' throws, for example when the list is Nothing.
    ''' </summary>
    Private Function CreateFolderBulkInsertQuery(ByVal strFSTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strFolderName As String, _
                                                            ByVal strFolderPath As String, ByVal strFolderUserName As String, ByVal strEffective As String, _
                                                            ByVal strAccessType As String, ByVal strAppliesTo As String, ByVal strType As String, _
                                                            ByRef reporterrorstatus As List(Of String)) As Boolean
        CreateFolderBulkInsertQuery = False
        Dim FSSelectString As String = String.Empty
        Dim strSQLQuery As String = String.Empty
        Dim tmpVal As String = String.Empty
        Try
            Call GetSharePathForStoring(strFolderPath, tmpVal)
            FSSelectString = "SELECT * FROM [NTFSSecurityManager-" & Environment.MachineName & "].dbo." & _
            strFSTableName & " Where 1=2"
            ' Values are embedded through SqlTextLiteral rather than bound as parameters, so the
            ' text can be run later, on its own or with other statements, by
            ' InsertBulkFolderSecuritySQL.
            strSQLQuery = "Insert into [NTFSSecurityManager-" & Environment.MachineName & "].dbo." & _
            strFSTableName & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User/Group Name],[Effective Permissions] ,[Type (Inherited & Explicit)]) values (" & _
                SqlTextLiteral(strHostName) & "," & SqlTextLiteral(strShareName) & "," & SqlTextLiteral(strFolderName) & "," & _
                 SqlTextLiteral(tmpVal) & "," & SqlTextLiteral(strFolderUserName) & "," & _
                 SqlTextLiteral(strEffective) & "," & SqlTextLiteral(strType) & " )"
            reporterrorstatus.Add(strSQLQuery)
            CreateFolderBulkInsertQuery = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CreateFolderBulkInsertQuery")
        End Try
    End Function
    ''' <summary>
    ''' Runs the given statement text as is on the per-machine database and returns True if it
    ''' completes; it returns False when the connection does not open or execution throws.
    ''' </summary>
    Private Function InsertBulkFolderSecuritySQL(ByVal strFSTableName As String, ByVal InsertQuery As String) As Boolean
        InsertBulkFolderSecuritySQL = False
        Dim SQLConn As SqlConnection = New SqlConnection

        Dim strSQLQuery As String
        Dim FSSelectString As String = String.Empty
        Dim tmpVal As String = String.Empty
        Dim sqlCommand As SqlCommand
        strSQLQuery = String.Empty
        Try
            FSSelectString = "SELECT * FROM [NTFSSecurityManager-" & Environment.MachineName & "].dbo." & _
                strFSTableName & " Where 1=2"
            If DataAccessHelpers.OpenSQLConnection(SQLConn, "NTFSSecurityManager-" & Environment.MachineName) Then
                ' InsertQuery is executed exactly as passed, such as text gathered from
                ' CreateFolderBulkInsertQuery or CreateFileSecBulkInsertQuery.
                sqlCommand = New SqlCommand(InsertQuery, SQLConn)
                sqlCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    InsertBulkFolderSecuritySQL = False
                    sqlCommand.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertBulkFolderSecuritySQL")
                End If
                InsertBulkFolderSecuritySQL = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertBulkFolderSecuritySQL")
        Finally                             ' Code that always executes
            DataAccessHelpers.CloseSQLConnection(SQLConn, True)
            SQLConn = Nothing
            sqlCommand = Nothing
            tmpVal = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same as CreateFolderBulkInsertQuery but targets the file-level column names; the Finally
    ''' block clears only local strings.
    ''' </summary>
    Private Function CreateFileSecBulkInsertQuery(ByVal strFSTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strFolderName As String, _
                                                            ByVal strFolderPath As String, ByVal strFolderUserName As String, ByVal strEffective As String, _
                                                            ByVal strAccessType As String, ByVal strAppliesTo As String, ByVal strType As String, _
                                                             ByRef reporterrorstatus As List(Of String)) As Boolean

        Dim FSSelectString As String = String.Empty
        Dim strSQLQuery As String = String.Empty
        Dim tmpVal As String = String.Empty
        CreateFileSecBulkInsertQuery = False
        Try
            Call GetSharePathForStoring(strFolderPath, tmpVal)
            FSSelectString = "SELECT * FROM [NTFSSecurityManager-" & Environment.MachineName & "].dbo." & _
                strFSTableName & " Where 1=2"
            strSQLQuery = "Insert into [NTFSSecurityManager-" & Environment.MachineName & "].dbo." & _
                strFSTableName & "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Effective Permissions] ,[Type (Inherited & Explicit)]) values (" & _
                SqlTextLiteral(strHostName) & "," & SqlTextLiteral(strShareName) & "," & SqlTextLiteral(strFolderName) & "," & _
                 SqlTextLiteral(tmpVal) & "," & SqlTextLiteral(strFolderUserName) & "," & _
                 SqlTextLiteral(strEffective) & "," & SqlTextLiteral(strType) & " )"
            reporterrorstatus.Add(strSQLQuery)
            CreateFileSecBulkInsertQuery = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CreateFileSecBulkInsertQuery")
        Finally
            FSSelectString = Nothing
            tmpVal = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Appends a values clause of positional parameters to insertPrefix, binding each string in
    ''' argument order, so callers must pass values in the same order as the target columns.
    ''' </summary>
    Private Shared Function CreateInsertCommand(ByVal insertPrefix As String, ByVal connection As SqlConnection, ByVal ParamArray values() As String) As SqlCommand
        Dim command As New SqlCommand()
        command.Connection = connection
        Dim names(values.Length - 1) As String
        For i As Integer = 0 To values.Length - 1
            names(i) = "@p" & i.ToString()
            ' Nothing becomes an empty string so every parameter has a value; AddWithValue infers
            ' the parameter type from the string.
            command.Parameters.AddWithValue(names(i), If(values(i), String.Empty))
        Next
        ' With three values the text becomes insertPrefix & " values (@p0,@p1,@p2)".
        command.CommandText = insertPrefix & " values (" & String.Join(",", names) & ")"
        Return command
    End Function
    ''' <summary>
    ''' Produces a Unicode SQL literal by doubling single quotes: O'Brien becomes N'O''Brien', and
    ''' Nothing becomes N''.
    ''' </summary>
    Private Shared Function SqlTextLiteral(ByVal value As String) As String
        Return "N'" & If(value, String.Empty).Replace("'", "''") & "'"
    End Function
End Class
