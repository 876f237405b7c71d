' Builds the list of Active Directory forests and domains that the program works with, storing it
' in the domains table of either the local MDB file or the SQL back end chosen by BackEndDatabase,
' and in the shared in-memory ConnectionTable. The loaders enumerate a forest's domains through
' System.DirectoryServices.ActiveDirectory, resolve each to a NetBIOS name and append rows through
' an ADODB recordset opened empty on the domains table. The combo fillers read that table back,
' first calling LoadADDomainList when it has no rows, and add distinct forest or domain names to a
' Windows Forms ComboBox. ConnectionTable is filled from an XML profile file or by
' SaveInConnectionTableForEnumDomains, which keys rows by domain name, while
' GetConnectedForestEntriesWithUpdater walks ForestConnectionTable and re-enumerates domains for
' forests marked Connected.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.IO

Partial Public Class ADConnectionManager

    ''' <summary>
    ''' Adds each domain of the forest the process runs in to the domains table when its NetBIOS
    ''' name is non-empty and not yet stored, then calls GetConnectedForestEntries. If the
    ''' connection or the empty insert recordset cannot be opened, the table is left untouched and
    ''' the connected-forest pass is skipped; any exception is logged and not rethrown.
    ''' </summary>
    Public Shared Sub LoadADDomainListWithUpdater()

        Dim Result As Boolean
        Dim ds As DirectoryEntry = New DirectoryEntry()
        Dim objADODBConnection, objADODBRecordSet As Object
        Dim DomForest As Domain
        Dim DomList As DomainCollection
        Dim NTForest As Forest
        Dim strFilter As String = String.Empty
        Dim NetBiosDomainName As String


        Try
            objADODBConnection = Nothing
            objADODBRecordSet = Nothing
            Result = False


            ' The MDB back end uses the NTFSManagerMain.lst file under the current path with
            ' late-bound ADODB objects; the SQL back end opens a connection by the name
            ' NTFSSecurityManager- plus the machine name, and the recordset object is left to
            ' OpenRecordsetEx. If BackEndDatabase is neither value, Result stays False and nothing
            ' is written.
            If BackEndDatabase = DatabaseOption.MDB Then
                objADODBConnection = CreateObject("ADODB.Connection")
                objADODBRecordSet = CreateObject("ADODB.Recordset")
                Result = OpenConnection(objADODBConnection, CurrentPath("NTFSManagerMain.lst", True))
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                Result = OpenDBConnectionEx(objADODBConnection, "NTFSSecurityManager-" & System.Environment.MachineName)
            End If
            If Result Then
                Dim blsnecessary As Boolean = False
                If BackEndDatabase = DatabaseOption.MDB Then
                    ' The condition 1=2 matches no row, so the recordset carries the table's
                    ' columns with no data and serves only as a cursor for AddNew; the MDB one is
                    ' opened with optimistic locking so Update can write through it.
                    blsnecessary = OpenRecordSet(objADODBRecordSet, "select * from [tblADDomains] where 1=2", objADODBConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
                ElseIf BackEndDatabase = DatabaseOption.SQL Then
                    blsnecessary = OpenRecordsetEx(objADODBConnection, objADODBRecordSet, "select * from [MainDBtblADDomains] where 1=2")
                End If
                If blsnecessary Then

                    NTForest = Forest.GetCurrentForest()
                    DomList = NTForest.Domains

                    For Each DomForest In DomList

                        NetBiosDomainName = String.Empty
                        ' Here the NetBIOS lookup gets empty strings for the DC name, user name
                        ' and password arguments that GetADDomainListUsingContextFromForest fills
                        ' from its own parameters.
                        NetBiosDomainName = GetNetBiosDomainName(DomForest.Name.ToString, String.Empty, String.Empty, String.Empty, Nothing)

                        If BackEndDatabase = DatabaseOption.MDB Then
                            strFilter = "Select * from [tblADDomains] where [Domain Name]=" & Quotes(NetBiosDomainName)

                        Else
                            strFilter = "Select * from [MainDBtblADDomains] where [Domain Name]=" & Quotes(NetBiosDomainName)
                        End If

                        ' HasData runs the lookup through its own connection, identified by the
                        ' same file path or connection name, so the open insert recordset never
                        ' has to be searched. With CORP already stored, a second pass over the
                        ' same forest finds it and adds nothing.
                        If Not HasData(strFilter, IIf(BackEndDatabase = DatabaseOption.MDB, _
                                                        CurrentPath("NTFSManagerMain.lst", True), _
                                                         "NTFSSecurityManager-" & System.Environment.MachineName)) Then

                            If Not String.IsNullOrEmpty(NetBiosDomainName) Then

                                objADODBRecordSet.Addnew()
                                objADODBRecordSet("Domain Name") = NetBiosDomainName
                                objADODBRecordSet("Forest Name") = DomForest.Name.ToString
                                objADODBRecordSet.Update()

                            End If
                        End If

                    Next
                    GetConnectedForestEntries()
                End If

                ' The recordset is closed only when the connection opened, while the connection
                ' close below runs in both cases; any back end other than MDB is closed through
                ' the SQL helpers.
                If BackEndDatabase = DatabaseOption.MDB Then
                    CloseRecordset(objADODBRecordSet, True)
                Else
                    CloseRecordsetEx(objADODBRecordSet)
                End If
            End If
            If BackEndDatabase = DatabaseOption.MDB Then
                CloseConnection(objADODBConnection)
            Else
                CloseDBConnectionEx(objADODBConnection)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadADDomainListWithUpdater")
        Finally
            ' Clears the local references on every path, including when an exception skipped the
            ' close calls above.
            If objADODBConnection IsNot Nothing Then
                objADODBConnection = Nothing
            End If

            If objADODBRecordSet IsNot Nothing Then
                objADODBRecordSet = Nothing
            End If

        End Try

    End Sub
    ''' <summary>
    ''' For each row of ForestConnectionTable whose status reads exactly Connected, looks up that
    ''' forest's stored credentials and, when both user name and password come back non-empty,
    ''' re-enumerates its domains through GetADDomainListForConnectedEntries. Columns are read by
    ''' position: 0 is the forest, 2 the saved-credential flag, 3 the user name and 5 the status.
    ''' </summary>
    Public Shared Sub GetConnectedForestEntriesWithUpdater()

        Dim strStatus As String = String.Empty
        Dim ABIsSaveCred As Boolean = False
        Dim strForest As String = String.Empty
        Dim rowForest As DataRow
        Try


            If ForestConnectionTable.Rows.Count > 0 Then

                For Each rowForest In ForestConnectionTable.Rows

                    If rowForest IsNot Nothing Then

                        ' ForestEnumUserName and ForestEnumPassword are shared fields overwritten
                        ' for each row; the password is cleared before the lookup so a value from
                        ' an earlier forest cannot carry into this one.
                        ForestEnumUserName = rowForest(3).ToString()

                        strStatus = rowForest(5).ToString()
                        ' The flag is converted from its string form, so True or False converts,
                        ' while text that cannot be read as a Boolean throws, ends the whole loop
                        ' and is logged below.
                        ABIsSaveCred = CType(rowForest(2).ToString(), Boolean)
                        strForest = rowForest(0).ToString()
                        ForestEnumPassword = String.Empty


                        ' String.Equals is an exact, case-sensitive comparison, so statuses such
                        ' as connected or Not Connected are skipped.
                        If String.Equals(strStatus, "Connected") Then

                            FindCredentialsofForestConnectionManager(strForest, _
                                                                    ForestEnumUserName, _
                                                                    ForestEnumPassword)

                            If Not String.IsNullOrEmpty(ForestEnumUserName) AndAlso _
                                Not String.IsNullOrEmpty(ForestEnumPassword) Then

                                GetADDomainListForConnectedEntries(False, _
                                                            ABIsSaveCred, _
                                                            strForest, _
                                                            ForestEnumUserName, _
                                                            ForestEnumPassword)

                            End If
                        End If
                    End If
                Next

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetConnectedForestEntriesWithUpdater")
        End Try
    End Sub
    ''' <summary>
    ''' Fills cboForest with the distinct Forest Name values from the domains table, rebuilding the
    ''' table first when ABForced is set or when it holds no rows. The return value is set to True
    ''' at entry and never changed, so callers get True even after an error is logged. The combo is
    ''' not cleared, so entries already present stay and only new names are appended.
    ''' </summary>
    Public Shared Function GetDomainsandForestComboAD(ByRef cboForest As System.Windows.Forms.ComboBox, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean

        ' Any runtime error jumps to L1, which logs it and resumes at L0 so the recordset and
        ' connection are closed on both the normal and the error path.
        On Error GoTo L1
        Dim Result As Boolean
        Dim objADODBConnection, objADODBRecordSet As Object
        Dim boolData As Boolean, strFilter As Object = String.Empty

        GetDomainsandForestComboAD = True

        objADODBConnection = Nothing
        objADODBRecordSet = Nothing
        Result = False

        ' A forced refresh empties both the domains and the servers tables, so the emptiness check
        ' below then triggers a full reload through LoadADDomainList.
        If ABForced Then
            If BackEndDatabase = DatabaseOption.MDB Then

                Zap("tblADDomains", CurrentPath("NTFSManagerMain.lst", True), "")
                Zap("tblADServers", CurrentPath("NTFSManagerMain.lst", True), "")

            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityManager-" & System.Environment.MachineName, "")
                ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityManager-" & System.Environment.MachineName, "")
            End If

        End If
        ' strFilter is a table-name prefix, not a WHERE clause: empty for MDB gives
        ' [tblADDomains], and MainDB for SQL gives [MainDBtblADDomains].
        If BackEndDatabase = DatabaseOption.SQL Then
            strFilter = "MainDB"
        End If

        If Not HasData("Select * from [" & strFilter & "tblADDomains]", IIf(BackEndDatabase = DatabaseOption.MDB, _
                                                                                CurrentPath("NTFSManagerMain.lst", True), _
                                                                                 "NTFSSecurityManager-" & System.Environment.MachineName)) Then

            LoadADDomainList()
        End If

        If BackEndDatabase = DatabaseOption.MDB Then
            objADODBConnection = CreateObject("ADODB.Connection")
            objADODBRecordSet = CreateObject("ADODB.Recordset")
            Result = OpenConnection(objADODBConnection, CurrentPath("NTFSManagerMain.lst", True))
        ElseIf BackEndDatabase = DatabaseOption.SQL Then
            Result = OpenDBConnectionEx(objADODBConnection, "NTFSSecurityManager-" & System.Environment.MachineName)
        End If

        If Result Then

            If BackEndDatabase = DatabaseOption.MDB Then
                ' DISTINCT compares whole rows, so a forest with several domains still yields
                ' several rows; the Items.Contains check below keeps one entry per forest, e.g.
                ' rows (A, F) and (B, F) add F only once.
                boolData = OpenRecordSet(objADODBRecordSet, "Select distinct * from tblADDomains", objADODBConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                boolData = OpenRecordsetEx(objADODBConnection, objADODBRecordSet, "Select distinct * from [" & strFilter & "tblADDomains]")
            End If
            If boolData Then

                Do While Not objADODBRecordSet.EOF

                    If Not cboForest.Items.Contains(objADODBRecordSet("Forest Name").Value) Then _
                        cboForest.Items.Add(objADODBRecordSet("Forest Name").Value)

                    objADODBRecordSet.MoveNext()

                Loop
            End If

        End If

' Reached after normal completion and from the error handler alike, so the close helpers are
' called even when the objects were never opened.
L0:
        If BackEndDatabase = DatabaseOption.MDB Then
            CloseRecordset(objADODBRecordSet, True)
        Else
            CloseRecordsetEx(objADODBRecordSet)
        End If
        If BackEndDatabase = DatabaseOption.MDB Then
            CloseConnection(objADODBConnection)
        Else
            CloseDBConnectionEx(objADODBConnection)
        End If

        Exit Function
L1:
        WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-mGlob", "GetDomainsandForestComboAD")
        Resume L0
    End Function
    ''' <summary>
    ''' Follows the same steps as GetDomainsandForestComboAD but reads only rows whose Forest Name
    ''' equals strForestName and fills cbodomain with their Domain Name values. A forced refresh
    ''' here also empties the servers table, and the function returns True on every path.
    ''' </summary>
    Public Shared Function GetDomainsForSelectedForestComboAD(ByVal strForestName As String, ByRef cbodomain As System.Windows.Forms.ComboBox, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean

        On Error GoTo L1
        Dim Result As Boolean
        Dim objADODBConnection, objADODBRecordSet As Object
        Dim boolData As Boolean, strFilter As Object = String.Empty

        GetDomainsForSelectedForestComboAD = True

        objADODBConnection = Nothing
        objADODBRecordSet = Nothing
        Result = False

        If ABForced Then

            If BackEndDatabase = DatabaseOption.MDB Then

                Zap("tblADDomains", CurrentPath("NTFSManagerMain.lst", True), "")
                Zap("tblADServers", CurrentPath("NTFSManagerMain.lst", True), "")
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityManager-" & System.Environment.MachineName, "")
                ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityManager-" & System.Environment.MachineName, "")
            End If

        End If
        If BackEndDatabase = DatabaseOption.SQL Then
            strFilter = "MainDB"
        End If

        If Not HasData("Select * from [" & strFilter & "tblADDomains]", IIf(BackEndDatabase = DatabaseOption.MDB, _
                                                                                CurrentPath("NTFSManagerMain.lst", True), _
                                                                                 "NTFSSecurityManager-" & System.Environment.MachineName)) Then


            LoadADDomainList()
        End If

        If BackEndDatabase = DatabaseOption.MDB Then
            objADODBConnection = CreateObject("ADODB.Connection")
            objADODBRecordSet = CreateObject("ADODB.Recordset")
            Result = OpenConnection(objADODBConnection, CurrentPath("NTFSManagerMain.lst", True))
        ElseIf BackEndDatabase = DatabaseOption.SQL Then
            Result = OpenDBConnectionEx(objADODBConnection, "NTFSSecurityManager-" & System.Environment.MachineName)
        End If

        If Result Then

            If BackEndDatabase = DatabaseOption.MDB Then
                ' The forest name is embedded through Quotes into the filter; a forest with no
                ' matching rows adds nothing to the combo.
                boolData = OpenRecordSet(objADODBRecordSet, "Select distinct * from tblADDomains where [Forest Name]=" & Quotes(strForestName), objADODBConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                boolData = OpenRecordsetEx(objADODBConnection, objADODBRecordSet, "Select distinct * from [" & strFilter & "tblADDomains] where [Forest Name]=" & Quotes(strForestName))
            End If
            If boolData Then

                Do While Not objADODBRecordSet.EOF
                    ' Contains keeps a domain from being listed twice, since the combo is not
                    ' cleared between calls and DISTINCT compares whole rows.
                    If Not cbodomain.Items.Contains(objADODBRecordSet("Domain Name").Value) Then _
                                    cbodomain.Items.Add(objADODBRecordSet("Domain Name").Value)

                    objADODBRecordSet.MoveNext()

                Loop

            End If
        End If

L0:
        If BackEndDatabase = DatabaseOption.MDB Then
            CloseRecordset(objADODBRecordSet, True)
        Else
            CloseRecordsetEx(objADODBRecordSet)
        End If
        If BackEndDatabase = DatabaseOption.MDB Then
            CloseConnection(objADODBConnection)
        Else
            CloseDBConnectionEx(objADODBConnection)
        End If

        Exit Function
L1:
        WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-mGlob", "GetDomainsForSelectedForestComboAD")

        Resume L0
    End Function
    ''' <summary>
    ''' Loads saved connection profiles from an XML file into the shared ConnectionTable, taking the
    ''' table named Profile Details and keying it by Domain Name. A missing file, or a file that
    ''' yields no tables, returns without touching ConnectionTable.
    ''' </summary>
    Public Shared Sub ReadExistingDomainConnections(ByVal strFilePath As String)

        Dim dsADCon As DataSet = New DataSet("CONNECTIONPROFILE")
        Dim drFound() As DataRow

        Try


            If Not File.Exists(strFilePath) Then

                Exit Sub

            End If


            ' ReadXml infers tables and columns from the file when the DataSet has no schema, so
            ' the columns of ConnectionTable depend on the file's contents.
            dsADCon.ReadXml(strFilePath)

            If dsADCon.Tables.Count <= 0 Then

                Exit Sub

            End If

            If dsADCon.Tables.Count > 0 Then

                ConnectionTable = dsADCon.Tables("Profile Details")

                If ConnectionTable.Columns.Contains("Domain Name") Then

                    ' The primary key lets Rows.Contains find rows by domain name in
                    ' SaveInConnectionTableForEnumDomains; if the file holds two rows with the
                    ' same domain name, setting it throws and the error is logged.
                    ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}

                End If


                Dim RowDomain As DataRow

                drFound = ConnectionTable.Select("[Domain Name]<>''")
                For Each RowDomain In drFound

                Next RowDomain

            End If

            If ConnectionTable.Rows.Count <= 0 Then

                Exit Sub

            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ReadExistingDomainConnections")

        Finally
            drFound = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Adds one domain's connection settings to ConnectionTable, keyed by Domain Name, and returns
    ''' True; when the domain is already listed and IsEditMode is False it returns False and leaves
    ''' the table as it was. In edit mode the old row is removed and a new one added with the given
    ''' values. The password never goes into ConnectionTable; it is passed to SaveInTempTable only
    ''' when IsSaveAplet is False. After a logged exception the function returns False, the default
    ''' for a Boolean.
    ''' </summary>
    Public Shared Function SaveInConnectionTableForEnumDomains(ByVal DomainName As String, ByVal ForestName As String, ByVal OptionSelected As Integer, ByVal IsLogonContext As Boolean, ByVal Username As String, ByVal IsSaveAplet As Boolean, ByVal Status As String, ByVal password As String, Optional ByVal IsEditMode As Boolean = False) As Boolean

        Dim returnvalue As Boolean = True

        Try

            Dim r_AddConnection As DataRow


            ' An empty table may already have a schema, such as one read by
            ' ReadExistingDomainConnections; columns and the key are created only when it has no
            ' columns at all.
            If ConnectionTable.Rows.Count <= 0 Then

                If ConnectionTable.Columns.Count = 0 Then

                    ConnectionTable.Columns.Add("Domain Name", Type.GetType("System.String"))

                    ' The key is set before any row exists, so adding a second row with the same
                    ' domain name is rejected by the table itself.
                    ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}

                    ConnectionTable.Columns.Add("Option Selected", Type.GetType("System.Int32"))
                    ConnectionTable.Columns.Add("Is LogonContext", Type.GetType("System.Boolean"))
                    ConnectionTable.Columns.Add("User Name", Type.GetType("System.String"))
                    ConnectionTable.Columns.Add("Is Credential Saved", Type.GetType("System.Boolean"))
                    ConnectionTable.Columns.Add("Connection Status", Type.GetType("System.String"))
                    ConnectionTable.Columns.Add("Forest Name", Type.GetType("System.String"))
                End If

                r_AddConnection = ConnectionTable.NewRow()

                r_AddConnection("Domain Name") = DomainName
                r_AddConnection("Option Selected") = OptionSelected
                r_AddConnection("Is LogonContext") = IsLogonContext
                r_AddConnection("User Name") = Username
                r_AddConnection("Is Credential Saved") = IsSaveAplet
                r_AddConnection("Connection Status") = Status
                r_AddConnection("Forest Name") = ForestName

                ConnectionTable.Rows.Add(r_AddConnection)

                r_AddConnection = Nothing

                If IsSaveAplet = False Then

                    SaveInTempTable(DomainName, Username, password, IsLogonContext)
                End If

            Else

                ' The key is set again because a table read from XML gets one only when it has a
                ' Domain Name column, and Rows.Contains with a value needs a primary key to search
                ' by.
                ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}

                If ConnectionTable.Rows.Contains(DomainName) Then

                    If IsEditMode Then

                        Dim r_EditConnection() As DataRow
                        Dim r_EditRow As DataRow

                        r_EditConnection = Nothing
                        ' With the key in place at most one row matches; removing it frees the key
                        ' for the replacement row added below.
                        r_EditConnection = ConnectionTable.Select("[Domain Name]=" & Quotes(DomainName))

                        For Each r_EditRow In r_EditConnection

                            ConnectionTable.Rows.Remove(r_EditRow)

                        Next


                    Else

                        returnvalue = False

                    End If
                End If

                ' Reached with True for a new domain and for an edited one. For example, calling
                ' twice with CORP and IsEditMode False adds the row on the first call and returns
                ' False on the second; with IsEditMode True the second call replaces the row.
                If returnvalue Then

                    Dim tmp_AddConnection As DataRow

                    tmp_AddConnection = ConnectionTable.NewRow()

                    tmp_AddConnection("Domain Name") = DomainName
                    tmp_AddConnection("Option Selected") = OptionSelected
                    tmp_AddConnection("Is LogonContext") = IsLogonContext
                    tmp_AddConnection("User Name") = Username
                    tmp_AddConnection("Is Credential Saved") = IsSaveAplet
                    tmp_AddConnection("Connection Status") = Status
                    tmp_AddConnection("Forest Name") = ForestName

                    ConnectionTable.Rows.Add(tmp_AddConnection)

                    tmp_AddConnection = Nothing

                    If IsSaveAplet = False Then

                        SaveInTempTable(DomainName, Username, password, IsLogonContext)
                    End If
                End If
            End If


            ' AcceptChanges marks added rows as unchanged and discards removed ones, so the table
            ' holds no pending changes afterwards.
            ConnectionTable.AcceptChanges()


            Return returnvalue

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveInConnectionTableForEnumDomains")

        End Try
    End Function
    ''' <summary>
    ''' Reads the domains of a forest reached through a given domain controller, or of the current
    ''' forest when strDcName is empty, and appends each non-empty NetBIOS name to the domains table
    ''' and to ConnectionTable. Unlike LoadADDomainListWithUpdater, no existing row is looked for
    ''' before AddNew. blnCleanUp empties only the domains table first; the servers table is left as
    ''' it is.
    ''' </summary>
    Public Shared Sub GetADDomainListUsingContextFromForest(ByVal blnCleanUp As Boolean, ByVal blnIsCurrentDomain As Boolean, ByVal strDcName As String, ByVal UserName As String, ByVal Password As String, ByVal IsLogonContext As Boolean)

        Dim ds As DirectoryEntry = New DirectoryEntry()

        Dim objADODBConnection, objADODBRecordSet As Object
        Dim DomForest As Domain
        Dim DomList As DomainCollection
        Dim NTForest As Forest
        Dim NetBiosDomainName As String


        Try
            Dim Result As Boolean

            If blnCleanUp Then

                If BackEndDatabase = DatabaseOption.MDB Then

                    Zap("tblADDomains", CurrentPath("NTFSManagerMain.lst", True), "")
                Else
                    ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityManager-" & System.Environment.MachineName, "")

                End If
            End If

            objADODBConnection = Nothing
            objADODBRecordSet = Nothing
            Result = False


            If BackEndDatabase = DatabaseOption.MDB Then
                objADODBConnection = CreateObject("ADODB.Connection")
                objADODBRecordSet = CreateObject("ADODB.Recordset")
                Result = OpenConnection(objADODBConnection, CurrentPath("NTFSManagerMain.lst", True))
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                Result = OpenDBConnectionEx(objADODBConnection, "NTFSSecurityManager-" & System.Environment.MachineName)
            End If

            If Result Then
                Dim blsnecessary As Boolean = False
                If BackEndDatabase = DatabaseOption.MDB Then
                    blsnecessary = OpenRecordSet(objADODBRecordSet, "select * from [tblADDomains] where 1=2", objADODBConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
                ElseIf BackEndDatabase = DatabaseOption.SQL Then
                    blsnecessary = OpenRecordsetEx(objADODBConnection, objADODBRecordSet, "select * from [MainDBtblADDomains] where 1=2")
                End If
                If blsnecessary Then

                    ' A DirectoryServer context binds to the named DC; the user name and password
                    ' are supplied only when both are non-empty, otherwise the DC is contacted
                    ' with the caller's own logon.
                    If strDcName IsNot Nothing AndAlso strDcName.Length <> 0 Then
                        If UserName IsNot Nothing AndAlso UserName.Length <> 0 AndAlso Password IsNot Nothing AndAlso Password.Length <> 0 Then
                            Dim context As DirectoryContext = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName, UserName, Password)
                            NTForest = Forest.GetForest(context)
                        Else
                            Dim context As DirectoryContext = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName)
                            NTForest = Forest.GetForest(context)
                        End If
                    Else
                        NTForest = Forest.GetCurrentForest()
                    End If

                    DomList = NTForest.Domains


                    For Each DomForest In DomList

                        NetBiosDomainName = String.Empty
                        NetBiosDomainName = GetNetBiosDomainName(DomForest.Name.ToString, strDcName, UserName, Password, Nothing)


                        If Not String.IsNullOrEmpty(NetBiosDomainName) Then


                            objADODBRecordSet.Addnew()
                            objADODBRecordSet("Domain Name") = NetBiosDomainName
                            objADODBRecordSet("Forest Name") = DomForest.Name.ToString
                            objADODBRecordSet.Update()

                            ' Each domain is registered as Not Connected in the logon context with
                            ' no user name; passing True for the saved-credential flag keeps
                            ' SaveInTempTable from being called, and with edit mode off a domain
                            ' already in ConnectionTable keeps its existing row.
                            SaveInConnectionTableForEnumDomains(NetBiosDomainName, DomForest.Name.ToString, 0, True, "", True, "Not Connected", "", False)


                        End If

                    Next
                End If


                If BackEndDatabase = DatabaseOption.MDB Then
                    CloseRecordset(objADODBRecordSet, True)
                Else
                    CloseRecordsetEx(objADODBRecordSet)
                End If
            End If
            If BackEndDatabase = DatabaseOption.MDB Then
                CloseConnection(objADODBConnection)
            Else
                CloseDBConnectionEx(objADODBConnection)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetADDomainListUsingContextFromForest")
        Finally

            If objADODBConnection IsNot Nothing Then
                objADODBConnection = Nothing
            End If

            If objADODBRecordSet IsNot Nothing Then
                objADODBRecordSet = Nothing
            End If

        End Try

    End Sub

End Class
