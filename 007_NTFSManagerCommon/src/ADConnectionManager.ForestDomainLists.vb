' Lists the domains of an Active Directory forest, found through a domain controller, a forest
' name or the current forest, as a map from each domain's NetBIOS name to the forest name. It also
' checks that a domain's primary controller can be bound, filters stored profiles by domain, fills
' a TreeView from a cached domain table and appends host names to a table. The database methods
' read the shared BackEndDatabase setting to choose between ADODB calls on an Access file and the
' SQL helper calls, and open and close connection and recordset in matching pairs. Errors go to
' WriteToLog; the interactive methods also show them in a message box owned by the optional
' ParentWindow. The two trailing classes are plain property holders for report settings and share
' folders.
Imports Microsoft.Win32
Imports System
Imports System.Data
Imports System.IO.Directory
Imports System.Linq
Imports CProgress
Imports System.Xml.Serialization

Imports System.Data.DataRow
Imports System.Data.DataColumn
Imports System.DirectoryServices.ActiveDirectory

Imports NTFSManagerCommon.General
Imports System.ComponentModel
Imports NTFSManagerCommon.SupportedVersion
Imports System.Runtime.InteropServices
Imports System.Net.NetworkInformation
Imports System.DirectoryServices

Imports Pelvera.Win32
Imports Pelvera.Win32.Advapi32
Imports Pelvera.Win32.Kernel32
Imports System.Data.SqlClient
Imports Pelvera.Win32.Advapi32.WinNetApi32
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary
Imports Pelvera.Win32.Advapi32.WinNetApi32.DllConstants
Imports Pelvera.Win32.Advapi32.WinSecurity
Imports System.Security.Principal
Imports Pelvera.Win32.Advapi32.WinNTStructures.Flags
Imports System.Text.Encoding

