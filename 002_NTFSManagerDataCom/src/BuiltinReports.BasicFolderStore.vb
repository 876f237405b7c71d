' Reads the NTFS access rules of shared folders and stores them as report rows, writing to either
' a local database file through ADO or a SQL Server database named after this computer.
' GetSharePermisisonsForFiles is the public entry point: it fixes the table names and database
' file name, then hands each share to GetListedSubFilePermissions. ProcessUserAndGroupsFromAceList
' turns each access rule of a folder into text columns and passes them to
' StoreBasicFolderSecurity. StoreBasicFolderSecurity and StoreBasicFolderProperties both check
' ADConnectionManager.BackEndDatabase and either write through an ADO recordset or delegate to
' their InSql counterparts. The class fields _secondTableName, DatabaseName and AssignedServerName
' are shared state, so they must be set before any row is stored.
#Region "Option Statements"

Option Strict Off
Option Explicit On

#End Region

#Region "Imports"

Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Management.Automation
Imports NTFSManagerCommon
Imports NTFSManagerCommon.mGlob
Imports System.DirectoryServices
Imports System.Data.SqlClient
Imports AppConstants

#End Region

Partial Public Class BuiltinReports

#Region "Txt Export Processing"

    ''' <summary>
    ''' Reads both explicit and inherited rules on the folder at strUNCFolderPath, with identities
    ''' as SIDs, and writes one or more rows per rule into _secondTableName. Any exception ends
    ''' processing of the remaining rules for this folder; it is logged and not rethrown, so the
    ''' caller cannot tell that the folder was only partly stored.
    ''' </summary>
    Private Sub ProcessUserAndGroupsFromAceList(ByRef strHostName As String, _
                                                                ByRef strFolderName As String, _
                                                                ByRef strUNCFolderPath As String, _
                                                                ByRef strFolderPath As String, _
                                                                ByRef strAppyToText As String)

        Dim objDirsecurity As DirectorySecurity = Nothing
        Dim objAuthorizationRule As AuthorizationRuleCollection = Nothing
        Dim objFileSystemAccessRule As FileSystemAccessRule

        Dim strTrusteesName As String = String.Empty
        Dim strTrusteesType As String = String.Empty
        Dim strServerName As String = String.Empty

        Dim strApplyTo As String = String.Empty
        Dim strAccessMaskText As String = String.Empty

        Dim mobjObjectType As mGlob.ObjectType

        Dim strFolderInheritance As String = String.Empty
        Dim strAccessType As String = String.Empty
        Dim blnIsCommaSeperated As Boolean = False
        Dim strUserOrGroupSID As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim strInherited As String = String.Empty
        Dim strAccountType As String = String.Empty
        Dim lstMember As New List(Of String)
        Dim MemberList As New StringBuilder

        Try

            'get the permission list for each files
            strServerName = GetServerNameFromUNCPath(strUNCFolderPath)
            ' AssignedServerName is a class field that the storage and membership calls below
            ' read, so it is set once per folder before the rule loop runs.
            AssignedServerName = strServerName

            ' Throws if the path is missing or the ACL cannot be read; control then goes to the
            ' Catch block and no rows are stored for this folder.
            objDirsecurity = Directory.GetAccessControl(strUNCFolderPath)

            'getting list of permission entries for the current file
            objAuthorizationRule = objDirsecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))

            'Proccessing each of the ace
            strShareName = GetShareFolderNameFromUNCPath(StatusText)
            ' Keeps only the last path segment as the share name, so a value such as "\\srv\Share"
            ' becomes "Share".
            strShareName = Path.GetFileName(strShareName)

            ' Rules are handled in the order GetAccessRules returns them; each rule produces at
            ' least one stored row unless storage fails.
            For Each objFileSystemAccessRule In objAuthorizationRule

                'retrieve user or group name and account type from sid
                TranslateAccountSid(objFileSystemAccessRule.IdentityReference, strServerName, strTrusteesName, strTrusteesType)

                ' The flag is cleared before each rights lookup, so the branch at the end of the
                ' loop reflects only the current rule.
                blnIsCommaSeperated = False

                'get accessmask flags
                strAccessMaskText = GetDefaultReportsRightsCategory(objFileSystemAccessRule.FileSystemRights, blnIsCommaSeperated, strAccountType)

                'retrieving attributes of permissions

                strApplyTo = GetApplyTo(objFileSystemAccessRule.InheritanceFlags, objFileSystemAccessRule.PropagationFlags, strUNCFolderPath)

                'Determine whether the permissions is Inherited
                If objFileSystemAccessRule.IsInherited Then
                    ' YES and NO come from AppConstants and are written unchanged into the
                    ' Inherited column.
                    strInherited = YES
                Else
                    strInherited = NO
                End If

                'Determine whether the permissions is Explicit Deny or Allow
                If objFileSystemAccessRule.AccessControlType = AccessControlType.Allow Then
                    ' AccessControlType has only Allow and Deny, so every rule that is not Allow
                    ' is recorded as DENY_ONLY.
                    strAccessType = ALLOW_ONLY
                Else
                    strAccessType = DENY_ONLY
                End If

                'Determine whether the permissions belongs to the user or a group member

                Select Case strTrusteesType
                    ' "Alias" and "Group" are both recorded as Group and looked up as group
                    ' objects for membership.
                    Case "Alias", "Group"
                        strUserOrGroupSID = "Group"
                        mobjObjectType = mGlob.ObjectType.Group
                    Case "User"
                        strUserOrGroupSID = "User"
                        mobjObjectType = mGlob.ObjectType.User
                    ' This case sets only the text column; mobjObjectType keeps whatever value the
                    ' previous rule left. Trustee types that match no case leave both variables
                    ' unchanged from the previous rule.
                    Case "Well Known Sid"
                        strUserOrGroupSID = "Well Known Sid"
                End Select

                ' Membership is fetched only when the report asks for it and the SID resolved to a
                ' name; otherwise the Member of column is stored empty.
                If IncludeMembership And strTrusteesName <> UNKNOWN_ACCOUNT Then

                    ' The list and the builder are emptied for each rule, so members of one
                    ' trustee never appear on another trustee's row.
                    lstMember.Clear()
                    MemberList.Length = 0

                    ' The returned list replaces lstMember outright; its entries are joined into a
                    ' single text value for the Member of column.
                    lstMember = GetMemberShipInformation(mobjObjectType, strTrusteesName, AssignedServerName)

                    ' Each member is followed by vbCrLf, so members "A" and "B" give "A" & vbCrLf
                    ' & "B" & vbCrLf, including a trailing line break.
                    For Each Member As String In lstMember
                        If Not String.IsNullOrEmpty(MemberList.ToString) Then
                            MemberList.Append(Member).Append(vbCrLf)
                        Else
                            MemberList.Append(Member).Append(vbCrLf)
                        End If
                    Next
                Else
                    ' Clears any text left from a previous rule, so the stored Member of value is
                    ' an empty string.
                    MemberList.Length = 0
                End If

                ' When the rights map to one category, the rule produces exactly one row, with
                ' strAccessMaskText in the Security column.
                If Not blnIsCommaSeperated Then

                    'storing permission
                    StoreBasicFolderSecurity(_secondTableName, AssignedServerName, strShareName, strFolderName, strUNCFolderPath, strTrusteesName, strAccessMaskText, strInherited, strApplyTo, strUserOrGroupSID, strAccessType, objFileSystemAccessRule.IdentityReference.ToString, MemberList.ToString)

                ElseIf blnIsCommaSeperated Then

                    ' When the rights span several categories, strAccountType holds them separated
                    ' by "#"; for example, "Read#Write#" splits into "Read", "Write" and "", and
                    ' the empty piece is skipped, so two rows are stored that are identical except
                    ' for Security.
                    Dim strStoreList() As String = Split(strAccountType, "#")

                    'storing permission
                    For Each strStoreListString As String In strStoreList
                        If Not String.IsNullOrEmpty(strStoreListString) Then
                            StoreBasicFolderSecurity(_secondTableName, AssignedServerName, strShareName, strFolderName, strUNCFolderPath, strTrusteesName, strStoreListString, strInherited, strApplyTo, strUserOrGroupSID, strAccessType, objFileSystemAccessRule.IdentityReference.ToString, MemberList.ToString)
                        End If
                    Next

                End If
            Next

        Catch sysExc As Exception
            ' VB sets Err.Number and Err.Description from the caught exception, so the log entry
            ' carries the failure details without using sysExc.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ProcessUserAndGroupsFromAceList")
        Finally
            ' Drops the references for this folder; nothing here closes an external resource.
            objDirsecurity = Nothing

            objAuthorizationRule = Nothing

            strTrusteesType = Nothing

            strTrusteesName = Nothing

            strServerName = Nothing

            strAccountType = Nothing

            strAccessMaskText = Nothing

            strFolderInheritance = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Stores one folder-properties row (host, share, sub-folder, converted path, owner) and
    ''' returns True only after the ADO Update succeeds. For a non-file backend it returns the SQL
    ''' variant's result. strFolderType and strOwnerdomainName are not written on the ADO path.
    ''' </summary>
    Private Function StoreBasicFolderProperties(ByVal strPermissionTableName As String, _
                                               ByVal strHostName As String, _
                                               ByVal strShareName As String, _
                                               ByVal strFolderName As String, _
                                               ByVal strFolderPath As String, _
                                               ByVal strOwnerName As String, _
                                               ByVal strFolderType As String, _
                                               ByVal strOwnerdomainName As String) As Boolean

        Dim objAdoConnection As Object = Nothing
        Dim m_adoRecordSet As Object = Nothing
        Dim strsqlQuery As String = String.Empty
        Dim strFolderPathOne As String = String.Empty

        Try

            ' The choice of backend is made on each call, so one report run always writes through
            ' a single path as long as the setting does not change mid-run.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                'read the security nad write here
                Call GetSharePathForStoring(strFolderPath, strFolderPathOne)

                ' When the current database file fails the size check, DatabaseName is swapped
                ' before the connection is opened. Because DatabaseName is a class field, all
                ' later writes in the run go to the swapped file as well.
                If Not IsValidFileSize(CurrentPath(DatabaseName)) Then
                    DatabaseName = SwapDatabase(DatabaseName)
                End If

                If DataAccessHelpers.OpenConnection(objAdoConnection, CurrentPath(DatabaseName)) Then

                    ' The "Where 1=2" filter matches no rows; the recordset is opened only so that
                    ' AddNew has the table schema and an updatable cursor.
                    strsqlQuery = "SELECT * FROM " & strPermissionTableName & " Where 1=2"

                    If DataAccessHelpers.OpenRecordSet(m_adoRecordSet, strsqlQuery, objAdoConnection, AppDefinitions.CursorType.adOpenForwardOnly, _
                                                  AppDefinitions.RecordLockType.adLockOptimistic, AppDefinitions.CursorLocation.adUseServer) Then

                        ' AddNew starts a pending row; the column values assigned next are not
                        ' saved until Update is called.
                        m_adoRecordSet.AddNew()

                        m_adoRecordSet("Host Name") = strHostName
                        m_adoRecordSet("Share Name") = strShareName
                        m_adoRecordSet("Sub-Folders") = strFolderName
                        m_adoRecordSet("Folder Path") = strFolderPathOne
                        m_adoRecordSet("Owner") = strOwnerName

                        ' A non-zero Err.Number discards the pending row with CancelUpdate and
                        ' returns False; otherwise Update commits the row.
                        If Err.Number Then
                            m_adoRecordSet.CancelUpdate()
                            StoreBasicFolderProperties = False
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderProperties-RecordSetStore")
                        Else
                            m_adoRecordSet.Update()
                            StoreBasicFolderProperties = True
                        End If

                    End If

                End If

            Else
                ' The raw folder path is passed on; the SQL variant does its own share-path
                ' conversion.
                StoreBasicFolderProperties = StoreBasicFolderPropertiesInSql(strPermissionTableName, strHostName, strShareName, strFolderName, strFolderPath, strOwnerName, strFolderType, strOwnerdomainName)
            End If

        Catch sysExc As Exception
            StoreBasicFolderProperties = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderProperties")
        Finally
            ' The recordset is closed before its connection, and each close is skipped if that
            ' object was never created.
            If m_adoRecordSet IsNot Nothing Then DataAccessHelpers.CloseRecordset(m_adoRecordSet, True)
            If objAdoConnection IsNot Nothing Then DataAccessHelpers.CloseConnection(objAdoConnection)
            objAdoConnection = Nothing
            m_adoRecordSet = Nothing
            strFolderPathOne = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inserts the same five folder-property values into the table in the SQL Server database
    ''' "NTFSSecurityManager-" followed by the computer name, so machine WS01 uses
    ''' [NTFSSecurityManager-WS01].dbo.&lt;table&gt;. The INSERT has no column list, so the table's
    ''' first five columns must be host, share, folder, path and owner, in that order.
    ''' </summary>
    Private Function StoreBasicFolderPropertiesInSql(ByVal strPermissionTableName As String, _
                                                     ByVal strHostName As String, _
                                                     ByVal strShareName As String, _
                                                     ByVal strFolderName As String, _
                                                     ByVal strFolderPath As String, _
                                                     ByVal strOwnerName As String, _
                                                     ByVal strFolderType As String, _
                                                     ByVal strOwnerdomainName As String) As Boolean

        Dim objSqlConnection As New SqlConnection
        Dim objsqlCommand As SqlCommand
        Dim strsqlQuery As String = String.Empty
        Dim strsqlinsert As String
        Dim strFolderPathOne As String = String.Empty

        Try

            ' Clears any error number left by an earlier call, so the Err.Number check after the
            ' insert reflects only this method.
            Err.Number = 0

            'read the security nad write here
            Call GetSharePathForStoring(strFolderPath, strFolderPathOne)

            strsqlQuery = "SELECT * FROM [NTFSSecurityManager-" & My.Computer.Name & "].dbo." & strPermissionTableName & " Where 1=2"

            If DataAccessHelpers.OpenSQLConnection(objSqlConnection, "NTFSSecurityManager-" & My.Computer.Name) Then

                ' The table and database names are concatenated into the statement text, while
                ' every value goes in as a parameter.
                strsqlinsert = "Insert into " & "[NTFSSecurityManager-" & My.Computer.Name & "].dbo." & strPermissionTableName & " values (@HostName," _
                                                                              & "@ShareName," _
                                                                              & "@FolderName," _
                                                                              & "@FolderPath," _
                                                                              & "@OwnerName)"

                objsqlCommand = New SqlCommand(strsqlinsert, objSqlConnection)
                ' Each value is bound through AddTextParameter, which turns Nothing into an empty
                ' string.
                AddTextParameter(objsqlCommand, "@HostName", strHostName)
                AddTextParameter(objsqlCommand, "@ShareName", strShareName)
                AddTextParameter(objsqlCommand, "@FolderName", strFolderName)
                AddTextParameter(objsqlCommand, "@FolderPath", strFolderPathOne)
                AddTextParameter(objsqlCommand, "@OwnerName", strOwnerName)
                ' A failed insert throws a SqlException, which the Catch block turns into a False
                ' result.
                objsqlCommand.ExecuteNonQuery()

                If Err.Number Then
                    objsqlCommand.Cancel()
                    StoreBasicFolderPropertiesInSql = False
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertfailureStoreBasicFolderPropertiesInSQL")
                End If

                ' The result becomes True whenever execution reaches this line, so it overrides
                ' the False assigned in the Err.Number branch above.
                StoreBasicFolderPropertiesInSql = True

            End If

        Catch sysExc As Exception
            StoreBasicFolderPropertiesInSql = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderPropertiesInSQL")
        Finally
            ' The connection is closed whether or not the insert succeeded.
            DataAccessHelpers.CloseSQLConnection(objSqlConnection, True)
            objSqlConnection = Nothing
            objsqlCommand = Nothing
            strFolderPathOne = Nothing
        End Try

    End Function

#End Region

#Region "MS Acces,SQL server and XML file write and storing functions"

    ''' <summary>
    ''' Stores one permission row with twelve columns through ADO, or delegates to the SQL variant
    ''' for other backends. The caller passes the Group/User text as strAccountDomain (stored in
    ''' Account Type) and the allow/deny text as strPermission (stored in Access Type). A Boolean
    ''' function that leaves its result unassigned returns False, which is what a caught exception
    ''' produces here.
    ''' </summary>
    Private Function StoreBasicFolderSecurity(ByVal strPermissionTableName As String, _
                                              ByVal strHostName As String, _
                                              ByVal strShareName As String, _
                                              ByVal strFolderName As String, _
                                              ByVal strUNCFolderPath As String, _
                                              ByVal strUserName As String, _
                                              ByVal strNTFSSecurity As String, _
                                              ByVal strInherited As String, _
                                              ByVal strApplyTo As String, _
                                              ByVal strAccountDomain As String, _
                                              ByVal strPermission As String, _
                                              ByVal strSID As String, _
                                              ByVal strMemberOf As String) As Boolean

        Dim mobjAdoConnection As Object = Nothing
        Dim mobjAdoRecordset As Object = Nothing
        Dim mstrSql As String = String.Empty
        Dim strFolderPathOne As String = String.Empty

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                ' Converts the UNC path into the form stored in the SecFolderPath column before
                ' the row is built.
                GetSharePathForStoring(strUNCFolderPath, strFolderPathOne)

                ' Opens whatever file DatabaseName currently names; unlike the properties method,
                ' this one does no size check or swap here.
                If DataAccessHelpers.OpenConnection(mobjAdoConnection, CurrentPath(DatabaseName)) Then

                    mstrSql = "SELECT * FROM " & strPermissionTableName & " Where 1=2"

                    If DataAccessHelpers.OpenRecordSet(mobjAdoRecordset, mstrSql, mobjAdoConnection, AppDefinitions.CursorType.adOpenForwardOnly, _
                                                                        AppDefinitions.RecordLockType.adLockOptimistic, AppDefinitions.CursorLocation.adUseServer) Then

                        ' Twelve columns are filled on the pending row; a column name the table
                        ' lacks raises an exception, which goes to the Catch block.
                        mobjAdoRecordset.AddNew()

                        mobjAdoRecordset("Host Name") = strHostName
                        mobjAdoRecordset("SecShareName") = strShareName
                        mobjAdoRecordset("SecFolderName") = strFolderName
                        mobjAdoRecordset("SecFolderPath") = strFolderPathOne
                        mobjAdoRecordset("User Name") = strUserName
                        mobjAdoRecordset("Security") = strNTFSSecurity
                        mobjAdoRecordset("Inherited") = strInherited
                        mobjAdoRecordset("Apply To") = strApplyTo
                        mobjAdoRecordset("Access Type") = strPermission
                        mobjAdoRecordset("SID") = strSID
                        mobjAdoRecordset("Account Type") = strAccountDomain
                        mobjAdoRecordset("Member of") = strMemberOf

                        'if error occured while entering details in the recordset
                        'Then discard the updates

                        If Err.Number Then
                            StoreBasicFolderSecurity = False
                            mobjAdoRecordset.CancelUpdate()
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurity-Storedata")
                        Else
                            mobjAdoRecordset.Update()
                            StoreBasicFolderSecurity = True
                        End If

                    End If

                End If

            Else

                ' All arguments are forwarded unchanged; the SQL variant converts the path itself.
                StoreBasicFolderSecurity = StoreBasicFolderSecurityInSql(strPermissionTableName, strHostName, strShareName, strFolderName, _
                                        strUNCFolderPath, strUserName, strNTFSSecurity, strInherited, strApplyTo, _
                                        strAccountDomain, strPermission, strSID, strMemberOf)
            End If


        Catch sysExc As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurity")
        Finally
            If mobjAdoRecordset IsNot Nothing Then DataAccessHelpers.CloseRecordset(mobjAdoRecordset, True)
            If mobjAdoConnection IsNot Nothing Then DataAccessHelpers.CloseConnection(mobjAdoConnection)
            mobjAdoConnection = Nothing
            mobjAdoRecordset = Nothing
            strFolderPathOne = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inserts one permission row into the computer-named SQL Server database. Here the INSERT
    ''' lists its columns explicitly, so the table's column order does not matter, but every listed
    ''' bracketed name must exist. As with the ADO path, an exception is only logged and the
    ''' function returns False.
    ''' </summary>
    Private Function StoreBasicFolderSecurityInSql(ByVal strPermissionTableName As String, _
                                               ByVal strHostName As String, _
                                               ByVal strShareName As String, _
                                               ByVal strFolderName As String, _
                                               ByVal strUNCFolderPath As String, _
                                               ByVal strUserName As String, _
                                               ByVal strNTFSSecurity As String, _
                                               ByVal strInherited As String, _
                                               ByVal strApplyTo As String, _
                                               ByVal strAccountDomain As String, _
                                               ByVal strPermission As String, _
                                               ByVal strSID As String, _
                                               ByVal strMemberOf As String) As Boolean

        Dim objSqlConnection As New SqlConnection
        Dim objSqlCommand As SqlCommand
        Dim strSql As String = String.Empty
        Dim strFolderPathOne As String = String.Empty
        Dim strsqlinsert As String = String.Empty

        Try

            Call GetSharePathForStoring(strUNCFolderPath, strFolderPathOne)

            strSql = "SELECT * FROM [NTFSSecurityManager-" & My.Computer.Name & "].dbo." & strPermissionTableName & " Where 1=2"


            If DataAccessHelpers.OpenSQLConnection(objSqlConnection, "NTFSSecurityManager-" & My.Computer.Name) Then

                ' Column names with spaces are bracketed; each @ placeholder is paired with an
                ' AddTextParameter call below, so a name added here must also be bound there.
                strsqlinsert = "Insert into " & "[NTFSSecurityManager-" & My.Computer.Name & "].dbo." & strPermissionTableName & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User Name],[Security] ," & _
                              "[Inherited],[Apply To],[Access Type],[SID],[Account Type],[Member of]) values (" & _
                              "@HostName," & _
                              "@ShareName," & _
                              "@FolderName," & _
                              "@FolderPath," & _
                              "@UserName," & _
                              "@Security," & _
                              "@Inherited," & _
                              "@ApplyTo," & _
                              "@AccessType," & _
                              "@SID," & _
                              "@AccountType," & _
                              "@MemberOf )"

                objSqlCommand = New SqlCommand(strsqlinsert, objSqlConnection)
                AddTextParameter(objSqlCommand, "@HostName", strHostName)
                AddTextParameter(objSqlCommand, "@ShareName", strShareName)
                AddTextParameter(objSqlCommand, "@FolderName", strFolderName)
                AddTextParameter(objSqlCommand, "@FolderPath", strFolderPathOne)
                AddTextParameter(objSqlCommand, "@UserName", strUserName)
                AddTextParameter(objSqlCommand, "@Security", strNTFSSecurity)
                AddTextParameter(objSqlCommand, "@Inherited", strInherited)
                AddTextParameter(objSqlCommand, "@ApplyTo", strApplyTo)
                AddTextParameter(objSqlCommand, "@AccessType", strPermission)
                AddTextParameter(objSqlCommand, "@SID", strSID)
                AddTextParameter(objSqlCommand, "@AccountType", strAccountDomain)
                AddTextParameter(objSqlCommand, "@MemberOf", strMemberOf)
                ' A constraint or type failure throws here, skipping the True assignment, and is
                ' logged by the Catch block.
                objSqlCommand.ExecuteNonQuery()

                If Err.Number Then
                    StoreBasicFolderSecurityInSql = False
                    objSqlCommand.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecuritySQL")
                End If

                ' Reaching this line means ExecuteNonQuery returned without throwing, so the
                ' result is True.
                StoreBasicFolderSecurityInSql = True

            End If

        Catch sysExc As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecuritySQL")
        Finally
            ' The connection is closed even when the insert threw.
            DataAccessHelpers.CloseSQLConnection(objSqlConnection, True)
            objSqlConnection = Nothing
            objSqlCommand = Nothing
            strFolderPathOne = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Binds a value using the type that AddWithValue infers from a string; If(strValue,
    ''' String.Empty) replaces Nothing with an empty string, so a missing value is stored as empty
    ''' text rather than leaving the parameter without a value.
    ''' </summary>
    Private Sub AddTextParameter(ByVal objCommand As SqlCommand, ByVal strName As String, ByVal strValue As String)
        objCommand.Parameters.AddWithValue(strName, If(strValue, String.Empty))
    End Sub

#End Region

#Region "Share Premission For Files(Public Function)"
    ''' <summary>
    ''' Takes parallel arrays where index i describes one share: its UNC path, whether to enumerate
    ''' sub-folders, a sub-folder depth, and a domain. The loop covers indices 0 through
    ''' GetUpperBound(0) - 1, so with four-element arrays (upper bound 3) it processes indices 0, 1
    ''' and 2. Any exception ends the whole loop and is logged.
    ''' </summary>
    Public Sub GetSharePermisisonsForFiles(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, _
                     ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, _
                    ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object)

        Dim mstrServerName As String = String.Empty
        Dim i As Integer
        Try

            ' Both table names are kept in class fields, because the row-storage methods read them
            ' instead of taking them from this call.
            _firstTableName = strTableName1

            _secondTableName = strTableName2

            ' Fixes the database file name that CurrentPath resolves on the file-database backend;
            ' the size check may later swap it.
            DatabaseName = "NTFSManagerBR.ark"

            For i = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ' CStr, CBool and CLng throw on values that cannot be converted, which stops
                ' processing of every remaining share.
                mstrServerName = GetServerNameFromUNCPath(CStr(varShareFoldersList(i)))
                GetListedSubFilePermissions(mstrServerName, CStr(varShareFoldersList(i)), CBool(varEnumShareFolderslevel(i)), _
                            CLng(varSubFolderlevelList(i)), blnHideIdenticalPermissons, CStr(varShareDomainList(i)))
            Next

        Catch sysEx As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSharePermissionsForFiles")
        End Try

    End Sub
#End Region

End Class
