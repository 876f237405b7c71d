' Fills a Windows Forms TreeView with Active Directory domains read from a cached domain table,
' and fills a per-domain computer cache table by searching the directory. Both cache tables live
' either in an MDB file or in a SQL database, chosen by BackEndDatabase, and on SQL their names
' carry a MainDB prefix. GetADComputersInDomain and GetADComputersInDomainsEx check the cache
' first. Only when a domain has no cached rows do they call EnumerateComputersTreeNode and then
' SaveADComputerListToDB, and they skip the save when isCancelled is set. A second group keeps
' binding profiles in two shared DataTables keyed by domain name: ConnectionTable holds the
' profile settings, and TempProfileTable holds credentials that were not chosen to be saved.
#Region "Imports"

Imports System.Collections.Generic
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

#End Region

Imports Pelvera.Win.Active_Directory

Partial Public Class ADConnectionManager

#Region "Methods/Functions for Binding Domains, Computers"


    ''' <summary>
    ''' Lists the domains in the cached domain table as tree nodes, either at the top level or under
    ''' the existing root node, and can give each one a placeholder child for its computers. The
    ''' result is set to True at the start and never changed, so callers get True even when an error
    ''' was logged through the L1 handler.
    ''' </summary>
    Public Shared Function GetADDomainsEX(ByRef ATree As TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean

        On Error GoTo L1
        Dim ADO_Connection As Object = Nothing 'Connection Variable
        Dim ADO_RecordSet As Object = Nothing 'RecordSet Variable
        Dim Domains As New TreeNode 'TreeNode - Node variable
        Dim RetVal As Boolean 'Return Value
        ' Tracks whether the domain query opened; the loop below runs only when it did.
        Dim toftblADDomains As Boolean 'Holds Return Value
        'Initialising variables
        RetVal = False
        toftblADDomains = False
        GetADDomainsEX = True

        'Deleting the Temp tables if the Forced=True
        If ABForced Then
            'Binding to Hidden Text File that contains ADO Connection String
            If BackEndDatabase = DatabaseOption.MDB Then
                ' A forced refresh empties the cached domain and computer tables first, so
                ' LoadADDomainList refills the domain list. Every domain's computers are then
                ' enumerated again on the next request, because the computer cache is only filled
                ' when a domain has no rows.
                Zap("tblADDomains", CurrentPath("NTFSManagerMain.lst", True), "")
                Zap("tblADServers", CurrentPath("NTFSManagerMain.lst", True), "")
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                ' On SQL the same tables carry a MainDB prefix and are reached through a
                ' connection name built from the local computer name.
                ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityManager-" & My.Computer.Name, "")

            End If
        End If
        ' Table name prefix: empty for MDB and MainDB for SQL, so the query below reads
        ' tblADDomains or MainDBtblADDomains.
        Dim DBName As Object = String.Empty
        If BackEndDatabase = DatabaseOption.SQL Then
            DBName = "MainDB"
        End If
        'Loading the Domains into the Temp Table
        LoadADDomainList()

        ' Only the MDB path creates the ADODB objects itself; on SQL both variables start as
        ' Nothing and are passed to the SQL helpers.
        If BackEndDatabase = DatabaseOption.MDB Then
            ADO_Connection = CreateObject("ADODB.Connection")

            'Creating ADO Recordset OBJECT.
            ADO_RecordSet = CreateObject("ADODB.Recordset")
            'Open the Connection
            RetVal = OpenConnection(ADO_Connection, CurrentPath("NTFSManagerMain.lst", True))
        ElseIf BackEndDatabase = DatabaseOption.SQL Then
            RetVal = OpenDBConnectionEx(ADO_Connection, "NTFSSecurityManager-" & My.Computer.Name)

        End If
        'If Opened, Proceed
        If RetVal Then
            If BackEndDatabase = DatabaseOption.MDB Then
                'Open the Recordset for the tblDomains Table
                toftblADDomains = OpenRecordSet(ADO_RecordSet, "Select distinct * from tblADDomains", ADO_Connection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                ' DISTINCT keeps duplicate rows in the domain table from being read twice, and on
                ' MDB the forward-only, read-only cursor fits the single pass below.
                toftblADDomains = OpenRecordsetEx(ADO_Connection, ADO_RecordSet, "Select distinct * from [" & DBName & "tblADDomains]")
            End If

            If toftblADDomains Then 'Records Seems
                Do While Not ADO_RecordSet.EOF ' Read All
                    ' LKey is the key the node will carry once added: the plain domain name, or D
                    ' plus the name when computers are shown on frmChooseComputers, matching the
                    ' rename further down. Example: domain corp.local on that form gives LKey
                    ' Dcorp.local.
                    Dim LKey As Object = ADO_RecordSet("Domain Name").Value
                    If ABOnlyDomains = False AndAlso ATree.FindForm.Name = "frmChooseComputers" Then
                        LKey = "D" & LKey
                    End If
                    If ABWithRoot = True Then
                        ' With ABWithRoot the tree must already have a root node at index 0,
                        ' and domains are added beneath it. Nodes are keyed by domain name (with
                        ' a D prefix on frmChooseComputers), so a domain already present is not
                        ' added again.
                        If ATree.Nodes.Item(0).Nodes.ContainsKey(LKey) = False Then
                            ' The node is created with the plain name as both key and text; it
                            ' gets its D prefix only afterwards.
                            Domains = ATree.Nodes(0).Nodes.Add(ADO_RecordSet("Domain Name").Value, ADO_RecordSet("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        End If
                    Else
                        If ATree.Nodes.ContainsKey(LKey) = False Then
                            Domains = ATree.Nodes.Add(ADO_RecordSet("Domain Name").Value, ADO_RecordSet("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        End If
                    End If

                    'Add the Computers below the Domain, if not OnlyDomains
                    If ABOnlyDomains = False Then
                        'Add the Temp Node if the Server List is not ContainsKeyed
                        If Domains.Nodes.ContainsKey("Searching computers...") = False Then
                            ' A child placeholder with the torch image makes the domain node show
                            ' an expand button before any computer is loaded; the key check keeps
                            ' it to one placeholder per node.
                            Domains.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If
                        'Persist a unique name for the Domain Node, In Case of Choose computers form
                        If ATree.FindForm.Name = "frmChooseComputers" Then 'Do not use the vbText option
                            ' Renaming after the add lets the prefixed ContainsKey check above
                            ' find this domain on a later call, so filling the tree again does not
                            ' duplicate it. Example: key corp.local becomes Dcorp.local.
                            Domains.Name = "D" & Domains.Text ' 'Put a D prefix to visually identify 
                        End If
                    Else
                        ' When only domains are listed, the key stays equal to the text, which is
                        ' what the unprefixed ContainsKey check expects.
                        Domains.Name = Domains.Text

                    End If

                    ADO_RecordSet.MoveNext()
                Loop 'To Next Domain
            End If 'If Domain Exists Condition
        End If 'If Connection is Opened
' Reached both by falling through after the loop and through Resume L0 after an error, so the
' recordset and connection are closed on both paths.
L0:
        If BackEndDatabase = DatabaseOption.MDB Then
            CloseRecordset(ADO_RecordSet, True)
        Else
            CloseRecordsetEx(ADO_RecordSet)
        End If


        If BackEndDatabase = DatabaseOption.MDB Then
            CloseConnection(ADO_Connection)
            ' Returning here keeps the normal path from running on into the error handler at L1.
            Return GetADDomainsEX
        Else
            CloseDBConnectionEx(ADO_Connection)
            Return GetADDomainsEX
        End If

L1:
        ' Logs the error under the mGlob module name and resumes at the cleanup, so the function
        ' still returns True.
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainex")
        Resume L0

    End Function


#End Region

#Region "Methods/Functions to populate list controls "


    ''' <summary>
    ''' Makes sure the computer cache table holds the computers of one domain, searching the
    ''' directory only when no row for that domain is cached yet.
    ''' </summary>
    Public Shared Function GetADComputersInDomain(ByVal UserName As String, ByVal Password As String, _
                                                 ByVal LocalBinding As Boolean, ByRef ATree As TreeView, _
                                                 ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, _
                                                 ByRef AStr_SelPict As String, _
                                                 Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean


        ' Declaring the Variables
        Dim LDomainName As String
        Dim LRetVal As Boolean
        Dim ADO_Recordset As Object = Nothing

        Dim TempNode As TreeNode
        Dim ADO_Connection As Object = Nothing

        Dim DictionaryComputerList As Generic.Dictionary(Of String, String)

        TempNode = New TreeNode

        Try

            If ABWithRoot And Not ANodeDomain Is Nothing Then
                LDomainName = ANodeDomain.Text
            Else
                LDomainName = AStr_DomainName
            End If

            ' Set before the work starts, so the result stays True even when enumeration or saving
            ' fails and the failure is only logged.
            LRetVal = True


            processupdater.OnProcessStatusUpdate("Enumerating servers....")
            processupdater.OnProcessStatusUpdate("Enumerating servers in domain" & Space(1) & LDomainName)
            Dim DBName As Object = String.Empty
            If BackEndDatabase = DatabaseOption.SQL Then
                DBName = "MainDB"
            End If
            ' Cache check: single quotes in the name are doubled for the SQL literal, so O'Neil
            ' becomes O''Neil, and the second argument picks the MDB file path or the SQL
            ' connection name. Any row for the domain counts as cached, so a domain with cached
            ' rows is not searched again until a forced refresh empties the tables.
            If Not HasData("Select * from [" & DBName & "tblADServers] where [Domain Name]='" & Replace(LDomainName, "'", "''") & "'", IIf(BackEndDatabase = DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) Then

                '------Binding the Computers from the Net and saving them into the file----
                DictionaryComputerList = EnumerateComputersTreeNode(LDomainName, UserName, Password, LocalBinding)

                ' Nothing is saved once isCancelled is set, so the domain stays uncached and is
                ' enumerated again on the next request.
                If Not isCancelled Then
                    SaveADComputerListToDB(LDomainName, DictionaryComputerList)
                End If

            End If 'Caching/Writing computers into tblADservers

            processupdater.OnProcessStatusUpdate("Loading computers...")

        Catch

            WriteToLog(Err.Number, Err.Description, "mGlob", "GetADComputersInDomain")

        End Try

        Return LRetVal

    End Function

    ''' <summary>
    ''' Searches one domain for computer objects and returns a dictionary mapping computer name to
    ''' type (Member, DC or an empty string). Disabled accounts are left out. When the last-logon
    ''' filter is on, accounts whose password change and last logon are both older than
    ''' LastlogonFilterDate days are left out too. The search binds to the server named by
    ''' GetPDCName, using the given credentials unless IsLocalBinding is set.
    ''' </summary>
    Public Shared Function EnumerateComputersTreeNode(ByVal strDomainName As String, ByVal UserName As String, _
                ByVal Password As String, ByVal IsLocalBinding As Boolean) As Generic.Dictionary(Of String, String)

        Dim dirContext As DirectoryContext
        Dim dse As DirectoryEntry
        Dim dss As DirectorySearcher
        Dim src As SearchResultCollection
        Dim findResult As SearchResult
        Dim MyProperties As ResultPropertyCollection
        Dim adDomain As Domain
        Dim value As String
        Dim intValue As Integer = 0
        Dim lastlogontimestamp As Long
        Dim pwdlastset As Long
        Dim dateValue As DateTime
        Dim Computertype As String = String.Empty
        Dim compName As String = String.Empty
        Dim comps As New Generic.Dictionary(Of String, String)
        Dim pdc1 As String = String.Empty



        Try
            processupdater.OnProcessStatusUpdate("Binding to domain:" & Space(1) & strDomainName) 'Status
            ' The name may come back with a leading double backslash, which is stripped below
            ' because DirectoryContext takes a plain server name; for example \\DC01 becomes DC01.
            pdc1 = GetPDCName(strDomainName, False)

            ' With explicit credentials and no server name, dirContext stays Nothing, so
            ' Domain.GetDomain fails and the Catch returns an empty dictionary.
            If Not IsLocalBinding Then
                If Not String.IsNullOrEmpty(pdc1) Then
                    If Not String.IsNullOrEmpty(pdc1) Then
                        pdc1 = pdc1.Replace("\\", "").Trim
                    End If
                    dirContext = New DirectoryContext(DirectoryContextType.DirectoryServer, pdc1, UserName, Password)
                End If


            Else
                If Not String.IsNullOrEmpty(pdc1) Then
                    pdc1 = pdc1.Replace("\\", "").Trim
                End If
                ' Local binding passes no user name or password, so the directory is reached with
                ' the credentials of the running process.
                dirContext = New DirectoryContext(DirectoryContextType.DirectoryServer, pdc1)

            End If
            ' A cancelled run skips the search and returns the still empty dictionary.
            If Not isCancelled Then
                adDomain = Domain.GetDomain(dirContext)
                dse = adDomain.GetDirectoryEntry
                If Not dse Is Nothing AndAlso Not String.IsNullOrEmpty(dse.Path) Then
                    Dim dslist As String() = {"useraccountcontrol", "name", "lastlogon", "pwdlastset"}
                    ' The filter matches every computer object, and only the four listed
                    ' attributes are loaded. PageSize makes FindAll use paged results, so domains
                    ' with more computers than the server returns for one query are still returned
                    ' in full.
                    dss = New DirectorySearcher(dse, "(&(objectcategory=computer))", dslist)
                    dss.PageSize = 1000
                    src = dss.FindAll()
                    For Each findResult In src
                        ' Per-result values are reset so that a missing attribute does not carry
                        ' over the previous computer's value.
                        Computertype = String.Empty
                        compName = String.Empty
                        pwdlastset = 0
                        lastlogontimestamp = 0
                        intValue = 0
                        MyProperties = findResult.Properties
                        ' Each For Each keeps the last value of a possibly multi-valued property.
                        ' If the attribute is missing, pwdlastset stays 0, which FromFileTime maps
                        ' to the file-time epoch, giving an age that fails any day filter.
                        For Each pwdValue As Long In MyProperties("pwdlastset")
                            pwdlastset = pwdValue
                        Next
                        ' FromFileTime turns the count of 100-nanosecond intervals into local time
                        ' so it can be subtracted from DateTime.Now.
                        dateValue = DateTime.FromFileTime(pwdlastset)
                        Dim dateDifference As TimeSpan = DateTime.Now - dateValue
                        For Each uacValue As Integer In MyProperties("useraccountcontrol")
                            intValue = uacValue
                        Next uacValue

                        Dim flag As Boolean = False 'Reset the Lastlogon Flag

                        'Code to Fetch the lastlogon property
                        For Each logonValue As Long In MyProperties("lastlogon")
                            lastlogontimestamp = logonValue
                            flag = True
                        Next logonValue

                        'The last login of a particular object(long)
                        dateValue = DateTime.FromFileTime(lastlogontimestamp) 'Convert it to Datetimeformat
                        ' dateDifference measures the time since the password was last set, and
                        ' dateDifference1 the time since the last logon recorded on the bound
                        ' server; either one can admit the computer below.
                        Dim dateDifference1 As TimeSpan = DateTime.Now - dateValue

                        ' The type tests run in order and the first match wins; a computer whose
                        ' flags match none of them is kept with an empty type. Example: 4096 gives
                        ' Member; 8192 gives DC, because 8192 And 532480 is 8192 rather than
                        ' 532480; 4098 is skipped as disabled because bit 2 is set.
                        If Not ((intValue And 2) = 2) Then 'Continue Only if Disable Bit is not Set
                            If (intValue And 4096) = 4096 Then 'Member Server
                                Computertype = "Member"
                            ElseIf (intValue And 532480) = 532480 Then   'Not Necessary
                                Computertype = "DC"
                            ElseIf (intValue And 8192) = 8192 Then   'Domain Controller
                                Computertype = "DC"
                            ElseIf (intValue And 67112960) = 67112960 Then   'Not Necessary
                                Computertype = "DC" 'Domain Controller
                            End If

                            For Each value In MyProperties("name") 'Computer Name
                                compName = value.ToString()

                            Next value

                            ' Objects without a name are never added.
                            If Not String.IsNullOrEmpty(compName) Then

                                'If Lastlogon Filter is Enabled Return, Computers Logged by the specific Date
                                If IncludeLastlogonFilterDate = True Then
                                    'If This dateDifference above is withing the LastLogonFilter Date
                                    If dateDifference.Days <= LastlogonFilterDate Then
                                        ' Dictionary.Add throws on a name already present. The
                                        ' outer Catch then logs and ends the search, and an
                                        ' empty dictionary is returned.
                                        comps.Add(compName.ToString, Computertype)
                                    ElseIf dateDifference1.Days <= LastlogonFilterDate Then
                                        ' Example with LastlogonFilterDate 30: a password set 45
                                        ' days ago fails the first test, but a last logon 10 days
                                        ' ago passes this one, so the computer is added. If both
                                        ' were 45 days old it would be left out.
                                        comps.Add(compName.ToString, Computertype)
                                    End If
                                Else ' Simply Add all the Computers
                                    ' Without the filter, every enabled, named computer is added.
                                    comps.Add(compName.ToString, Computertype)
                                End If

                            End If

                        End If 'Account is not disabled
                    Next findResult
                End If
            End If
        Catch ex As Exception
            'Catching the Error
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateComputersTreeNode for domain=" & strDomainName)
            ' Clearing drops any computers collected before the failure, so a failed search
            ' returns an empty dictionary rather than part of a list.
            comps.Clear()
        Finally
            ' Disposing releases the directory resources held by the result collection, the
            ' searcher and the entry. Each one is checked first because the failure may come
            ' before it was assigned.
            If src IsNot Nothing Then src.Dispose()
            If dss IsNot Nothing Then dss.Dispose()
            If dse IsNot Nothing Then dse.Dispose()
            'Setting the objects to nothing
            dirContext = Nothing
            src = Nothing
            adDomain = Nothing
            dse = Nothing
            dss = Nothing
        End Try
        ' The dictionary maps computer name to type. After a failure it is empty.
        Return comps

    End Function



    ''' <summary>
    ''' Saves the computers of a domain in the tblADServers table
    ''' </summary>
    ''' <param name="strDomainName"></param>
    ''' <param name="dcComputerItems"></param>
    Public Shared Sub SaveADComputerListToDB(ByVal strDomainName As String, ByVal dcComputerItems As Generic.Dictionary(Of String, String))

        ' Connection and recordset for the backend chosen by BackEndDatabase; on SQL both start as
        ' Nothing and are handed to the SQL helpers.
        Dim ADO_Connection As Object = Nothing
        Dim ADORecordset As Object = Nothing
        Dim retVal As Boolean

        Dim flag As Boolean = False
        Dim strCompName, CompType As String
        Try
            ' Create the connection string and open the connection 
            If BackEndDatabase = DatabaseOption.MDB Then
                'Create The Connection Object
                ADO_Connection = CreateObject("ADODB.Connection")
                'Create Recordset Object
                ADORecordset = CreateObject("ADODB.Recordset")
                retVal = OpenConnection(ADO_Connection, CurrentPath("NTFSManagerMain.lst", True))
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                retVal = OpenDBConnectionEx(ADO_Connection, "NTFSSecurityManager-" & My.Computer.Name)
            End If

            If retVal Then 'Open Connection
                If BackEndDatabase = DatabaseOption.MDB Then
                    ' The 1=2 condition returns no rows, so the recordset carries only the table's
                    ' columns and serves as a target for AddNew; on MDB the optimistic lock lets
                    ' rows be written through it.
                    flag = OpenRecordSet(ADORecordset, "Select * from [tblADServers] where 1=2", ADO_Connection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
                ElseIf BackEndDatabase = DatabaseOption.SQL Then
                    flag = OpenRecordsetEx(ADO_Connection, ADORecordset, "Select * from [MainDBtblADServers] where 1=2")
                End If
                If flag Then

                    processupdater.OnProcessStatusUpdate("Loading computers...")
                    ' Fill the Recordset with the Data

                    For Each strCompName In dcComputerItems.Keys

                        CompType = String.Empty
                        ' The lookup always finds the key, since the key comes from the same
                        ' dictionary; CompType may still be an empty string for computers that
                        ' matched no type flag.
                        dcComputerItems.TryGetValue(strCompName, CompType)
                        If Not String.IsNullOrEmpty(strCompName) Then

                            ' Each computer is added as one row and written by its own Update
                            ' call, tagged with the domain name so that the cache check in the
                            ' callers can find it.
                            ADORecordset.Addnew()
                            ADORecordset("Domain Name") = strDomainName
                            ADORecordset("Host Name") = strCompName
                            ADORecordset("Server Type") = CompType
                            ADORecordset.Update()
                        End If
                    Next


                    'Close the RecordSet
                End If 'Recordset Selection
                ' The recordset is closed only when the connection opened, while the connection
                ' close below runs either way.
                If BackEndDatabase = DatabaseOption.MDB Then
                    CloseRecordset(ADORecordset, True)
                Else
                    CloseRecordsetEx(ADORecordset)
                End If


            End If
            If BackEndDatabase = DatabaseOption.MDB Then
                CloseConnection(ADO_Connection)
            Else
                CloseDBConnectionEx(ADO_Connection)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveADComputerListToDB")
            ' On an exception both objects go to CloseReportDbObjects, because the normal close
            ' calls above are skipped.
            CloseReportDbObjects(ADO_Connection, ADORecordset)
        Finally
            'Make it Nothing to reclaim its memory space.
            If Not ADO_Connection Is Nothing Then
                ' On an exception the Catch closes them, and the references are dropped
                ' here.
                ADO_Connection = Nothing
            End If
            If Not ADORecordset Is Nothing Then
                ADORecordset = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Runs the same cache-then-enumerate sequence as GetADComputersInDomain, using an On Error
    ''' handler instead of Try/Catch. The result is set to True before any work, so errors after
    ''' that point only reach the log.
    ''' </summary>
    Public Shared Function GetADComputersInDomainsEx(ByVal UserName As String, ByVal Password As String, _
                                                 ByVal LocalBinding As Boolean, ByRef ATree As TreeView, _
                                                 ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, _
                                                 ByRef AStr_SelPict As String, _
                                                 Optional ByRef AStr_DomainName As String = "", _
                                                 Optional ByRef ABWithRoot As Boolean = True) As Boolean

        On Error GoTo L0
        Dim LDomainName As String 'Domain Name
        Dim ComputerColl As Generic.Dictionary(Of String, String) 'Computer Collection (Instancing)
        If ABWithRoot = True And ANodeDomain IsNot Nothing Then
            LDomainName = ANodeDomain.Text
        Else
            LDomainName = AStr_DomainName
        End If

        GetADComputersInDomainsEx = True


        processupdater.OnProcessStatusUpdate("Enumerating servers....")
        processupdater.OnProcessStatusUpdate("Enumerating servers in" & Space(1) & LDomainName)
        Dim DBName As Object = String.Empty
        If BackEndDatabase = DatabaseOption.SQL Then
            DBName = "MainDB"
        End If

        ' As in GetADComputersInDomain, enumeration runs only for a domain with no cached computer
        ' rows, and the name's single quotes are doubled for the literal.
        If Not HasData("Select * from [" & DBName & "tblADServers] where [Domain Name]='" & Replace(LDomainName, "'", "''") & "'", IIf(BackEndDatabase = DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) Then

            '------Binding the Computers from the Net and saving them into the file----
            ComputerColl = EnumerateComputersTreeNode(LDomainName, UserName, Password, LocalBinding)

            ' A cancelled run saves nothing, so the domain is searched again the next time.
            If Not isCancelled Then
                SaveADComputerListToDB(LDomainName, ComputerColl)
            End If

        End If 'Caching/Writing computers into tblADservers

        ' Exit Function keeps the normal path out of the L0 error handler.
        Exit Function
L0:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetADComputersInDomainEx")

    End Function


#End Region


#Region "Subroutine for Populating the Connection Table into memory"

    ''' <summary>
    ''' Inserts or replaces one credential row, keyed by domain name, in the shared
    ''' TempProfileTable. The columns and primary key are created on first use, any existing row for
    ''' the domain is removed, and a new row with the given values is added. IsLocal goes into a
    ''' String column, so the Boolean is stored in its text form.
    ''' </summary>
    Public Shared Sub SaveInTempTable(ByVal DomainName As String, ByVal Username As String, ByVal strpassword As String, ByVal IsLocal As Boolean)

        Dim newRow As DataRow
        Dim flag As Boolean
        Dim Rows() As DataRow
        Dim Row As DataRow

        Try
            ' An empty table is treated as first use, and the column check also covers a table
            ' whose rows were all removed while its columns remain.
            If TempProfileTable.Rows.Count <= 0 Then


                If TempProfileTable.Columns.Count <= 0 Then
                    TempProfileTable.Columns.Add("Domain Name", System.Type.GetType("System.String"))
                    ' The primary key on Domain Name lets Rows.Contains look a domain up, and it
                    ' makes adding a second row for the same domain throw.
                    TempProfileTable.PrimaryKey = New DataColumn() {TempProfileTable.Columns("Domain Name")}
                    TempProfileTable.Columns.Add("User Name", System.Type.GetType("System.String"))
                    TempProfileTable.Columns.Add("Password", System.Type.GetType("System.String"))
                    TempProfileTable.Columns.Add("IsLocal", System.Type.GetType("System.String"))

                End If

                newRow = TempProfileTable.NewRow
                newRow("Domain Name") = DomainName
                newRow("User Name") = Username
                newRow("Password") = strpassword
                newRow("IsLocal") = IsLocal
                TempProfileTable.Rows.Add(newRow)
                newRow = Nothing


            Else

                flag = True
                ' The key is assigned again before Rows.Contains, which needs a primary key on the
                ' table.
                TempProfileTable.PrimaryKey = New DataColumn() {TempProfileTable.Columns("Domain Name")}


                ' Removing the old row first lets the new row be added without breaking the
                ' primary key, which makes the call an insert-or-replace.
                If TempProfileTable.Rows.Contains(DomainName) Then
                    Rows = Nothing
                    Rows = TempProfileTable.Select("[Domain Name]=" & Quotes(DomainName))

                    For Each Row In Rows

                        TempProfileTable.Rows.Remove(Row)
                    Next

                End If

                If flag Then
                    newRow = TempProfileTable.NewRow
                    newRow("Domain Name") = DomainName
                    newRow("User Name") = Username
                    newRow("Password") = strpassword
                    newRow("IsLocal") = IsLocal
                    TempProfileTable.Rows.Add(newRow)
                    newRow = Nothing

                End If

            End If

            TempProfileTable.AcceptChanges()
        Catch ex As Exception
            ' Errors such as a constraint failure are logged, and the table keeps whatever changes
            ' were made up to that point.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveInTempTable")
        End Try


    End Sub

    ''' <summary>
    ''' Saving the Domain Profile in the connection Table
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <param name="DomainName"></param> The Domain Name
    ''' <param name="OptionSelected"></param> The Option Selected on the Binding Algorithm
    ''' <param name="IsLogonContext"></param> Boolean Value
    ''' <param name="Username"></param>User Name used for the binding
    ''' <param name="IsSaveAplet"></param>Whether the credentials are saved
    ''' <param name="Status"></param>Connection Status
    ''' <param name="IsEditMode"></param>Edit Mode
    ''' <param name="ForestName">The Forest Name if any</param>Forest Name

    Public Shared Function SaveInConnectionTable(ByVal parent As IWin32Window, ByVal DomainName As String, ByVal ForestName As String, ByVal OptionSelected As Integer, ByVal IsLogonContext As Boolean, ByVal Username As String, ByVal IsSaveAplet As Boolean, ByVal Status As String, ByVal password As String, Optional IsEditMode As Boolean = False) As Boolean

        ' Stays True unless the user declines to overwrite an existing profile, and it is the
        ' function's result.
        Dim Saveflag As Boolean = True
        Dim newROw As DataRow
        Dim Rows() As DataRow
        Dim Row As DataRow
        Dim RowOldProfiles() As DataRow
        Dim oldRowProf As DataRow

        Try
            ' First profile: the columns and key are built when the table has none, and the row is
            ' added without any overwrite prompt.
            If ConnectionTable.Rows.Count <= 0 Then

                If ConnectionTable.Columns.Count = 0 Then
                    ConnectionTable.Columns.Add("Domain Name", System.Type.GetType("System.String"))
                    ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}
                    ConnectionTable.Columns.Add("Option Selected", System.Type.GetType("System.Int32"))
                    ConnectionTable.Columns.Add("Is LogonContext", System.Type.GetType("System.Boolean"))
                    ConnectionTable.Columns.Add("User Name", System.Type.GetType("System.String"))
                    ConnectionTable.Columns.Add("Is Credential Saved", System.Type.GetType("System.Boolean"))
                    ConnectionTable.Columns.Add("Connection Status", System.Type.GetType("System.String"))
                    ConnectionTable.Columns.Add("Forest Name", System.Type.GetType("System.String"))
                End If


                newROw = ConnectionTable.NewRow
                newROw("Domain Name") = DomainName
                newROw("Option Selected") = OptionSelected

                newROw("Is LogonContext") = IsLogonContext
                newROw("User Name") = Username
                newROw("Is Credential Saved") = IsSaveAplet
                newROw("Connection Status") = Status
                newROw("Forest Name") = ForestName
                ConnectionTable.Rows.Add(newROw)
                newROw = Nothing
                ' When the credentials are not to be saved, the user name and password are kept in
                ' TempProfileTable instead; ConnectionTable itself has no password column.
                If Not IsSaveAplet Then
                    SaveInTempTable(DomainName, Username, password, IsLogonContext)
                End If

            Else 'Profiles already exist

                ' The key is assigned again so Rows.Contains can look up the domain.
                ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}
                If ConnectionTable.Rows.Contains(DomainName) Then 'Domain Profile exists
                    'Read the existing Data to Update the Connection Status
                    If IsEditMode Then
                        RowOldProfiles = Nothing
                        RowOldProfiles = ConnectionTable.Select("[Domain Name]=" & Quotes(DomainName))

                        For Each oldRowProf In RowOldProfiles

                            ConnectionTable.Rows.Remove(oldRowProf)
                        Next
                    Else

                        ' Outside edit mode the user confirms the overwrite; answering No leaves
                        ' both tables unchanged and the function returns False.
                        If MessageBox.Show(parent, "The profile already exist. Do you want to update it?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.No Then
                            Saveflag = False
                        Else
                            Rows = Nothing
                            Rows = ConnectionTable.Select("[Domain Name]=" & Quotes(DomainName))

                            For Each Row In Rows

                                ConnectionTable.Rows.Remove(Row)
                            Next
                        End If

                    End If
                End If

                ' Reached for a new domain or after the old row was removed; adding the row while
                ' the old one remained would break the Domain Name key.
                If Saveflag Then
                    newROw = ConnectionTable.NewRow
                    newROw("Domain Name") = DomainName
                    newROw("Option Selected") = OptionSelected
                    newROw("Is LogonContext") = IsLogonContext
                    newROw("User Name") = Username
                    newROw("Is Credential Saved") = IsSaveAplet
                    newROw("Connection Status") = Status
                    newROw("Forest Name") = ForestName

                    ConnectionTable.Rows.Add(newROw)
                    newROw = Nothing
                    If Not IsSaveAplet Then
                        SaveInTempTable(DomainName, Username, password, IsLogonContext)
                    End If

                End If
            End If

            'Accepting Changes to the Connection table
            ConnectionTable.AcceptChanges()

            ' On an exception, control leaves the Catch and runs off the end of the function,
            ' which returns the default False.
            Return Saveflag
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveInConnectionTable")
        End Try

    End Function


#End Region
End Class
