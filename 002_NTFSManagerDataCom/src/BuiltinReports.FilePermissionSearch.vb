Imports System.Data.OleDb
Imports System.Text
Imports System.Security.Principal
Imports System.IO
Imports NTFSManagerCommon
Imports AppConstants
Partial Public Class BuiltinReports
    'Builtin-reports


    Private Function GetAccountsToSearch(ByVal TaskName As String) As Dictionary(Of String, List(Of String))
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim arrAccounts As New Dictionary(Of String, List(Of String))
        Dim dbPath As String = String.Empty
        Dim strSql As String
        Dim lstAccountBasic As List(Of String)
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                dbPath = CurrentPath("PowerSearch.dat")
                If DataAccessHelpers.OpenConnection(objConn, dbPath) Then
                    strSql = "SELECT * FROM  [tblAccountsList] Where [TaskName]=" & DataAccessHelpers.Quotes(TaskName)
                    If DataAccessHelpers.OpenRecordSet(objRs, strSql, objConn, AppDefinitions.CursorType.adOpenForwardOnly, AppDefinitions.RecordLockType.adLockReadOnly, AppDefinitions.CursorLocation.adUseServer) Then
                        Do While Not objRs.Eof
                            If Not arrAccounts.ContainsKey(objRs("Account Name").value) Then
                                lstAccountBasic = New List(Of String)
                                lstAccountBasic.Add(objRs("ServerName").value)
                                arrAccounts.Add(objRs("Account Name").value, lstAccountBasic)
                                lstAccountBasic = Nothing
                            End If
                            objRs.movenext()
                        Loop
                    End If
                    DataAccessHelpers.CloseRecordset(objRs, True)
                End If
                DataAccessHelpers.CloseConnection(objConn)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                dbPath = "NTFSSecurityManager-" & My.Computer.Name
                If DataAccessHelpers.OpenDBConnectionEx(objConn, dbPath) Then
                    strSql = "SELECT * FROM  [" & TimeStampName & "tblAccountsList] Where [TaskName]=" & DataAccessHelpers.Quotes(TaskName)
                    If DataAccessHelpers.OpenRecordsetEx(objConn, objRs, strSql) Then
                        Do While Not objRs.Eof
                            If Not arrAccounts.ContainsKey(objRs("Account Name").value) Then
                                Dim lstAccount As New List(Of String)
                                lstAccount.Add(objRs("ServerName").value)
                                arrAccounts.Add(objRs("Account Name").value, lstAccount)
                                lstAccount = Nothing
                            End If
                            objRs.movenext()
                        Loop
                    End If
                    DataAccessHelpers.CloseRecordsetEx(objRs)
                End If
                DataAccessHelpers.CloseDBConnectionEx(objConn)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetAccountsToSearch")
        End Try
        Return arrAccounts
    End Function
    Private Sub StoreSearchAdvancedPermissions(ByVal AccountsearchType As String, ByRef ShareName As String, ByRef FileName As String, ByRef FilePath As String, ByVal HostName As String, ByVal lstExtraAdvancedPermissions As List(Of String), ByVal lstSpecialAdvancedPermissions As List(Of String), ByVal Sid As String, ByVal Acessrights As String, ByVal Inherited As String, ByVal ObjectType As String)
        Dim blnOpen As Boolean
        Dim objconn As Object, objRst As Object
        Dim blnadd As Boolean
        Dim blnSuccess As Boolean = False
        objconn = Nothing
        objRst = Nothing
        Dim sbAdditionalSpecialPermissions As StringBuilder, sbSpecialPermissions As StringBuilder
        Dim sqlRst As String = String.Empty
        Dim pathDatalLen As String = String.Empty
        blnOpen = False
        blnadd = False
        sbAdditionalSpecialPermissions = New StringBuilder
        sbSpecialPermissions = New StringBuilder


        Try

            If Not ExactPermissions Then
                For Each strExtraPermission As String In lstSpecialAdvancedPermissions
                    If sbAdditionalSpecialPermissions.ToString() <> "" Then
                        sbAdditionalSpecialPermissions.Append(strExtraPermission).Append(vbCrLf)
                    Else
                        sbAdditionalSpecialPermissions.Append(strExtraPermission).Append(vbCrLf)
                    End If
                Next

            End If
            For Each strspecialpermission As String In lstExtraAdvancedPermissions
                If sbSpecialPermissions.ToString() <> "" Then
                    sbSpecialPermissions.Append(strspecialpermission).Append(vbCrLf)
                Else
                    sbSpecialPermissions.Append(strspecialpermission).Append(vbCrLf)
                End If
            Next
            If lstExtraAdvancedPermissions.Count > 0 Or lstSpecialAdvancedPermissions.Count > 0 Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    blnOpen = DataAccessHelpers.OpenConnection(objconn, CurrentPath("PowerSearch.dat"))
                    GetSharePathForStoring(FilePath, pathDatalLen)
                    If blnOpen Then
                        sqlRst = "SELECT * FROM  [tblFolders-PowerSearch-Security] Where 1=2"
                        blnadd = DataAccessHelpers.OpenRecordSet(objRst, sqlRst, objconn, AppDefinitions.CursorType.adOpenForwardOnly, AppDefinitions.RecordLockType.adLockOptimistic, AppDefinitions.CursorLocation.adUseServer)

                        If blnadd Then
                            objRst.AddNew()
                            objRst("TaskName") = ReportName
                            objRst("Host Name") = HostName
                            objRst("SecShareName") = ShareName
                            objRst("SecFolder/FileName") = FileName
                            objRst("SecFolder/FilePath") = pathDatalLen
                            objRst("User/Group Name") = AccountsearchType
                            objRst("Special Permissions") = sbSpecialPermissions.ToString()
                            objRst("Extra Permissions") = sbAdditionalSpecialPermissions.ToString()
                            objRst("SID") = Sid
                            objRst("Access Control Type") = Acessrights
                            objRst("Inherited") = Inherited
                            objRst("Object Type") = ObjectType
                            If Err.Number <> 0 Then
                                blnSuccess = False
                                objRst.CancelUpdate()
                                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchAdvancedPermissions-Storedata")
                            Else
                                objRst.Update()
                                blnSuccess = True
                            End If
                        End If
                        DataAccessHelpers.CloseRecordset(objRst, True)
                    End If
                    DataAccessHelpers.CloseConnection(objconn)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    Dim arrsbuffer As New List(Of String)
                    Dim cmdTextForDB As String = String.Empty
                    CreateFolderSearchBulkInsertQuery(_secondTableName, HostName, ShareName, FileName, FilePath, AccountsearchType, _
                                                      sbSpecialPermissions.ToString(), String.Empty, Sid, Acessrights, Inherited, ObjectType, _
                                                      arrsbuffer, String.Empty, String.Empty, sbAdditionalSpecialPermissions.ToString(), False)
                    If arrsbuffer.Count > 0 Then
                        cmdTextForDB = String.Join(";", arrsbuffer.ToArray)
                        InsertSearchBulkFolderSecuritySQL(_secondTableName, cmdTextForDB)
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchAdvancedPermissions")
            If objRst IsNot Nothing Then DataAccessHelpers.CloseRecordset(objRst, True)
            If objconn IsNot Nothing Then DataAccessHelpers.CloseConnection(objconn)
        End Try
    End Sub
    Private Function CreateFolderSearchBulkInsertQuery(ByVal CustomTableName As String, ByVal HostName As String, ByVal ShareName As String, ByVal FolderName As String, ByVal FolderPath As String, ByVal AccountsearchType As String, ByVal Permissions As String, ByVal AdditionalPermissions As String, ByVal Sid As String, ByVal Acessrights As String, ByVal Inherited As String, ByVal ObjectType As String, ByRef arroutput As List(Of String), ByVal BasicPermissions As String, ByVal fileSize As String, ByVal ExtraPermissions As String, ByVal blnExtraPermissions As Boolean) As Boolean
        Dim blnSuccess As Boolean = False
        Dim cmdtxt As String
        Dim sqlRst As String = String.Empty
        Dim pathDatalLen As String = String.Empty
        cmdtxt = String.Empty
        Try
            GetSharePathForStoring(FolderPath, pathDatalLen)
            sqlRst = "SELECT * FROM [NTFSSecurityManager-" & My.Computer.Name & "].dbo." & CustomTableName & " Where 1=2"
            If Not blnExtraPermissions Then
                cmdtxt = "Insert into [NTFSSecurityManager-" & My.Computer.Name & "].dbo." & CustomTableName & "([TaskName],[Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Permissions],[Extra Permissions],[Special Permissions],[Special Extra Permissions],[SID],[Access Control Type],[Inherited],[Object Type]) values (" & _
                          DataAccessHelpers.Quotes(ReportName) & "," & _
                          DataAccessHelpers.Quotes(HostName) & "," & _
                          DataAccessHelpers.Quotes(ShareName) & "," & _
                          DataAccessHelpers.Quotes(FolderName) & "," & _
                          DataAccessHelpers.Quotes(pathDatalLen) & "," & _
                          DataAccessHelpers.Quotes(AccountsearchType) & "," & _
                          DataAccessHelpers.Quotes(BasicPermissions) & "," & _
                          DataAccessHelpers.Quotes(ExtraPermissions) & "," & _
                          DataAccessHelpers.Quotes(Permissions) & "," & _
                          DataAccessHelpers.Quotes(AdditionalPermissions) & "," & _
                          DataAccessHelpers.Quotes(Sid) & "," & _
                          DataAccessHelpers.Quotes(Acessrights) & "," & _
                          DataAccessHelpers.Quotes(Inherited) & "," & _
                          DataAccessHelpers.Quotes(ObjectType) & _
                          " )"
            Else
                cmdtxt = "Insert into [NTFSSecurityManager-" & My.Computer.Name & "].dbo." & CustomTableName & "([TaskName],[Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Permissions],[Additional Permissions],[SID],[Access Control Type],[Inherited],[Object Type]) values (" & _
                          DataAccessHelpers.Quotes(ReportName) & "," & _
                          DataAccessHelpers.Quotes(HostName) & "," & _
                          DataAccessHelpers.Quotes(ShareName) & "," & _
                          DataAccessHelpers.Quotes(FolderName) & "," & _
                          DataAccessHelpers.Quotes(pathDatalLen) & "," & _
                          DataAccessHelpers.Quotes(AccountsearchType) & "," & _
                          DataAccessHelpers.Quotes(Permissions) & "," & _
                          DataAccessHelpers.Quotes(AdditionalPermissions) & "," & _
                          DataAccessHelpers.Quotes(Sid) & "," & _
                          DataAccessHelpers.Quotes(Acessrights) & "," & _
                          DataAccessHelpers.Quotes(Inherited) & "," & _
                          DataAccessHelpers.Quotes(ObjectType) & _
                          " )"

            End If

            arroutput.Add(cmdtxt)
            blnSuccess = True
        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CreateFolderSearchBulkInsertQuery")
        End Try
        Return blnSuccess
    End Function

    Private Function InsertSearchBulkFolderSecuritySQL(ByVal CustomTableName As String, ByVal CmdText As String) As Boolean
        Dim ObjConnsql As SqlClient.SqlConnection
        Dim sqlCmd As SqlClient.SqlCommand
        Dim blnSuccess As Boolean = False
        ObjConnsql = New SqlClient.SqlConnection
        Dim sqlrst As String
        Dim sqlQry As String = String.Empty
        Dim pathDatalLen As String = String.Empty
        sqlrst = String.Empty
        Try
            sqlQry = "SELECT * FROM [NTFSSecurityManager-" & My.Computer.Name & "].dbo." & CustomTableName & " Where 1=2"
            If DataAccessHelpers.OpenSQLConnection(ObjConnsql, "NTFSSecurityManager-" & My.Computer.Name) Then
                sqlCmd = New SqlClient.SqlCommand(CmdText, ObjConnsql)
                sqlCmd.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    blnSuccess = False
                    sqlCmd.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertSearchBulkFolderSecuritySQL")
                End If
                blnSuccess = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertSearchBulkFolderSecuritySQL")
        Finally
            DataAccessHelpers.CloseSQLConnection(ObjConnsql, True)
            ObjConnsql = Nothing
            sqlCmd = Nothing
            pathDatalLen = Nothing
        End Try
        Return blnSuccess
    End Function
    Public Sub SearchShareFilePermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object)
        Dim ShareDataBound As String = String.Empty
        Dim i As Integer
        Try
            _firstTableName = strTableName1
            _secondTableName = strTableName2
            For i = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ShareDataBound = GetServerNameFromUNCPath(varShareFoldersList(i))
                If String.Compare(ShareDataBound, AssignedServerName) <> 0 Then
                    AssignedDomainController = String.Empty
                    AssignedServerName = String.Empty
                    AssignedDomainName = String.Empty
                    _cachedDomainName = String.Empty
                    _cachedDomainController = String.Empty
                End If
                _permissionGroups = GetAccountsToSearch(ReportName)
                SearchSubFilePermissions(ShareDataBound, varShareFoldersList(i), varEnumShareFolderslevel(i), varSubFolderlevelList(i), blnHideIdenticalPermissons, varShareDomainList(i))
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchShareFilePermissions")
        End Try
    End Sub
    Private Sub SearchSubFilePermissions(ByVal DomainControllerName As String, ByVal FolderPath As String, ByVal IsEnumLevel As Boolean, ByVal SubFolderLevel As Long, ByVal blnIdenticalPermissons As Boolean, ByVal varDomainName As String)
        Dim blnSuccess As Boolean
        Dim AppPath As String
        Dim objConn As Object, objRst As Object
        Dim lstFiles As New List(Of String)
        blnSuccess = False
        objRst = Nothing
        objConn = Nothing
        Dim objDirRst As Object = Nothing
        AppPath = String.Empty
        Dim StrFolderName As String
        Try
            _statusText = FolderPath
            SetStausText(_statusText, _statusText, "")
            GetFileListedPermission(DomainControllerName, _statusText, blnIdenticalPermissons)
            If SubFolderLevel = 0 Then

                ProcessDirectoryWithFile(_statusText, DomainControllerName, blnIdenticalPermissons, IsEnumLevel)
            Else
                GetSubFolderFiles(FolderPath, SubFolderLevel, lstFiles)
                For Each StrFolderName In lstFiles

                    SetStausText(_statusText, Path.GetFileName(StrFolderName), "")
                    If Not String.Equals(_statusText, StrFolderName) Then
                        GetFileListedPermission(DomainControllerName, StrFolderName, blnIdenticalPermissons)
                    End If
                Next
            End If
        Catch ex As Exception
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "SearchSubFilePermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchSubFilePermissions")
            End If
        Finally
        End Try
    End Sub
    Private Sub GetFileListedPermission(ByVal controllerSecurity As String, ByVal filePath As String, ByVal blnIdenticalPermissons As Boolean)
        Dim objRuleCol As System.Security.AccessControl.AuthorizationRuleCollection
        Dim ObjPermRuleId As Object
        Dim objdirInfo As System.Security.AccessControl.FileSecurity = Nothing
        objRuleCol = Nothing
        ObjPermRuleId = Nothing
        Dim ObjFSR As Object = Nothing
        Dim strSpecialAdvancedPermissions As String, strAclInfo As String, controllerName As String, strInherited As String
        Dim strUsrDomain As String = String.Empty
        Dim strMainFolderNameOnly As String
        Dim lnghostPath As String = String.Empty
        Dim lnghost As String = String.Empty
        strMainFolderNameOnly = String.Empty
        Dim strObjectType As String
        Dim OperatorType As String = String.Empty
        strInherited = String.Empty
        strAclInfo = String.Empty
        strSpecialAdvancedPermissions = String.Empty
        strObjectType = String.Empty
        controllerName = String.Empty
        Try
            objdirInfo = File.GetAccessControl(filePath)
            objRuleCol = objdirInfo.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))

            GetFileOwnerName(objdirInfo, controllerSecurity, controllerName)
            CheckResourceType(filePath, strObjectType)
            lnghost = GetShareFolderNameFromUNCPath(StatusText)
            lnghost = Path.GetFileName(lnghost)
            If strObjectType = TYPE_FILE Then
                GetShareFolderNameFromUNCPathForFile(filePath, lnghostPath)
                strMainFolderNameOnly = Path.GetFileName(lnghostPath)
            ElseIf strObjectType = TYPE_FOLDER Then
                If String.Equals(StatusText, filePath) Then
                    lnghostPath = StatusText
                    strMainFolderNameOnly = GetShareFolderNameFromUNCPath(filePath)
                    strMainFolderNameOnly = Path.GetFileName(strMainFolderNameOnly)
                Else
                    lnghostPath = GetShareFolderNameFromUNCPath(filePath)
                    lnghostPath = Path.GetDirectoryName(lnghostPath)
                    lnghostPath = "\\" & lnghostPath
                    strMainFolderNameOnly = GetShareFolderNameFromUNCPath(filePath)
                    strMainFolderNameOnly = Path.GetFileName(strMainFolderNameOnly)
                End If
            End If

            If IsInteractive = "N" Then
                ValidatorInfo.OpenStream.WriteLine(filePath)
                Me.WriteToStatusFile(ValidatorInfo, filePath)
            End If

            If Not IsFileAclEmpty(filePath) Then
                If StoreSearchProperties(MainTable, controllerSecurity, lnghost, strMainFolderNameOnly, filePath, controllerName, strObjectType, "") Then
                    If strObjectType = TYPE_FILE Then
                        SeparateBasicAndSpecialPermsForFile(lnghost, strMainFolderNameOnly, _
                        filePath, controllerSecurity, controllerName)
                    Else
                        SeparateBasicAndSpecialPermissionsForFolder(lnghost, strMainFolderNameOnly, _
                          filePath, controllerSecurity, controllerName)
                    End If
                End If

            Else
                If Not blnIdenticalPermissons Then

                    strSpecialAdvancedPermissions = "Same as parent"
                    OperatorType = "Same as parent"
                    strInherited = "Yes" 'Parent folder
                    StoreSearchProperties(MainTable, controllerSecurity, lnghost, strMainFolderNameOnly, _
                                    filePath, controllerName, strObjectType, "")
                    StoreSearchBasicPermissions(OperatorType, lnghost, strMainFolderNameOnly, filePath, controllerSecurity, _
                                        strSpecialAdvancedPermissions, "", "", strInherited, strObjectType)
                End If
            End If

        Catch ex As Exception
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFileListedPermission")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", " GetFileListedPermission")

            End If
        Finally
            objdirInfo = Nothing
            objRuleCol = Nothing
            lnghostPath = Nothing
            strMainFolderNameOnly = Nothing
            strSpecialAdvancedPermissions = Nothing
            strAclInfo = Nothing
            strInherited = Nothing
            OperatorType = Nothing
        End Try
    End Sub

End Class
