' Looks up Windows security data for folders and files and saves report rows about them. The
' checks read explicit access rules, audit rules, owners and inheritance status from the file
' system; each check logs its failures rather than throwing, and returns False or leaves its
' outputs unchanged. Domain and domain controller lookups go through the server table in the
' NTFSManagerBR.ark store, which the ARKInfo COM object fills when a domain is missing. The Store
' methods write one row per call, either through ADO into the local database named by the shared
' DatabaseName or, for other back ends, through the SQL variants. The UNC helpers and the
' applies-to text builder are plain string work on their inputs.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSManagerCommon
Imports AppConstants

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Returns True only when the folder has no explicit access rules. Inherited rules are left out
    ''' by the second GetAccessRules argument, so a folder whose whole DACL comes from its parent
    ''' counts as empty. Returns False when the name equals the status text, or when reading the
    ''' security descriptor fails (missing path, access denied); the failure is only logged.
    ''' </summary>
    Private Function IsDirectoryAclEmpty(ByVal foldername As String) As Boolean
        Dim bReturn As Boolean = False
        Dim objCollection As AuthorizationRuleCollection = Nothing
        Dim objSecurity As DirectorySecurity = Nothing
        Try
            ' The status text can arrive in place of a real path, so it is matched without regard
            ' to case and skipped before any file system call.
            If String.Equals(foldername, _statusText, StringComparison.InvariantCultureIgnoreCase) = False Then
                objSecurity = Directory.GetAccessControl(foldername)
                objCollection = objSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                If Not objCollection Is Nothing Then
                    If objCollection.Count > 0 Then
                        bReturn = False
                    Else
                        bReturn = True
                    End If
                Else
                    bReturn = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEqualACE")
        Finally
            objCollection = Nothing
            objSecurity = Nothing
        End Try
        IsDirectoryAclEmpty = bReturn
    End Function

    ''' <summary>
    ''' File version of the folder check: True only when the file carries no explicit access rules.
    ''' Inherited rules are ignored, and a status-text name or a read failure gives False.
    ''' </summary>
    Private Function IsFileAclEmpty(ByVal strFilename As String) As Boolean
        Dim bReturn As Boolean = False
        Dim objCollection As AuthorizationRuleCollection = Nothing
        Dim objSecurity As FileSecurity = Nothing
        Try
            If String.Equals(strFilename, _statusText, StringComparison.InvariantCultureIgnoreCase) = False Then
                objSecurity = File.GetAccessControl(strFilename)
                objCollection = objSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                If Not objCollection Is Nothing Then
                    If objCollection.Count > 0 Then
                        bReturn = False
                    Else
                        bReturn = True
                    End If
                Else
                    bReturn = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEqualACE_File")
        Finally
            objCollection = Nothing
            objSecurity = Nothing
        End Try
        IsFileAclEmpty = bReturn
    End Function

    ''' <summary>
    ''' Returns True when the file's SACL holds no explicit audit rules. Only the Audit and Owner
    ''' sections are requested, not the access rules.
    ''' </summary>
    Private Function IsFileAuditEmpty(ByVal strFilename As String) As Boolean
        Dim bReturn As Boolean = False
        Dim objCollection As AuthorizationRuleCollection = Nothing
        Dim objSecurity As FileSecurity = Nothing
        Try
            If String.Equals(strFilename, _statusText, StringComparison.InvariantCultureIgnoreCase) = False Then
                ' Reading the Audit section needs the security privilege. Without it this call
                ' throws, the catch logs the error, and the method returns False, the same as if
                ' audit rules existed.
                objSecurity = File.GetAccessControl(strFilename, AccessControlSections.Audit Or AccessControlSections.Owner)
                objCollection = objSecurity.GetAuditRules(True, False, GetType(SecurityIdentifier))
                If Not objCollection Is Nothing Then
                    If objCollection.Count > 0 Then
                        bReturn = False
                    Else
                        bReturn = True
                    End If
                Else
                    bReturn = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEqualACEForFileAudit")
        Finally
            objCollection = Nothing
            objSecurity = Nothing
        End Try
        IsFileAuditEmpty = bReturn
    End Function

    ''' <summary>
    ''' Folder version of the audit check. Only the Audit section is read, and explicit audit rules
    ''' alone decide the result. A privilege error or a missing folder gives False.
    ''' </summary>
    Private Function IsDirectoryAuditEmpty(ByVal foldername As String) As Boolean
        Dim bReturn As Boolean = False
        Dim objCollection As AuthorizationRuleCollection = Nothing
        Dim objSecurity As DirectorySecurity = Nothing
        Try
            If String.Equals(foldername, _statusText, StringComparison.InvariantCultureIgnoreCase) = False Then
                objSecurity = Directory.GetAccessControl(foldername, AccessControlSections.Audit)
                objCollection = objSecurity.GetAuditRules(True, False, GetType(SecurityIdentifier))
                If Not objCollection Is Nothing Then
                    If objCollection.Count > 0 Then
                        bReturn = False
                    Else
                        bReturn = True
                    End If
                Else
                    bReturn = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEqualACEForAudit")
        Finally
            objCollection = Nothing
            objSecurity = Nothing
        End Try
        IsDirectoryAuditEmpty = bReturn
    End Function

    ''' <summary>
    ''' Fills stroutOwner from a security object the caller has already read, so no second file
    ''' system call is made. The owner SID goes through TranslateAccountSid. If that leaves the name
    ''' empty, UNKNOWN_ACCOUNT is used, so a successful call never returns a blank owner. If
    ''' GetOwner throws, stroutOwner keeps whatever the caller passed in.
    ''' </summary>
    Private Sub GetDirectoryOwnerName(ByVal pSecurityOwner As DirectorySecurity, ByVal strFileFolderName As String, ByRef stroutOwner As String)
        Dim objFolderOwner As SecurityIdentifier
        Dim strRegOwner As String = String.Empty
        Try
            objFolderOwner = pSecurityOwner.GetOwner(GetType(SecurityIdentifier))
            ' The second output of the translation is not passed back; only the display name
            ' reaches the caller.
            TranslateAccountSid(objFolderOwner, strFileFolderName, stroutOwner, strRegOwner)
            If String.IsNullOrEmpty(stroutOwner) Then
                stroutOwner = UNKNOWN_ACCOUNT
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetOwnerName")
        Finally
            strRegOwner = Nothing
            objFolderOwner = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same as the folder owner lookup, but takes a FileSecurity object.
    ''' </summary>
    Private Sub GetFileOwnerName(ByVal pSecurityOwner As FileSecurity, ByVal strFileFolderName As String, ByRef stroutOwner As String)
        Dim objFolderOwner As SecurityIdentifier
        Dim strRegOwner As String = String.Empty

        Try

            objFolderOwner = pSecurityOwner.GetOwner(GetType(SecurityIdentifier))
            TranslateAccountSid(objFolderOwner, strFileFolderName, stroutOwner, strRegOwner)
            If String.IsNullOrEmpty(stroutOwner) Then
                stroutOwner = UNKNOWN_ACCOUNT
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFileOwnerName")
        Finally
            strRegOwner = Nothing
            objFolderOwner = Nothing
        End Try
    End Sub

#Region "Storing Data"

    ''' <summary>
    ''' True only when the file has at least one access rule and every rule is inherited. Both
    ''' explicit and inherited rules are read. For example, rules [inherited, inherited] give True,
    ''' and [inherited, explicit] give False as soon as the explicit rule is reached. An empty rule
    ''' list, a file path equal to the root path, or a read failure all give False.
    ''' </summary>
    Private Function AreFileAclsInherited(pstrRootPath As String, strFilePath As String) As Boolean
        Dim bReturn As Boolean = False
        Dim objSecurity As FileSecurity = Nothing
        Dim objSCollection As AuthorizationRuleCollection = Nothing
        Dim strCheck As String = String.Empty
        Try
            If strCheck = BuiltinReports.TYPE_FOLDER Then
                bReturn = IsDirectoryAclEmpty(strFilePath)
                Exit Try
            Else
                ' String.Equals here is ordinal and case-sensitive, so "C:\Data" and "c:\data"
                ' count as different paths and the file is checked.
                If Not String.Equals(pstrRootPath, strFilePath) Then
                    objSecurity = File.GetAccessControl(strFilePath)
                    objSCollection = objSecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
                    For Each ObjSAce As System.Security.AccessControl.FileSystemAccessRule In objSCollection
                        If ObjSAce.IsInherited Then
                            bReturn = True
                        Else
                            bReturn = False
                            ' Exit Function leaves before the result is assigned at the end. The
                            ' function's own return value is still at its default False, which is
                            ' the intended result. The Finally block runs first.
                            Exit Function
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckISEqualAClFile")
        Finally
            objSecurity = Nothing
            objSCollection = Nothing
            strCheck = Nothing
        End Try
        AreFileAclsInherited = bReturn
    End Function
#End Region
#Region "NTFS Manager"
    ''' <summary>
    ''' Returns the host name of a domain controller for the domain, or an empty string when none is
    ''' recorded. If the server table has no rows for the domain, ARKInfo first collects the
    ''' domain's computers into the same store, so the lookup that follows can find a DC.
    ''' </summary>
    Private Function GetDomainControllerName(ByRef strDomainName As String) As String
        Dim strDCName As String = ""
        Dim DataObj As Object = Nothing, RecordSetObj As Object = Nothing
        ' Doubling single quotes keeps the domain name inside the SQL literal; a domain written
        ' a'b becomes 'a''b'.
        Dim strSqlCommand As String = "Select * from tblServers1 where [Domain Name]='" + Replace(strDomainName, "'", "''") + "'"
        If DataAccessHelpers.HasData(strSqlCommand, CurrentPath("NTFSManagerBR.ark")) = False Then
            Dim objARKInfo As Object = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            objARKInfo.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log")
            ' This call is what populates tblServers1 for the domain. It runs only when the first
            ' query found nothing, so domains already stored are not enumerated again.
            objARKInfo.GetComputersInDomainx(strDomainName, CurrentPath("NTFSManagerBR.ark"))
            objARKInfo = Nothing
        End If
        DataObj = CreateObject("ADODB.Connection")
        RecordSetObj = CreateObject("ADODB.Recordset")
        If DataAccessHelpers.OpenConnection(DataObj, CurrentPath("NTFSManagerBR.ark")) Then
            RecordSetObj.CursorLocation = 3
            If DataAccessHelpers.OpenRecordSet(RecordSetObj, "Select * from tblServers1 where [Domain Name]='" + Replace(strDomainName, "'", "''") + "' and [Server Type] = 'DC'", DataObj, AppDefinitions.CursorType.adOpenDynamic, AppDefinitions.RecordLockType.adLockPessimistic, AppDefinitions.CursorLocation.adUseServer) Then
                ' If several DC rows match, the first row in recordset order is used.
                If Not RecordSetObj.EOF Then
                    strDCName = RecordSetObj("Host Name").Value
                Else
                    ' Error code 995 and the message are written to the log; the caller still gets
                    ' an empty string back.
                    mGlob.WriteToLog(995, strDomainName + " : Could not find domain controller for this domain.", "frmARKBuiltinReport", "GetDCName")
                End If
                DataAccessHelpers.CloseRecordset(RecordSetObj, True)
            End If
            DataAccessHelpers.CloseConnection(DataObj)
        End If
        RecordSetObj = Nothing
        DataObj = Nothing
        Return strDCName
    End Function

    ''' <summary>
    ''' Hands the connection string to a new ARKInfo instance and returns True. There is no Try
    ''' block, so a failure to create or call the COM object propagates to the caller instead of
    ''' returning False.
    ''' </summary>
    Private Function InitializeArkConnection(ByRef pstrConnString As String) As Boolean
        Dim objARKInfo As Object = Nothing
        Dim ConnObj As Object = Nothing, RsObj As Object = Nothing
        objARKInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
        objARKInfo.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log")
        objARKInfo.Conn(pstrConnString)
        InitializeArkConnection = True
        objARKInfo = Nothing
        RsObj = Nothing
        ConnObj = Nothing
    End Function

    ''' <summary>
    ''' Sets strDomainName from the server table row whose host name matches the upper-cased server
    ''' name. If no row matches or the connection fails, strDomainName keeps the value the caller
    ''' passed in.
    ''' </summary>
    Private Sub GetDomainNameFromServer(ByVal strServerName As String, ByRef strDomainName As String)
        Dim DataObj As Object = Nothing
        Dim DsObj As Object = Nothing
        Try
            If DataAccessHelpers.OpenConnection(DataObj, CurrentPath("NTFSManagerBR.ark")) Then
                ' The host name is upper-cased before it is quoted, so the match depends on host
                ' names being stored in upper case. AndAlso keeps Eof from being read on a
                ' recordset that failed to open.
                If DataAccessHelpers.OpenRecordSet(DsObj, "Select [Domain Name] from [tblservers1] where [Host Name]=" + DataAccessHelpers.Quotes((strServerName).ToUpper), DataObj, AppDefinitions.CursorType.adOpenForwardOnly, AppDefinitions.RecordLockType.adLockReadOnly, AppDefinitions.CursorLocation.adUseServer) AndAlso Not DsObj.Eof Then
                    strDomainName = DsObj("Domain Name").value
                End If
                DataAccessHelpers.CloseRecordset(DsObj, True)
            End If
            DataAccessHelpers.CloseConnection(DataObj)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetDomainNameFromServerName")
        Finally
            DataObj = Nothing
            DsObj = Nothing
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Writes one permission row for a folder and returns True only when the row was saved. For the
    ''' MDB back end the row goes through ADO into the current DatabaseName file. For every other
    ''' back end the call is handed to StoreFolderSecuritySQL with all arguments.
    ''' </summary>
    Private Function StoreFolderSecurity(ByVal strTableName As String,
                                         ByVal strServerName As String,
                                         ByVal strSecShareName As String,
                                         ByVal strSecFolderName As String,
                                         ByVal strFolderPath As String,
                                         ByVal strUser_GroupName As String,
                                         ByVal strRightsName As String,
                                         ByVal strRightsType As String,
                                         ByVal strAppliesTo As String,
                                         ByVal strPermStatus As String) As Boolean
        Dim Access As Boolean = False
        Dim ConnectionObj As Object = Nothing
        Dim RecordSetObj As Object = Nothing
        Dim strSql As String = String.Empty
        Dim strFolderNamePath As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' The stored path is the one GetSharePathForStoring produces from the folder path,
                ' not the raw strFolderPath.
                GetSharePathForStoring(strFolderPath, strFolderNamePath)
                If DataAccessHelpers.OpenConnection(ConnectionObj, CurrentPath(DatabaseName)) Then
                    ' The condition 1=2 matches no rows. The recordset opens empty but carries the
                    ' table's columns, so AddNew can build a row without reading existing data.
                    strSql = "SELECT * FROM " + strTableName + " Where 1=2"
                    If DataAccessHelpers.OpenRecordSet(RecordSetObj, strSql, ConnectionObj, AppDefinitions.CursorType.adOpenForwardOnly, AppDefinitions.RecordLockType.adLockOptimistic, AppDefinitions.CursorLocation.adUseServer) Then
                        RecordSetObj.AddNew()
                        RecordSetObj("Host Name") = strServerName
                        RecordSetObj("SecShareName") = strSecShareName
                        RecordSetObj("SecFolderName") = strSecFolderName
                        RecordSetObj("SecFolderPath") = strFolderNamePath
                        RecordSetObj("User/Group Name") = strUser_GroupName
                        RecordSetObj("Effective Permissions") = strRightsName
                        RecordSetObj("Type (Inherited & Explicit)") = strPermStatus
                        ' The row is only committed when Err reports no error after the field
                        ' assignments; otherwise the pending row is cancelled and False is
                        ' returned.
                        If Err.Number <> 0 Then
                            Access = False
                            RecordSetObj.CancelUpdate()
                            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuirty-Storedata")
                        Else
                            RecordSetObj.Update()
                            Access = True
                        End If
                    End If
                    DataAccessHelpers.CloseRecordset(RecordSetObj, True)
                End If
                DataAccessHelpers.CloseConnection(ConnectionObj)
            Else
                Access = StoreFolderSecuritySQL(strTableName, strServerName, strSecShareName, strSecFolderName, strFolderPath, strUser_GroupName, strRightsName, strRightsType, strAppliesTo, strPermStatus)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuirty")
            ' On an exception the recordset and connection are closed here, because the Finally
            ' block only releases the references.
            If RecordSetObj IsNot Nothing Then DataAccessHelpers.CloseRecordset(RecordSetObj, True)
            If ConnectionObj IsNot Nothing Then DataAccessHelpers.CloseConnection(ConnectionObj)
        Finally
            ConnectionObj = Nothing
            RecordSetObj = Nothing
            strFolderNamePath = Nothing
        End Try
        StoreFolderSecurity = Access
    End Function

    ''' <summary>
    ''' Writes one folder-properties row (host, share, sub-folder, path, owner) and returns True
    ''' only on a saved row. The MDB path checks the database file size first and may switch
    ''' databases. Other back ends use StoreFolderPropertiesInSQL, which also receives size and
    ''' creation date.
    ''' </summary>
    Private Function StoreFolderProperties(ByVal strTableName As String, ByVal strServerName As String, ByVal strSecShareName As String,
                                           ByVal strSecFolderName As String, ByVal strFolderPath As String, ByVal strOwner As String,
                                           ByVal strFolderSize As String, ByVal strDateCreated As String) As Boolean
        Dim Stored As Boolean
        Dim ConnectionObj As Object = Nothing
        Dim RecordSetObj As Object = Nothing
        Dim strSql As String = String.Empty
        Dim strFolderNamePath As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                GetSharePathForStoring(strFolderPath, strFolderNamePath)
                ' SwapDatabase replaces the shared DatabaseName when the current file fails the
                ' size check. Later calls, including StoreFolderSecurity, which does not check the
                ' size itself, then write to the new file.
                If Not IsValidFileSize(CurrentPath(DatabaseName)) Then
                    DatabaseName = SwapDatabase(DatabaseName)
                End If
                If DataAccessHelpers.OpenConnection(ConnectionObj, CurrentPath(DatabaseName)) Then
                    strSql = "SELECT * FROM " + strTableName + " Where 1=2"
                    If DataAccessHelpers.OpenRecordSet(RecordSetObj, strSql, ConnectionObj, AppDefinitions.CursorType.adOpenForwardOnly, AppDefinitions.RecordLockType.adLockOptimistic, AppDefinitions.CursorLocation.adUseServer) Then
                        RecordSetObj.AddNew()
                        RecordSetObj("Host Name") = strServerName
                        RecordSetObj("Share Name") = strSecShareName
                        RecordSetObj("Sub-Folders") = strSecFolderName
                        RecordSetObj("Folder Path") = strFolderNamePath
                        RecordSetObj("Owner") = strOwner
                        ' Same commit rule as the permission row: cancel and log if Err is set,
                        ' otherwise Update and return True.
                        If Err.Number <> 0 Then
                            RecordSetObj.CancelUpdate()
                            Stored = False
                            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderProperties-RecordSetStore")
                        Else
                            RecordSetObj.Update()
                            Stored = True
                        End If
                    End If
                    DataAccessHelpers.CloseRecordset(RecordSetObj, True)
                End If
                DataAccessHelpers.CloseConnection(ConnectionObj)
            Else
                Stored = StoreFolderPropertiesInSQL(strTableName, strServerName, strSecShareName, strSecFolderName, strFolderPath, strOwner, strFolderSize, strDateCreated)
            End If
        Catch ex As Exception
            Stored = False
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderProperties")
            If RecordSetObj IsNot Nothing Then DataAccessHelpers.CloseRecordset(RecordSetObj, True)
            If ConnectionObj IsNot Nothing Then DataAccessHelpers.CloseConnection(ConnectionObj)
        Finally
            ConnectionObj = Nothing
            RecordSetObj = Nothing
            strFolderNamePath = Nothing
        End Try
        StoreFolderProperties = Stored
    End Function

    ''' <summary>
    ''' Returns the server part of a UNC path, e.g. "\\srv01\share\dir" gives "srv01". A path
    ''' without the leading double backslash gives an empty string. A Nothing argument throws inside
    ''' the Try, is logged, and also gives an empty string.
    ''' </summary>
    Public Function GetServerNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        Dim strServerName As String = String.Empty
        Dim arrStr() As String
        Try
            If ShareFolderUNCPath.StartsWith("\\") Then
                strServerName = ShareFolderUNCPath.Remove(0, 2)
                ' Split on the backslash leaves the server name in element 0 even when no share
                ' follows, so "\\srv01" still gives "srv01".
                arrStr = Split(strServerName, "\")
                strServerName = arrStr(0)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetServerNameFromUNCPath")
        End Try
        Return strServerName
    End Function

    ''' <summary>
    ''' Strips only the two leading backslashes and returns the rest: "\\srv01\share\dir" gives
    ''' "srv01\share\dir". A non-UNC path gives an empty string.
    ''' </summary>
    Public Function GetShareFolderNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        Dim strServerName As String = String.Empty
        Dim strSharefolderName As String = String.Empty
        Try
            If ShareFolderUNCPath.StartsWith("\\") Then
                strServerName = ShareFolderUNCPath.Remove(0, 2)
            End If
            strSharefolderName = strServerName
            ' Returning inside the Try is not affected by the Finally block; clearing
            ' strServerName there does not change the string already chosen to return.
            Return strSharefolderName
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetShareFolderNameFromUNCPath")
        Finally
            strServerName = Nothing
        End Try
        Return strSharefolderName
    End Function

#Region "AppliesTo"
    ''' <summary>
    ''' Builds the applies-to text for an access rule from its inheritance flags and returns it
    ''' through strAppliesTo, which is reset to empty first. For example, ContainerInherit and
    ''' ObjectInherit together give "This folder, subfolders and files". ContainerInherit alone
    ''' gives "This folder, subfolders". ObjectInherit alone gives "This folder, and files". No
    ''' flags give "This folder only".
    ''' </summary>
    Public Sub GetObjectNameToWhichACLApplies(ByVal objAce As System.Security.AccessControl.FileSystemAccessRule, ByRef strAppliesTo As String)
        Dim bIsNone As Boolean = False
        Dim bIsContainer As Boolean = False
        Dim bIsObject As Boolean = False

        Try
            strAppliesTo = String.Empty
            ' InheritanceFlags is a bit field, so each flag is tested by masking with And and
            ' comparing the result to zero.
            If (objAce.InheritanceFlags And InheritanceFlags.None) <> 0 Then
                bIsNone = True
            End If

            If (objAce.InheritanceFlags And InheritanceFlags.ContainerInherit) <> 0 Then
                bIsContainer = True
            End If

            If (objAce.InheritanceFlags And InheritanceFlags.ObjectInherit) <> 0 Then
                bIsObject = True
            End If

            If Not bIsNone Then
                If bIsContainer Or bIsObject Then
                    strAppliesTo = "This folder,"
                Else
                    strAppliesTo = "This folder only"
                End If
            End If

            ' The text is built in order: the folder part, then the subfolder part, then the files
            ' part. Each piece is appended after a single space, so the order of these blocks sets
            ' the word order of the result.
            If bIsContainer Then
                If Not bIsNone Then
                    If bIsContainer = True Then
                        strAppliesTo = strAppliesTo & Space(1) & "subfolders"
                    Else
                        strAppliesTo = strAppliesTo & Space(1) & "and subfolder"
                    End If
                Else
                    If bIsObject = 0 Then
                        strAppliesTo = strAppliesTo & Space(1) & "subfolders only"
                    Else
                        strAppliesTo = strAppliesTo & Space(1) & "subfolders"
                    End If
                End If
            End If

            If bIsObject Then
                If Not bIsNone Then
                    If bIsContainer = True Then

                        strAppliesTo = strAppliesTo & Space(1) & "and files"
                    Else
                        strAppliesTo = strAppliesTo & Space(1) & "and files"
                    End If
                Else
                    If bIsContainer = True Then
                        strAppliesTo = strAppliesTo & Space(1) & "and files only"
                    Else
                        strAppliesTo = strAppliesTo & Space(1) & "files only"
                    End If
                End If
            End If

        Catch ex As Exception
            ' On an exception the log gets the error, and strAppliesTo keeps whatever text had
            ' been built up to that point.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetObjectNameToWhichACLApplies")
        End Try
    End Sub
#End Region

End Class
