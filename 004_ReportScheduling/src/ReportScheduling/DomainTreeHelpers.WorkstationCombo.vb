' Fills a ComboBox with the host names of a domain's workstations, read from either a local MDB
' file or a SQL database depending on ADConnectionManager.BackEndDatabase, which every routine
' checks before choosing table names and helper calls. FillComboWithComputersOnlyWOrkstations is
' the entry point and uses ADConnectionManager.EnumerationMode to choose a path. Mode 0 reads the
' server table and fills it first through a late-bound enumeration object when the domain has no
' rows. Mode 1 binds with AD credentials, runs the status enumeration and then reads the AD server
' table, and any other mode reads that table directly. A separate routine replaces the stored DC
' and workstation choice of a grant task with one new row.
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Module DomainTreeHelpers

#Region "Declarations"

#Region "Constants"

#End Region

#End Region

#Region "Get Computers"

    ''' <summary>
    ''' Returns True as soon as the domain is chosen, before any database work, and the error
    ''' handler does not reset it, so the result does not report whether rows were found. Errors are
    ''' caught by On Error and logged, then control resumes at the shared cleanup label.
    ''' </summary>
    Public Function GetComputersInDomainComboOnlyWorkStations(ByRef cboReference As ComboBox, ByRef ANodeDomain As String, ByRef ABWithSelectedPicture As Boolean, _
                                                              ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        On Error GoTo Err_Handler

        Dim blnConnected As Boolean
        Dim i As Short
        Dim objARKInfo As Object
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim objSQLConnection As Object
        Dim objSQLRecordSet As Object
        Dim blnFound As Boolean
        Dim Str_Domain As String
        Dim strQuery As String = String.Empty

        objSQLConnection = Nothing
        objSQLRecordSet = Nothing
        blnConnected = False
        blnFound = False

        ' When ABWithRoot is True and a node domain is supplied, the node's domain wins; otherwise
        ' the optional domain name is used, which defaults to an empty string.
        If ABWithRoot And Not ANodeDomain Is Nothing Then
            Str_Domain = ANodeDomain
        Else
            Str_Domain = AStr_DomainName
        End If

        GetComputersInDomainComboOnlyWorkStations = True

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strQuery = NTFS_MDB_COMPUTER_QUERY
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strQuery = "Select * from [MainDBtblServers]"
        End If

        ' Single quotes are doubled so that a domain name containing an apostrophe stays inside
        ' the SQL literal, for example dev'lab becomes 'dev''lab'. This filtered query only checks
        ' whether anything is stored for the domain; the rows that fill the combo are read later
        ' with an extra Server Type filter.
        Dim strFilterQuery As String = strQuery & " where [Domain Name]='" & Replace(Str_Domain, "'", "''") & "'"
        ' IIf evaluates both branches before choosing one and returns Object, hence the CStr. MDB
        ' uses the local database file path, and SQL uses a connection name built from the machine
        ' name.
        Dim strDataSource As String = CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name))

        ' The enumeration object runs only when nothing at all is stored for the domain, so once
        ' rows exist later calls read the stored rows without enumerating again.
        If Not HasData(strFilterQuery, strDataSource) Then
            '---Enumerating the computers of the domain when nothing is stored----
            objARKInfo = CreateObject("NTFSManagerSupport.ARKInfo")
            objARKInfo.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objARKInfo.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                objARKInfo.IsMDB = False
                ' The condition 1=2 matches no rows, so the recordset is empty but carries the
                ' table's columns, and it is handed to the enumeration object for the SQL backend.
                If Not GetSQLRecordSet(objSQLConnection, objSQLRecordSet, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") Then
                    Exit Function
                End If
                objARKInfo.rsSQLConnct = objSQLRecordSet
            End If

            objARKInfo.GetComputersInDomain(Str_Domain, mGlob.CurrentPath("NTFSManagerMain.lst", True), 0)

            ' The SQL objects used only for enumeration are closed here, before the main read
            ' opens its own connection.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(objSQLRecordSet)
                CloseDBConnectionEx(objSQLConnection)
            End If
            objARKInfo = Nothing
        End If

        ' The read is limited to rows whose Server Type is Member, which is what restricts the
        ' combo to workstations.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            objRecordSet = CreateObject("ADODB.Recordset")
            OpenConnection(objConnection, mGlob.CurrentPath("NTFSManagerMain.lst", True))
            OpenRecordSet(objRecordSet, "Select * from tblServers where [Domain Name]='" & Replace(Str_Domain, "'", "''") & "' and [Server Type]='Member'", objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' If the SQL connection fails, no recordset is opened, and the later EOF check on a
            ' Nothing object raises an error that the handler logs.
            If OpenDBConnectionEx(objConnection, "NTFSSecurityManager-" & My.Computer.Name) Then
                OpenRecordsetEx(objConnection, objRecordSet, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(Str_Domain, "'", "''") & "' and [Server Type]='Member'")
            End If
        End If

        i = 0
        ' Both branches run the same loop, so ABWithRoot only decides which domain name is
        ' queried, not how the rows are added.
        If ABWithRoot And Not ANodeDomain Is Nothing Then
            If Not objRecordSet.EOF Then
                Do While Not objRecordSet.EOF
                    ' The combo is not cleared first, and Contains skips duplicates. If the combo
                    ' already holds WS1 and the rows are WS1 and WS2, only WS2 is appended.
                    If Not cboReference.Items.Contains(objRecordSet("Host Name").value) Then
                        cboReference.Items.Add(objRecordSet("Host Name").value)
                    End If
                    objRecordSet.MoveNext()
                Loop
            End If
        Else
            If objRecordSet.EOF Then
            Else
                Do While Not objRecordSet.EOF
                    If Not cboReference.Items.Contains(objRecordSet("Host Name").value) Then
                        cboReference.Items.Add(objRecordSet("Host Name").value)
                    End If
                    objRecordSet.MoveNext()
                Loop
            End If
        End If

' This label is reached both after a normal finish and through Resume after an error, so the
' recordset and connections are closed on both paths.
Exit_Function:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(objRecordSet, True)
            CloseConnection(objConnection)
        Else
            CloseRecordsetEx(objRecordSet)
            CloseDBConnectionEx(objConnection)
            CloseRecordsetEx(objSQLRecordSet)
            CloseDBConnectionEx(objSQLConnection)
        End If
        Exit Function

Err_Handler:
        ' The error is logged with a fixed module and procedure label, and execution then
        ' continues at the cleanup label.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomain_OnlyWorkStations")
        Resume Exit_Function
    End Function

#End Region

#Region "AddNodes"

    ''' <summary>
    ''' Reads the AD server table (tblADServers, or MainDBtblADServers on SQL) rather than the table
    ''' used by the stored-data path, and never enumerates. The combo fills only if both the
    ''' connection and the recordset open.
    ''' </summary>
    Public Sub AddNodesComboOnlyWorkStations(ByRef cboReference As ComboBox, ByRef ANodeDomain As String, ByRef ABWithSelectedPicture _
                                             As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)

        Dim IsConnected As Boolean
        Dim i As Short
        Dim DBConnection As New Object
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim blnRecordsetOpened As Boolean
        Dim Str_Domain As String = String.Empty

        IsConnected = False
        blnRecordsetOpened = False

        Try
            If ABWithRoot And Not ANodeDomain Is Nothing Then
                Str_Domain = ANodeDomain
            Else
                Str_Domain = AStr_DomainName
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                objRecordSet = CreateObject("ADODB.Recordset")
                IsConnected = OpenConnection(objConnection, mGlob.CurrentPath("NTFSManagerMain.lst", True))
            Else
                IsConnected = OpenDBConnectionEx(objConnection, "NTFSSecurityManager-" & My.Computer.Name)
            End If

            ' The recordset is closed only inside this block, because it exists only when the
            ' connection opened. The connection close below runs in either case.
            If IsConnected Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    blnRecordsetOpened = OpenRecordSet(objRecordSet, "Select * from tblADServers where [Domain Name]='" & Replace(Str_Domain, "'", "''") & "' and [Server Type]='Member'", objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                Else
                    blnRecordsetOpened = OpenRecordsetEx(objConnection, objRecordSet, "Select * from [MainDBtblADServers] where [Domain Name]='" & Replace(Str_Domain, "'", "''") & "' and [Server Type]='member'")
                End If

                If blnRecordsetOpened Then
                    i = 0
                    If ABWithRoot And Not ANodeDomain Is Nothing Then
                        If Not objRecordSet.EOF Then
                            Do While Not objRecordSet.EOF
                                ' As in the other reader, existing items stay in the combo and
                                ' host names already present are skipped.
                                If Not cboReference.Items.Contains(objRecordSet("Host Name").value) Then
                                    cboReference.Items.Add(objRecordSet("Host Name").value)
                                End If
                                objRecordSet.MoveNext()
                            Loop
                        End If
                    Else
                        If Not objRecordSet.EOF Then
                            Do While Not objRecordSet.EOF
                                If Not cboReference.Items.Contains(objRecordSet("Host Name").value) Then
                                    cboReference.Items.Add(objRecordSet("Host Name").value)
                                End If
                                objRecordSet.MoveNext()
                            Loop
                        End If
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objRecordSet, True)
                Else
                    CloseRecordsetEx(objRecordSet)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        Catch ex As Exception
            If Not objConnection Is Nothing Then
                objConnection = Nothing
            End If
            If Not objRecordSet Is Nothing Then
                objRecordSet = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "Fill Combo with Computers"

    ''' <summary>
    ''' Sets a wait cursor and the shared Processing flag for the duration of the fill, then resets
    ''' both at the end.
    ''' </summary>
    Public Sub FillComboWithComputersOnlyWOrkstations(ByRef cboReference As ComboBox, ByRef ANodeDomain As String, Optional _
                                           ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As _
                                           String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional _
                                           ByRef ABWithRoot As Boolean = True)

        Cursor.Current = Cursors.WaitCursor
        Processing = True
        ' Mode 0 takes the stored-server path, which can enumerate the domain when nothing is
        ' stored. Mode 1 takes the AD binding path. Any other mode only reads what is already in
        ' the AD server table.
        If ADConnectionManager.EnumerationMode = 0 Then
            GetComputersInDomainComboOnlyWorkStations(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        ElseIf ADConnectionManager.EnumerationMode = 1 Then
            Dim IsLocal As Boolean
            Dim sDomToDelete As String
            Dim sTable As Object
            sDomToDelete = String.Empty
            IsLocal = False
            If ABWithRoot And Not ANodeDomain Is Nothing Then
                sDomToDelete = ANodeDomain
            Else
                sDomToDelete = AStr_DomainName
            End If
            ' sTable stays empty for MDB. For SQL it becomes the MAIN_DB prefix, which is joined
            ' to tblADServers in the table name used by the delete below.
            sTable = String.Empty
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                sTable = MAIN_DB
            End If
            Dim sCompleteDomainName As String = sDomToDelete

            ' The domain name is copied into sCompleteDomainName, and that copy is what the
            ' binding, credential and delete calls receive.
            If ADConnectionManager.GetBindingOptions(sCompleteDomainName, IsLocal, Nothing) Then
                ' The shared enumeration credentials are cleared before the lookup so that values
                ' left from an earlier domain are not passed on if the lookup sets nothing.
                ADConnectionManager.ServerEnumUserName = String.Empty
                ADConnectionManager.ServerEnumPassword = String.Empty

                Dim blnLocalBinding As Boolean = False

                ADConnectionManager.GetBindingCredentials(sCompleteDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, blnLocalBinding)
                ADConnectionManager.IsLocalBinding = blnLocalBinding

                ' The status enumeration receives the same combo and arguments as the reader.
                ' AddNodesComboOnlyWorkStations then adds the workstation rows from the AD server
                ' table, skipping names already present.
                ADConnectionManager.ShowStatusEnumerationCombo(IsLocal, "enumerateCombo", _
                        ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, _
                        ADConnectionManager.IsLocalBinding, cboReference, ANodeDomain, _
                        ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                AddNodesComboOnlyWorkStations(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            Else
                'Zaping the data depending upon the backend--

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    '---Zaping the data from the table tblADservers----
                    Zap("tblADServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "[Domain Name]=" & Quotes(sCompleteDomainName))
                Else
                    ' The stored AD rows for this domain are deleted before
                    ' AddNodesComboOnlyWorkStations reads the same table, so no stale hosts from
                    ' an earlier run are added.
                    ZapSQLTable("[" & sTable & "tblADServers]", "NTFSSecurityManager-" & My.Computer.Name, "[Domain Name]=" & Quotes(sCompleteDomainName))
                End If
                AddNodesComboOnlyWorkStations(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            End If
        Else
            AddNodesComboOnlyWorkStations(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        End If

        Processing = False

        ' Passing 0 to LockWindowUpdate releases any window-update lock that is in effect, so the
        ' UI can repaint.
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

#End Region

#Region "GrantEnumeration"

    ''' <summary>
    ''' Replaces a task's grant-enumeration settings: it deletes every row with the task name, then
    ''' inserts one row holding the DC server, DC domain, DC option, workstation server and
    ''' workstation domain. strResName prefixes the table name only on SQL, and strDBName is a file
    ''' path for MDB or a connection name for SQL.
    ''' </summary>
    Public Sub SaveSelectedServerForAccountEnumerationforGrant(ByRef strTaskName As String, ByRef strDBName As String, ByVal strResName As String, ByVal strDCServerName As String, ByVal strDCDomainName As String, ByVal DCOptionSlected As Integer, ByVal strWkServerName As String, ByVal strWkDomainName As String)
        '-----------
        'Purpose        : Adds Selected Server in MDB for enumeration
        'Parameters     : ServerName, DomainName
        'Returns        : None
        '-----------

        Dim blnSuccess As Boolean = False
        Dim objConnection As Object
        Dim objRecordSet As Object
        Dim blnSuccess1 As Boolean = False
        objConnection = Nothing
        objRecordSet = Nothing

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                objConnection = CreateObject("ADODB.Connection")
                ' The delete runs before the connection is opened, so a task saved twice ends with
                ' a single row. Saving "Nightly" again removes the old Nightly row and adds the
                ' new one.
                Zap("tblGrantAccountEnumerationInfo", strDBName, "[TaskName] = " & Quotes(strTaskName))

                blnSuccess = OpenConnection(objConnection, strDBName)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                ZapSQLTable("[" & strResName & "tblGrantAccountEnumerationInfo]", strDBName, _
                            "[TaskName] = " & Quotes(strTaskName))

                blnSuccess = OpenDBConnectionEx(objConnection, strDBName)

            End If

            If blnSuccess Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                    objRecordSet = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 gives an empty recordset with the table's columns to add
                    ' into. Optimistic locking is used instead of read-only because AddNew and
                    ' Update write through it.
                    blnSuccess1 = OpenRecordSet(objRecordSet, "Select * from [tblGrantAccountEnumerationInfo]" _
                                                & " where 1=2", objConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    blnSuccess1 = OpenRecordsetEx(objConnection, _
                                            objRecordSet, _
                                            "Select * from [" & strResName & "tblGrantAccountEnumerationInfo]" & _
                                            " where 1=2")

                End If


                If blnSuccess1 Then

                    ' AddNew followed by Update writes exactly one row. If Update fails, the
                    ' exception goes to the Catch block, and the recordset and connection are not
                    ' closed.
                    objRecordSet.AddNew()

                    objRecordSet("TaskName").Value = strTaskName
                    objRecordSet("DCServerName").Value = strDCServerName
                    objRecordSet("DCDomainName").Value = strDCDomainName
                    objRecordSet("DCOption").Value = DCOptionSlected
                    objRecordSet("WkServerName").Value = strWkServerName
                    objRecordSet("WkDomainName").Value = strWkDomainName
                    objRecordSet.Update()


                    ' The recordset is closed only when it opened, and the connection is closed
                    ' whenever it opened, using the helper that matches the backend.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRecordSet, True)
                    Else
                        CloseRecordsetEx(objRecordSet)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If

            End If

        Catch ex As Exception
            '-------------
            ' Purpose:     If any error found
            ' Use  : WriteToLog
            '-------------
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SaveSelectedServerForAccountEnumeration")
        End Try

    End Sub
#End Region

End Module
End Namespace
