' Reads saved search and revoke task settings from a backing database, choosing at each step
' between an MDB file reached through ADODB objects and a SQL store reached through the Ex helper
' routines, according to NTFSManagerCommon.ADConnectionManager.BackEndDatabase. Each reader opens
' a connection, opens a recordset filtered by task name, copies columns from every row into a
' list, and closes the recordset and then the connection with the helpers that match the back end.
' When an exception occurs, the error is logged and CloseReportDbObjects receives the open flags
' so that it can release whatever had been opened. Smaller helpers check database input values,
' pass a fixed node name to ShowDatabaseSettings and map a tab name to a stored constant.
Namespace ReportScheduling

Partial Module DomainTreeHelpers
    ''' <summary>
    ''' File name of the Power Search database. GetSelectedAccountsForSearch resolves it through
    ''' CurrentPath to find the MDB file.
    ''' </summary>
    Public Const POWER_SEARCH_DB As String = "PowerSearch.dat"

    ''' <summary>
    ''' Fills lstItems with the Account Name of every row in the revoke accounts table whose
    ''' TaskName matches strTaskName and whose ServerName matches strsharename. The caller's list
    ''' object is filled in place.
    ''' </summary>
    Public Sub GetRevokedShareAccount(ByVal strTaskName As String, ByVal strsharename As String, ByRef lstItems As List(Of String))

        ' The list is emptied first, so the caller gets only this task's accounts. The folder
        ' readers below append to the caller's list instead.
        lstItems.Clear()
        Dim bIsOpened As Boolean
        Dim objDBConn As Object = Nothing
        Dim objRst As Object = Nothing
        ' These flags record what was actually opened, so the cleanup in the Catch block knows
        ' what to release.
        bIsOpened = False
        Dim bIsRecsetOpened As Boolean = False
        Try
            ' On the MDB path the connection object is created here. On the SQL path objDBConn is
            ' still Nothing when it is handed to OpenDBConnectionEx.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objDBConn = CreateObject("ADODB.Connection")
                bIsOpened = OpenConnection(objDBConn, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                bIsOpened = OpenDBConnectionEx(objDBConn, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If bIsOpened Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRst = CreateObject("ADODB.Recordset")
                    ' The MDB table is named tblRevokeAccountsList. The SQL table has the same
                    ' name with a PermissionManager prefix, because both modules share one SQL
                    ' database.
                    bIsRecsetOpened = OpenRecordSet(objRst, "Select * from [tblRevokeAccountsList] where [TaskName] = " & Quotes(strTaskName) & "and [ServerName] = " & Quotes(strsharename), objDBConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' Only the SQL back end matches this branch. With any other value
                    ' bIsRecsetOpened stays False, no rows are read, and the connection is still
                    ' closed below.
                    bIsRecsetOpened = OpenRecordsetEx(objDBConn, objRst, "Select * from [PermissionManagertblRevokeAccountsList] where [TaskName] = " & Quotes(strTaskName) & "and [ServerName] = " & Quotes(strsharename))
                End If
                If bIsRecsetOpened Then
                    ' The cursor is forward-only, so each row is read exactly once, in order,
                    ' until EOF.
                    Do While Not objRst.EOF
                        lstItems.Add(objRst("Account Name").Value)
                        objRst.MoveNext()
                    Loop
                    ' The close helper must match the helper that opened the recordset, so the
                    ' back-end test is repeated here.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRst, True)
                    Else
                        CloseRecordsetEx(objRst)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objDBConn)
                Else
                    CloseDBConnectionEx(objDBConn)
                End If
            End If
        Catch ex As Exception
            ' VB fills Err from the caught exception. On success the objects are closed in the Try
            ' block, so this cleanup runs only after a failure.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedSearchShareFolderList")
            CloseReportDbObjects(objDBConn, objRst, bIsOpened, bIsRecsetOpened)
        End Try
    End Sub

    ''' <summary>
    ''' Appends the Folder Path values of a revoke task's shared folder rows to lstItems. It also
    ''' returns the Include subFolders and Include Files flags through the ByRef Boolean parameters.
    ''' </summary>
    Public Sub GetSavedSearchShareFolderListforRevoke(ByVal strTaskName As String, ByRef lstItems As List(Of String), ByRef Includesubfolder As Boolean, ByRef Includefiles As Boolean)
        Dim bIsOpened As Boolean
        Dim objDBConn As Object = Nothing
        Dim objRst As Object = Nothing
        bIsOpened = False
        Dim bIsRecsetOpened As Boolean = False
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objDBConn = CreateObject("ADODB.Connection")
                bIsOpened = OpenConnection(objDBConn, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                bIsOpened = OpenDBConnectionEx(objDBConn, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If bIsOpened Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRst = CreateObject("ADODB.Recordset")
                    bIsRecsetOpened = OpenRecordSet(objRst, "Select * from [tblRevokeSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), objDBConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    bIsRecsetOpened = OpenRecordsetEx(objDBConn, objRst, "Select * from [PermissionManagertblRevokeSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If
                If bIsRecsetOpened Then
                    If Err.Number = 0 Then
                        Do While Not objRst.Eof
                            ' A row with a null Folder Path adds no path, but its flag values are
                            ' still read below.
                            If Not IsDBNull(objRst("Folder Path").value) Then
                                lstItems.Add(objRst("Folder Path").value.ToString)
                            End If
                            ' The flags are overwritten for each row, so the last row decides
                            ' them. For example, rows (True, False) followed by (False, True)
                            ' return Includesubfolder False and Includefiles True. If there are no
                            ' rows, the caller's values are left unchanged.
                            Includesubfolder = objRst("Include subFolders").Value
                            Includefiles = objRst("Include Files").Value
                            objRst.Movenext()
                        Loop
                    End If

                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRst, True)
                    Else
                        CloseRecordsetEx(objRst)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objDBConn)
                Else
                    CloseDBConnectionEx(objDBConn)
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedSearchShareFolderList")
            CloseReportDbObjects(objDBConn, objRst, bIsOpened, bIsRecsetOpened)
        End Try
    End Sub

    ''' <summary>
    ''' Appends the non-null Folder Path values of a Power Search task's shared folder rows to
    ''' lstItems. The caller's list is not cleared first.
    ''' </summary>
    Public Sub GetSavedSearchShareFolderList(ByVal strTaskName As String, ByRef lstItems As List(Of String))
        Dim bIsOpened As Boolean
        Dim objDBConn As Object = Nothing
        Dim objRst As Object = Nothing
        bIsOpened = False
        Dim bIsRecsetOpened As Boolean = False
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objDBConn = CreateObject("ADODB.Connection")
                ' The database is looked up by the module name "Power Search" rather than by the
                ' PERMISSION_MANAGER key that the revoke readers use.
                bIsOpened = OpenConnection(objDBConn, GObj_DataHandler.DbName("Power Search"))
            Else
                bIsOpened = OpenDBConnectionEx(objDBConn, GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If bIsOpened Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRst = CreateObject("ADODB.Recordset")
                    bIsRecsetOpened = OpenRecordSet(objRst, "Select * from [tblSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), objDBConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    ' On SQL, the table prefix comes from GetTableResName("Power Search") instead
                    ' of being written out as in the other readers.
                    bIsRecsetOpened = OpenRecordsetEx(objDBConn, objRst, "Select * from [" & GObj_DataHandler.GetTableResName("Power Search") & "tblSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If
                If bIsRecsetOpened Then
                    If Err.Number = 0 Then
                        Do While Not objRst.Eof
                            If Not IsDBNull(objRst("Folder Path").value) Then
                                lstItems.Add(objRst("Folder Path").value.ToString)
                            End If
                            objRst.Movenext()
                        Loop
                    End If
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRst, True)
                    Else
                        CloseRecordsetEx(objRst)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objDBConn)
                Else
                    CloseDBConnectionEx(objDBConn)
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedSearchShareFolderList")
            CloseReportDbObjects(objDBConn, objRst, bIsOpened, bIsRecsetOpened)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new list of the account names saved for a Power Search report. If an error stops
    ''' the loop, the rows read before the failure are still returned, because the Return statement
    ''' follows the Try block.
    ''' </summary>
    Public Function GetSelectedAccountsForSearch(ByRef strReportName As String) As List(Of String)
        Dim bIsOpened As Boolean
        Dim lstItems As List(Of String)
        Dim objDBConn As Object = Nothing
        Dim objRst As Object = Nothing
        bIsOpened = False
        Dim bIsRecsetOpened As Boolean = False
        lstItems = New List(Of String)
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objDBConn = CreateObject("ADODB.Connection")
                ' The MDB file is located by passing POWER_SEARCH_DB to CurrentPath, not through
                ' GObj_DataHandler like the other readers.
                bIsOpened = OpenConnection(objDBConn, NTFSManagerCommon.mGlob.CurrentPath(POWER_SEARCH_DB, True))
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' The connection name is built from the machine name. For example, on a computer
                ' named HOST1 it becomes "NTFSSecurityManager-HOST1". If the back end is neither
                ' MDB nor SQL, bIsOpened stays False and an empty list is returned.
                bIsOpened = OpenDBConnectionEx(objDBConn, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If bIsOpened Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRst = CreateObject("ADODB.Recordset")
                    bIsRecsetOpened = OpenRecordSet(objRst, "Select * from [tblAccountsList] where [TaskName] = " & Quotes(strReportName), objDBConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    bIsRecsetOpened = OpenRecordsetEx(objDBConn, objRst, "Select * from [PowerSearchtblAccountsList] where [TaskName] = " & Quotes(strReportName))
                End If
                If bIsRecsetOpened Then
                    Do While Not objRst.EOF
                        lstItems.Add(objRst("Account Name").Value)
                        objRst.MoveNext()
                    Loop
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRst, True)
                    Else
                        CloseRecordsetEx(objRst)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objDBConn)
                Else
                    CloseDBConnectionEx(objDBConn)
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedAccountsForSearch")
            CloseReportDbObjects(objDBConn, objRst, bIsOpened, bIsRecsetOpened)
        End Try
        Return lstItems
    End Function

    ''' <summary>
    ''' Passes the fixed node name "sqlnode" to ShowDatabaseSettings. Any exception is logged and
    ''' not rethrown.
    ''' </summary>
    Public Sub InitializeDatabaseSettings()
        Try
            ShowDatabaseSettings("sqlnode")
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "InitializeDatabaseSettings")
        End Try
    End Sub

    ''' <summary>
    ''' There is no As clause, so the result is an Object holding a Boolean. A server name is always
    ''' required, and a user name and password are required when IsWindows is False. For example,
    ''' ("srv", False, "", "x") returns False, and ("srv", True, "", "") returns True.
    ''' </summary>
    Public Function IsValidDBInputs(Servername As String, IsWindows As Boolean, Username As String, password As String)
        Dim IsValid As Boolean = False
        Try
            If String.IsNullOrEmpty(Servername) Then Return IsValid
            If Not IsWindows Then
                If String.IsNullOrEmpty(Username) Then Return IsValid
                If String.IsNullOrEmpty(password) Then Return IsValid
                IsValid = True
            End If
            IsValid = True
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "IsValidDBInputs")
        End Try
        Return IsValid
    End Function

    ''' <summary>
    ''' Maps the tab name "Resources" to RES_DB and "Domains" to DOM_DB. Any other name returns
    ''' String.Empty, because the function result is set to that value before the comparisons.
    ''' </summary>
    Public Function SetTimeStamp(ByVal TabName As String) As String
        SetTimeStamp = String.Empty
        Try
            If TabName = "Resources" Then
                SetTimeStamp = RES_DB
            ElseIf TabName = "Domains" Then
                SetTimeStamp = DOM_DB
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SetTimeStamp")
        End Try
    End Function
End Module
End Namespace
