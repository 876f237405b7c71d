' Looks up Active Directory connection data for a domain: the list of servers, the credentials to
' use, the logon-context flag and the DC name. It also loads saved connections into a grid and
' starts each background job on request. Server lists come from the tblADServers cache in the MDB
' or SQL back end when it holds rows for the domain, and from a live enumeration when it does not.
' Credentials come from ConnectionTable, then from saved profiles or TempProfileTable.
' processupdater_ProcessStart picks the routine from the process name and passes shared fields
' such as UserName, Password, BuiltDomainName and CommonGrid, so callers must set these before
' starting a process.
Imports System.DirectoryServices
Imports System.Windows.Forms
Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Application.UI

Partial Public Class ADConnectionManager

    'Specifies the unique module name for Deployment

    Private Shared _LastEnumeratedServers As Generic.Dictionary(Of String, String)

    ''' <summary>
    ''' Binding is checked first. If GetBindingOptions fails, the cached rows for the domain are
    ''' deleted and an empty dictionary is returned. If it succeeds and the cache has rows, each
    ''' host name becomes a key with the domain as its value; otherwise EnumerateComputersTreeNode
    ''' runs with ServerEnumUserName and ServerEnumPassword. For example, cached rows srvA, srvB,
    ''' srvA for domain corp give {srvA: corp, srvB: corp}.
    ''' </summary>
    Public Shared Sub EnumerateADComputersForDomain(ByVal strDomainName As String, ByRef dctServerItems As Generic.Dictionary(Of String, String))
        Dim blnIsBind As Boolean
        Dim blnIsOpenConn As Boolean
        Dim dctGroupTree As Generic.Dictionary(Of String, String)
        Dim objConn As Object
        Dim objRst As Object
        Dim blnIsData As Boolean
        dctGroupTree = New Generic.Dictionary(Of String, String)
        objConn = Nothing
        objRst = Nothing
        blnIsBind = False
        blnIsOpenConn = False
        blnIsData = False
        Dim strDatabase As String = String.Empty

        Try
            ProcessUpdater.OnProcessStatusUpdate("Enumerating servers...")
            ProcessUpdater.OnProcessStatusUpdate("Enumerating servers for:" & Space(1) & strDomainName)
            strDatabase = String.Empty
            ' On SQL the table name gets the MainDB prefix, so the query reads
            ' [MainDBtblADServers]; on MDB it stays [tblADServers].
            If BackEndDatabase = DatabaseOption.SQL Then
                strDatabase = "MainDB"
            End If
            If (GetBindingOptions(strDomainName, blnIsBind, ProcessUpdater.UpdaterUI)) Then
                ' The source is the MDB file path from CurrentPath for MDB, or the connection name
                ' built from the machine name for SQL. IIf evaluates both arguments, so
                ' CurrentPath is called on SQL too. Doubling quotes turns a domain such as a'b
                ' into 'a''b' in the SQL text.
                If mGlob.HasData("Select * from [" & strDatabase & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", IIf(BackEndDatabase = DatabaseOption.MDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) = False Then
                    ProcessUpdater.OnProcessStatusUpdate("Enumerating servers for:" & Space(1) & strDomainName)
                    ' Runs only when the cache has no rows for this domain; its result replaces
                    ' the empty dictionary.
                    dctGroupTree = EnumerateComputersTreeNode(strDomainName, ServerEnumUserName, ServerEnumPassword, blnIsBind)
                Else
                    If BackEndDatabase = DatabaseOption.MDB Then
                        ' Only the MDB branch creates the ADODB objects here; the SQL branch
                        ' leaves objRst as Nothing and hands it to OpenRecordsetEx.
                        objConn = CreateObject("ADODB.Connection")
                        objRst = CreateObject("ADODB.Recordset")
                        blnIsOpenConn = mGlob.OpenConnection(objConn, mGlob.CurrentPath("NTFSManagerMain.lst", True))
                    ElseIf BackEndDatabase = DatabaseOption.SQL Then
                        blnIsOpenConn = mGlob.OpenDBConnectionEx(objConn, "NTFSSecurityManager-" & My.Computer.Name)
                    End If
                    ' If the connection fails, no rows are read and an empty dictionary is
                    ' returned, yet the close call below still runs.
                    If blnIsOpenConn Then
                        If BackEndDatabase = DatabaseOption.MDB Then
                            blnIsData = mGlob.OpenRecordSet(objRst, "Select * from tblADServers where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", objConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                        ElseIf BackEndDatabase = DatabaseOption.SQL Then
                            blnIsData = mGlob.OpenRecordsetEx(objConn, objRst, "Select * from [MainDBtblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'")
                        End If
                        If blnIsData Then
                            ' Late-bound ADODB recordset, read forward only until EOF; one status
                            ' message is sent per row.
                            Do While Not objRst.EOF
                                ProcessUpdater.OnProcessStatusUpdate("Enumerating servers for:" & Space(1) & strDomainName)
                                ' A host name that is already present is skipped, so a duplicate
                                ' row in the cache is added only once.
                                If Not dctGroupTree.ContainsKey(objRst("Host Name").value) Then dctGroupTree.Add(objRst("Host Name").value, strDomainName)
                                objRst.MoveNext()
                            Loop
                        End If
                        If BackEndDatabase = DatabaseOption.MDB Then
                            mGlob.CloseRecordset(objRst, True)
                        Else
                            mGlob.CloseRecordsetEx(objRst)
                        End If
                    End If
                    ' The connection is closed whether or not it opened, using the close routine
                    ' that matches the back end.
                    If BackEndDatabase = DatabaseOption.MDB Then
                        mGlob.CloseConnection(objConn)
                    Else
                        mGlob.CloseDBConnectionEx(objConn)
                    End If
                End If
            Else
                ' A failed binding clears the domain's cached servers, so a later call with a
                ' working binding finds no data and enumerates live again.
                If BackEndDatabase = DatabaseOption.MDB Then
                    Call mGlob.Zap("tblADServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "[Domain Name]=" & mGlob.Quotes(strDomainName))
                ElseIf BackEndDatabase = DatabaseOption.SQL Then
                    mGlob.ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityManager-" & My.Computer.Name, "[Domain Name]=" & mGlob.Quotes(strDomainName))
                End If
            End If

            ' The shared cache is overwritten even when the result is empty.
            _LastEnumeratedServers = dctGroupTree
            dctServerItems = dctGroupTree
        Catch ex As Exception
            ' The exception is logged and swallowed; the assignments above are skipped, so the
            ' caller's dictionary keeps whatever it held before.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateADComputersForDomain")
        End Try
    End Sub

    ''' <summary>
    ''' The user name and logon-context flag come from ConnectionTable. The password comes from the
    ''' saved profile named after that user. If there is no such profile and the connection is not
    ''' logon-context, it comes from column 2 of the TempProfileTable row keyed by the domain. When
    ''' no source matches, strPassword keeps the caller's value.
    ''' </summary>
    Public Shared Sub GetBindingCredentials(ByVal StrDomainName As String, ByRef strUserName As String, ByRef strPassword As String, ByRef blnLocalConnect As Boolean)
        Dim blnIsLocalBound As Boolean = False
        Try
            ' If the domain has no row, strUserName is left as passed and the flag stays False.
            FindUserNameFromConnectionTable(StrDomainName, strUserName, blnIsLocalBound)
            blnLocalConnect = blnIsLocalBound
            If ProfileManagment.IsProfileExists(strUserName) Then
                strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
            Else
                ' Logon-context connections never take a password from TempProfileTable.
                If blnIsLocalBound = False Then
                    If TempProfileTable.Rows.Count > 0 Then
                        ' Contains and Find both look up by primary key, so TempProfileTable must
                        ' have its key on the domain column.
                        If TempProfileTable.Rows.Contains(StrDomainName) Then
                            Dim TempRow As DataRow = TempProfileTable.Rows.Find(StrDomainName)
                            If Not TempRow Is Nothing Then strPassword = TempRow(2).ToString
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetBindingCredentials")
        End Try
    End Sub

    ''' <summary>
    ''' Rows.Find returns Nothing for a missing key, and IndexOf(Nothing) gives -1, so an unknown
    ''' domain leaves both outputs untouched. A null or empty domain, or an empty table, does the
    ''' same.
    ''' </summary>
    Public Shared Sub FindUserNameFromConnectionTable(ByVal strDomainName As String, ByRef strUsername As String, ByRef blnIsLocal As Boolean)
        Try
            If (String.IsNullOrEmpty(strDomainName) = False) Then
                If (ConnectionTable.Rows.Count > 0) Then
                    Dim rowIdx As Integer = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                    If (rowIdx > -1) Then
                        ' The cell is assigned straight to a String; a DBNull value would throw
                        ' and end up in the log instead.
                        strUsername = ConnectionTable.Rows(rowIdx).Item("User Name")
                        blnIsLocal = CBool(ConnectionTable.Rows(rowIdx).Item("Is LogonContext"))
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindUserNameFromConnectionTable")
        End Try
    End Sub

    ''' <summary>
    ''' Same key lookup as FindUserNameFromConnectionTable, but only the Is LogonContext flag is
    ''' read; blnIsLocal keeps its incoming value when no row matches.
    ''' </summary>
    Public Shared Sub FindLogonContextFromConnectionTable(ByVal strDomainName As String, ByRef blnIsLocal As Boolean)
        Try
            If (String.IsNullOrEmpty(strDomainName) = False) Then
                If (ConnectionTable.Rows.Count > 0) Then
                    Dim rowIdx As Integer = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                    If (rowIdx > -1) Then
                        blnIsLocal = CBool(ConnectionTable.Rows(rowIdx).Item("Is LogonContext"))
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindLogonContextFromConnectionTable")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the DCName column of the domain's ConnectionTable row; strDCName is unchanged for an
    ''' empty domain or a missing row.
    ''' </summary>
    Public Shared Sub FindDCNameFromConnectionTable(ByVal strDomainName As String, ByRef strDCName As String)
        Try
            If (String.IsNullOrEmpty(strDomainName) = False) Then
                If (ConnectionTable.Rows.Count > 0) Then
                    Dim rowIdx As Integer = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                    If (rowIdx > -1) Then
                        strDCName = ConnectionTable.Rows(rowIdx).Item("DCName")
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindDCNameFromConnectionTable")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the grid with one row per saved connection, in the column order domain, user, masked
    ''' password, status. Grid changes go through Invoke, which runs them on the thread that owns
    ''' dgStore, so the method can be called from another thread. When ConnectionTable is empty it
    ''' returns before clearing, so the grid keeps its old rows.
    ''' </summary>
    Public Shared Sub LoadPresentConnections(ByRef dgStore As DataGridView)
        Dim strPassword As String
        Dim rowCount As Integer
        Dim arrSelectedRows() As DataRow = Nothing
        Dim objSelectRow As DataRow
        Dim rowValues() As Object
        Try
            ProcessUpdater.OnProcessStatusUpdate("Collecting existing connections...")
            If ConnectionTable.Rows.Count <= 0 Then Exit Sub
            dgStore.Invoke(New MethodInvoker(AddressOf dgStore.Rows.Clear))
            ' Select returns a fixed array of rows, so the loop below works on a snapshot of the
            ' matching rows.
            arrSelectedRows = ConnectionTable.Select("[Domain Name]<>" & mGlob.Quotes(""))
            rowCount = 0
            For Each objSelectRow In arrSelectedRows
                ' Iterating over an array of objects returned by the Select method.
                If (Not dgStore Is Nothing) Then
                    ' Reset on every pass so a row for which SetPassWordChar sets nothing does not
                    ' show the previous row's password.
                    strPassword = String.Empty
                    SetPassWordChar(objSelectRow.Item("User Name").ToString(), strPassword, objSelectRow.Item("Domain Name").ToString())
                    rowValues = New Object() {objSelectRow.Item("Domain Name").ToString(), objSelectRow.Item("User Name").ToString(), strPassword, objSelectRow.Item("Connection Status").ToString()}
                    ' AddRow receives the grid and the value array as its two arguments,
                    ' marshalled through Invoke.
                    dgStore.Invoke(New AddGridViewRowCallBack(AddressOf AddRow), New Object() {dgStore, rowValues})
                    ProcessUpdater.OnProcessStatusUpdate(objSelectRow.Item("Domain Name").ToString)
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadPresentConnections")
        Finally
            arrSelectedRows = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup as EnumerateADComputersForDomain, but it leaves _LastEnumeratedServers
    ''' untouched and drops its ADODB references in Finally.
    ''' </summary>
    Public Shared Sub StoredADComputersForDomain(ByVal strDomainName As String, ByRef dctServerItems As Generic.Dictionary(Of String, String))
        ' Works like EnumerateADComputersForDomain; only the ways it differs are noted below.
        Dim blnIsBind As Boolean
        Dim dctGroupTree As Generic.Dictionary(Of String, String)
        Dim objConn As Object = Nothing
        Dim objRst As Object = Nothing
        Dim blnIsOpenConn As Boolean = False
        Dim blnIsData As Boolean

        dctGroupTree = New Generic.Dictionary(Of String, String)
        objConn = Nothing
        objRst = Nothing
        blnIsBind = False
        blnIsOpenConn = False
        blnIsData = False
        Dim strDatabase As String = String.Empty
        strDatabase = String.Empty
        Try
            ProcessUpdater.OnProcessStatusUpdate("Enumerating servers...")
            ProcessUpdater.OnProcessStatusUpdate("Enumerating servers for:" & Space(1) & strDomainName)


            ' strDatabase is set only inside this branch, because only this branch builds the
            ' prefixed query.
            If (GetBindingOptions(strDomainName, blnIsBind, ProcessUpdater.UpdaterUI)) Then
                If BackEndDatabase = DatabaseOption.SQL Then
                    strDatabase = "MainDB"
                End If
                Dim selectQuery As String = "Select * from [" & strDatabase & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'"
                Dim condition As Boolean = BackEndDatabase = DatabaseOption.MDB
                Dim source As String = "NTFSManagerMain.lst"
                ' As in EnumerateADComputersForDomain, IIf evaluates both branches, so CurrentPath
                ' runs even on the SQL back end.
                Dim tablePath As String = IIf(condition, mGlob.CurrentPath(source, True), "NTFSSecurityManager-" & My.Computer.Name)
                If mGlob.HasData(selectQuery, tablePath) = False Then
                    ProcessUpdater.OnProcessStatusUpdate("Enumerating servers for:" & Space(1) & strDomainName)
                    dctGroupTree = EnumerateComputersTreeNode(strDomainName, ServerEnumUserName, ServerEnumPassword, blnIsBind)
                Else
                    If BackEndDatabase = DatabaseOption.MDB Then
                        objConn = CreateObject("ADODB.Connection")
                        objRst = CreateObject("ADODB.Recordset")
                        blnIsOpenConn = mGlob.OpenConnection(objConn, mGlob.CurrentPath("NTFSManagerMain.lst", True))
                    ElseIf BackEndDatabase = DatabaseOption.SQL Then
                        blnIsOpenConn = mGlob.OpenDBConnectionEx(objConn, "NTFSSecurityManager-" & My.Computer.Name)
                    End If
                    If blnIsOpenConn Then
                        If BackEndDatabase = DatabaseOption.MDB Then
                            blnIsData = mGlob.OpenRecordSet(objRst, "Select * from tblADServers where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", objConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                        ElseIf BackEndDatabase = DatabaseOption.SQL Then
                            blnIsData = mGlob.OpenRecordsetEx(objConn, objRst, "Select * from [MainDBtblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'")
                        End If
                        If blnIsData Then
                            Do While Not objRst.EOF
                                ProcessUpdater.OnProcessStatusUpdate("Enumerating servers for:" & Space(1) & strDomainName)
                                If Not dctGroupTree.ContainsKey(objRst("Host Name").value) Then dctGroupTree.Add(objRst("Host Name").value, strDomainName)
                                objRst.MoveNext()
                            Loop
                        End If
                        If BackEndDatabase = DatabaseOption.MDB Then
                            mGlob.CloseRecordset(objRst, True)
                        Else
                            mGlob.CloseRecordsetEx(objRst)
                        End If
                    End If
                    If BackEndDatabase = DatabaseOption.MDB Then
                        mGlob.CloseConnection(objConn)
                    Else
                        mGlob.CloseDBConnectionEx(objConn)
                    End If
                End If
            Else
                If BackEndDatabase = DatabaseOption.MDB Then
                    Call mGlob.Zap("tblADServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "[Domain Name]=" & mGlob.Quotes(strDomainName))
                ElseIf BackEndDatabase = DatabaseOption.SQL Then
                    mGlob.ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityManager-" & My.Computer.Name, "[Domain Name]=" & mGlob.Quotes(strDomainName))
                End If
            End If
            ' Only the ByRef argument receives the result; on an exception it is not assigned and
            ' keeps its prior contents.
            dctServerItems = dctGroupTree
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "StoredADComputersForDomain")
        Finally
            ' These lines only drop the local references; closing was done above through the mGlob
            ' close routines.
            If objConn Is Nothing = False Then
                objConn = Nothing
            End If
            If objRst Is Nothing = False Then
                objRst = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A cancel request from the updater UI is passed straight back to CancelProcess.
    ''' </summary>
    Private Shared Sub processupdater_ProcessCancel(ByVal sender As Object, ByVal e As ProcessCancelEventArgs) Handles ProcessUpdater.ProcessCancel
        ProcessUpdater.CancelProcess()
    End Sub

    ''' <summary>
    ''' Marquee mode and cancelling are enabled before dispatch. The process name picks the routine,
    ''' and an unknown name does nothing. Each routine reads shared fields rather than event data,
    ''' so those fields must hold the intended values before the process starts.
    ''' </summary>
    Private Shared Sub processupdater_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles ProcessUpdater.ProcessStart
        ProcessUpdater.MarqueeStyle = True
        ProcessUpdater.CanCancel = True
        Try
            Select Case e.ProcessName
                Case "LoadExistingConnections"
                    LoadPresentConnections(CommonGrid)
                Case "enumerate"
                    GetADComputersInDomain(UserName, Password, LocalBinding, ATree, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Case "enumerateCombo"
                    GetADComputersInDomainForCombo(UserName, Password, LocalBinding, ANodeDomainName, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot, True)
                Case "enumerateex"
                    GetADComputersInDomainsEx(UserName, Password, LocalBinding, ATree, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Case "AllDomains"
                    ' _LastEnumeratedServers is passed ByRef and is also assigned inside the
                    ' method, so both paths end with the same dictionary. On failure it keeps its
                    ' previous contents.
                    EnumerateADComputersForDomain(BuiltDomainName, _LastEnumeratedServers)
                Case "LDAPCONNECTION"
                    EstablishLDAPConnection(CommonGrid)
                Case "BIND"
                    ' BIND and FORESTBIND make the same MakeBinding call; only the earlier
                    ' connection step differs.
                    MakeBinding(BuiltDomainName, UserName, Password, False, ProcessUpdater.UpdaterUI, Nothing)
                Case "LDAPFORESTCONNECTION"
                    EstablishLDAPForestConnection(CommonGrid)
                Case "FORESTBIND"
                    MakeBinding(BuiltDomainName, UserName, Password, False, ProcessUpdater.UpdaterUI, Nothing)
                Case "IVMODE"
                    MakeBackGroundConnections()
                Case "DOMENUM"
                    MakeDomainEnumeration()
            End Select
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "processupdater_ProcessStart")
        End Try
    End Sub
End Class
