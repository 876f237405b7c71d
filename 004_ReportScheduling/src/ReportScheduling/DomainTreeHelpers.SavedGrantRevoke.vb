' Reads saved grant and revoke search data from the permission-manager database, using either an
' Access database through late-bound ADODB objects or the SQL back end, as chosen by
' ADConnectionManager.BackEndDatabase. Each routine opens a connection, opens one recordset on a
' backend-specific table (SQL tables carry a PermissionManager prefix), reads its rows, then
' closes the recordset before the connection. The two loaders return task-name-to-description
' dictionaries, and the getters fill ByRef arguments from the rows for one task name. Exceptions
' are logged and not rethrown, so callers receive whatever was filled before the failure.
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Builds a dictionary of saved grant searches, keyed by TaskName with Description as the
    ''' value, from the grant search reports table of the active back end. The argument picks the
    ''' database name through DbName or SingleSQLDbName. An empty dictionary comes back if the
    ''' connection or recordset cannot be opened.
    ''' </summary>
    Function LoadSavedReportsforGrant(ByVal PERMISSION_MANAGER As String) As Dictionary(Of String, String)
        ' -----------------------------------------------------------
        '  Function : LoadSavedReportsforGrant()
        '  Purpose  : Load saved reports
        ' -----------------------------------------------------------
        Dim objCon As Object
        Dim rs As Object
        Dim isConOpen As Boolean
        Dim Flag As Boolean
        ' The dictionary is created before the Try, so the function never returns Nothing, even
        ' when opening or reading fails.
        Dim ndic As New Dictionary(Of String, String)
        objCon = Nothing
        rs = Nothing
        isConOpen = False
        Flag = False
        Try
            ' The back-end check picks both the open routine and the database-name lookup. The
            ' same check is repeated at every later step, so Access objects are always closed with
            ' the Access helpers and SQL objects with the Ex helpers.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                '//Open Connection
                objCon = CreateObject("ADODB.Connection")
                isConOpen = OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                '//Open Connection 
                isConOpen = OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If isConOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    '//Open recordset 
                    rs = CreateObject("ADODB.Recordset")
                    ' Opened forward-only because the rows are read once from start to end. The
                    ' SQL branch passes no cursor or lock options.
                    Flag = OpenRecordSet(rs, "Select * from [tblGrantSearchReports]", objCon, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    '//Open Recordset
                    Flag = OpenRecordsetEx(objCon, rs, "Select * from [PermissionManagertblGrantSearchReports]")
                End If
                If Flag Then
                    'Retrive saved Reports from [tblGrantSearchReports](access) [PermissionManagertblGrantSearchReports](SQL)
                    Err.Clear()
                    Do While Not rs.Eof
                        ' Rows are skipped when TaskName is null or equals UNSAVED_SEARCH in any
                        ' letter case. A repeated TaskName makes Dictionary.Add throw, which jumps
                        ' to the Catch, so the caller gets only the entries added before the
                        ' repeat. A null Description becomes an empty string through DBNull's
                        ' ToString.
                        If Not IsDBNull(rs("TaskName").value) Then
                            '//If task Name is not empty
                            If Not String.Equals(CStr(rs("TaskName").value), UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) Then
                                '//If task Name is not "<New search(unsaved)>"
                                ndic.Add(CStr(rs("TaskName").value), rs("Description").value.ToString)
                            End If
                        End If
                        ' Without MoveNext the Eof test never changes and the loop would not end.
                        rs.MoveNext
                    Loop
                    ' The recordset is closed before the connection that owns it. This step is
                    ' reached only when the recordset opened.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If
                End If
                'Close connection
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objCon)
                Else
                    CloseDBConnectionEx(objCon)
                End If
            End If
        Catch ex As Exception
            ' The catch logs through Err, which Visual Basic fills from the caught exception. It
            ' then hands the objects and both success flags to CloseReportDbObjects, because the
            ' normal close steps above were skipped.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadSavedSearchReports")
            CloseReportDbObjects(objCon, rs, isConOpen, Flag)
        End Try
        ' This holds a full result, a partial result after an exception, or an empty dictionary.
        Return ndic
    End Function

    ''' <summary>
    ''' Same flow as LoadSavedReportsforGrant, but reads the revoke search reports tables, with the
    ''' same filtering, duplicate-key behaviour and error handling.
    ''' </summary>
    Function LoadSavedReportsforRevoke(ByVal PERMISSION_MANAGER As String) As Dictionary(Of String, String)
        ' -----------------------------------------------------------
        '  Function : LoadSavedReportsforRevoke()
        '  Purpose  : Load saved reports
        ' -----------------------------------------------------------
        Dim objCon As Object
        Dim rs As Object
        Dim isConOpen As Boolean
        Dim Flag As Boolean
        Dim ndic As New Dictionary(Of String, String)
        objCon = Nothing
        rs = Nothing

        isConOpen = False
        Flag = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                '//Open Connection
                objCon = CreateObject("ADODB.Connection")
                isConOpen = OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                '//Open Connection 
                isConOpen = OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If isConOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    '//Open recordset
                    rs = CreateObject("ADODB.Recordset")
                    ' Only the table name differs from the grant loader. The Access and SQL table
                    ' names must stay paired in the same way.
                    Flag = OpenRecordSet(rs, "Select * from [tblRevokeSearchReports]", objCon, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    '//Open Recordset
                    Flag = OpenRecordsetEx(objCon, rs, "Select * from [PermissionManagertblRevokeSearchReports]")
                End If
                If Flag Then
                    'Retrive saved Reports from [tblRevokeSearchReports](access) [PermissionManagertblRevokeSearchReports](SQL)
                    Err.Clear()
                    Do While Not rs.Eof
                        If Not IsDBNull(rs("TaskName").value) Then
                            '//If task Name is not empty
                            If Not String.Equals(CStr(rs("TaskName").value), UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) Then
                                '//If task Name is not "<New search(unsaved)>"
                                ndic.Add(CStr(rs("TaskName").value), rs("Description").value.ToString)
                            End If
                        End If
                        rs.MoveNext
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If
                End If
                'Close connection
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objCon)
                Else
                    CloseDBConnectionEx(objCon)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadSavedSearchReports")
            CloseReportDbObjects(objCon, rs, isConOpen, Flag)
        End Try
        ' Returns the revoke dictionary, which may be empty or partial under the same rules as the
        ' grant loader.
        Return ndic
    End Function

    ''' <summary>
    ''' Reads the saved apply-onto option for one grant task into the ByRef arguments.
    ''' PERMISSION_MANAGER here is not a parameter but the value in scope for the module. If no row
    ''' matches or the open fails, lstItems and mode keep the values the caller passed in. The catch
    ''' only logs and does not close the connection or recordset.
    ''' </summary>
    Public Sub GetSelectedApplyontooptionforGrant(ByVal strTaskName As String, ByRef lstItems As String, ByRef mode As Boolean)
        ' -----------------------------------------------------------
        '  Procedure : GetSelectedApplyontooptionforGrant()
        '  Purpose  : GetSelectedApplyontoOption
        ' -----------------------------------------------------------
        Dim objCon As Object
        Dim rs As Object
        Dim isConOpen As Boolean
        Dim Flag As Boolean
        objCon = Nothing
        rs = Nothing
        isConOpen = False
        Flag = False
        Try
            '//open connection 
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objCon = CreateObject("ADODB.Connection")
                isConOpen = OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                isConOpen = OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If isConOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    '//open recordset [tblGrantSelectedApplyontoOption]
                    rs = CreateObject("ADODB.Recordset")
                    ' The task name goes into the WHERE clause through Quotes and string
                    ' concatenation, so only rows for that TaskName are returned.
                    Flag = OpenRecordSet(rs, "Select * from [tblGrantSelectedApplyontoOption] where [TaskName]=" & Quotes(strTaskName), objCon, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    '//open recordset [PermissionManagertblGrantSelectedApplyontoOption]
                    Flag = OpenRecordsetEx(objCon, rs, "Select * from [PermissionManagertblGrantSelectedApplyontoOption] where [TaskName]=" & Quotes(strTaskName))
                End If
                If Flag Then
                    ' Rows are read only when the Err object holds no error number.
                    If Err.Number = 0 Then
                        'Retrive all selected applyonto option
                        Do While Not rs.Eof
                            ' Only an exact "Y" in Mode gives True, so "y", "N" or any other text
                            ' gives False. With several matching rows each pass overwrites both
                            ' outputs, so the last row read wins.
                            mode = IIf(rs("Mode").Value = "Y", True, False)
                            ' The Name column is copied as text, one row's value at a time, not
                            ' gathered into a list.
                            lstItems = (rs("Name").value).ToString
                            rs.Movenext
                        Loop
                    End If
                    'Close recordset 
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If
                End If
                'Close connection
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objCon)
                Else
                    CloseDBConnectionEx(objCon)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedApplyontoOption")
        End Try
    End Sub

    ''' <summary>
    ''' Loads eight Y/N rule flags for one grant task into the ByRef Booleans, using the same
    ''' connect, read and close order as the other getters. If no row matches, every flag keeps the
    ''' value the caller passed in. With several rows, the values from the last row read are kept.
    ''' </summary>
    Public Sub GetSelectedApplyRules(ByVal strTaskName As String, ByRef ResetAllExplicitAccount As Boolean, ByRef RemoveExplicit As Boolean, ByRef ResetExistAccount As Boolean, ByRef ModifyExistAccount As Boolean, ByRef AllowInheritance As Boolean, ByRef Copyinheritance As Boolean, ByRef RemoveInheritance As Boolean, ByRef IncludeDescendants As Boolean)
        ' -----------------------------------------------------------
        '  Procedure : GetSelectedApplyRules()
        ' ----------------------------------------------------------- 
        Dim objCon As Object
        Dim rs As Object
        Dim isConOpen As Boolean
        Dim Flag As Boolean
        objCon = Nothing
        rs = Nothing
        isConOpen = False
        Flag = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                '//open connection (access)
                objCon = CreateObject("ADODB.Connection")
                isConOpen = OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                '//open connection (SQL)
                isConOpen = OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If isConOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    '//open recordset [tblGrantSelectedApplyRules]
                    rs = CreateObject("ADODB.Recordset")
                    Flag = OpenRecordSet(rs, "Select * from [tblGrantSelectedApplyRules] where [TaskName]=" & Quotes(strTaskName), objCon, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    '//open recordset [PermissionManagertblGrantSelectedApplyRules]
                    Flag = OpenRecordsetEx(objCon, rs, "Select * from [PermissionManagertblGrantSelectedApplyRules] where [TaskName]=" & Quotes(strTaskName))
                End If
                If Flag Then
                    If Err.Number = 0 Then
                        Do While Not rs.Eof
                            ' Each column maps to one output. Exactly "Y" becomes True and
                            ' anything else becomes False. For example, ResetAllAccountMode "Y"
                            ' sets ResetAllExplicitAccount to True, and "N" sets it to False.
                            ResetAllExplicitAccount = IIf(rs("ResetAllAccountMode").Value = "Y", True, False)
                            RemoveExplicit = IIf(rs("RemoveExplicitAccount").Value = "Y", True, False)
                            ResetExistAccount = IIf(rs("ResetExistAccountMode").Value = "Y", True, False)
                            ModifyExistAccount = IIf(rs("ModifyExistAccountMode").Value = "Y", True, False)
                            AllowInheritance = IIf(rs("AllowInheritance").Value = "Y", True, False)
                            Copyinheritance = IIf(rs("CopyInheritance").Value = "Y", True, False)
                            RemoveInheritance = IIf(rs("RemoveInheritance").Value = "Y", True, False)
                            IncludeDescendants = IIf(rs("IncludeDescendants").Value = "Y", True, False)
                            'Next item             
                            rs.Movenext
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(rs, True)
                    Else
                        'Close recordset 
                        CloseRecordsetEx(rs)
                    End If
                End If
                'Close connection
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objCon)
                Else
                    CloseDBConnectionEx(objCon)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedApplyRules")
        End Try
    End Sub
    ''' <summary>
    ''' Fetches the selected central access policy saved for one revoke task into lstItem, reading
    ''' the revoke central policy details table for that TaskName. lstItem is left as passed when no
    ''' usable row exists. Failures are logged without closing the open objects.
    ''' </summary>
    Public Sub GetSelectedCAPforRevokeCAP(ByVal strTaskName As String, ByRef lstItem As String)
        ' -----------------------------------------------------------
        '  Procedure : GetSelectedCAPforRevokeCAP()
        ' ----------------------------------------------------------- 
        Dim objCon As Object
        Dim rs As Object
        Dim isConOpen As Boolean
        Dim Flag As Boolean
        Dim policy As String
        objCon = Nothing
        rs = Nothing
        isConOpen = False
        Flag = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                '//open connection (access)
                objCon = CreateObject("ADODB.Connection")
                isConOpen = OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                '//open connection (SQL)
                isConOpen = OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If isConOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    '//open recordset [tblRevokeCentralPolicyDetails]
                    rs = CreateObject("ADODB.Recordset")
                    Flag = OpenRecordSet(rs, "Select * from [tblRevokeCentralPolicyDetails] where [TaskName]=" & Quotes(strTaskName), objCon, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    '//open recordset [PermissionManagertblRevokeCentralPolicyDetails]
                    Flag = OpenRecordsetEx(objCon, rs, "Select * from [PermissionManagertblRevokeCentralPolicyDetails] where [TaskName]=" & Quotes(strTaskName))
                End If
                If Flag Then
                    If Err.Number = 0 Then
                        Do While Not rs.Eof
                            ' The column name contains a space, so it is looked up by its exact
                            ' bracketed name. ToString runs before the null test, and a DBNull
                            ' here turns into an empty string, so this line does not throw on
                            ' null.
                            policy = (rs("Selected Policy").value).ToString
                            ' Null policies are skipped, so lstItem holds the last non-null policy
                            ' read. For example, rows "A", null and "B" give "B", while a single
                            ' null row leaves the caller's value.
                            If Not IsDBNull(rs("Selected Policy").value) Then
                                lstItem = policy
                            End If
                            rs.Movenext
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objCon)
                Else
                    CloseDBConnectionEx(objCon)
                End If
            End If
        Catch ex As Exception
            ' Only logged. The caller cannot tell a failure from a task that had no policy row.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedRevokeCAP")
        End Try
    End Sub

End Module
End Namespace