Partial Public Class ADConnectionManager

    ''' <summary>
    ''' Returns a dictionary keyed by NetBIOS domain name whose value is the forest name, for every
    ''' domain that reports a non-empty NetBIOS name. When strDcName is given, the forest is located
    ''' through that server; otherwise the forest of the current domain is used. If GetForest fails,
    ''' the result is empty; if a later domain fails, the entries gathered before it are returned.
    ''' </summary>
    Public Shared Function GetADDomainListFromForest(ByVal blnIsCurrentDomain As Boolean, ByVal strDcName As String, ByVal UserName As String, ByVal Password As String, Optional ByVal ParentWindow As System.Windows.Forms.IWin32Window = Nothing) As Dictionary(Of String, String)

        Dim dcDomains As New Dictionary(Of String, String)
        Dim entForest As System.DirectoryServices.DirectoryEntry = New System.DirectoryServices.DirectoryEntry()
        Dim objDomains As System.DirectoryServices.ActiveDirectory.DomainCollection
        Dim objChildDomainsMain As System.DirectoryServices.ActiveDirectory.Domain
        Dim objChildDomain As System.DirectoryServices.ActiveDirectory.Domain

        Dim objDirectoryContext As Object = Nothing
        Dim objDomainTrusts As Object = Nothing
        Dim blnCanConnect As Boolean = False
        Dim objForest As System.DirectoryServices.ActiveDirectory.Forest
        Dim bIsForestContext As Boolean = False

        Try
            If (Not String.IsNullOrEmpty(strDcName)) Then
                Dim objDcContext As System.DirectoryServices.ActiveDirectory.DirectoryContext
                ' Credentials are used only when both user name and password are non-empty; with
                ' either one missing, the bind runs as the calling process's identity.
                If (Not String.IsNullOrEmpty(UserName) AndAlso (Not String.IsNullOrEmpty(Password))) Then
                    objDcContext = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.DirectoryServer, strDcName, UserName, Password)
                Else
                    objDcContext = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.DirectoryServer, strDcName)
                End If
                ' GetForest contacts the named server, so an unreachable server or rejected
                ' credentials throw here and go to the Catch with nothing added.
                objForest = System.DirectoryServices.ActiveDirectory.Forest.GetForest(objDcContext)
            Else
                'Get the forest of the current domain
                objForest = System.DirectoryServices.ActiveDirectory.Forest.GetCurrentForest()
            End If

            'Get the domains from the forest
            objDomains = objForest.Domains
            'Loop through each domain in the forest and add its NetBIOS name
            For Each objChildDomain In objDomains
                Dim strNetBiosDomainName As String = String.Empty
                ' The NetBIOS lookup for each domain goes through the same server and credentials
                ' that located the forest, with no parent window passed on.
                strNetBiosDomainName = GetNetBiosDomainName(objChildDomain.Name.ToString(), strDcName, UserName, Password, Nothing)
                ' Duplicate NetBIOS names keep the first entry. Example: forest F with domains A
                ' and B whose NetBIOS names are NA and NB gives {NA: F, NB: F}.
                If (Not String.IsNullOrEmpty(strNetBiosDomainName)) Then
                    If (Not dcDomains.ContainsKey(strNetBiosDomainName)) Then
                        dcDomains.Add(strNetBiosDomainName, objForest.Name)
                    End If
                End If
            Next
        Catch Excep As Exception
            If (ParentWindow IsNot Nothing) Then
                ' In a Visual Basic Catch block, Err holds the caught exception, so
                ' Err.Description is that exception's message; the partial dictionary is still
                ' returned after the box is closed.
                MessageBox.Show(ParentWindow, Microsoft.VisualBasic.Err.Description, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(Microsoft.VisualBasic.Err.Description, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            WriteToLog(Microsoft.VisualBasic.Err.Number, Microsoft.VisualBasic.Err.Description, MODULE_NAME, "GetADDomainListFromForest")
        Finally
            ' These locals are never assigned in the Try, so the Finally only clears local
            ' references and releases no directory objects.
            If (objDirectoryContext IsNot Nothing) Then
                objDirectoryContext = Nothing
            End If
            If (objDomainTrusts IsNot Nothing) Then
                objDomainTrusts = Nothing
            End If
        End Try
        Return dcDomains
    End Function

    ''' <summary>
    ''' Returns True on every call, because the Try body holds no statement that can throw.
    ''' </summary>
    Public Shared Function EnumerateDomainUsingForestName() As Boolean
        Dim blnResult As Boolean = False
        Try
            blnResult = True
            Return blnResult
        Catch ex As Exception
            WriteToLog(Microsoft.VisualBasic.Err.Number, Microsoft.VisualBasic.Err.Description, MODULE_NAME, "EnumerateDomainsUsingForestName")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the full profile strings, not passwords, whose text before the first backslash
    ''' equals strDomainName ignoring case. Example: profiles "DOM\admin" and "OTHER\x" with
    ''' strDomainName "dom" return only "DOM\admin". If ProfileManagment.GetProfiles throws, the
    ''' empty list is logged and returned.
    ''' </summary>
    Public Shared Function GetStoredPasswordsForDomain(ByVal strDomainName As String) As List(Of String)
        Dim strReturnProfileListDomain As New List(Of String)
        Dim strProfileList As New List(Of String)
        Dim strProfileFromReg As String = String.Empty

        Try
            'Get list of all the profiles.
            strProfileList = ProfileManagment.GetProfiles()

            'Loop through all the profiles and find those that correspond to the specified domain.
            For Each strProfile As String In strProfileList
                ' Profiles without a backslash carry no domain part and are never returned.
                If (strProfile.Contains("\")) Then
                    Dim strArray As String() = strProfile.Split("\".ToCharArray(), 2, StringSplitOptions.RemoveEmptyEntries)
                    If ((strArray IsNot Nothing) And strArray.Length > 0) Then
                        strProfileFromReg = strArray(0).ToString()
                        If (String.Equals(strProfileFromReg, strDomainName, StringComparison.InvariantCultureIgnoreCase)) Then
                            strReturnProfileListDomain.Add(strProfile)
                        End If
                    End If
                End If
            Next

        Catch Excep As Exception
            WriteToLog(Microsoft.VisualBasic.Err.Number, Microsoft.VisualBasic.Err.Description, MODULE_NAME, "GetStoredPasswordsForDomain")
            Return strReturnProfileListDomain
        End Try
        Return strReturnProfileListDomain
    End Function

    ''' <summary>
    ''' Same result shape as GetADDomainListFromForest, but the forest is located by its name
    ''' through a Forest context instead of through a domain controller. Failures are only logged,
    ''' with no message box, and the dictionary built so far is returned.
    ''' </summary>
    Public Shared Function GetADDomainListUsingForestName(ByVal strDCName As String, ByVal blnIsCurrentDomain As Boolean, ByVal strForestName As String, ByVal UserName As String, _
    ByVal Password As String, ByVal IsLogonContext As Boolean, Optional ByVal ParentWindow As System.Windows.Forms.IWin32Window = Nothing) As Dictionary(Of String, String)
        Dim dcDomains As New Dictionary(Of String, String)
        Dim entForest As System.DirectoryServices.DirectoryEntry = New System.DirectoryServices.DirectoryEntry()
        Dim childDomains As System.DirectoryServices.ActiveDirectory.DomainCollection
        Dim objChildDomainsMain As System.DirectoryServices.ActiveDirectory.Domain
        Dim objChildDomain As System.DirectoryServices.ActiveDirectory.Domain

        Dim objDirectoryContext As Object = Nothing
        Dim objDomainTrusts As Object = Nothing
        Dim blnCanConnect As Boolean = False
        Dim objForest As System.DirectoryServices.ActiveDirectory.Forest
        Dim bIsForestContext As Boolean = False

        Try
            If (Not String.IsNullOrEmpty(strForestName)) Then
                Dim objDirectoryContextt As System.DirectoryServices.ActiveDirectory.DirectoryContext
                If (Not String.IsNullOrEmpty(UserName) AndAlso (Not String.IsNullOrEmpty(Password))) Then
                    ' A Forest context resolves the forest from its DNS name. As above, the given
                    ' credentials are used only when both are non-empty.
                    objDirectoryContextt = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.Forest, strForestName, UserName, Password)
                Else
                    objDirectoryContextt = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.Forest, strForestName)
                End If
                objForest = System.DirectoryServices.ActiveDirectory.Forest.GetForest(objDirectoryContextt)
            Else
                'Get the forest of the current domain
                objForest = System.DirectoryServices.ActiveDirectory.Forest.GetCurrentForest()
            End If

            'Get the domains from the forest
            childDomains = objForest.Domains
            'Loop through each domain in the forest and add its NetBIOS name
            For Each objChildDomain In childDomains
                Dim strNetBiosDomainName As String = String.Empty
                objChildDomainsMain = objChildDomain
                ' The forest name is passed as the server argument for each NetBIOS lookup, and
                ' ParentWindow is forwarded so the helper can own any dialog it shows.
                strNetBiosDomainName = GetNetBiosDomainName(objChildDomain.Name.ToString(), strForestName, UserName, Password, ParentWindow)
                If (Not String.IsNullOrEmpty(strNetBiosDomainName)) Then
                    ' The first domain to produce a given NetBIOS name keeps the key, and an empty
                    ' name is skipped.
                    If (Not dcDomains.ContainsKey(strNetBiosDomainName)) Then
                        dcDomains.Add(strNetBiosDomainName, objForest.Name)
                    End If
                End If
            Next
        Catch Excep As Exception
            WriteToLog(Microsoft.VisualBasic.Err.Number, Microsoft.VisualBasic.Err.Description, MODULE_NAME, "GetADDomainListUsingForestName")
        Finally
            If (objDirectoryContext IsNot Nothing) Then
                objDirectoryContext = Nothing
            End If
            If (objDomainTrusts IsNot Nothing) Then
                objDomainTrusts = Nothing
            End If
        End Try
        Return dcDomains
    End Function

    ''' <summary>
    ''' Returns True only when the domain's primary controller binds over LDAP and its forest can be
    ''' read. The forest name is then written to strCuurentForestName. With IsLocal True, both binds
    ''' use the current process identity and ignore Username and Password. Every failure shows a
    ''' message box and returns False.
    ''' </summary>
    Public Shared Function MakeBindingWithoutDCName(ByVal strDomainName As String, ByVal Username As String, ByVal Password As String, Optional ByVal IsLocal As Boolean = False, Optional ByVal ParentWindow As System.Windows.Forms.IWin32Window = Nothing, Optional ByRef strCuurentForestName As String = Nothing) As Boolean
        Dim blnResult As Boolean = False
        Dim Srchent As System.DirectoryServices.DirectoryEntry = Nothing
        Dim strDomainControllerName As String = String.Empty
        Dim objDirectoryContext As System.DirectoryServices.ActiveDirectory.DirectoryContext
        Dim objForest As System.DirectoryServices.ActiveDirectory.Forest

        Try
            'Get the domain controller name of the domain.
            If (String.IsNullOrEmpty(strDomainControllerName)) Then
                strDomainControllerName = GetPDCName(strDomainName, False)
                If (Not String.IsNullOrEmpty(strDomainControllerName)) Then
                    ' Every "\\" pair is removed, so "\\DC01" becomes "DC01". The LDAP path and
                    ' the DirectoryServer context both need the bare host name.
                    strDomainControllerName = strDomainControllerName.Replace("\\", "").Trim()
                End If
            End If

            ' When no controller is found, a message is shown and False is returned; the Finally
            ' still runs but has no entry to dispose.
            If (String.IsNullOrEmpty(strDomainControllerName)) Then
                If (ParentWindow IsNot Nothing) Then
                    MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Return False
            End If

            If IsLocal = False Then
                If (Not String.IsNullOrEmpty(strDomainControllerName)) Then
                    ' The path names only the server, so the bind goes to whatever that server's
                    ' LDAP root exposes, with the given credentials.
                    Srchent = New System.DirectoryServices.DirectoryEntry("LDAP://" & strDomainControllerName, Username, Password)
                End If
            Else
                If (Not String.IsNullOrEmpty(strDomainControllerName)) Then
                    Srchent = New System.DirectoryServices.DirectoryEntry("LDAP://" & strDomainControllerName)
                End If
            End If

            If Srchent IsNot Nothing Then
                ' DirectoryEntry binds lazily, so reading Guid forces the bind. A bad password or
                ' an unreachable server throws here and is handled by the Catch.
                If Srchent.Guid.ToString() IsNot Nothing Then
                    If Not String.IsNullOrEmpty(Srchent.Guid.ToString()) Then
                        Dim objDCContext As System.DirectoryServices.ActiveDirectory.DirectoryContext

                        If IsLocal = False Then
                            'All Info Filled with DC name
                            objDCContext = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.DirectoryServer, strDomainControllerName, Username, Password)
                        Else
                            'Set As Local User 
                            objDCContext = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.DirectoryServer, strDomainControllerName)
                        End If
                        ' A second connection, through the ActiveDirectory API, reads the forest
                        ' from the same controller. The name is copied out before the result is
                        ' set to True.
                        objForest = System.DirectoryServices.ActiveDirectory.Forest.GetForest(objDCContext)
                        strCuurentForestName = objForest.Name
                        blnResult = True
                    End If
                End If
            End If
        Catch ex As Exception
            ' Err.Number carries the exception's error code here. The first code gets the
            ' domain-not-found message, the second the logon-failure message, and anything else
            ' the exception text.
            If Microsoft.VisualBasic.Err.Number = -2147467259 Then
                If (ParentWindow IsNot Nothing) Then
                    MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            ElseIf Microsoft.VisualBasic.Err.Number = -2147023677 Then
                If (ParentWindow IsNot Nothing) Then
                    MessageBox.Show(ParentWindow, "Logon failure : unknown username or bad password", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Logon failure : unknown username or bad password", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                ' After a logon failure, any network connection to \\DC is cancelled with force
                ' set to True. The True argument closes it even when files are open, so a later
                ' attempt with other credentials does not reuse an existing session.
                If (Not String.IsNullOrEmpty(strDomainControllerName)) Then
                    Dim strExistingDomainControllerName As String = String.Empty
                    strExistingDomainControllerName = strDomainControllerName
                    If (Not String.IsNullOrEmpty(strExistingDomainControllerName)) Then
                        Dim userDC As String = "\\" + strExistingDomainControllerName
                        ' The cancel result is written to blnResult, but the assignment to False
                        ' after the log replaces it, so this path still returns False.
                        blnResult = (WNetCancelConnection2(userDC, 0, True) <> 0)
                    End If
                End If
            Else
                If (ParentWindow IsNot Nothing) Then
                    MessageBox.Show(ParentWindow, ex.Message, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(ex.Message, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
            ' The log entry includes the domain name, so failures for different domains can be
            ' told apart.
            WriteToLog(Microsoft.VisualBasic.Err.Number, Microsoft.VisualBasic.Err.Description, MODULE_NAME, "MakeBindingWithoutDCName for domain=" + strDomainName)
            blnResult = False
        Finally
            If Srchent IsNot Nothing Then
                ' The LDAP entry is disposed on every path, whether or not the bind succeeded.
                Srchent.Dispose()
            End If
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Fills strUserName first and then strPassword. The order matters, because the second helper
    ''' receives the user name the first one just set. The relative-domain flag filled by the first
    ''' helper is not passed back to the caller. On an exception, both ByRef values keep whatever
    ''' was set before it.
    ''' </summary>
    Public Shared Sub GetUserNamePasswordForDomain(ByVal strDomainName As String, ByRef strUserName As String, ByRef strPassword As String)
        Dim blnIsRelativeDomain As Boolean = False
        Try

            'Check if the domain is a relative domain or not.
            FindUserNameFromConnectionTable(strDomainName, strUserName, blnIsRelativeDomain)

            'Get the stored password for the relative domain.
            FindCredentailsOfConnectionManager(strDomainName, strUserName, strPassword)

        Catch ex As Exception
            WriteToLog(Microsoft.VisualBasic.Err.Number, Microsoft.VisualBasic.Err.Description, MODULE_NAME, "GetUserNamePasswordForDomain")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a "Domains" group node and one child per row of the cached domain table to ATree. The
    ''' group goes under the first root node when ABWithRoot is set, or at the top level otherwise.
    ''' The result is set to True at the start and never changed, so the error path also returns
    ''' True. Errors jump to L1, which logs them and resumes at L0 for cleanup.
    ''' </summary>
    Public Shared Function GetADDomainsEXWithSeperator(ByRef ATree As System.Windows.Forms.TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
        'Add From Database
        On Error GoTo L1
        Dim ADOCon As Object
        Dim ADORs As Object
        Dim BOK As Boolean

        ADOCon = Nothing
        ADORs = Nothing

        Dim Node1, Node2 As New TreeNode

        BOK = False
        Dim BTemp As Boolean = False

        GetADDomainsEXWithSeperator = True

        ' A forced call empties the cached domain and server tables of whichever back end is
        ' active before the list is reloaded.
        If ABForced Then
            If BackEndDatabase = DatabaseOption.MDB Then
                Zap("tblADDomains", CurrentPath("NTFSManagerMain.lst", True), "")
                Zap("tblADServers", CurrentPath("NTFSManagerMain.lst", True), "")
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                ' The SQL catalog name is a fixed prefix, a hyphen and the local machine name, so
                ' each machine has its own catalog.
                ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityManager" & "-" & My.Computer.Name, "")
                ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityManager" & "-" & My.Computer.Name, "")
            End If

        End If
        Dim StrTableExt As Object

        StrTableExt = ""
        ' SQL table names carry the "MainDB" prefix, so the query below reads
        ' [MainDBtblADDomains], the same table cleared above.
        If BackEndDatabase = DatabaseOption.SQL Then StrTableExt = "MainDB"

        'Write to dataset
        LoadADDomainList()

        If BackEndDatabase = DatabaseOption.MDB Then
            ADOCon = CreateObject("ADODB.Connection")
            ADORs = CreateObject("ADODB.Recordset")
            BOK = OpenConnection(ADOCon, CurrentPath("NTFSManagerMain.lst", True))
        ElseIf BackEndDatabase = DatabaseOption.SQL Then
            ' On the SQL path no ADODB objects are created here; the connection comes from
            ' OpenDBConnectionEx.
            BOK = OpenDBConnectionEx(ADOCon, "NTFSSecurityManager" & "-" & My.Computer.Name)
        End If

        If BOK = True Then
            If BackEndDatabase = DatabaseOption.MDB Then
                ' A forward-only, read-only cursor is enough, because rows are read once, in
                ' order, and never changed.
                BTemp = OpenRecordSet(ADORs, "Select distinct * from tblADDomains", ADOCon, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                BTemp = OpenRecordsetEx(ADOCon, ADORs, "Select distinct * from [" & StrTableExt & "tblADDomains]")
            End If


            If BTemp = True Then

                While Not ADORs.EOF
                    Dim strNodeKey As String = ADORs("Domain Name").Value
                    ' On frmChooseComputers with computers shown, the lookup key gets a "D"
                    ' prefix; for example, "SALES" is looked up as "DSALES". This matches the
                    ' renaming at the end of the loop, so a later call finds nodes it already
                    ' added.
                    If ABOnlyDomains = False AndAlso ATree.FindForm().Name = "frmChooseComputers" Then strNodeKey = "D" & strNodeKey
                    If ABWithRoot = True Then
                        ' The group node uses key "Slash" and the "dots" image with bold Tahoma 8,
                        ' and is created only the first time.
                        If ATree.Nodes(0).Nodes.ContainsKey("Slash") = False Then
                            Node2 = ATree.Nodes(0).Nodes.Add("Slash", "Domains", AStr_SelPict, AStr_SelPict)
                            Node2.ImageKey = "dots"
                            Node2.SelectedImageKey = "dots"
                            Node2.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                            Node2.Text += ""
                        End If
                        ' The domain name is both key and text (the key with a D prefix on
                        ' frmChooseComputers), so a domain already in the group is not added
                        ' again on a later call.
                        If ATree.Nodes(0).Nodes("Slash").Nodes.ContainsKey(strNodeKey) = False Then

                            ' The new domain node uses the domain name for both key and text, and
                            ' the selected picture passed in for both images.
                            Node1 = ATree.Nodes(0).Nodes("Slash").Nodes.Add(ADORs("Domain Name").Value, ADORs("Domain Name").Value, AStr_SelPict, AStr_SelPict)

                        End If
                    Else

                        If ATree.Nodes.ContainsKey("Slash") = False Then
                            Node2 = ATree.Nodes.Add("Slash", "Domains", AStr_SelPict, AStr_SelPict)
                            Node2.ImageKey = "dots"
                            Node2.SelectedImageKey = "dots"
                            Node2.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                            Node2.Text += ""
                        End If

                        If ATree.Nodes("Slash").Nodes.ContainsKey(strNodeKey) = False Then

                            Node1 = ATree.Nodes("Slash").Nodes.Add(ADORs("Domain Name").Value, ADORs("Domain Name").Value, AStr_SelPict, AStr_SelPict)

                        End If
                    End If
                    ' When computers are wanted, each domain node gets one "Searching
                    ' computers..." child with the "torch" image; the key check keeps repeated
                    ' calls from adding a second one.
                    If ABOnlyDomains = False Then
                        If Node1.Nodes.ContainsKey("Searching computers...") = False Then
                            Node1.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If
                        If ATree.FindForm().Name = "frmChooseComputers" Then
                            Node1.Name = "D" & Node1.Text
                        End If
                    Else
                        ' In domain-only mode the node name is reset to the plain domain text, so
                        ' later key lookups match without a prefix.
                        Node1.Name = Node1.Text
                    End If

                    ADORs.MoveNext()
                End While

            End If

        End If
' Both the normal path and the error path pass through here, so the recordset and connection are
' always closed with the helper for the active back end.
L0:
        If BackEndDatabase = DatabaseOption.MDB Then
            CloseRecordset(ADORs, True)
        Else
            CloseRecordsetEx(ADORs)
        End If
        If BackEndDatabase = DatabaseOption.MDB Then
            CloseConnection(ADOCon)
        Else
            CloseDBConnectionEx(ADOCon)
        End If
        Exit Function

' Logs under the "mGlob" module name, then Resume L0 clears the error and continues at the
' cleanup.
L1:
        WriteToLog(Microsoft.VisualBasic.Err.Number, Microsoft.VisualBasic.Err.Description, "mGlob", "GetDomainex")
        Resume L0
    End Function

    ''' <summary>
    ''' Signature for a callback that receives a DataGridView and an array of cell values for one
    ''' row.
    ''' </summary>
    Delegate Sub AddGridViewRowCallBack(ByVal ContentGrid As System.Windows.Forms.DataGridView, ByVal values As Object())



    ''' <summary>
    ''' Appends one tblServers row per non-empty key of dcComputerItems to the Access file
    ''' Hosts.lst. Each row stores strDomainName as the domain and the key as the host name. With
    ''' the SQL back end no connection is opened, bOK stays False, and no rows are written. Existing
    ''' rows are not checked, so repeated calls add duplicates.
    ''' </summary>
    Public Shared Sub SaveADComputerListToDBforScanprofile(ByVal strDomainName As String, _
                                      ByVal dcComputerItems As Dictionary(Of String, String))
        Dim sqlAdoConn As Object = Nothing, sqlAdoRst As Object = Nothing
        Dim bOK As Boolean = False

        Dim bAdd As Boolean = False
        Try

            If BackEndDatabase = DatabaseOption.MDB Then 'ACCESS DB
                sqlAdoConn = CreateObject("ADODB.Connection")
                sqlAdoRst = CreateObject("ADODB.Recordset")
                bOK = OpenConnection(sqlAdoConn, CurrentPath("Hosts.lst", True))
            End If

            If bOK = True Then
                If BackEndDatabase = DatabaseOption.MDB Then
                    ' "where 1=2" matches no rows, giving an empty recordset that carries the
                    ' table's columns; it is used only to append with AddNew. Optimistic locking
                    ' permits those updates.
                    bAdd = OpenRecordSet(sqlAdoRst, "Select * from [" & "tblServers" & "] where 1=2", sqlAdoConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
                End If
                If bAdd = True Then
                    For Each Server As String In dcComputerItems.Keys
                        Dim strDomain As String
                        ' The status text is raised once per dictionary key, including keys that
                        ' are skipped as empty.
                        Call processupdater.OnProcessStatusUpdate("Loading computers...")
                        strDomain = String.Empty
                        dcComputerItems.TryGetValue(Server, strDomain)
                        If (Not String.IsNullOrEmpty(Server)) Then
                            'Avoid empty string values in the database
                            sqlAdoRst.Addnew()
                            sqlAdoRst("Domain Name") = strDomainName
                            sqlAdoRst("Host Name") = Server
                            ' Update commits each row on its own, so rows written before an
                            ' exception stay in the table.
                            sqlAdoRst.Update()
                        End If
                    Next
                End If
                If BackEndDatabase = DatabaseOption.MDB Then 'ACCESS DB
                    CloseRecordset(sqlAdoRst, True)
                Else
                    CloseRecordsetEx(sqlAdoRst)
                End If
            End If
            If BackEndDatabase = DatabaseOption.MDB Then 'ACCESS DB
                CloseConnection(sqlAdoConn)
            Else
                CloseDBConnectionEx(sqlAdoConn)

            End If
        Catch ex As Exception
            WriteToLog(Microsoft.VisualBasic.Err.Number, Microsoft.VisualBasic.Err.Description, MODULE_NAME, "SaveADComputerListToDB")
            ' On an exception, both objects are closed with the report helper, since the normal
            ' close calls in the Try may not have run.
            CloseReportDbObjects(sqlAdoConn, sqlAdoRst)
        Finally
            ' Setting Nothing only drops the references; closing happens in the Try body or the
            ' Catch, before this point.
            If sqlAdoConn IsNot Nothing Then
                sqlAdoConn = Nothing
            End If

            If sqlAdoRst IsNot Nothing Then
                sqlAdoRst = Nothing
            End If
        End Try
    End Sub


End Class

''' <summary>
''' Holds report options as plain properties, with no validation and no interaction between them.
''' String fields start empty, flags start False and the three lists start empty. The list getters
''' return the stored list itself, so a caller that adds items changes this object; the list setters
''' replace the stored reference.
''' </summary>
Public Class AuditInfoSelection

    Private strReportName As String = String.Empty
    Private strReportDescription As String = String.Empty

    Private blnIsSuccess As Boolean = False
    Private blnIsFailure As Boolean = False
    Private lstShareWrapper As New List(Of ShareFolderWrapper)

    Private lstPermissions As New List(Of String)
    Private lstUserName As New List(Of String)

    Private strAppPath As String = String.Empty
    Private strReportID As String = String.Empty

    Private blnIsExactPermissions As Boolean = False

    Private strErrorLogFilePath As String = String.Empty
    ''' <summary>
    ''' Has no initializer, so it stays 0 until InheritanceMode is set.
    ''' </summary>
    Private intInheritanceMode As Integer
    Private blnIncludeFiles As Boolean = False
    ''' <summary>
    ''' Has no initializer, so it defaults to False like the other flags.
    ''' </summary>
    Private blnIsAll As Boolean
    Public Property IsAll() As Boolean
        Get
            Return blnIsAll
        End Get
        Set(ByVal value As Boolean)
            blnIsAll = value
        End Set
    End Property
    Public Property IncludeFiles() As Boolean
        Get
            Return blnIncludeFiles
        End Get
        Set(ByVal value As Boolean)
            blnIncludeFiles = value
        End Set
    End Property

    Public Property InheritanceMode() As Integer
        Get
            Return intInheritanceMode
        End Get
        Set(ByVal value As Integer)
            intInheritanceMode = value
        End Set
    End Property
    Public Property ErroLogFilePath() As String
        Get
            Return strErrorLogFilePath
        End Get
        Set(ByVal value As String)
            strErrorLogFilePath = value
        End Set
    End Property
    Public Property IsExactPermissions() As Boolean
        Get
            Return blnIsExactPermissions
        End Get
        Set(ByVal value As Boolean)
            blnIsExactPermissions = value
        End Set
    End Property

    Public Property ReportID() As String
        Get
            Return strReportID
        End Get
        Set(ByVal value As String)
            strReportID = value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            Return strAppPath
        End Get
        Set(ByVal value As String)
            strAppPath = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the same list instance on every read, so changes made through it are visible to all
    ''' holders of this object.
    ''' </summary>
    Public Property UserList() As List(Of String)
        Get
            Return lstUserName
        End Get
        Set(ByVal value As List(Of String))
            lstUserName = value
        End Set
    End Property

    Public Property Permissions() As List(Of String)
        Get
            Return lstPermissions
        End Get
        Set(ByVal value As List(Of String))
            lstPermissions = value
        End Set
    End Property

    ''' <summary>
    ''' Each item describes one share folder. The list is replaced, not copied, when set.
    ''' </summary>
    Public Property ShareWrapper() As List(Of ShareFolderWrapper)
        Get
            Return lstShareWrapper
        End Get
        Set(ByVal value As List(Of ShareFolderWrapper))
            lstShareWrapper = value
        End Set
    End Property
    Public Property IsFailure() As Boolean
        Get
            Return blnIsFailure
        End Get
        Set(ByVal value As Boolean)
            blnIsFailure = value
        End Set
    End Property
    Public Property IsSuccess() As Boolean
        Get
            Return blnIsSuccess
        End Get
        Set(ByVal value As Boolean)
            blnIsSuccess = value
        End Set
    End Property

    Public Property ReportDescription() As String
        Get
            Return strReportDescription
        End Get
        Set(ByVal value As String)
            strReportDescription = value
        End Set
    End Property

    Public Property ReportName() As String
        Get
            Return strReportName
        End Get
        Set(ByVal value As String)
            strReportName = value
        End Set
    End Property

End Class

''' <summary>
''' Describes one share by name, server, domain and a folder level. The strings start empty and the
''' level starts at 0; no property checks its value.
''' </summary>
Public Class ShareFolderWrapper
    Private strShareFolder As String = String.Empty
    Private strDomainName As String = String.Empty
    Private strServerName As String = String.Empty
    ''' <summary>
    ''' Long field with no initializer, so ShareFolderLevel reads 0 until it is set.
    ''' </summary>
    Private lngIntFolderLevel As Long

    Public Property ShareFolderLevel() As Long
        Get
            Return lngIntFolderLevel
        End Get
        Set(ByVal value As Long)
            lngIntFolderLevel = value
        End Set
    End Property


    Public Property ShareName() As String
        Get
            Return strShareFolder
        End Get
        Set(ByVal value As String)
            strShareFolder = value
        End Set
    End Property

    Public Property DomainName() As String
        Get
            Return strDomainName
        End Get
        Set(ByVal value As String)
            strDomainName = value
        End Set
    End Property

    Public Property ServerName() As String
        Get
            Return strServerName
        End Get
        Set(ByVal value As String)
            strServerName = value
        End Set
    End Property

End Class
