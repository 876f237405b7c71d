' Reads the settings saved for a named task from the Permission Manager back-end database and
' hands them back through ByRef arguments. The back end is either an MDB file, opened through
' late-bound ADODB objects, or an SQL database, opened through the Ex helpers, as chosen by
' ADConnectionManager.BackEndDatabase. Each method runs the same steps: open the connection, open
' a forward-only recordset filtered on TaskName, walk every row into the outputs, then close the
' recordset before the connection. The back-end test is repeated at each step so that each open
' helper is paired with its matching close helper. Any exception inside a method is logged through
' mGlob.WriteToLog, and the outputs keep whatever they held when it was raised.
Imports NTFSManagerCommon

Namespace ReportScheduling

Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Key passed to DbName for the MDB back end and to SingleSQLDbName for the SQL back end to
    ''' pick the database every method here opens.
    ''' </summary>
    Public Const PERMISSION_MANAGER As String = "Permission Manager"

#Region "To Read values from Permission Manager BackEnd Datatbase"

    ''' <summary>
    ''' Reads the "Selected Policy" column of tblCentralPolicyDetails for the task. lstItem ends up
    ''' holding the value from the last row whose column is not null. For example, rows "A", null,
    ''' "B" give "B", while rows "A", null give "A". With no matching rows, no connection or an
    ''' error, lstItem keeps the caller's value.
    ''' </summary>
    Public Sub GetSelectedCAPforApplyCAP(ByVal strTaskName As String, ByRef lstItem As String)
        Dim mBEConCurrent As Object = Nothing
        Dim mBEDataReader As Object = Nothing
        ' mBEActive records that the connection opened and mBEddActive that the recordset opened;
        ' each one gates the reading and closing steps that depend on it.
        Dim mBEActive As Boolean = False
        Dim mBEddActive As Boolean = False
        Try
            'Get Backend database Reader
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' The MDB branch creates the late-bound ADODB connection object itself before
                ' OpenConnection uses it, while the SQL branch passes the still-empty variable to
                ' OpenDBConnectionEx.
                mBEConCurrent = CreateObject("ADODB.Connection")
                'Open Backend Database Connection
                mBEActive = OpenConnection(mBEConCurrent, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else

                mBEActive = OpenDBConnectionEx(mBEConCurrent, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))

            End If
            ' When the connection fails to open, nothing is read or closed and the output is left
            ' as the caller passed it.
            If mBEActive Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mBEDataReader = CreateObject("ADODB.Recordset")
                    ' The task name goes into the SQL text through Quotes. The forward-only cursor
                    ' allows a single pass from first row to Eof, which is all the loop below
                    ' needs.
                    mBEddActive = OpenRecordSet(mBEDataReader, "Select * from [tblCentralPolicyDetails] where [TaskName]=" & Quotes(strTaskName), mBEConCurrent, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    ' On the SQL back end the same table carries a PermissionManager prefix; the
                    ' query is otherwise identical to the MDB one.
                    mBEddActive = OpenRecordsetEx(mBEConCurrent, mBEDataReader, "Select * from [PermissionManagertblCentralPolicyDetails] where [TaskName]=" & Quotes(strTaskName))
                End If

                ' The recordset is closed only inside this block, so a recordset that never opened
                ' is never passed to a close helper.
                If mBEddActive Then
                    'Write the Backend Details to Control
                    If Err.Number = 0 Then
                        Do While Not mBEDataReader.Eof
                            'Write retreived data 
                            Dim lstSelectedCAP As String = mBEDataReader("Selected Policy").value.ToString()
                            ' The value is turned into a string before the null test; the test
                            ' still stops a null column from overwriting an earlier non-null
                            ' value.
                            If Not IsDBNull(mBEDataReader("Selected Policy").value) Then
                                lstItem = lstSelectedCAP
                            End If
                            ' Without this step Eof never becomes true and the loop would not end.
                            mBEDataReader.Movenext()
                        Loop
                    End If
                    'Close Recordset
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(mBEDataReader, True)
                    Else
                        CloseRecordsetEx(mBEDataReader)
                    End If
                End If

                'Close the Connetion Start
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The connection is closed only after the recordset on it has been closed.
                    CloseConnection(mBEConCurrent)
                Else
                    CloseDBConnectionEx(mBEConCurrent)
                End If
            End If
        Catch ex As Exception
            ' Entries logged from this method carry the routine name GetSelectedCAP, and the error
            ' details come from the Err object rather than from ex.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedCAP")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the "Name" column of tblGrantSelectedAceTypes for the task into a single string.
    ''' Because each non-null row overwrites lstItem, only the last one survives. For example, rows
    ''' "Read", "Write" leave lstItem as "Write". With no rows or an error, the caller's value
    ''' stays.
    ''' </summary>
    Public Sub GetSelectedAceListforGrant(ByVal strTaskName As String, ByRef lstItem As String)
        Dim mBEConCurrent As Object = Nothing
        Dim mBEDataReader As Object = Nothing
        Dim mBEActive As Boolean = False
        Dim mBEddActive As Boolean = False
        Try
            'Get Backend database Reader
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mBEConCurrent = CreateObject("ADODB.Connection")
                'Open Backend Database Connection
                mBEActive = OpenConnection(mBEConCurrent, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else

                mBEActive = OpenDBConnectionEx(mBEConCurrent, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))

            End If
            If mBEActive Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mBEDataReader = CreateObject("ADODB.Recordset")
                    mBEddActive = OpenRecordSet(mBEDataReader, "Select * from [tblGrantSelectedAceTypes] where [TaskName]=" & Quotes(strTaskName), mBEConCurrent, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    mBEddActive = OpenRecordsetEx(mBEConCurrent, mBEDataReader, "Select * from [PermissionManagertblGrantSelectedAceTypes] where [TaskName]=" & Quotes(strTaskName))
                End If

                If mBEddActive Then
                    'Write the Backend Details to Control
                    If Err.Number = 0 Then
                        Do While Not mBEDataReader.Eof
                            'Write retreived data 
                            Dim lstItems As String = mBEDataReader("Name").value.ToString()
                            ' A null Name is skipped, so an earlier non-null name is kept.
                            If Not IsDBNull(mBEDataReader("Name").value) Then
                                lstItem = lstItems
                            End If
                            mBEDataReader.Movenext()
                        Loop
                    End If
                    'Close Recordset
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(mBEDataReader, True)
                    Else
                        CloseRecordsetEx(mBEDataReader)
                    End If
                End If

                'Close the Connetion Start
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(mBEConCurrent)
                Else
                    CloseDBConnectionEx(mBEConCurrent)
                End If
            End If
        Catch ex As Exception
            ' Entries from both this method and the revoke version below are logged under the name
            ' GetSelectedAceList.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedAceList")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the "Name" column of tblRevokeSelectedAceTypes for the task and appends each distinct
    ''' non-null name to the caller's list, in recordset order. The list is not cleared first, so
    ''' names already in it also count as duplicates. For example, a list holding "Read" plus rows
    ''' "Read", "Write", "Write" ends as "Read", "Write". The caller must pass a list instance: with
    ''' Nothing, the first non-null name raises an exception, which is caught and logged.
    ''' </summary>
    Public Sub GetSelectedAceListforRevoke(ByVal strTaskName As String, ByRef lstItem As List(Of String))
        Dim mBEConCurrent As Object = Nothing
        Dim mBEDataReader As Object = Nothing
        Dim mBEActive As Boolean = False
        Dim mBEddActive As Boolean = False
        Try
            'Get Backend database Reader
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mBEConCurrent = CreateObject("ADODB.Connection")
                'Open Backend Database Connection
                mBEActive = OpenConnection(mBEConCurrent, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else

                mBEActive = OpenDBConnectionEx(mBEConCurrent, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))

            End If
            If mBEActive Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mBEDataReader = CreateObject("ADODB.Recordset")
                    mBEddActive = OpenRecordSet(mBEDataReader, "Select * from [tblRevokeSelectedAceTypes] where [TaskName]=" & Quotes(strTaskName), mBEConCurrent, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    mBEddActive = OpenRecordsetEx(mBEConCurrent, mBEDataReader, "Select * from [PermissionManagertblRevokeSelectedAceTypes] where [TaskName]=" & Quotes(strTaskName))
                End If

                If mBEddActive Then
                    'Write the Backend Details to Control
                    If Err.Number = 0 Then
                        Do While Not mBEDataReader.Eof
                            'Write retreived data 
                            Dim lstItems As String = mBEDataReader("Name").value.ToString()
                            If Not IsDBNull(mBEDataReader("Name").value) Then
                                ' Contains uses the default ordinal string equality, so names that
                                ' differ only in letter case are both kept.
                                If Not lstItem.Contains(lstItems) Then
                                    lstItem.Add(lstItems)
                                End If
                            End If
                            mBEDataReader.Movenext()
                        Loop
                    End If
                    'Close Recordset
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(mBEDataReader, True)
                    Else
                        CloseRecordsetEx(mBEDataReader)
                    End If
                End If

                'Close the Connetion Start
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(mBEConCurrent)
                Else
                    CloseDBConnectionEx(mBEConCurrent)
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedAceList")
        End Try
    End Sub

#Region "To read folderlists for revoke"
    ''' <summary>
    ''' Appends every non-null "Folder Path" from tblRevokeCAPSharedFoldersList for the task to
    ''' lstItems, without removing duplicates. Applymode and IncludeFiles are rewritten on every
    ''' row, so their final values come from the last row read. For example, rows flagged Y/N then
    ''' N/Y give Applymode False and IncludeFiles True. With no rows, both flags keep the caller's
    ''' values.
    ''' </summary>
    Public Sub GetSavedShareFolderListforRevokeCAP(ByVal strTaskName As String, _
    ByRef lstItems As List(Of String), ByRef Applymode As Boolean, ByRef IncludeFiles As Boolean)

        Dim mBEConCurrent As Object = Nothing
        Dim mBEDataReader As Object = Nothing
        Dim mBEActive As Boolean = False
        Dim mBEddActive As Boolean = False

        Try
            'Get Backend database Reader
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                mBEConCurrent = CreateObject("ADODB.Connection")
                'Open Backend Database Connection
                mBEActive = OpenConnection(mBEConCurrent, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                mBEActive = OpenDBConnectionEx(mBEConCurrent, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If mBEActive Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mBEDataReader = CreateObject("ADODB.Recordset")
                    mBEddActive = OpenRecordSet(mBEDataReader, "Select * from [tblRevokeCAPSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), mBEConCurrent, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    mBEddActive = OpenRecordsetEx(mBEConCurrent, mBEDataReader, "Select * from [PermissionManagertblRevokeCAPSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If

                ' The closing steps below are the same as in the methods above: recordset first,
                ' then connection, each with the helper that matches the back end.
                If mBEddActive Then
                    'Write the Backend Details to Control
                    If Err.Number = 0 Then
                        Do While Not mBEDataReader.Eof

                            'Write retreived data 
                            If Not IsDBNull(mBEDataReader("Folder Path").value) Then
                                lstItems.Add(mBEDataReader("Folder Path").value.ToString())
                            End If

                            ' Only a column value equal to "Y" gives True; any other text gives
                            ' False.
                            Applymode = IIf(mBEDataReader("Include subFolders").Value = "Y", True, False)
                            IncludeFiles = IIf(mBEDataReader("Include Files").Value = "Y", True, False)

                            mBEDataReader.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(mBEDataReader, True)
                    Else
                        CloseRecordsetEx(mBEDataReader)
                    End If
                End If

                'Close the Connetion Start
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(mBEConCurrent)
                Else
                    CloseDBConnectionEx(mBEConCurrent)
                End If
            End If

        Catch ex As Exception
            ' All three folder-list methods log under the same routine name,
            ' GetSavedSearchShareFolderList, so a log entry does not say which table was being
            ' read.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedSearchShareFolderList")
        End Try
    End Sub

#End Region

#Region "to read folderlist for apply"

    ''' <summary>
    ''' Works the same way as the revoke version above, but reads tblApplyCAPSharedFoldersList. Each
    ''' non-null "Folder Path" is appended to lstItems, and the two flags end up with the values
    ''' from the last row. The list is appended to, not replaced, so the caller should pass an empty
    ''' list to get only this task's folders.
    ''' </summary>
    Public Sub GetSavedShareFolderListforApplyCAP(ByVal strTaskName As String, _
    ByRef lstItems As List(Of String), ByRef Applymode As Boolean, ByRef IncludeFiles As Boolean)

        Dim mBEConCurrent As Object = Nothing
        Dim mBEDataReader As Object = Nothing
        Dim mBEActive As Boolean = False
        Dim mBEddActive As Boolean = False

        Try
            'Get Backend database Reader
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                mBEConCurrent = CreateObject("ADODB.Connection")
                'Open Backend Database Connection
                mBEActive = OpenConnection(mBEConCurrent, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                mBEActive = OpenDBConnectionEx(mBEConCurrent, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If mBEActive Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mBEDataReader = CreateObject("ADODB.Recordset")
                    mBEddActive = OpenRecordSet(mBEDataReader, "Select * from [tblApplyCAPSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), mBEConCurrent, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    ' The table name comes from the MDB name with the PermissionManager prefix
                    ' added, as in every SQL query here.
                    mBEddActive = OpenRecordsetEx(mBEConCurrent, mBEDataReader, "Select * from [PermissionManagertblApplyCAPSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If

                If mBEddActive Then
                    'Write the Backend Details to Control
                    If Err.Number = 0 Then
                        Do While Not mBEDataReader.Eof

                            'Write retreived data 
                            If Not IsDBNull(mBEDataReader("Folder Path").value) Then
                                lstItems.Add(mBEDataReader("Folder Path").value.ToString())
                            End If

                            ' Applymode reflects the "Include subFolders" column; "Y" gives True
                            ' and anything else gives False.
                            Applymode = IIf(mBEDataReader("Include subFolders").Value = "Y", True, False)
                            IncludeFiles = IIf(mBEDataReader("Include Files").Value = "Y", True, False)

                            mBEDataReader.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(mBEDataReader, True)
                    Else
                        CloseRecordsetEx(mBEDataReader)
                    End If
                End If

                'Close the Connetion Start
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(mBEConCurrent)
                Else
                    CloseDBConnectionEx(mBEConCurrent)
                End If
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedSearchShareFolderList")
        End Try
    End Sub

#End Region

#Region "To read Folders for Grant"
    ''' <summary>
    ''' Reads only the "Folder Path" column of tblGrantSharedFoldersList for the task and has no
    ''' subfolder or file flags. Each non-null path is appended to lstItems in recordset order, and
    ''' repeats are kept, unlike the revoke ACE list above. With no rows or an error, the list keeps
    ''' what the caller passed.
    ''' </summary>
    Public Sub GetSavedShareFolderListforGrant(ByVal strTaskName As String, ByRef lstItems As List(Of String))
        Dim mBEConCurrent As Object = Nothing
        Dim mBEDataReader As Object = Nothing
        Dim mBEActive As Boolean = False
        Dim mBEddActive As Boolean = False

        Try
            'Get Backend database Reader
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                mBEConCurrent = CreateObject("ADODB.Connection")
                'Open Backend Database Connection
                mBEActive = OpenConnection(mBEConCurrent, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                mBEActive = OpenDBConnectionEx(mBEConCurrent, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If mBEActive Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mBEDataReader = CreateObject("ADODB.Recordset")
                    mBEddActive = OpenRecordSet(mBEDataReader, "Select * from [tblGrantSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), mBEConCurrent, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    mBEddActive = OpenRecordsetEx(mBEConCurrent, mBEDataReader, "Select * from [PermissionManagertblGrantSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If

                If mBEddActive Then
                    'Write the Backend Details to Control
                    If Err.Number = 0 Then
                        Do While Not mBEDataReader.Eof

                            'Write retreived data 
                            If Not IsDBNull(mBEDataReader("Folder Path").value) Then
                                ' The list is not checked for Nothing here either; with Nothing,
                                ' the first non-null path raises an exception, which is caught and
                                ' logged.
                                lstItems.Add(mBEDataReader("Folder Path").value.ToString())
                            End If

                            mBEDataReader.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(mBEDataReader, True)
                    Else
                        CloseRecordsetEx(mBEDataReader)
                    End If
                End If

                'Close the Connetion Start
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' This close follows the recordset close, as in every method here.
                    CloseConnection(mBEConCurrent)
                Else
                    CloseDBConnectionEx(mBEConCurrent)
                End If
            End If
        Catch ex As Exception
            ' The same routine name is used in the apply and revoke folder-list methods.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedSearchShareFolderList")
        End Try
    End Sub
#End Region

#End Region

End Module

End Namespace
