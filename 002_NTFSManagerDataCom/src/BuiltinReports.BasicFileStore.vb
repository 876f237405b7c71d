' Builds the file and folder permission rows of a built-in report and writes them either to an
' Access database file or to a per-machine SQL Server database. GetListedSubFilePermissions is the
' entry point: it prepares domain credentials when membership is included, records the starting
' path, and then walks its contents. The walk is either a full recursion through
' TraverseDirectoryWithFile or a depth-limited list from GetSubFolderFiles. Each path goes through
' GetFileObjectPermission, which reads its security descriptor and owner and then calls the Store
' functions to add one properties row and one or more security rows. The methods share
' _statusText, the root path of the current run, which GetFileObjectPermission compares against
' and uses to derive the share name.
Imports System.Data.SqlClient
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.IO
Imports NTFSManagerCommon
Imports AppConstants
Imports AppConstants.AppDefinitions


Partial Public Class BuiltinReports

    'Constants displayed in the report

#Region "SubFolder"
    'Gets the permission for sub folders
    Private Sub GetListedSubFilePermissions(ByVal HostName As String, ByVal FolderPath As String, ByVal IsMembershipIncluded As Boolean, ByVal SubFolderLevel As Long, ByVal HideSamePermissions As Boolean, ByVal DomainASsign As String)
        ' The root path is recorded, then its contents are walked. Credential and domain state is
        ' kept in class fields, so it carries over to later calls on the same instance. Errors are
        ' logged and not rethrown, so a failure ends the report run quietly.
        Dim IsConnectSucceed, CancelOpt, IsUserHasRights As Boolean
        Dim SubfolderPath As String
        Dim ConStatus As ConnectionStatus
        Dim RetryConnectAsObj, ConnectAsObj As Object
        Dim AllFiles As New List(Of String)
        IsConnectSucceed = False
        Dim loginStatus As Object
        Dim isPasswordChanged As Object = Nothing
        SubfolderPath = String.Empty
        ConnectAsObj = Nothing
        RetryConnectAsObj = Nothing
        IsUserHasRights = False
        Dim spObj As Object
        Dim ConnectAsInfoObj As Object

        Try
            ' _statusText keeps the root path for this run; GetFileObjectPermission compares each
            ' path with it to tell the root apart from its children.
            _statusText = FolderPath
            '' When the user select Member of option the report should match permission of same domain
            If Not String.IsNullOrEmpty(AssignedDomainName) AndAlso String.Equals(DomainASsign, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                ' When the requested domain matches the one already assigned (ignoring case), the
                ' domain controller lookup below is skipped and the previously found controller is
                ' reused.
                IsUserHasRights = True
            End If
            AssignedDomainName = DomainASsign
            ' The cached credential fields are cleared on every call, so the credentials are
            ' looked up again for the newly assigned domain.
            _cachedDomainName = String.Empty
            _cachedDomainController = String.Empty
            '' Memberof should perform connect as operation to maintain the
            '' specified domain Admin user name for membership account
            If IncludeMembership Then
                If Not String.IsNullOrEmpty(DomainASsign) Then
                    If Not IsUserHasRights Then
                        ' A late-bound COM object is created only to resolve the domain controller
                        ' name, and it is released right after GetDCName.
                        spObj = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")
                        spObj.WndHandle = 0
                        spObj.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log")
                        spObj.DBFileName = CurrentPath("Reports")

                        Dim arr() As String = DomainASsign.Split("\"c)
                        If arr.Length > 0 Then
                            If Not String.IsNullOrEmpty(arr(0)) Then SubfolderPath = arr(0).Remove(0, 1)
                        End If

                        AssignedDomainName = DomainASsign
                        _cachedDomainName = String.Empty
                        _cachedDomainController = String.Empty
                        ' GetDCName fills AssignedDomainController for the given domain, using
                        ' HostName as the machine to ask.
                        spObj.GetDCName(DomainASsign, HostName, AssignedDomainController)
                        spObj = Nothing

                        ' The controller name is stored without UNC slashes, so "\\DC01 " becomes
                        ' "DC01". An empty result is only logged, and the report continues without
                        ' a controller.
                        AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim
                        If AssignedDomainController = "" Then mGlob.WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "FindSubFolderPermissions")
                    End If
                End If
            End If

            If IncludeMembership Then
                If Not String.IsNullOrEmpty(AssignedDomainName) Then
                    ' The two cached fields receive credentials rather than names. As the lines
                    ' below show, _cachedDomainName takes the user name and
                    ' _cachedDomainController takes the password.
                    ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, _cachedDomainName, _cachedDomainController)
                End If

                ConStatus = ConnectionStatus.ConMGRConnectionStatusNotConnected
                IsConnectSucceed = True

                If IsInteractive = "Y" Then
                    ' An interactive connect is attempted only when the caller lacks rights and no
                    ' credentials were found above. Because the operator is a non-short-circuit
                    ' And, HasRights is always evaluated.
                    If (Not HasRights()) And (String.IsNullOrEmpty(_cachedDomainName)) And (String.IsNullOrEmpty(_cachedDomainController)) Then
                        loginStatus = _connectionManager.GetConnectionStatus(AssignedDomainName)
                        ConnectAsInfoObj = Nothing
                        If _connectionManager.GetConnectionObject(AssignedDomainName, ConnectAsInfoObj) Then
                            ' Credentials the connection manager already stores for this domain
                            ' are preferred over prompting.
                            _cachedDomainName = ConnectAsInfoObj.GetInfo(ConnectionProperty.ConMGRPropertyUserName)
                            _cachedDomainController = ConnectAsInfoObj.GetInfo(ConnectionProperty.ConMGRPropertyPassword)
                            ConnectAsInfoObj = Nothing
                        End If
                        ' If the last login for this domain was cancelled, no new connection
                        ' attempt is made.
                        If Not (loginStatus = ConnectionProperty.ConMGRPropertyLoginCanceled) Then
                            _connectionEstablished = DataAccessHelpers.ConnectToComputer(_connectionManager, AssignedDomainName, AssignedDomainController, "root\cimv2", _cachedDomainName, _cachedDomainController, ConnectAsObj, IsConnectSucceed, MainWindowHandle, ConStatus, CancelOpt, isPasswordChanged)
                            ' When the user cancels inside ConnectToComputer, whatever credentials
                            ' the connection manager still holds are reloaded into the cache.
                            If CancelOpt Then
                                If _connectionManager.GetConnectionObject(AssignedDomainName, RetryConnectAsObj) Then
                                    _cachedDomainName = RetryConnectAsObj.GetInfo(ConnectionProperty.ConMGRPropertyUserName)
                                    _cachedDomainController = RetryConnectAsObj.GetInfo(ConnectionProperty.ConMGRPropertyPassword)
                                    RetryConnectAsObj = Nothing
                                End If
                            End If
                        End If
                    Else
                        ' The caller already has rights or credentials are cached, so the
                        ' connection is treated as established without connecting.
                        _connectionEstablished = True
                    End If
                Else
                    ' In non-interactive mode no connection is made; the rights check result is
                    ' only recorded.
                    _hasRights = HasRights()
                End If
            End If
            'set the status text
            SetStausText(_statusText, _statusText, "")
            'call to store the given file/folder permission
            GetFileObjectPermission(HostName, _statusText, HideSamePermissions)

            'To get the subfolders and then call GetFileObjectPermission to get the folder permission
            If SubFolderLevel = 0 Then
                ' A SubFolderLevel of 0 means unlimited depth, so the whole tree is walked
                ' recursively. Any other value collects paths up to that depth into AllFiles.
                TraverseDirectoryWithFile(_statusText, HostName, HideSamePermissions)
            Else
                GetSubFolderFiles(FolderPath, SubFolderLevel, AllFiles)
                For Each files As String In AllFiles
                    SetStausText(_statusText, Path.GetFileName(files), "")
                    ' The root was already stored above, so it is skipped here if
                    ' GetSubFolderFiles returns it again.
                    If (Not String.Equals(_statusText, files)) Then
                        GetFileObjectPermission(HostName, files, HideSamePermissions)
                    End If
                Next
            End If
        Catch ex As Exception
            ' Error number 5 is logged with the fixed text "Access is denied". Any other error is
            ' logged with its own description.
            If Err.Number = 5 Then
                mGlob.WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetListedSubFilePermissions")
            Else
                mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetListedSubFilePermissions")
            End If
        End Try
    End Sub

    'Gets the permission of the given file or folder
    Private Sub GetFileObjectPermission(ByVal HostName As String, ByVal TmpFileName As String, ByVal HideSamePermissions As Boolean)
        ' Reads one path's security descriptor and owner and works out its share, name and type.
        ' It then writes a properties row and its permission rows, or a single "same as parent"
        ' row when the ACL is empty. Errors are logged per path, so one unreadable item does not
        ' stop the walk.
        Dim IsContainer As Boolean
        Dim TmpAuth As AuthorizationRuleCollection
        Dim TmpSid As Object
        Dim AccessSecurity As FileSecurity = Nothing
        TmpAuth = Nothing
        TmpSid = Nothing
        Dim TmpPermission As Object = Nothing
        Dim IsDisabled, ItempMember, FileOwner, Esecurity As String
        Dim StrType As String = String.Empty
        Dim Foldername As String
        Dim FolderPath As String = String.Empty
        Dim SecShareName As String = String.Empty
        Foldername = String.Empty
        Dim FolderType As String
        Dim ApplyTo As String = String.Empty
        Esecurity = String.Empty
        ItempMember = String.Empty
        IsDisabled = String.Empty
        FolderType = String.Empty
        FileOwner = String.Empty
        IsContainer = False
        ''Gets file security descriptor
        Try
            'code for getting file  ownername  and permission for file
            AccessSecurity = File.GetAccessControl(TmpFileName)

            ' The rules requested include both explicit and inherited entries, with identities
            ' given as SIDs rather than account names.
            TmpAuth = AccessSecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))

            ' GetFileOwnerName resolves the owner from the descriptor into FileOwner, using
            ' HostName for the lookup.
            GetFileOwnerName(AccessSecurity, HostName, FileOwner)

            ' FolderType is compared with TYPE_FILE and TYPE_FOLDER below. Any other value leaves
            ' the name fields empty and IsContainer False.
            CheckResourceType(TmpFileName, FolderType) ''Get the resource type

            SecShareName = GetShareFolderNameFromUNCPath(StatusText)
            ' The share name always comes from the root path of the run, not from the item, so
            ' every row in one run carries the same share name.
            SecShareName = Path.GetFileName(SecShareName)

            ''To get Folder name from given path
            If FolderType = TYPE_FILE Then
                IsContainer = False
                GetShareFolderNameFromUNCPathForFile(TmpFileName, FolderPath)
                ' For a file, the stored name is the last segment of the path that
                ' GetShareFolderNameFromUNCPathForFile writes into FolderPath.
                Foldername = Path.GetFileName(FolderPath)

            ElseIf FolderType = TYPE_FOLDER Then
                IsContainer = True
                ' For the root folder itself, the name is the last segment of its share-relative
                ' path.
                If String.Equals(StatusText, TmpFileName) Then
                    'In sub folder enumeration the current share link is passed as TmpFileName
                    FolderPath = StatusText
                    ''To get the shared  folder name for search depth we call GetShareFolderNameFromUNCPath
                    Foldername = GetShareFolderNameFromUNCPath(TmpFileName)
                    Foldername = Path.GetFileName(Foldername)
                Else
                    FolderPath = GetShareFolderNameFromUNCPath(TmpFileName)
                    ' For a child folder, FolderPath becomes the parent directory with a UNC
                    ' prefix. If the share-relative path is "srv\share\a\b", FolderPath becomes
                    ' "\\srv\share\a" and Foldername becomes "b".
                    FolderPath = Path.GetDirectoryName(FolderPath)
                    FolderPath = "\\" + FolderPath
                    ''Gets the share folder name
                    Foldername = GetShareFolderNameFromUNCPath(TmpFileName)
                    Foldername = Path.GetFileName(Foldername)
                End If
            End If
            ''If the tool is used in non-interactive mode write the file path to the status file
            If IsInteractive = "N" Then
                ' In non-interactive mode each processed path is written to the validator stream
                ' and to the status file, recording progress.
                ValidatorInfo.OpenStream.WriteLine(TmpFileName)
                WriteToStatusFile(ValidatorInfo, TmpFileName)
            End If

            ''Calls the subroutine for storing the values
            If (Not IsFileAclEmpty(TmpFileName)) Then
                ' Permission entries are processed only after the properties row has been stored,
                ' so no security rows are written without their properties row.
                If StoreBasicFileProperties(MainTable, HostName, SecShareName, Foldername, FolderType, TmpFileName, FileOwner) Then
                    Call ProcessFileAceList(IsContainer, SecShareName, Foldername, TmpFileName, HostName)
                End If
            Else
                ' An item with an empty ACL is written only when same-permission items are not
                ' hidden.
                If HideSamePermissions = False Then
                    IsDisabled = SAME_AS_PARENT
                    ApplyTo = SAME_AS_PARENT
                    Esecurity = YES
                    StoreBasicFileProperties(MainTable, HostName, SecShareName, Foldername, FolderType, TmpFileName, FileOwner)
                    ' Arguments bind by position. The User Name and Security columns receive
                    ' SAME_AS_PARENT, Inherited receives YES, Apply To receives the empty
                    ' ItempMember, and Account Type receives FolderType.
                    StoreBasicFileSecurity(_secondTableName, HostName, SecShareName, Foldername, TmpFileName, ApplyTo, IsDisabled, Esecurity, ItempMember, FolderType, "", "", "")
                End If
            End If
            ' Leaving here still runs the Finally block below.
            Exit Sub

        Catch ex As Exception
            If Err.Number = 5 Then
                mGlob.WriteToLog(Err.Number, "Access is denied", "Built-in Reports", " GetFileobjectPermission")
            Else
                mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", " GetFileObjectPermission")
            End If
        Finally
            ''release the object
            AccessSecurity = Nothing
            TmpAuth = Nothing
            FolderPath = Nothing
            Foldername = Nothing
            IsDisabled = Nothing
            ItempMember = Nothing
            Esecurity = Nothing
            ApplyTo = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Walks a directory depth-first. Each file in the directory is handled first, then each
    ''' subdirectory is handled and recursed into, so a parent's rows always come before its
    ''' contents. Recursion depth follows the nesting depth of the tree.
    ''' </summary>
    Public Sub TraverseDirectoryWithFile(ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean)
        ' Process the list of files found in the directory.
        On Error Resume Next
        ' Any non-empty text in the cancel box sets _cancelRequested and stops the walk. The flag
        ' then also stops the loops of every enclosing recursive call.
        If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then _cancelRequested = True : Exit Sub
        Dim fileEntries As String() = Directory.GetFiles(targetDirectory)
        Dim fileName As String = String.Empty
        If Not fileEntries Is Nothing Then
            For Each fileName In fileEntries
                If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then
                    _cancelRequested = True
                    Exit Sub
                End If
                If Not String.IsNullOrEmpty(fileName) Then
                    If Not _cancelRequested Then
                        ' The status text shows only the item name, while the full path is what
                        ' gets processed.
                        SetStausText(_statusText, Path.GetFileName(fileName), "")
                        GetFileObjectPermission(StrServerName, fileName, lbhidesamperm)
                    End If
                End If
            Next
        End If

        ' Recurse into subdirectories of this directory.
        Dim directoryEntries As String() = Directory.GetDirectories(targetDirectory)

        Dim subdirectory As String = String.Empty
        If Not directoryEntries Is Nothing Then
            For Each subdirectory In directoryEntries
                If Not _cancelTextBox Is Nothing Then
                    If Not String.IsNullOrEmpty(_cancelTextBox.Text.Trim()) Then
                        _cancelRequested = True
                        Exit Sub
                    End If
                End If
                If Not String.IsNullOrEmpty(subdirectory) Then
                    If Not _cancelRequested Then
                        SetStausText(_statusText, Path.GetFileName(subdirectory), "")
                        ' The subdirectory's own permissions are stored before its contents are
                        ' walked.
                        GetFileObjectPermission(StrServerName, subdirectory, lbhidesamperm)
                        'code for getting all the subfolder and file permission
                        TraverseDirectoryWithFile(subdirectory, StrServerName, lbhidesamperm)
                    End If
                End If
            Next subdirectory
        End If
    End Sub

    'Function to store the common properties
    Private Function StoreBasicFileProperties(ByVal StrMainTable As String, ByVal HostName As String, ByVal SecShareName As String, ByVal Foldername As String, ByVal FolderType As String, ByVal TmpFileName As String, ByVal fileowner As String) As Boolean
        ' Adds one properties row for a path, either directly to the Access database file or
        ' through StoreBasicFilePropertiesSQL. Returns True only when the row was written. If the
        ' connection or recordset cannot be opened, the result stays at its default of False.
        Dim ObjConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim strSQL As String = String.Empty
        Dim FolderFilePath As String = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' GetSharePathForStoring derives the path value written to the "Folder/File Path"
                ' column from TmpFileName.
                GetSharePathForStoring(TmpFileName, FolderFilePath)
                If (Not IsValidFileSize(CurrentPath(DatabaseName))) Then
                    ' When the current database file fails the size check, SwapDatabase changes
                    ' the shared DatabaseName, so this write and all later writes go to the new
                    ' file.
                    DatabaseName = SwapDatabase(DatabaseName)
                End If
                If DataAccessHelpers.OpenConnection(ObjConnection, CurrentPath(DatabaseName)) Then
                    ' The condition 1=2 returns no rows. The empty recordset only supplies the
                    ' table's columns for AddNew.
                    strSQL = "SELECT * FROM " & StrMainTable & " Where 1=2"
                    If DataAccessHelpers.OpenRecordSet(objRecordSet, strSQL, ObjConnection, CursorType.adOpenForwardOnly, RecordLockType.adLockOptimistic, CursorLocation.adUseServer) Then
                        objRecordSet.AddNew()
                        objRecordSet("Host Name") = HostName
                        objRecordSet("Share Name") = SecShareName
                        objRecordSet("Folder/File Name") = Foldername
                        objRecordSet("Folder/File Type") = FolderType
                        objRecordSet("Folder/File Path") = FolderFilePath
                        objRecordSet("Owner") = fileowner
                        ' If Err reports an error after the fields are set, the pending row is
                        ' discarded instead of being saved.
                        If Err.Number <> 0 Then
                            objRecordSet.CancelUpdate()
                            StoreBasicFileProperties = False
                            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileProperties-recorsetstore")
                        Else
                            objRecordSet.Update()
                            StoreBasicFileProperties = True
                        End If
                    End If
                    DataAccessHelpers.CloseRecordset(objRecordSet, True)
                End If
                DataAccessHelpers.CloseConnection(ObjConnection)
            Else
                ' For the SQL Server back end, the whole write goes to the SQL version, which gets
                ' the same arguments.
                StoreBasicFileProperties = StoreBasicFilePropertiesSQL(StrMainTable, HostName, SecShareName, Foldername, FolderType, TmpFileName, fileowner)
            End If
        Catch ex As Exception
            StoreBasicFileProperties = False
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileProperties")
            If Not objRecordSet Is Nothing Then DataAccessHelpers.CloseRecordset(objRecordSet, True)
            If Not ObjConnection Is Nothing Then DataAccessHelpers.CloseConnection(ObjConnection)
        Finally
            ObjConnection = Nothing
            objRecordSet = Nothing
            FolderFilePath = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Inserts the same properties row into SQL Server, using a database named after the local
    ''' machine. For example, on a machine named "WS1" the target is
    ''' [NTFSSecurityManager-WS1].dbo.&lt;table&gt;. The values are sent as parameters, and a
    ''' Nothing value is replaced by an empty string. The result is True once the insert has run. An
    ''' exception goes to Catch and returns False, and a failed connection leaves the default False.
    ''' </summary>
    Private Function StoreBasicFilePropertiesSQL(ByVal StrMainTable As String, ByVal HostName As String, ByVal SecShareName As String, ByVal Foldername As String, ByVal FolderType As String, ByVal TmpFileName As String, ByVal fileowner As String) As Boolean
        Dim con As New SqlConnection
        Dim command As SqlCommand
        Dim strSQL As String = String.Empty
        Dim FolderFilePath As String = String.Empty
        Dim StrInsertText As String = String.Empty

        Try
            GetSharePathForStoring(TmpFileName, FolderFilePath)

            strSQL = "SELECT * FROM [NTFSSecurityManager-" & My.Computer.Name & "].dbo." & StrMainTable & " Where 1=2"
            ' OpenSQLConnection opens the connection to the per-machine database by name before
            ' the command is built.
            If DataAccessHelpers.OpenSQLConnection(con, "NTFSSecurityManager-" & My.Computer.Name) Then
                StrInsertText = "Insert into [NTFSSecurityManager-" & My.Computer.Name & "].dbo." & StrMainTable & "([Host Name],[Share Name],[Folder/File Name],[Folder/File Type],[Folder/File Path],[Owner] ) values (@HostName,@ShareName,@FolderName,@FolderType,@FolderPath,@Owner )"
                command = New SqlCommand(StrInsertText, con)
                command.Parameters.AddWithValue("@HostName", If(HostName, String.Empty))
                command.Parameters.AddWithValue("@ShareName", If(SecShareName, String.Empty))
                command.Parameters.AddWithValue("@FolderName", If(Foldername, String.Empty))
                command.Parameters.AddWithValue("@FolderType", If(FolderType, String.Empty))
                command.Parameters.AddWithValue("@FolderPath", If(FolderFilePath, String.Empty))
                command.Parameters.AddWithValue("@Owner", If(fileowner, String.Empty))
                command.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    command.Cancel()
                    StoreBasicFilePropertiesSQL = False
                    mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFilePropertiesSQL-recorsetstore")
                End If
                StoreBasicFilePropertiesSQL = True
            End If
            ' The connection is closed whether or not it opened, and it is closed again in Catch
            ' if an exception occurs.
            DataAccessHelpers.CloseSQLConnection(con, True)
        Catch ex As Exception
            StoreBasicFilePropertiesSQL = False
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFilePropertiesSQL")
            If Not con Is Nothing Then DataAccessHelpers.CloseSQLConnection(con, True)
        Finally
            con = Nothing
            command = Nothing
            FolderFilePath = Nothing
        End Try
    End Function

    'Function to store file security properties
    Private Function StoreBasicFileSecurity(ByVal StrMainTable As String, ByVal HostName As String, ByVal SecShareName As String, ByVal Foldername As String, ByVal FileName As String, ByVal UserName As String, ByVal Esecurity As String, ByVal IsDisabled As String, ByVal ApplyTo As String, ByVal AccountType As String, ByVal NodeType As String, ByVal TmpFileOwner As String, ByVal MemberGroup As String) As Boolean
        ' Adds one permission row for a path to the second report table, either through the Access
        ' recordset or through StoreFileSecurityToSql for SQL Server. It starts at False, so it
        ' returns True only after a successful Update or a True result from the SQL path.
        Dim objConnection As Object, objRecordSet As Object
        StoreBasicFileSecurity = False
        objConnection = Nothing
        objRecordSet = Nothing
        Dim strSQL As String = String.Empty
        Dim FolderFilePath As String = String.Empty
        Try
            ''Get  the database connection
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' The stored path is derived from FileName here, not from the folder name, so
                ' folder and file rows use the same path format.
                GetSharePathForStoring(FileName, FolderFilePath)
                If DataAccessHelpers.OpenConnection(objConnection, CurrentPath(DatabaseName)) Then
                    strSQL = "SELECT * FROM " & StrMainTable & " Where 1=2"
                    If DataAccessHelpers.OpenRecordSet(objRecordSet, strSQL, objConnection, CursorType.adOpenForwardOnly, RecordLockType.adLockOptimistic, CursorLocation.adUseServer) Then
                        objRecordSet.AddNew()
                        objRecordSet("Host Name") = HostName
                        objRecordSet("SecShareName") = SecShareName
                        objRecordSet("SecFolder/FileName") = Foldername
                        objRecordSet("SecFolder/FilePath") = FolderFilePath
                        objRecordSet("User Name") = UserName
                        objRecordSet("Security") = Esecurity
                        objRecordSet("Inherited") = IsDisabled
                        objRecordSet("Apply To") = ApplyTo
                        objRecordSet("Access Type") = NodeType
                        ' The SID column is filled from TmpFileOwner, and the Access Type column
                        ' from NodeType.
                        objRecordSet("SID") = TmpFileOwner
                        objRecordSet("Account Type") = AccountType
                        objRecordSet("Member of") = MemberGroup
                        ' If Err reports an error after the fields are set, the new row is
                        ' cancelled, logged and reported as not stored.
                        If Err.Number <> 0 Then
                            StoreBasicFileSecurity = False
                            objRecordSet.CancelUpdate()
                            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecurity(Storedata)")
                        Else
                            objRecordSet.Update()
                            StoreBasicFileSecurity = True
                        End If
                    End If
                    DataAccessHelpers.CloseRecordset(objRecordSet, True)
                End If
                DataAccessHelpers.CloseConnection(objConnection)
            Else
                StoreBasicFileSecurity = StoreFileSecurityToSql(StrMainTable, HostName, SecShareName, Foldername, FileName, UserName, Esecurity, IsDisabled, ApplyTo, AccountType, NodeType, TmpFileOwner, MemberGroup)
            End If
        Catch ex As Exception
            ' An exception is only logged, and the function keeps whatever result was set before
            ' the exception.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileSecuirty")
            If Not objRecordSet Is Nothing Then DataAccessHelpers.CloseRecordset(objRecordSet, True)
            If Not objConnection Is Nothing Then DataAccessHelpers.CloseConnection(objConnection)
        Finally
            objConnection = Nothing
            objRecordSet = Nothing
            strSQL = Nothing
            FolderFilePath = Nothing
        End Try
    End Function

#End Region

End Class
