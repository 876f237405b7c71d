' Fills a ComboBox with host names read from stored server tables, choosing an MDB or a SQL back
' end from ADConnectionManager.BackEndDatabase and filtering by domain name.
' FillWithComputersOnlyDCForCombo is the entry point: it picks a path by
' ADConnectionManager.EnumerationMode, may refresh or clear stored rows, and then hands off to
' GetCompInDomainOnlyDCForCombo or AddNodesOnlyDCForCombo. Each reader opens a connection, runs
' one query, appends each new "Host Name" value and closes the recordset before its connection.
' Every method picks the domain the same way: ANodeDomain when ABWithRoot is True and ANodeDomain
' is set, otherwise AStr_DomainName. Items already in the combo are skipped, so repeated calls do
' not duplicate host names.
Namespace ReportScheduling
Partial Module DomainTreeHelpers
    ''' <summary>
    ''' Appends the host name of every row for the chosen domain in tblADServers (MDB) or
    ''' MainDBtblADServers (SQL), with no server-type filter, unlike AddNodesOnlyDCForCombo. Any
    ''' exception ends the method quietly, and items added before the failure stay in the combo.
    ''' </summary>
    Public Sub AddComboItems(ByRef cboReference As ComboBox, ByRef ANodeDomain As String, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim rsSQLMain As Object = Nothing
        Dim rsMain As Object = Nothing
        Dim strSearchString As String = String.Empty
        Dim isOpenMain As Boolean = False
        Dim ABLoaded As Boolean = False
        Try
            ' Example: ABWithRoot=True with ANodeDomain="CORP" searches CORP; ABWithRoot=False
            ' searches AStr_DomainName even when ANodeDomain is set.
            If ABWithRoot = True And ANodeDomain Is Nothing = False Then
                strSearchString = ANodeDomain
            Else
                strSearchString = AStr_DomainName
            End If
            ' The MDB path creates ADODB objects itself and opens the file returned by
            ' CurrentPath. The SQL path lets OpenDBConnectionEx set up the connection from a name
            ' that includes the machine name.
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                rsSQLMain = CreateObject("ADODB.Connection")
                rsMain = CreateObject("ADODB.Recordset")
                isOpenMain = OpenConnection(rsSQLMain, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True))
            Else
                isOpenMain = OpenDBConnectionEx(rsSQLMain, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If (isOpenMain) Then
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    ' Single quotes are doubled so that a name such as O'Brien stays inside the
                    ' string literal. A forward-only, read-only cursor is enough because rows are
                    ' read once, in order.
                    ABLoaded = OpenRecordSet(rsMain, "Select * from tblADServers where [Domain Name]='" & Replace(strSearchString, "'", "''") & "'", rsSQLMain, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                Else
                    ABLoaded = OpenRecordsetEx(rsSQLMain, rsMain, "Select * from [MainDBtblADServers] where [Domain Name]='" & Replace(strSearchString, "'", "''") & "'")
                End If
                ' If the recordset fails to open, nothing is added, but the recordset and
                ' connection are still closed below.
                If (ABLoaded) Then
                    Dim ABookmark As Short = 0
                    If (ABWithRoot = True And ANodeDomain Is Nothing = False) Then
                        If (Not rsMain.EOF) Then
                            While (Not rsMain.EOF)
                                ' Contains skips duplicates. For example, two rows with host DC01
                                ' yield one item, and a host added by an earlier call is not added
                                ' again.
                                If (Not cboReference.Items.Contains(rsMain("Host Name").value)) Then
                                    cboReference.Items.Add(rsMain("Host Name").value)
                                End If
                                rsMain.MoveNext()
                            End While
                        End If
                    Else
                        If (Not rsMain.EOF) Then
                            While (Not rsMain.EOF)
                                If (Not cboReference.Items.Contains(rsMain("Host Name").value)) Then
                                    cboReference.Items.Add(rsMain("Host Name").value)
                                End If
                                rsMain.MoveNext()
                            End While
                        End If
                    End If
                End If
                ' The close helper matches the back end that opened the recordset, and the
                ' recordset is closed before its connection.
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    CloseRecordset(rsMain, True)
                Else
                    CloseRecordsetEx(rsMain)
                End If
            End If
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                CloseConnection(rsSQLMain)
            Else
                CloseDBConnectionEx(rsSQLMain)
            End If
        Catch ex As Exception
            ' On any exception only the local references are dropped and the method returns
            ' without telling the caller.
            If rsSQLMain Is Nothing Then
            Else
                rsSQLMain = Nothing
            End If
            If rsMain Is Nothing Then
            Else
                rsMain = Nothing
            End If
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Fills the combo with DC host names from tblServers (MDB) or MainDBtblServers (SQL). When
    ''' HasData finds no rows for the domain, it first has the COM object ARKInfo populate that
    ''' table. Errors jump to L1, are logged, and resume at L0 so cleanup still runs. bRet is set to
    ''' True before any query and is never set to False.
    ''' </summary>
    Public Function GetCompInDomainOnlyDCForCombo(ByRef cboReference As ComboBox, ByRef ANodeDomain As String, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        On Error GoTo L1
        Dim rsSQLMain As Object = Nothing
        Dim rsMainSQL As Object = Nothing
        Dim rsSQLConnct As Object = Nothing
        Dim cnSQLConnct As Object = Nothing
        Dim SQLDB As String = String.Empty
        Dim strSearchString As String
        Dim bRet As Boolean
        cnSQLConnct = Nothing
        rsSQLConnct = Nothing
        Dim isOpenMain As Boolean = False
        Dim ABLoaded As Boolean
        ABLoaded = False
        If ABWithRoot = True And ANodeDomain Is Nothing = False Then
            strSearchString = ANodeDomain
        Else
            strSearchString = AStr_DomainName
        End If
        bRet = True
        If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            ' NTFS_MDB_COMPUTER_QUERY is used as the SELECT prefix, and the where clause is
            ' appended below. If the back end is neither MDB nor SQL, SQLDB stays empty.
            SQLDB = NTFS_MDB_COMPUTER_QUERY
        Else
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then SQLDB = "Select * from [MainDBtblServers]"
        End If
        Dim SQLString As String
        SQLString = SQLDB & " where [Domain Name]='" & Replace(strSearchString, "'", "''") & "'"
        ' HasData gets the MDB file path or the SQL connection name, matching what the later open
        ' calls use. IIf evaluates both arguments, so both strings are always built.
        If (Not HasData(SQLString, IIf((NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB), NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name))) Then

            ' ARKInfo is created by ProgID and late bound. It is given the error log path, and in
            ' SQL mode it also gets a recordset over MainDBtblServers.
            Dim ARKInfo As Object = CreateObject("NTFSManagerSupport.ARKInfo")
            ARKInfo.ErrorLogFileName = NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                ARKInfo.IsMDB = True
            Else
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                    ARKInfo.IsMDB = False
                    ' The 1=2 condition returns no rows, so the recordset carries the table's
                    ' structure without data. If it cannot be opened, the method returns True at
                    ' once and the combo is not filled.
                    If (GetSQLRecordSet(cnSQLConnct, rsSQLConnct, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") = False) Then
                        Return bRet
                    End If
                    ARKInfo.rsSQLConnct = rsSQLConnct
                End If
            End If
            ' GetComputersInDomain receives the domain and the MDB file path in both modes.
            ARKInfo.GetComputersInDomain(strSearchString, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), 0)
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                ' The seeding recordset and connection are closed here, before the DC read opens
                ' its own connection.
                CloseRecordsetEx(rsSQLConnct)
                CloseDBConnectionEx(cnSQLConnct)
            End If
            ARKInfo = Nothing
        End If
        If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            rsSQLMain = CreateObject("ADODB.Connection")
            rsMainSQL = CreateObject("ADODB.Recordset")
            OpenConnection(rsSQLMain, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True))
            ' Only rows with [Server Type]='DC' are read, and this happens after any seeding
            ' above, so domain controllers just enumerated are included.
            OpenRecordSet(rsMainSQL, "Select * from tblServers where [Domain Name]='" & Replace(strSearchString, "'", "''") & "' and [Server Type]='DC'", rsSQLMain, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
        Else
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                If (OpenDBConnectionEx(rsSQLMain, "NTFSSecurityManager-" & My.Computer.Name)) Then
                    OpenRecordsetEx(rsSQLMain, rsMainSQL, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(strSearchString, "'", "''") & "' and [Server Type]='DC'")
                End If
            End If
        End If
        Dim Abookmark As Short = 0
        ' Host names are appended in recordset order, each at most once.
        If (ABWithRoot = True And ANodeDomain Is Nothing = False) Then
            If (Not rsMainSQL.EOF) Then
                While (Not rsMainSQL.EOF)
                    If (Not cboReference.Items.Contains(rsMainSQL("Host Name").value)) Then
                        cboReference.Items.Add(rsMainSQL("Host Name").value)
                    End If
                    rsMainSQL.MoveNext()
                End While
            End If
        Else
            If (Not rsMainSQL.EOF) Then
                While (Not rsMainSQL.EOF)
                    If (Not cboReference.Items.Contains(rsMainSQL("Host Name").value)) Then
                        cboReference.Items.Add(rsMainSQL("Host Name").value)
                    End If
                    rsMainSQL.MoveNext()
                End While
            End If
        End If
' L0 is reached both on the normal path and through Resume L0 after an error. In SQL mode it also
' closes the seeding objects from the ARKInfo step.
L0:
        If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            CloseRecordset(rsMainSQL, True)
            CloseConnection(rsSQLMain)
        Else
            CloseRecordsetEx(rsMainSQL)
            CloseDBConnectionEx(rsSQLMain)
            CloseRecordsetEx(rsSQLConnct)
            CloseDBConnectionEx(cnSQLConnct)
        End If
        Return bRet
L1:
        ' The error number and description are logged under "mGlob" and the function name. Resume
        ' L0 clears the error and continues with cleanup, so no exception reaches the caller.
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetCompInDomainOnlyDCForCombo")
        Resume L0

    End Function
    ''' <summary>
    ''' Browser-service mode goes through GetCompInDomainOnlyDCForCombo. Active Directory mode asks for binding options
    ''' first. Any other mode only reads what tblADServers already holds.
    ''' </summary>
    Public Sub FillWithComputersOnlyDCForCombo(ByRef cboReference As ComboBox, ByRef ANodeDomain As String, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        ' A wait cursor is shown for the whole fill. At the end, Processing is cleared,
        ' LockWindowUpdate(0) releases any window lock, and the default cursor is restored.
        Cursor.Current = Cursors.WaitCursor
        Dim strSearchString As String
        Dim strArgument As String
        Dim sDBName As String
        If (NTFSManagerCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService) Then
            GetCompInDomainOnlyDCForCombo(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        Else
            If (NTFSManagerCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory) Then
                strSearchString = String.Empty
                strArgument = String.Empty
                If (ABWithRoot = True And ANodeDomain Is Nothing = False) Then
                    strSearchString = ANodeDomain
                Else
                    strSearchString = AStr_DomainName
                End If
                sDBName = String.Empty
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                    ' sDBName is MAIN_DB only for SQL, where it prefixes the table name passed to
                    ' ZapSQLTable. For MDB it stays empty.
                    sDBName = MAIN_DB
                End If
                ' GetBindingOptions decides whether Active Directory enumeration proceeds and
                ' fills strArgument. When it returns False, the stored tblADServers rows for the
                ' domain are removed with Zap or ZapSQLTable before the table is read back.
                If (NTFSManagerCommon.ADConnectionManager.GetBindingOptions(strSearchString, strArgument, Nothing)) Then
                    ' The stored credentials are reset before GetBindingCredentials fills them by
                    ' reference, so values from an earlier domain are not carried over.
                    NTFSManagerCommon.ADConnectionManager.ServerEnumUserName = String.Empty
                    NTFSManagerCommon.ADConnectionManager.ServerEnumPassword = String.Empty
                    Dim blnUseOwnCredentials As Boolean = False
                    NTFSManagerCommon.ADConnectionManager.GetBindingCredentials(strSearchString, NTFSManagerCommon.ADConnectionManager.ServerEnumUserName, NTFSManagerCommon.ADConnectionManager.ServerEnumPassword, blnUseOwnCredentials)
                    ' blnUseOwnCredentials becomes IsLocalBinding and is passed on together with
                    ' the user name and password.
                    NTFSManagerCommon.ADConnectionManager.IsLocalBinding = blnUseOwnCredentials
                    NTFSManagerCommon.ADConnectionManager.ShowStatusEnumerationCombo(strArgument, "enumerateCombo", NTFSManagerCommon.ADConnectionManager.ServerEnumUserName, NTFSManagerCommon.ADConnectionManager.ServerEnumPassword, NTFSManagerCommon.ADConnectionManager.IsLocalBinding, cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    ' The DC rows are read back from tblADServers only after
                    ' ShowStatusEnumerationCombo has run.
                    AddNodesOnlyDCForCombo(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Else
                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        ' Quotes wraps the domain name for the delete filter.
                        Zap("tblADServers", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "[Domain Name]=" & Quotes(strSearchString))
                    Else
                        ZapSQLTable("[" & sDBName & "tblADServers]", "NTFSSecurityManager-" & My.Computer.Name, "[Domain Name]=" & Quotes(strSearchString))
                    End If
                    AddNodesOnlyDCForCombo(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                End If
            Else
                AddNodesOnlyDCForCombo(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            End If
        End If
        Processing = False
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Uses the same connection, query and cleanup steps as AddComboItems, but the query adds
    ''' [Server Type]='DC', so only domain controllers are appended. It reads stored rows only and
    ''' starts no enumeration itself.
    ''' </summary>
    Public Sub AddNodesOnlyDCForCombo(ByRef cboReference As ComboBox, ByRef ANodeDomain As String, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim rsSQLMain As Object = Nothing
        Dim rsMain As Object = Nothing
        Dim strSearchString As String = String.Empty
        Dim isOpenMain As Boolean = False
        Dim ABLoaded As Boolean = False
        Try
            If ABWithRoot = True And ANodeDomain Is Nothing = False Then
                strSearchString = ANodeDomain
            Else
                strSearchString = AStr_DomainName
            End If
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                rsSQLMain = CreateObject("ADODB.Connection")
                rsMain = CreateObject("ADODB.Recordset")
                isOpenMain = OpenConnection(rsSQLMain, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True))
            Else
                isOpenMain = OpenDBConnectionEx(rsSQLMain, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If (isOpenMain) Then
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    ' The DC filter is a fixed literal; only the domain name is quoted.
                    ABLoaded = OpenRecordSet(rsMain, "Select * from tblADServers where [Domain Name]='" & Replace(strSearchString, "'", "''") & "' and [Server Type]='DC'", rsSQLMain, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                Else
                    ABLoaded = OpenRecordsetEx(rsSQLMain, rsMain, "Select * from [MainDBtblADServers] where [Domain Name]='" & Replace(strSearchString, "'", "''") & "' and [Server Type]='DC'")
                End If
                If (ABLoaded) Then
                    Dim ABookmark As Short = 0
                    If (ABWithRoot = True And ANodeDomain Is Nothing = False) Then
                        ' An empty result leaves the combo unchanged.
                        If (rsMain.EOF) Then
                        Else
                            While (Not rsMain.EOF)
                                If (Not cboReference.Items.Contains(rsMain("Host Name").value)) Then
                                    cboReference.Items.Add(rsMain("Host Name").value)
                                End If
                                rsMain.MoveNext()
                            End While
                        End If
                    Else
                        If (rsMain.EOF) Then
                        Else
                            While (Not rsMain.EOF)
                                If (Not cboReference.Items.Contains(rsMain("Host Name").value)) Then
                                    cboReference.Items.Add(rsMain("Host Name").value)
                                End If
                                rsMain.MoveNext()
                            End While
                        End If
                    End If
                End If
                ' The recordset is closed with the helper for its back end before the connection
                ' is closed below.
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    CloseRecordset(rsMain, True)
                Else
                    CloseRecordsetEx(rsMain)
                End If
            End If
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                CloseConnection(rsSQLMain)
            Else
                CloseDBConnectionEx(rsSQLMain)
            End If
        Catch ex As Exception
            ' Any exception, such as a row with no "Host Name" field, ends the method silently,
            ' and the items added so far are kept.
            If rsSQLMain Is Nothing Then
            Else
                rsSQLMain = Nothing
            End If
            If rsMain Is Nothing Then
            Else
                rsMain = Nothing
            End If
            Exit Sub
        End Try
    End Sub
End Module
End Namespace
