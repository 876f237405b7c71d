' Loads Active Directory domain and computer lists into the application's backing store. That
' store is either an MDB file reached through ADODB or a SQL database whose table names carry a
' "MainDB" prefix. The domain loaders enumerate the domains of a forest and turn each DNS name
' into a NetBIOS name through GetNetBiosDomainName. They then append rows through a recordset
' opened on a query that matches nothing. Forest-connection helpers show the connection dialog,
' test a bind to a domain controller's RootDSE, and copy ForestConnectionTable into a grid. Each
' loader closes its connection and recordset in its Finally block, whether the load succeeded or
' not.
Imports Microsoft.Win32
Imports System.IO
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.DirectoryServices
Imports NTFSManagerCommon.mGlob

Partial Public Class ADConnectionManager

    ''' <summary>
    ''' Picks one domain name, then enumerates and saves its computers only when tblADServers holds
    ''' no rows for that domain, so a stored list is reused on later calls. Returns True once the
    ''' domain name is chosen; exceptions are logged and the flag is returned as it stands.
    ''' </summary>
    Public Shared Function GetADComputersInDomainForCombo(ByVal strDCName As String, ByVal UserName As String, ByVal Password As String, ByVal LocalBinding As Boolean, ByRef ANodeDomain As String, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        Dim colComputerList As Dictionary(Of String, String)
        Dim ABInTree As Boolean = False
        Dim Conn As Object = Nothing, RS As Object = Nothing, RS1 As Object = Nothing
        Dim strTemp As String = Nothing
        Dim nodX As New TreeNode
        Try
            ' ABWithRoot defaults to True, so a caller that omits it and passes a non-Nothing
            ' ANodeDomain gets ANodeDomain; otherwise AStr_DomainName is used, even when it is
            ' empty.
            If ABWithRoot = True And (Not ANodeDomain Is Nothing) Then
                strTemp = ANodeDomain
            Else
                strTemp = AStr_DomainName
            End If
            ' The flag is set before any enumeration, so a failure in the status updates, the
            ' lookup or the save is logged but still returns True; only an exception before this
            ' point returns False.
            ABInTree = True
            Call processupdater.OnProcessStatusUpdate("Enumerating servers....")
            Call processupdater.OnProcessStatusUpdate("Enumerating servers in domain" + Space(1) + strTemp)
            ' SQL tables are named with a "MainDB" prefix, so the query below reads
            ' "[MainDBtblADServers]" for SQL and "[tblADServers]" for MDB, where the prefix stays
            ' empty.
            Dim AStr_Database As String = String.Empty
            If (BackEndDatabase = DatabaseOption.SQL) Then
                AStr_Database = "MainDB"
            End If
            ' Replace doubles each single quote so the name stays inside the SQL literal, for
            ' example O'Neil becomes O''Neil. The second argument is the MDB file path for MDB, or
            ' a connection name built from the machine name for SQL.
            If HasData("Select * from [" & AStr_Database & "tblADServers] where [Domain Name]='" & Replace(strTemp, "'", "''") & "'", IIf(BackEndDatabase = DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) = False Then
                colComputerList = EnumerateComputersTreeNode(strTemp, UserName, Password, LocalBinding)
                ' When isCancelled is set, the enumerated list is not saved, so the server table
                ' stays empty for this domain and the next call enumerates again.
                If isCancelled = False Then
                    Call SaveADComputerListToDB(strTemp, colComputerList)
                End If
            End If
            Call processupdater.OnProcessStatusUpdate("Loading computers...")
        Catch ex As Exception
            ' Err() inside a Catch reflects the caught exception, so its number and description
            ' are what gets logged.
            Call WriteToLog(Err().Number, Err().Description, "mGlob", "GetADComputersInDomainForCombo")
        End Try
        Return ABInTree
    End Function

    ''' <summary>
    ''' Adds each domain of the current forest to tblADDomains when it is not already stored, and
    ''' registers it in ConnectionTable as "Not Connected". A second pass then stores every
    ''' non-empty name held in ConnectionTable that the table still lacks, so entries registered
    ''' earlier from other sources are written too.
    ''' </summary>
    Public Shared Sub LoadADDomainList()
        Dim oDom As DirectoryEntry = New DirectoryEntry
        Dim Conn As Object = Nothing, RS As Object = Nothing
        ' Despite its prefix, lngState is a Boolean holding the open result, and it is handed to
        ' CloseReportDbObjects in Finally.
        Dim lngState As Boolean = 0
        Dim blnOpenRecords As Boolean = False
        Dim strQuery As String = String.Empty, AStr_DataFilePath As String = String.Empty
        Dim drRows() As DataRow
        Try
            Dim strXMLFilePath As String = IO.Path.Combine(CurrentPath("Settings", True), "ConnectionDetails.xml")

            If BackEndDatabase = DatabaseOption.MDB Then
                Conn = CreateObject("ADODB.Connection")
                RS = CreateObject("ADODB.Recordset")
                lngState = OpenConnection(Conn, CurrentPath("NTFSManagerMain.lst", True))
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                ' On the SQL path RS is not created in this method before it is handed to
                ' OpenRecordsetEx.
                lngState = OpenDBConnectionEx(Conn, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If lngState = True Then
                If BackEndDatabase = DatabaseOption.MDB Then
                    ' The condition 1=2 returns no rows but still yields a recordset shaped like
                    ' the table, so AddNew and Update below only append rows. The optimistic lock
                    ' is what allows those updates.
                    blnOpenRecords = OpenRecordSet(RS, "select * from [tblADDomains] where 1=2", Conn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
                ElseIf BackEndDatabase = DatabaseOption.SQL Then
                    blnOpenRecords = OpenRecordsetEx(Conn, RS, "select * from [MainDBtblADDomains] where 1=2")
                End If
                If blnOpenRecords = True Then
                    Dim objForest As DirectoryServices.ActiveDirectory.Forest = DirectoryServices.ActiveDirectory.Forest.GetCurrentForest()
                    Dim objDomCol As DirectoryServices.ActiveDirectory.DomainCollection = objForest.Domains
                    For Each objDom As DirectoryServices.ActiveDirectory.Domain In objDomCol
                        Dim strDomName As String = String.Empty
                        ' Passing empty server, user and password makes GetNetBiosDomainName bind
                        ' to the serverless RootDSE of the current user's domain.
                        strDomName = GetNetBiosDomainName(objDom.Name.ToString(), String.Empty, String.Empty, String.Empty)
                        If BackEndDatabase = DatabaseOption.MDB Then
                            ' The lookup compares against the upper-cased name, while the insert
                            ' below stores the name exactly as returned.
                            strQuery = "Select * from [tblADDomains] where [Domain Name]=" & Quotes(strDomName.ToUpper)
                        Else
                            strQuery = "Select * from [MainDBtblADDomains] where [Domain Name]=" & Quotes(strDomName.ToUpper)
                        End If
                        AStr_DataFilePath = IIf(BackEndDatabase = DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)
                        If HasData(strQuery, AStr_DataFilePath) = False Then
                            ' An empty name is what GetNetBiosDomainName returns when it fails, so
                            ' such domains get no row here.
                            If String.IsNullOrEmpty(strDomName) = False Then
                                RS.Addnew()
                                RS("Domain Name") = strDomName
                                RS.Update()
                            End If
                        End If
                        ' Runs for every domain, stored or not and even with an empty name,
                        ' passing both the NetBIOS name and the DNS name with status "Not
                        ' Connected".
                        SaveInConnectionTableForEnumDomains(strDomName, objDom.Name.ToString(), 0, True, "", True, "Not Connected", "", False)
                    Next
                    ' Setting the primary key requires the existing Domain Name values to be
                    ' unique. Otherwise ADO.NET throws, the Catch logs it, and the second pass is
                    ' skipped.
                    If ConnectionTable.Rows.Count > 0 Then
                        If ConnectionTable.Columns.Contains("Domain Name") Then
                            ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}
                        End If
                        ' Only rows with a non-empty Domain Name are written back.
                        drRows = ConnectionTable.Select("[Domain Name]<>''")
                        For Each row As DataRow In drRows
                            Dim strDomainName As String = row("Domain Name")
                            If BackEndDatabase = DatabaseOption.MDB Then
                                strQuery = "Select * from [tblADDomains] where [Domain Name]=" & Quotes(strDomainName.ToUpper)
                            Else
                                strQuery = "Select * from [MainDBtblADDomains] where [Domain Name]=" & Quotes(strDomainName.ToUpper)
                            End If
                            AStr_DataFilePath = IIf(BackEndDatabase = DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)
                            If HasData(strQuery, AStr_DataFilePath) = False Then
                                If String.IsNullOrEmpty(strDomainName) = False Then
                                    RS.Addnew()
                                    ' This pass stores the name upper-cased, unlike the first
                                    ' loop, which keeps the case returned by the lookup.
                                    RS("Domain Name") = strDomainName.ToUpper
                                    RS.Update()
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err().Number, Err().Description, MODULE_NAME, "LoadADDomainList")
        Finally
            ' Closes the recordset and connection on every path, then drops the references.
            CloseReportDbObjects(Conn, RS, True, lngState)
            If Conn Is Nothing = False Then
                Conn = Nothing
            End If
            If RS Is Nothing = False Then
                RS = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same path as LoadADDomainList but also fills the Forest Name column, and it
    ''' compares names without upper-casing. Instead of touching ConnectionTable, it calls
    ''' GetConnectedForestEntries after the loop.
    ''' </summary>
    Public Shared Sub LoadADDomainList_te()
        Dim oDom As DirectoryEntry = New DirectoryEntry
        Dim Conn As Object = Nothing, RS As Object = Nothing
        Dim lngState As Boolean = 0
        Dim blnOpenRecords As Boolean = False
        Dim strQuery As String = String.Empty
        Try
            If BackEndDatabase = DatabaseOption.MDB Then
                Conn = CreateObject("ADODB.Connection")
                RS = CreateObject("ADODB.Recordset")
                lngState = OpenConnection(Conn, CurrentPath("NTFSManagerMain.lst", True))
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                lngState = OpenDBConnectionEx(Conn, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If lngState = True Then
                If BackEndDatabase = DatabaseOption.MDB Then
                    blnOpenRecords = OpenRecordSet(RS, "select * from [tblADDomains] where 1=2", Conn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
                ElseIf BackEndDatabase = DatabaseOption.SQL Then
                    blnOpenRecords = OpenRecordsetEx(Conn, RS, "select * from [MainDBtblADDomains] where 1=2")
                End If
                If blnOpenRecords = True Then
                    Dim objForest As DirectoryServices.ActiveDirectory.Forest = DirectoryServices.ActiveDirectory.Forest.GetCurrentForest()
                    Dim objDomCol As DirectoryServices.ActiveDirectory.DomainCollection = objForest.Domains
                    For Each objDom As DirectoryServices.ActiveDirectory.Domain In objDomCol
                        Dim strDomName As String = String.Empty
                        strDomName = GetNetBiosDomainName(objDom.Name.ToString(), String.Empty, String.Empty, String.Empty)
                        If BackEndDatabase = DatabaseOption.MDB Then
                            strQuery = "Select * from [tblADDomains] where [Domain Name]=" & Quotes(strDomName)
                        Else
                            strQuery = "Select * from [MainDBtblADDomains] where [Domain Name]=" & Quotes(strDomName)
                        End If
                        ' The existence check uses the name as returned, so a stored upper-case
                        ' row matches a mixed-case lookup only if the database compares text
                        ' without case.
                        If HasData(strQuery, IIf(BackEndDatabase = DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) = False Then
                            If String.IsNullOrEmpty(strDomName) = False Then
                                RS.Addnew()
                                RS("Domain Name") = strDomName
                                ' Forest Name receives the domain's own DNS name from objDom.Name.
                                RS("Forest Name") = objDom.Name.ToString()
                                RS.Update()
                            End If
                        End If
                    Next
                    ' Reached only when the recordset opened, so a failed open also skips
                    ' GetConnectedForestEntries.
                    Call ADConnectionManager.GetConnectedForestEntries()
                End If
            End If
        Catch ex As Exception
            ' Errors here are logged under the procedure name LoadADDomainList, the same name the
            ' method above uses.
            Call WriteToLog(Err().Number, Err().Description, MODULE_NAME, "LoadADDomainList")
        Finally
            CloseReportDbObjects(Conn, RS, True, lngState)
            If Conn Is Nothing = False Then
                Conn = Nothing
            End If
            If RS Is Nothing = False Then
                RS = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Optionally runs the table clean-up first, then enumerates the forest reached through
    ''' strDcName, or the current forest when strDcName is empty. There is no existence check, so
    ''' every non-empty NetBIOS name is appended; with blnCleanUp False, a repeated call appends the
    ''' same domains again.
    ''' </summary>
    Public Shared Sub GetADDomainListUsingContext(ByVal blnCleanUp As Boolean, ByVal blnIsCurrentDomain As Boolean, ByVal strDcName As String, ByVal UserName As String, ByVal Password As String)
        Dim oDom As DirectoryEntry = New DirectoryEntry
        Dim Conn As Object = Nothing, RS As Object = Nothing
        Dim lngState As Boolean = 0
        Dim blnOpenRecords As Boolean = False
        Try
            ' Zap or ZapSQLTable runs on the domain table before this method opens its own
            ' connection.
            If blnCleanUp = True Then
                If BackEndDatabase = DatabaseOption.MDB Then
                    Zap("tblADDomains", CurrentPath("NTFSManagerMain.lst", True), "")
                Else
                    ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                End If
            End If
            If BackEndDatabase = DatabaseOption.MDB Then
                Conn = CreateObject("ADODB.Connection")
                RS = CreateObject("ADODB.Recordset")
                lngState = OpenConnection(Conn, CurrentPath("NTFSManagerMain.lst", True))
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                lngState = OpenDBConnectionEx(Conn, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If lngState = True Then
                If BackEndDatabase = DatabaseOption.MDB Then
                    blnOpenRecords = OpenRecordSet(RS, "select * from [tblADDomains] where 1=2", Conn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
                ElseIf BackEndDatabase = DatabaseOption.SQL Then
                    blnOpenRecords = OpenRecordsetEx(Conn, RS, "select * from [MainDBtblADDomains] where 1=2")
                End If
                If blnOpenRecords = True Then
                    Dim objForest As DirectoryServices.ActiveDirectory.Forest = Nothing
                    If Not String.IsNullOrEmpty(strDcName) Then
                        ' Credentials are used only when both user name and password are
                        ' non-empty; otherwise the DirectoryContext uses the current security
                        ' context.
                        If (Not String.IsNullOrEmpty(UserName)) AndAlso (Not String.IsNullOrEmpty(Password)) Then
                            ' The DirectoryServer context type makes strDcName name one server,
                            ' and GetForest returns the forest that server belongs to.
                            Dim ctx As New DirectoryServices.ActiveDirectory.DirectoryContext(DirectoryServices.ActiveDirectory.DirectoryContextType.DirectoryServer, strDcName, UserName, Password)
                            objForest = DirectoryServices.ActiveDirectory.Forest.GetForest(ctx)
                        Else
                            Dim ctx As New DirectoryServices.ActiveDirectory.DirectoryContext(DirectoryServices.ActiveDirectory.DirectoryContextType.DirectoryServer, strDcName)
                            objForest = DirectoryServices.ActiveDirectory.Forest.GetForest(ctx)
                        End If
                    Else
                        objForest = DirectoryServices.ActiveDirectory.Forest.GetCurrentForest()
                    End If
                    Dim objDomCol As DirectoryServices.ActiveDirectory.DomainCollection = objForest.Domains
                    For Each objDom As DirectoryServices.ActiveDirectory.Domain In objDomCol
                        Dim strDomName As String = String.Empty
                        ' strDcName is passed as the forest name, so GetNetBiosDomainName looks up
                        ' the PDC for that name and binds there with the same credentials.
                        strDomName = GetNetBiosDomainName(objDom.Name.ToString(), strDcName, UserName, Password)
                        If String.IsNullOrEmpty(strDomName) = False Then
                            RS.Addnew()
                            RS("Domain Name") = strDomName
                            RS("Forest Name") = objDom.Name.ToString()
                            RS.Update()
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err().Number, Err().Description, MODULE_NAME, "GetADDomainListUsingContext")
        Finally
            CloseReportDbObjects(Conn, RS, True, lngState)
            If Conn Is Nothing = False Then
                Conn = Nothing
            End If
            If RS Is Nothing = False Then
                RS = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the configuration naming context from RootDSE and searches the Partitions container
    ''' for the crossRef whose dnsRoot equals dnsDomainName. It returns that crossRef's netBIOSName;
    ''' for example, a match carrying netBIOSName SALES returns SALES. When nothing matches it
    ''' returns dnsDomainName unchanged, and on any exception it returns an empty string after
    ''' showing and logging the error.
    ''' </summary>
    Public Shared Function GetNetBiosDomainName(ByVal dnsDomainName As String, ByVal strForestName As String, ByVal UserName As String, ByVal Password As String, Optional ByVal ParentWindow As System.Windows.Forms.IWin32Window = Nothing) As String
        Dim Domain As String = String.Empty
        Dim Rootdse As DirectoryEntry = Nothing
        Dim strConfigurationContext As String = String.Empty
        Dim searcher As DirectorySearcher = Nothing
        Dim entry As DirectoryEntry = Nothing
        Dim DCName As String = String.Empty
        Dim result As SearchResult
        Try
            ' Without a forest name, DCName stays empty and every bind below is serverless.
            If Not String.IsNullOrEmpty(strForestName) Then
                Dim ADRootDomainName As String = strForestName
                Dim AB_RPCServerIsUP As Boolean = False
                DCName = GetPDCName(ADRootDomainName, AB_RPCServerIsUP)
                If String.IsNullOrEmpty(DCName) = False Then
                    ' Strips the leading backslashes so "\\DC01" becomes "DC01", which fits in the
                    ' LDAP path.
                    DCName = DCName.Replace("\\", "").Trim()
                End If
            End If
            If Not String.IsNullOrEmpty(DCName) Then
                If (Not String.IsNullOrEmpty(UserName)) AndAlso (Not String.IsNullOrEmpty(Password)) Then
                    ' ServerBind tells ADSI the path names a specific server. Credentials are used
                    ' only when both the user name and the password are non-empty.
                    Rootdse = New DirectoryEntry("LDAP://" & DCName & "/RootDSE", UserName, Password, AuthenticationTypes.Secure Or AuthenticationTypes.ServerBind)
                Else
                    Rootdse = New DirectoryEntry("LDAP://" & DCName & "/RootDSE")
                End If
            Else
                Rootdse = New DirectoryEntry("LDAP://RootDSE")
            End If

            '' Search for the Netbios Domain name under the Partitions section in the config context
            strConfigurationContext = Rootdse.Properties("configurationNamingContext")(0).ToString()
            ' The Partitions entry follows the same server and credential choice as RootDSE, but
            ' it is built without the explicit authentication flags.
            If Not String.IsNullOrEmpty(DCName) Then
                If (Not String.IsNullOrEmpty(UserName)) AndAlso (Not String.IsNullOrEmpty(Password)) Then
                    entry = New DirectoryEntry("LDAP://" & DCName & "/cn=Partitions," & strConfigurationContext, UserName, Password)
                Else
                    entry = New DirectoryEntry("LDAP://" & DCName & "/cn=Partitions," & strConfigurationContext)
                End If
            Else
                entry = New DirectoryEntry("LDAP://cn=Partitions," & strConfigurationContext)
            End If

            searcher = New DirectorySearcher(entry)
            ' Cross-reference objects are direct children of the Partitions container, so one
            ' level is enough.
            searcher.SearchScope = DirectoryServices.SearchScope.OneLevel
            searcher.PropertiesToLoad.Add("netbiosname")
            ' The netBIOSName=* term keeps only crossRefs that carry a NetBIOS name. dnsDomainName
            ' is inserted into the filter unchanged.
            searcher.Filter = "(&(objectcategory=Crossref)(dnsRoot=" & dnsDomainName & ")(netBIOSName=*))"
            result = searcher.FindOne()
            If Not result Is Nothing Then
                ' Takes the first value of the first match only.
                Domain = result.Properties("netbiosname")(0).ToString()
            Else
                Domain = dnsDomainName
            End If
        Catch ex As Exception
            ' The message box appears even when a bulk loader is the caller; ParentWindow, when
            ' given, becomes its owner.
            If ParentWindow Is Nothing = False Then
                MessageBox.Show(ParentWindow, ex.Message, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(ex.Message, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Call WriteToLog(Err().Number, Err().Description, MODULE_NAME, "GetNetbiosDomainName")
        Finally
            ' Disposes the searcher, then the Partitions entry, then RootDSE, on every path.
            If searcher IsNot Nothing Then searcher.Dispose()
            If entry IsNot Nothing Then entry.Dispose()
            If Rootdse IsNot Nothing Then Rootdse.Dispose()
        End Try
        ' Domain stays empty only when an exception occurred before either assignment.
        Return Domain
    End Function

    ''' <summary>
    ''' Shows the forest dialog in Create mode and refreshes the grid from ForestConnectionTable
    ''' only when the dialog returns OK.
    ''' </summary>
    Public Shared Sub MakeNewForestConnection(ByVal dgGrid As DataGridView)
        Dim frmObj As frmForestEnumeration
        Try
            frmObj = New frmForestEnumeration()
            frmObj.OperationMode = frmForestEnumeration.Mode.Create
            If frmObj.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Call LoadExistingForestConnection(dgGrid)
            End If
        Catch ex As Exception
            Call WriteToLog(Err().Number, Err().Description, MODULE_NAME, "MakeNewForestConnection")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from ForestConnectionTable rows that have a non-empty DC Name, and clears
    ''' the grid when the table is empty.
    ''' </summary>
    Public Shared Sub LoadExistingForestConnection(ByRef dgStore As DataGridView)
        Dim drRows() As DataRow
        Try
            If ForestConnectionTable.Rows.Count > 0 Then
                Dim intRowIndex As Integer = 0
                ' Clearing first lets intRowIndex start at 0 and match the row that each Rows.Add
                ' call appends.
                dgStore.Rows.Clear()
                drRows = ForestConnectionTable.Select("[DC Name]<>" & Quotes(""))
                intRowIndex = 0
                For Each dRow As DataRow In drRows
                    dgStore.Rows.Add()
                    dgStore.Rows(intRowIndex).Cells("forestDCName").Value = dRow("DC Name").ToString()
                    dgStore.Rows(intRowIndex).Cells("forestUserName").Value = dRow("User Name").ToString()
                    Dim strPassWord As String = String.Empty
                    ' strPassWord starts empty and is handed to SetPassWordChar with the user and
                    ' DC name. Whatever it holds afterwards goes into the password cell.
                    Call SetPassWordChar(dRow("User Name").ToString(), strPassWord, dRow("DC Name").ToString())
                    dgStore.Rows(intRowIndex).Cells("forestPassword").Value = strPassWord
                    dgStore.Rows(intRowIndex).Cells("forestConnectionStatus").Value = dRow("Connection Status").ToString()
                    ' Only the exact, case-sensitive text "Connected" turns the status green; any
                    ' other value, including an empty one, is shown in red.
                    If String.Equals(dRow("Connection Status").ToString(), "Connected") = True Then
                        dgStore.Rows(intRowIndex).Cells("forestConnectionStatus").Style.ForeColor = Color.Green
                    Else
                        dgStore.Rows(intRowIndex).Cells("forestConnectionStatus").Style.ForeColor = Color.Red
                    End If
                    intRowIndex = intRowIndex + 1
                Next
                dgStore.Refresh()
            Else
                dgStore.Rows.Clear()
            End If
        Catch ex As Exception
            Call WriteToLog(Err().Number, Err().Description, MODULE_NAME, "LoadExistingForestConnection")
        Finally
            drRows = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Tests a bind to a RootDSE and returns True when the entry yields a non-empty Guid. Errors
    ''' are reported in a message box owned by ParentWindow when given, logged, and returned as
    ''' False.
    ''' </summary>
    Public Shared Function MakeForestBinding(ByVal strDCName As String, ByVal Username As String, ByVal Password As String, Optional ByVal IsLocal As Boolean = False, Optional ByVal ParentWindow As System.Windows.Forms.IWin32Window = Nothing) As Boolean
        Dim oDom As DirectoryEntry
        MakeForestBinding = False
        Try
            If IsLocal = False Then
                If (String.IsNullOrEmpty(strDCName) = False) Then
                    ' Credentials are used only when both are non-empty; otherwise the bind uses
                    ' the current user.
                    If (Not String.IsNullOrEmpty(Username)) AndAlso (Not String.IsNullOrEmpty(Password)) Then
                        oDom = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE", Username, Password, AuthenticationTypes.Secure Or AuthenticationTypes.ServerBind)
                    Else
                        oDom = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE")
                    End If
                Else
                    ' With no DC name, the serverless RootDSE of the current user's domain is
                    ' used.
                    oDom = New DirectoryEntry("LDAP://RootDSE")
                End If
            Else
                ' A local binding ignores Username and Password and always uses strDCName in the
                ' path.
                oDom = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE")
            End If
            If (oDom Is Nothing = False) Then
                ' Creating a DirectoryEntry does not contact the server; reading Guid forces the
                ' bind, so bad names or credentials surface here as exceptions.
                If (oDom.Guid.ToString() Is Nothing = False) Then
                    If (Not String.IsNullOrEmpty(oDom.Guid.ToString())) Then
                        MakeForestBinding = True
                    End If
                End If
            End If
        Catch ex As Exception
            If Err().Number = -2147467259 Then  ''The specified domain does not exist. Specify a valid domain name.
                If ParentWindow Is Nothing = False Then
                    MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            ElseIf Err().Number = -2147023677 Then ''Logon failure : unknown username or bad password. 
                If ParentWindow Is Nothing = False Then
                    MessageBox.Show(ParentWindow, "Logon failure : unknown username or bad password", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Logon failure : unknown username or bad password", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                If ParentWindow Is Nothing = False Then
                    MessageBox.Show(ParentWindow, ex.Message, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(ex.Message, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
            ' The log entry includes the DC name, so failures against different servers can be
            ' told apart.
            Call WriteToLog(Err().Number, Err().Description, MODULE_NAME, "MakeForestBinding for DC=" & strDCName)
            ' Restated here so the caller receives False whichever message branch was taken.
            MakeForestBinding = False
        End Try
    End Function
End Class
