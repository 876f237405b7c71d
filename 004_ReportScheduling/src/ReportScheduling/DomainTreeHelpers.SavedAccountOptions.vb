' Reads the saved settings of a scheduled permission task back out of the database, one task name
' at a time: the shared folder paths to revoke, the accounts to grant or revoke, the revoke option
' flags and the permission names to grant. Each routine follows the same pattern. It checks
' ADConnectionManager.BackEndDatabase and opens either an ADODB connection to the MDB file or a
' connection through OpenDBConnectionEx. It then runs a SELECT filtered on TaskName against the
' tbl table, or against its PermissionManager-prefixed counterpart on the SQL side, walks the rows
' forward, and closes the recordset and then the connection with the helpers that match the back
' end. Exceptions are logged through mGlob.WriteToLog and not raised, so callers get whatever had
' been read before the failure.
Imports VB = Microsoft.VisualBasic
Imports System.Security.Principal
Imports System.IO
Imports NTFSManagerCommon
Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Appends the non-null Folder Path values saved for strTaskName to the caller's list. The list
    ''' is not cleared first, so calling this twice for the same task with the same list adds every
    ''' path twice.
    ''' </summary>
    Public Sub GetSavedShareFolderListforRevoke(ByVal strTaskName As String, ByRef lstItems As List(Of String))
        Dim Ret As Boolean
        Dim Con As Object = Nothing
        Dim Rs As Object = Nothing
        Ret = False
        Dim RetfillPolicy = False

        Try
            ' Only the MDB branch creates the ADODB connection object here. The SQL branch passes
            ' Con, still Nothing, to OpenDBConnectionEx together with the Permission_Manager
            ' database name.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                Con = CreateObject("ADODB.Connection")

                Ret = OpenConnection(Con, GObj_DataHandler.DbName(Permission_Manager))
            Else
                Ret = OpenDBConnectionEx(Con, GObj_DataHandler.SingleSQLDbName(Permission_Manager))
            End If

            ' When the connection fails to open, no query runs and lstItems is left exactly as the
            ' caller passed it.
            If Ret Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Rs = CreateObject("ADODB.Recordset")
                    ' The MDB table and the SQL table differ only by the PermissionManager prefix,
                    ' and both are filtered by the task name passed through Quotes.
                    RetfillPolicy = OpenRecordSet(Rs, "Select * from [tblRevokeSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), Con, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    RetfillPolicy = OpenRecordsetEx(Con, Rs, "Select * from [PermissionManagertblRevokeSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If
                If RetfillPolicy Then

                    ' This tests the legacy Err object, so rows are read only while no earlier
                    ' runtime error is recorded on it.
                    If Err.Number = 0 Then
                        Do While Not Rs.Eof
                            ' Rows whose Folder Path is DBNull are skipped, so a task with three
                            ' rows, one of them null, adds two entries.
                            If IsDBNull(Rs("Folder Path").value) = False Then lstItems.Add(Rs("Folder Path").value.ToString)
                            Rs.Movenext()
                        Loop
                    End If

                    ' The recordset is closed with the helper for the back end that opened it, and
                    ' before its connection.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(Rs, True)
                    Else
                        CloseRecordsetEx(Rs)
                    End If
                End If


                ' The connection is closed whether or not the recordset opened, as long as the
                ' connection itself opened.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(Con)
                Else
                    CloseDBConnectionEx(Con)
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedSearchShareFolderList")
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new list of the Account Name values saved for the grant task. The SQL connection
    ''' is opened by a name built from "NTFSSecurityManager-" and the computer name, not by
    ''' SingleSQLDbName. If the back end is neither MDB nor SQL, Ret stays False and an empty list
    ''' comes back.
    ''' </summary>
    Public Function GetSelectedAccountsForGrant(ByRef strReportName As String) As List(Of String)
        Dim Ret As Boolean
        Dim Con As Object = Nothing
        Dim Rs As Object = Nothing
        Ret = False
        Dim RetfillPolicy = False
        Dim lstSelectedAccounts As New List(Of String)
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Con = CreateObject("ADODB.Connection")

                Ret = OpenConnection(Con, GObj_DataHandler.DbName(Permission_Manager))

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Ret = OpenDBConnectionEx(Con, "NTFSSecurityManager-" & My.Computer.Name)

            End If

            If Ret Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Rs = CreateObject("ADODB.Recordset")
                    ' The MDB recordset is opened forward-only and read-only, since the rows are
                    ' only read.
                    RetfillPolicy = OpenRecordSet(Rs, "Select * from [tblGrantAccountsList] where [TaskName] = " & Quotes(strReportName), Con, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    RetfillPolicy = OpenRecordsetEx(Con, Rs, "Select * from [PermissionManagertblGrantAccountsList] where [TaskName] = " & Quotes(strReportName))
                End If
                If RetfillPolicy Then
                    Do While Not Rs.EOF
                        ' Values are added without a DBNull check and are converted to String as
                        ' they enter the list.
                        lstSelectedAccounts.Add(Rs("Account Name").Value)
                        Rs.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(Rs, True)
                    Else
                        CloseRecordsetEx(Rs)
                    End If

                End If


                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(Con)
                Else
                    CloseDBConnectionEx(Con)
                End If


            End If

        Catch ex As Exception
            ' On an exception, CloseReportDbObjects receives both objects together with the two
            ' success flags, so it can see how far the open got.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedAccountsForSearch")
            CloseReportDbObjects(Con, Rs, Ret, RetfillPolicy)
        End Try
        ' The list is returned even after an error, possibly holding only the accounts read before
        ' the exception.
        Return lstSelectedAccounts
    End Function

    ''' <summary>
    ''' Same flow as GetSelectedAccountsForGrant, reading the revoke accounts table instead of the
    ''' grant one.
    ''' </summary>
    Public Function GetSelectedAccountsForRevoke(ByRef strReportName As String) As List(Of String)
        Dim Ret As Boolean
        Dim Con As Object = Nothing
        Dim Rs As Object = Nothing
        Ret = False
        Dim RetfillPolicy = False
        Dim lstSelectedAccounts As New List(Of String)
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Con = CreateObject("ADODB.Connection")

                Ret = OpenConnection(Con, GObj_DataHandler.DbName(Permission_Manager))

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Ret = OpenDBConnectionEx(Con, "NTFSSecurityManager-" & My.Computer.Name)

            End If

            If Ret Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Rs = CreateObject("ADODB.Recordset")
                    RetfillPolicy = OpenRecordSet(Rs, "Select * from [tblRevokeAccountsList] where [TaskName] = " & Quotes(strReportName), Con, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    RetfillPolicy = OpenRecordsetEx(Con, Rs, "Select * from [PermissionManagertblRevokeAccountsList] where [TaskName] = " & Quotes(strReportName))
                End If
                If RetfillPolicy Then
                    Do While Not Rs.EOF
                        lstSelectedAccounts.Add(Rs("Account Name").Value)
                        Rs.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(Rs, True)
                    Else
                        CloseRecordsetEx(Rs)
                    End If

                End If


                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(Con)
                Else
                    CloseDBConnectionEx(Con)
                End If


            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedAccountsForSearch")
            CloseReportDbObjects(Con, Rs, Ret, RetfillPolicy)
        End Try
        Return lstSelectedAccounts
    End Function

    ''' <summary>
    ''' Sets RevokeAll from the RevokeCAP column and RevokeSpecified from the RevokeSpecifiedCAP
    ''' column of the task's row. If there are no rows, both ByRef flags keep the values the caller
    ''' passed in.
    ''' </summary>
    Public Sub GetSelectedRevokeCAPOptions(ByVal strTaskName As String, ByRef RevokeSpecified As Boolean, ByRef RevokeAll As Boolean)
        Dim Ret As Boolean
        Dim Con As Object = Nothing
        Dim Rs As Object = Nothing
        Ret = False
        Dim RetfillPolicy = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                Con = CreateObject("ADODB.Connection")

                Ret = OpenConnection(Con, GObj_DataHandler.DbName(Permission_Manager))
            Else
                Ret = OpenDBConnectionEx(Con, GObj_DataHandler.SingleSQLDbName(Permission_Manager))
            End If

            If Ret Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Rs = CreateObject("ADODB.Recordset")
                    RetfillPolicy = OpenRecordSet(Rs, "Select * from [tblRevokeCAPOptions] where [TaskName]=" & Quotes(strTaskName), Con, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    RetfillPolicy = OpenRecordsetEx(Con, Rs, "Select * from [PermissionManagertblRevokeCAPOptions] where [TaskName]=" & Quotes(strTaskName))
                End If
                If RetfillPolicy Then

                    If Err.Number = 0 Then
                        ' Each row overwrites both flags, so the last row returned wins. For
                        ' example, rows with RevokeCAP "Y" then "N" leave RevokeAll False.
                        Do While Not Rs.Eof

                            ' Only the exact value "Y" yields True; any other string, such as "N"
                            ' or "y", yields False.
                            RevokeAll = IIf(Rs("RevokeCAP").Value = "Y", True, False)
                            RevokeSpecified = IIf(Rs("RevokeSpecifiedCAP").Value = "Y", True, False)

                            Rs.Movenext()
                        Loop
                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(Rs, True)
                    Else
                        CloseRecordsetEx(Rs)
                    End If
                End If


                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(Con)
                Else
                    CloseDBConnectionEx(Con)
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedRevokeCAPOptions")
        End Try
    End Sub

    ''' <summary>
    ''' Fills seven ByRef flags from the columns of the task's revoke options row, using the same
    ''' "Y" test as the CAP options. If no row matches, every flag is left as the caller set it.
    ''' </summary>
    Public Sub GetSelectedRevokeOptions(ByVal strTaskName As String, ByRef RemoveAllAccount As Boolean, ByRef RemoveSelectedAccount As Boolean, ByRef RemoveallAccountoption As Boolean, ByRef RemoveseletedAccountoption As Boolean, ByRef RemoveallPermissions As Boolean, ByRef RemoveSelectedpermissions As Boolean, ByRef ExactPermission As Boolean)
        Dim Ret As Boolean
        Dim Con As Object = Nothing
        Dim Rs As Object = Nothing
        Ret = False
        Dim RetfillPolicy = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                Con = CreateObject("ADODB.Connection")

                Ret = OpenConnection(Con, GObj_DataHandler.DbName(Permission_Manager))
            Else
                Ret = OpenDBConnectionEx(Con, GObj_DataHandler.SingleSQLDbName(Permission_Manager))
            End If

            If Ret Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Rs = CreateObject("ADODB.Recordset")
                    RetfillPolicy = OpenRecordSet(Rs, "Select * from [tblRevokeoptions] where [TaskName]=" & Quotes(strTaskName), Con, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    RetfillPolicy = OpenRecordsetEx(Con, Rs, "Select * from [PermissionManagertblRevokeoptions] where [TaskName]=" & Quotes(strTaskName))
                End If
                If RetfillPolicy Then
                    If Err.Number = 0 Then
                        ' As with the CAP options, a task with several rows ends up with the flags
                        ' of the last row read.
                        Do While Not Rs.Eof


                            ' Columns map in order to the arguments: RevokeAllAccount,
                            ' RevokeSelectedAccount, RevokeAllAccountsoption,
                            ' RevokeSelectedAccountsoption, RevokeAllpermissions,
                            ' RevokeSelectedpermissions, then ExactPermissionMode to
                            ' ExactPermission.
                            RemoveAllAccount = IIf(Rs("RevokeAllAccount").Value = "Y", True, False)
                            RemoveSelectedAccount = IIf(Rs("RevokeSelectedAccount").Value = "Y", True, False)
                            RemoveallAccountoption = IIf(Rs("RevokeAllAccountsoption").Value = "Y", True, False)
                            RemoveseletedAccountoption = IIf(Rs("RevokeSelectedAccountsoption").Value = "Y", True, False)
                            RemoveallPermissions = IIf(Rs("RevokeAllpermissions").Value = "Y", True, False)
                            RemoveSelectedpermissions = IIf(Rs("RevokeSelectedpermissions").Value = "Y", True, False)
                            ExactPermission = IIf(Rs("ExactPermissionMode").Value = "Y", True, False)

                            Rs.Movenext()
                        Loop
                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(Rs, True)
                    Else
                        CloseRecordsetEx(Rs)
                    End If
                End If


                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(Con)
                Else
                    CloseDBConnectionEx(Con)
                End If


            End If
        Catch ex As Exception
            ' Exceptions are logged and swallowed, so any flags already assigned before the
            ' failure stay set.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedApplyRules")
        End Try

    End Sub

    ''' <summary>
    ''' Adds each distinct non-null Name saved for the task to the caller's list of permissions to
    ''' grant, skipping names already present.
    ''' </summary>
    Public Sub GetSelectedPermissionsforGrant(ByVal strTaskName As String, ByRef lstSelectedAllowPerm As List(Of String))
        Dim Ret As Boolean
        Dim Con As Object = Nothing
        Dim Rs As Object = Nothing
        Ret = False
        Dim RetfillPolicy = False
        Dim strPermision As String

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                Con = CreateObject("ADODB.Connection")

                Ret = OpenConnection(Con, GObj_DataHandler.DbName(Permission_Manager))
            Else
                Ret = OpenDBConnectionEx(Con, GObj_DataHandler.SingleSQLDbName(Permission_Manager))
            End If

            If Ret Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Rs = CreateObject("ADODB.Recordset")
                    RetfillPolicy = OpenRecordSet(Rs, "Select * from [tblGrantSelectedPermissions] where [TaskName]=" & Quotes(strTaskName), Con, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    RetfillPolicy = OpenRecordsetEx(Con, Rs, "Select * from [PermissionManagertblGrantSelectedPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If
                If RetfillPolicy Then
                    Do While Not Rs.Eof
                        If IsDBNull(Rs("Name").value) = False Then
                            strPermision = Rs("Name").value.ToString
                            ' Contains uses ordinal, case-sensitive string equality. Starting from
                            ' {"Read"} with rows Read, Write, Write, the list ends as {"Read",
                            ' "Write"}, while a row "read" would still be added.
                            If lstSelectedAllowPerm.Contains(Rs("Name").value.ToString) = False Then lstSelectedAllowPerm.Add(Rs("Name").value.ToString)
                        End If
                        Rs.Movenext()
                    Loop
                    ' The recordset is closed only when it opened, and the connection is closed
                    ' afterward in every case where it opened.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(Rs, True)
                    Else
                        CloseRecordsetEx(Rs)
                    End If
                End If


                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(Con)
                Else
                    CloseDBConnectionEx(Con)
                End If


            End If


        Catch ex As Exception
            ' Any names added before an exception remain in lstSelectedAllowPerm after it is
            ' logged.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedCommonPermissions")
        End Try
    End Sub

End Module
End Namespace
