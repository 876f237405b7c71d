' Reports NTFS permissions for a folder or file and, optionally, for the items beneath it, as part
' of the BuiltinReports class. The two report methods first ask a late-bound reporting component
' for a domain controller. They then fill the shared domain, credential and connection fields,
' report the base item, and either hand off to the directory processors when no depth is given or
' walk a fixed number of levels. Each traversal helper works breadth first: the paths of one level
' feed the next, and each level's finds are appended to a cumulative list, so results come out
' base first and then level by level. Failures are caught and written through WriteToLog instead
' of being raised, and progress is shown through SetStausText.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Windows.Forms
Imports NTFSManagerCommon
Imports AppConstants

Partial Public Class BuiltinReports

#Region " Private variables and properties"

#End Region

#Region "Private functions"

    ''' <summary>
    ''' Walks nLevel levels below BaseDirectory breadth first, accumulating the base and every
    ''' level's entries in a local list; strOperation and LevelSubItem are not read. With nLevel = 0
    ''' the loop does not run and only the base is listed.
    ''' </summary>
    Private Sub TraverseFolderLevels(ByVal BaseDirectory As String, ByVal nLevel As Long, ByVal strOperation As String, ByVal LevelSubItem As Boolean)
        Dim _ColArrayString As New List(Of String)
        Dim _ColArrayResults As New List(Of String)
        Dim _ColArrayTemp As List(Of String)
        Dim _ncounter As Integer
        Dim strFilename As String
        Try
            _ColArrayString.Add(BaseDirectory)
            ' The results list starts as the same object as the cumulative list; this is harmless
            ' because level items are appended only after the For Each over it finishes, and the
            ' variable is repointed right after.
            _ColArrayResults = _ColArrayString

            For _ncounter = 0 To nLevel - 1
                'Initialize Temp Collection for each level
                _ColArrayTemp = New List(Of String)

                'Process the Items inthe given level
                For Each strFilename In _ColArrayResults
                    ' Each path from the previous level is expanded into the fresh level list, so
                    ' the next pass sees only this level's entries, not the whole cumulative list.
                    CollectSubDirectories(strFilename, _ColArrayTemp)
                Next

                'Copy the items into final collection
                AppendItems(_ColArrayTemp, _ColArrayString)

                'Set the collection access the current level collection
                _ColArrayResults = _ColArrayTemp
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseSubFoldersLevel")
        End Try
    End Sub

    ''' <summary>
    ''' Same level-by-level walk as TraverseFolderLevels, but the list is handed back. For nLevel =
    ''' 2 the result is the base, then all paths gathered for level one, then all gathered for level
    ''' two; for nLevel = 0 it is just the base.
    ''' </summary>
    Private Sub GetSubFolderList(ByVal BaseDirectory As String, ByVal nLevel As Long, ByRef ColArrayResults As List(Of String))

        Dim _ColArrayString As New List(Of String)
        Dim _ColArrayTemp As New List(Of String)
        Dim _ColArrayLevel As List(Of String)
        Dim _ncounter As Integer
        Dim strFilename As String

        Try
            _ColArrayString.Add(BaseDirectory)
            _ColArrayTemp = _ColArrayString

            'Browse through each level of folder
            For _ncounter = 0 To nLevel - 1
                'Initialize Temp Collection for each level
                _ColArrayLevel = New List(Of String)
                'Process the Items inthe given level
                For Each strFilename In _ColArrayTemp
                    CollectSubDirectories(strFilename, _ColArrayLevel)
                Next
                'Copy the items into final collection
                AppendItems(_ColArrayLevel, _ColArrayString)
                'Set the collection access the current level collection
                _ColArrayTemp = _ColArrayLevel
            Next
            ' The caller's list is replaced only after the walk completes, so on an exception the
            ' caller keeps whatever list it passed in.
            ColArrayResults = _ColArrayString
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseSubFolders")
        End Try
    End Sub

    ''' <summary>
    ''' Collects the base and every directory under it with no depth limit, level by level, until a
    ''' level produces no subdirectories; the last two parameters are only passed through to
    ''' CollectChildFolders.
    ''' </summary>
    Private Sub CollectSubItems(ByVal BaseDirectory As String, ByRef ColSubItems As List(Of String), ByRef domCotName As String, ByRef isTrusteeResolve As Boolean)
        Dim _ColArrayResults As List(Of String)
        Dim _ColArrayString As List(Of String)
        Dim strFilename As String

        Try
            _ColArrayString = New List(Of String)
            _ColArrayResults = New List(Of String)
            ' The base goes first so the output starts with it, followed by each level in turn.
            ColSubItems.Add(BaseDirectory)
            _ColArrayString.Add(BaseDirectory)
            ' Each pass expands the current frontier into _ColArrayResults, which is cleared at
            ' the start of the pass.
            Do
                ' Initialize the the list
                _ColArrayResults.Clear()
                For Each strFilename In _ColArrayString
                    CollectChildFolders(strFilename, _ColArrayResults, domCotName, isTrusteeResolve)
                Next
                AppendItems(_ColArrayResults, ColSubItems) 'Copy the sub folders to Main collection
                _ColArrayString.Clear() 'Initialize the _ColarrayString to Empty
                ' The frontier is copied, not aliased, because _ColArrayResults is cleared at the
                ' top of the next pass; pointing both variables at one list would empty the
                ' frontier before it is read.
                AppendItems(_ColArrayResults, _ColArrayString) 'Copy the Sub Folder details into ColarrayString
            Loop While _ColArrayResults.Count <> 0


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CollectSubItems")
        End Try

    End Sub

    ''' <summary>
    ''' Adds the full paths of BaseDirectory's immediate subdirectories; an empty path is skipped
    ''' and adds nothing.
    ''' </summary>
    Private Sub CollectChildFolders(ByVal BaseDirectory As String, ByRef ColSubItems As List(Of String), ByRef domCotName As String, ByRef isTrusteeResolve As Boolean)
        ' Errors jump to L0 and are logged; because GetDirectories throws before returning, an
        ' unreadable or missing folder contributes no entries rather than a partial set.
        On Error GoTo L0
        If BaseDirectory <> "" Then
            Dim strDir As String
            Dim _tempArray() As String
            'Get the sub folders details into temp array
            _tempArray = Directory.GetDirectories(BaseDirectory)

            'Copy the temp array items into collection
            For Each strDir In _tempArray
                ColSubItems.Add(strDir)
            Next strDir
        End If
        Exit Sub
L0:
        WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CollectFolders")
    End Sub

    ''' <summary>
    ''' Appends every item of the first list to the end of the second in order; although both are
    ''' passed ByVal, List is a reference type, so the caller's target list is the one that grows.
    ''' </summary>
    Private Sub AppendItems(ByVal ColSubItems1 As List(Of String), ByVal ColSubItems2 As List(Of String))
        Dim counter As Integer

        Try
            ' The upper bound is fixed when the For loop starts, so passing the same list as both
            ' arguments doubles it once instead of looping forever.
            For counter = 0 To ColSubItems1.Count - 1
                ColSubItems2.Add(ColSubItems1(counter))
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "Copyitems")
        End Try
    End Sub

    ''' <summary>
    ''' Find permission for sub item.The sub items found according to choosen option
    ''' </summary>
    ''' <param name="strBaseDirectory">path of the base folder</param>
    ''' <param name="ItemName">name of the base folder</param>
    ''' <param name="blnProcessSubItems">boolean value indicates folder alone or 
    ''' folder with sub folder or folder with sub folder and files</param>
    ''' <param name="lLevel">Used to specify the number of levels of subfolder ...whose permissions need to be exported</param>
    ''' <param name="bLevel">boolean value is to specify if the permission for files inside the sub levels of directory should be exported</param>
    Private Sub ReportFilePermissions(ByVal strBaseDirectory As String, ByVal ItemName As String, _
                                        ByVal blnProcessSubItems As Boolean, ByVal lLevel As Long, ByVal bLevel As Boolean, ByVal DomainName As String)
        Dim DoadconnectionExists As Boolean
        Dim ConnectError As Boolean
        Dim mCurrentPath As String
        Dim isDynamicConnect As AppDefinitions.ConnectionStatus
        Dim connObj As Object
        Dim psADconnect As Object
        Dim objSubItemsCol As New List(Of String)
        DoadconnectionExists = False
        psADconnect = Nothing
        connObj = Nothing
        Dim connStatus As Object
        Dim mComputerName As Object = Nothing
        mCurrentPath = String.Empty
        Dim oInstance As Object
        Dim aryDomains() As String
        Dim connInfo As Object
        Dim strFileName As String

        Try
            ' _statusText holds the item name; it is shown as the current folder and later
            ' compared with each listed path to avoid reporting the starting item twice.
            _statusText = ItemName
            SetStausText("", "", "Finding domain Controller.Please wait")
            If Not String.IsNullOrEmpty(DomainName) Then

                ' The domain controller lookup goes to a late-bound COM component, which is given
                ' an error log file and a report database path resolved through CurrentPath before
                ' GetDCName is called.
                oInstance = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")
                oInstance.WndHandle = 0
                oInstance.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log")
                oInstance.DBFileName = CurrentPath("Reports")

                aryDomains = DomainName.Split("\"c)

                If aryDomains.Length > 0 Then

                End If
                AssignedDomainName = DomainName
                ' Cached credentials are cleared so values from an earlier domain are not reused
                ' with the newly found controller.
                _cachedDomainName = String.Empty
                _cachedDomainController = String.Empty
                ' The third argument receives the controller name through the late-bound call, and
                ' it may carry a leading "\\" prefix.
                oInstance.GetDCName(DomainName, strBaseDirectory, AssignedDomainController)
                oInstance = Nothing
                ' Strips every "\\" pair and surrounding blanks; for example "\\DC01 " becomes
                ' "DC01".
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim()
            End If
            ' Here the warning is logged whenever AssignedDomainController is empty, even when no
            ' DomainName was given; the folder version logs it only after a lookup.
            If AssignedDomainController = "" Then
                WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "FindSubFilePermissions")
            End If

            isDynamicConnect = AppDefinitions.ConnectionStatus.ConMGRConnectionStatusNotConnected 'This value indicates the return value of a connnect to function
            DoadconnectionExists = True 'Initialy we assume a dynamic connection exists

            ' Interactive mode loads stored credentials and may open a connection; otherwise only
            ' _hasRights is refreshed.
            If IsInteractive = "Y" Then
                If Not String.IsNullOrEmpty(AssignedDomainName) Then
                    ' Looks up stored credentials for the domain into the two cached fields, which
                    ' the code below fills with the user name and password respectively.
                    ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, _cachedDomainName, _cachedDomainController)
                End If

                'If user user does not have direct read rights..
                If Not HasRights() And String.IsNullOrEmpty(_cachedDomainName) And String.IsNullOrEmpty(_cachedDomainController) Then
                    ' Reached only when HasRights reports no direct rights and neither cached
                    ' field is filled; VB's And does not short-circuit, so HasRights is called
                    ' every time this condition is checked.
                    connStatus = _connectionManager.GetConnectionStatus(AssignedDomainName)
                    connInfo = Nothing
                    'Check if user provided credentials for domain
                    If _connectionManager.GetConnectionObject(AssignedDomainName, connInfo) Then

                        ' The connection object's user name and password are copied into the
                        ' cached fields that ConnectToComputer receives.
                        _cachedDomainName = connInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyUserName)
                        _cachedDomainController = connInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyPassword)
                        connInfo = Nothing
                    End If
                    ' A connection is attempted unless the stored status matches the
                    ' login-cancelled value, so a cancelled login skips the connect attempt.
                    If Not (connStatus = AppDefinitions.ConnectionProperty.ConMGRPropertyLoginCanceled) Then
                        ' Connects to the domain controller's root\cimv2 namespace with the cached
                        ' credentials; the returned value becomes _connectionEstablished.
                        _connectionEstablished = DataAccessHelpers.ConnectToComputer(_connectionManager, AssignedDomainName, AssignedDomainController, "root\cimv2", _cachedDomainName, _cachedDomainController, psADconnect, DoadconnectionExists, MainWindowHandle, isDynamicConnect, ConnectError, mComputerName)
                        ' After a failed connect, the cached credentials are read again from the
                        ' connection object when one exists.
                        If ConnectError Then
                            If _connectionManager.GetConnectionObject(AssignedDomainName, connObj) Then
                                _cachedDomainName = connObj.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyUserName)
                                _cachedDomainController = connObj.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyPassword)
                                connObj = Nothing
                            End If
                        End If

                    End If
                Else
                    ' With direct rights or cached credentials, no connection is attempted and the
                    ' connection is treated as established.
                    _connectionEstablished = True
                End If
            Else
                _hasRights = HasRights()
            End If

            SetStausText(_statusText, _statusText, "")

            ' The base item is reported first, before any sub-items.
            GetFileObjectEffectivePermission(strBaseDirectory, _statusText, bLevel)
            ' Depth 0 hands the rest to ProcessDirectoryWithFile with blnProcessSubItems; a
            ' positive depth lists folders and files down to lLevel levels instead.
            If lLevel = 0 Then  'If No Depth given Call ....the ProcessDirectorywith file
                ProcessDirectoryWithFile(_statusText, strBaseDirectory, bLevel, blnProcessSubItems)
            Else

                ' The walk starts from ItemName rather than strBaseDirectory, so its first entry
                ' equals _statusText and is skipped by the check below.
                GetSubFolderFiles(ItemName, lLevel, objSubItemsCol)

                For Each strFileName In objSubItemsCol
                    SetStausText(_statusText, Path.GetFileName(strFileName), "")
                    ' Skips the starting item, already reported above; the comparison is case
                    ' sensitive, so only the exact same string matches.
                    If Not String.Equals(_statusText, strFileName) Then
                        GetFileObjectEffectivePermission(strBaseDirectory, strFileName, bLevel)
                    End If
                Next
            End If
            Exit Sub

        Catch ex As Exception
            ' Error number 5 is logged with a fixed access-denied text; any other error keeps its
            ' own description.
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "FindSubFilePermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "FindSubFilePermissions")
            End If
            Exit Sub
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Appends the full paths of ParentDirectory's subdirectories, then of its files; if listing
    ''' files fails, the folders already added remain.
    ''' </summary>
    Private Sub CollectFoldersAndFiles(ByVal ParentDirectory As String, ByRef SubFolderCollection As List(Of String))

        Dim objItem As String
        Dim strFileName As String
        Try
            For Each objItem In Directory.GetDirectories(ParentDirectory)
                SubFolderCollection.Add(objItem)
            Next

            For Each strFileName In Directory.GetFiles(ParentDirectory)
                SubFolderCollection.Add(strFileName)
            Next strFileName


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CollectLevelFolderPathwithfile")

        End Try
    End Sub

    ''' <summary>
    ''' Like GetSubFolderList, but each level holds folders and files. For nLevel = 1 the result is
    ''' the base plus its direct folders and files; for nLevel = 2 it also holds the contents of
    ''' each direct folder.
    ''' </summary>
    Private Sub GetSubFolderFiles(ByVal BaseDirectory As String, ByVal nLevel As Long, ByRef ColArrayResults As List(Of String))

        Dim _ColArrayString As New List(Of String)
        Dim _ColArrayTemp As New List(Of String)
        Dim _ColArrayLevel As List(Of String)
        Dim _ncounter As Integer
        Dim strFilename As String

        Try

            _ColArrayString.Add(BaseDirectory)
            _ColArrayTemp = _ColArrayString
            For _ncounter = 0 To nLevel - 1
                _ColArrayLevel = New List(Of String)
                For Each strFilename In _ColArrayTemp
                    ' Paths that are existing files stay in the result but are not expanded;
                    ' anything else is treated as a folder, and a missing path only logs an error
                    ' inside CollectFoldersAndFiles.
                    If Not File.Exists(strFilename) Then
                        CollectFoldersAndFiles(strFilename, _ColArrayLevel)
                    End If
                Next strFilename
                AppendItems(_ColArrayLevel, _ColArrayString)
                _ColArrayTemp = _ColArrayLevel
            Next _ncounter
            ' As in GetSubFolderList, the caller's list is replaced only when the walk finishes
            ' without an exception.
            ColArrayResults = _ColArrayString
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseSubFolderFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Folder counterpart of ReportFilePermissions with the same controller lookup and credential
    ''' handling, but it reports folder permissions, hands depth 0 to ProcessDirectory, and walks
    ''' folders only for a positive depth.
    ''' </summary>
    Private Sub ReportFolderPermissions(ByVal strBaseDirectory As String, ByVal ItemName As String, _
                                        ByVal blnProcessSubItems As Boolean, ByVal lLevel As Long, ByVal bLevel As Boolean, ByVal DomainName As String)

        Dim DoadconnectionExists As Boolean
        Dim ConnectError As Boolean
        Dim l_bHasPartialConnectionOnly As Boolean
        Dim mCurrentPath As String
        Dim isDynamicConnect As AppDefinitions.ConnectionStatus
        Dim connObj As Object
        Dim psADconnect As Object
        Dim objSubItemsCol As List(Of String) = New List(Of String)
        DoadconnectionExists = False
        psADconnect = Nothing
        connObj = Nothing
        Dim connStatus As Object
        Dim mComputerName As Object = Nothing
        mCurrentPath = String.Empty
        l_bHasPartialConnectionOnly = False
        Dim oInstance As Object
        Dim aryDomains() As String
        Dim connInfo As Object
        Dim strFolderName As String

        Try
            _statusText = ItemName
            SetStausText("", "", "Finding domain controller.Please wait")
            If Not String.IsNullOrEmpty(DomainName) Then
                oInstance = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")
                oInstance.WndHandle = 0
                oInstance.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log")
                oInstance.DBFileName = CurrentPath("Reports")

                aryDomains = DomainName.Split("\"c)

                If aryDomains.Length > 0 _
                    AndAlso Not String.IsNullOrEmpty(aryDomains(0)) Then

                    mCurrentPath = aryDomains(0).Remove(0, 1)
                End If
                AssignedDomainName = DomainName
                _cachedDomainName = String.Empty
                _cachedDomainController = String.Empty
                oInstance.GetDCName(DomainName, strBaseDirectory, AssignedDomainController)
                oInstance = Nothing
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim()

                'If the data manger is not able to find domain controller
                If (AssignedDomainController = String.Empty) Then
                    ' Unlike the file version, the warning is logged only right after a lookup
                    ' that returned no controller.
                    WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "FindSubFolderPermissions")
                End If
            End If

            isDynamicConnect = AppDefinitions.ConnectionStatus.ConMGRConnectionStatusNotConnected 'This value indicates the return value of a connnect to function
            DoadconnectionExists = True 'Initialy we assume a dynamic connection exists

            If IsInteractive = "Y" Then

                If Not String.IsNullOrEmpty(AssignedDomainName) Then
                    ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, _cachedDomainName, _cachedDomainController)
                End If

                'If user user does not have direct read rights..
                If Not HasRights() And String.IsNullOrEmpty(_cachedDomainName) And String.IsNullOrEmpty(_cachedDomainController) Then
                    connStatus = _connectionManager.GetConnectionStatus(AssignedDomainName)
                    connInfo = Nothing
                    'Check if user provided credentials for domain
                    If _connectionManager.GetConnectionObject(AssignedDomainName, connInfo) Then

                        _cachedDomainName = connInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyUserName)
                        _cachedDomainController = connInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyPassword)
                        connInfo = Nothing
                    End If
                    If Not (connStatus = AppDefinitions.ConnectionProperty.ConMGRPropertyLoginCanceled) Then
                        _connectionEstablished = DataAccessHelpers.ConnectToComputer(_connectionManager, AssignedDomainName, AssignedDomainController, "root\cimv2", _cachedDomainName, _cachedDomainController, psADconnect, DoadconnectionExists, MainWindowHandle, isDynamicConnect, ConnectError, mComputerName)
                        If ConnectError Then
                            If _connectionManager.GetConnectionObject(AssignedDomainName, connObj) Then
                                _cachedDomainName = connObj.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyUserName)
                                _cachedDomainController = connObj.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyPassword)
                                connObj = Nothing
                            End If
                        End If
                    End If
                Else
                    _connectionEstablished = True
                End If
            Else
                _hasRights = HasRights()
            End If

            SetStausText(_statusText, _statusText, "")
            ' The base folder is reported first, before any sub-items.
            GetFolderObjectEffectivePermission(strBaseDirectory, _statusText, bLevel)

            If lLevel = 0 Then  'If No Depth given process the directory
                ProcessDirectory(blnProcessSubItems, _statusText, strBaseDirectory, bLevel)
            Else

                ' Folders only, starting from ItemName, so the first entry matches _statusText and
                ' is skipped below.
                GetSubFolderList(ItemName, lLevel, objSubItemsCol)

                For Each strFolderName In objSubItemsCol
                    SetStausText(_statusText, Path.GetFileName(strFolderName), "")
                    If Not String.Equals(strFolderName, _statusText) Then
                        GetFolderObjectEffectivePermission(strBaseDirectory, strFolderName, bLevel)
                    End If
                Next strFolderName
            End If

            Exit Sub
        Catch ex As Exception
            If Err.Number = 5 Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "FindSubFolderPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "FindSubFolderPermissions")
            End If
            Exit Sub
        Finally
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Shows progress in one of two pairs of text controls chosen by _displayMode: "N" uses the
    ''' PowerExport text boxes, any other value the Org controls. Nothing is shown unless both
    ''' controls of the chosen pair exist, and the Boolean result is never assigned, so it is always
    ''' False.
    ''' </summary>
    Public Function SetStausText(ByVal Foldertext As String, ByVal Processingtext As String, ByVal uitext As String) As Boolean
        If _displayMode <> "N" Then
            If (Not _folderReportTextOrg Is Nothing) AndAlso (Not _folderProcessingTextOrg Is Nothing) Then
                ' A non-empty uitext replaces only the report line and leaves the processing line
                ' as it was; otherwise both lines are rewritten with their prefixes, such as
                ' "Current folder: Data".
                If uitext <> "" Then
                    _folderReportTextOrg.Text = uitext
                Else
                    _folderReportTextOrg.Text = ""
                    _folderReportTextOrg.Text = "Current folder: " & Foldertext
                    _folderProcessingTextOrg.Text = ""
                    _folderProcessingTextOrg.Text = "Currently processing: " & Processingtext
                End If
            End If
        Else
            If (Not _folderReportTextBoxPowerExport Is Nothing) AndAlso (Not _folderProcessingTextBoxPowerExport Is Nothing) Then
                If uitext <> "" Then
                    _folderReportTextBoxPowerExport.Text = uitext
                Else
                    _folderReportTextBoxPowerExport.Text = ""
                    _folderReportTextBoxPowerExport.Text = "Current folder: " & Foldertext
                    _folderProcessingTextBoxPowerExport.Text = ""
                    _folderProcessingTextBoxPowerExport.Text = "Currently processing: " & Processingtext
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Forwards strDescription to objProcessingDlg; strOperation is not read and the result is
    ''' never set.
    ''' </summary>
    Private Function UpdateReportDescription(ByVal strDescription As String, ByVal strOperation As String) As Boolean
        objProcessingDlg.SetReportDescription(strDescription)
    End Function

    ''' <summary>
    ''' Returns True only when the sub folder differs from the base and has at least one access
    ''' rule, all of them inherited. The base itself, a folder with no rules, one with any explicit
    ''' rule, or one whose ACL cannot be read all yield False.
    ''' </summary>
    Private Function HasOnlyInheritedRules(ByVal strBasepath As String, ByVal strSubFolderpath As String) As Boolean

        Dim AccessRules As AuthorizationRuleCollection
        Dim FolderAcl As System.Security.AccessControl.DirectorySecurity = Nothing
        AccessRules = Nothing
        Dim bAllInherited As Boolean = False

        Try

            ' The paths are compared case-insensitively with the invariant culture, so "C:\Data"
            ' and "c:\data" count as the same folder and return False.
            If Not String.Equals(strBasepath, strSubFolderpath, StringComparison.InvariantCultureIgnoreCase) Then


                FolderAcl = Directory.GetAccessControl(strSubFolderpath)
                ' Both explicit and inherited rules are read, with identities as
                ' SecurityIdentifier, so no account name lookup is needed.
                AccessRules = FolderAcl.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))

                For Each objDirAR As System.Security.AccessControl.FileSystemAccessRule In AccessRules
                    If objDirAR.IsInherited Then
                        bAllInherited = True
                    Else
                        bAllInherited = False
                        ' Exit Function returns the function's own default value, False, so one
                        ' explicit rule ends the check; the Finally block still runs.
                        Exit Function
                    End If
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckISEqualACl")
        Finally
            FolderAcl = Nothing

            AccessRules = Nothing
        End Try

        Return bAllInherited
    End Function


End Class
