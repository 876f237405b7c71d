' Reads saved task and report settings back from the Permission Manager and Power Search
' databases, which are either an Access file or a SQL backend as chosen by
' ADConnectionManager.BackEndDatabase. Every routine takes the same path: open a connection, open
' a recordset filtered on TaskName, copy fields into ByRef arguments or append them to a caller's
' list, then close the recordset and the connection. Each close uses the helper that matches the
' backend. The MDB branch uses bare table names while the other branch uses prefixed names, so a
' change to a table or query must be made on both sides. Failures are written to the log rather
' than raised, and ByRef arguments are left as far as they got.
#Region "Imports"

Imports NTFSManagerCommon
Imports NTFSManagerDAcconEnum
Imports NtfsManagerTypeConstants
Imports DAClass.SecurityTemplateManager

#End Region


Namespace ReportScheduling
    Partial Module DomainTreeHelpers

#Region "Constants"

#End Region

#Region "DB Operations..."

        'Permission manager
        Public Sub GetSelectedPermissionsforRevoke(ByVal strTaskName As String, ByRef lstSelectedAllowPerm As List(Of String))
            ' Appends to lstSelectedAllowPerm each distinct, non-null Name stored for strTaskName
            ' in the revoke-selected-permissions table. The list is not cleared first, so its
            ' existing entries stay and also act as the duplicate filter. Example: the list holds
            ' "Read" and the rows give "Read", "Write" and a NULL, so the result is "Read",
            ' "Write". The caller must pass a created list, because Contains on Nothing throws and
            ' that error is only logged.
            Dim objConn As Object = Nothing
            Dim objRs As Object = Nothing
            Dim blnResult As Boolean = False
            Dim blnOpenExec As Boolean = False
            Dim strOldPerm As String
            Try
                ' The same backend test repeats before every open and close, so that objects
                ' opened in the MDB branch are always paired with CloseRecordset/CloseConnection
                ' and the other branch with the Ex helpers.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objConn = CreateObject("ADODB.Connection")
                    ' Only the MDB branch creates the ADODB.Connection itself; the other branch
                    ' hands objConn to OpenDBConnectionEx still set to Nothing.
                    blnResult = OpenConnection(objConn, GObj_DataHandler.DbName(PERMISSION_MANAGER))
                Else
                    blnResult = OpenDBConnectionEx(objConn, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
                End If
                ' If the connection does not open, nothing is read and the list comes back
                ' unchanged.
                If blnResult = True Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        objRs = CreateObject("ADODB.Recordset")
                        ' A forward-only cursor is enough because the rows are read once, top to
                        ' bottom.
                        blnOpenExec = OpenRecordSet(objRs, "Select * from [tblRevokeSelectedPermissions] where [TaskName]=" & Quotes(strTaskName), objConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    Else
                        ' On the SQL backend the same data sits in a table whose name carries the
                        ' PermissionManager prefix.
                        blnOpenExec = OpenRecordsetEx(objConn, objRs, "Select * from [PermissionManagertblRevokeSelectedPermissions] where  [TaskName]=" & Quotes(strTaskName))
                    End If
                    If blnOpenExec = True Then
                        Do While Not objRs.Eof
                            If IsDBNull(objRs("Name").Value) = False Then
                                strOldPerm = objRs("Name").Value.ToString
                                ' Names already in the list, whether from the caller or from an
                                ' earlier row, are not added again; the comparison is
                                ' case-sensitive.
                                If lstSelectedAllowPerm.Contains(objRs("Name").Value.ToString) = False Then
                                    lstSelectedAllowPerm.Add(objRs("Name").Value.ToString)
                                End If
                            End If
                            objRs.Movenext()
                        Loop
                        ' The recordset is closed before its connection, with the helper that
                        ' matches how it was opened.
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            CloseRecordset(objRs, True) 'CloseRecordset
                        Else
                            CloseRecordsetEx(objRs)
                        End If
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(objConn) 'Close connection 
                    Else
                        CloseDBConnectionEx(objConn) 'Close connection 
                    End If
                End If
            Catch ex As Exception
                ' In VB.NET a Catch fills the Err object from the exception, so the log gets its
                ' number and message. The entry is labelled GetSelectedCommonPermissions, so
                ' search the log for that name.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedCommonPermissions")
            End Try
        End Sub

        ''' <summary>
        ''' Fills Description and ShareProfileName from the revoke CAP search report saved under
        ''' ReportName. Only the row the recordset sits on after opening is read, so if several rows
        ''' share the name, the first one returned wins.
        ''' </summary>
        Public Sub GetReportDetailsforRevokeCAP(ByVal ReportName As String, ByRef ShareProfileName As String, Optional ByRef Description As String = Nothing, Optional ByRef User As Boolean = True)
            Dim objConn As Object = Nothing
            Dim objRs As Object = Nothing
            Dim blnResult As Boolean = False
            Dim blnOpenExec As Boolean = False
            Dim strCAPType As String = String.Empty
            Dim strUserProfile As String = String.Empty
            Dim strUniqueCAPName As String = String.Empty

            Try
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objConn = CreateObject("ADODB.Connection")
                    blnResult = OpenConnection(objConn, GObj_DataHandler.DbName(PERMISSION_MANAGER))
                Else
                    blnResult = OpenDBConnectionEx(objConn, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
                End If

                If blnResult = True Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        objRs = CreateObject("ADODB.Recordset")
                        ' The MDB table name has no prefix; the SQL branch below reads the same
                        ' data from the PermissionManager-prefixed table.
                        blnOpenExec = OpenRecordSet(objRs, "Select * from [tblRevokeCAPSearchReports] where [TaskName]=" & Quotes(ReportName), objConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    Else
                        blnOpenExec = OpenRecordsetEx(objConn, objRs, "Select * from [PermissionManagertblRevokeCAPSearchReports] where [TaskName]=" & Quotes(ReportName))
                    End If

                    If blnOpenExec = True Then
                        Err.Clear()
                        If Err.Number = 0 Then
                            ' Fields are copied in this order, so if a later read fails, the
                            ' arguments already assigned keep their new values and the rest keep
                            ' the caller's. With no matching row the recordset is at EOF, and the
                            ' first field read raises an error that lands in the Catch.
                            Description = objRs("Description").value.ToString
                            strCAPType = objRs("Type").value.ToString
                            ShareProfileName = objRs("ShareProfile").value.ToString
                            User = IIf(strUserProfile = "Y", True, False)
                        End If

                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            CloseRecordset(objRs, True) 'CloseRecordset
                        Else
                            CloseRecordsetEx(objRs)
                        End If

                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(objConn) 'Close connection 
                    Else
                        CloseDBConnectionEx(objConn) 'Close connection 
                    End If

                End If

            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetReportDetailsforRevokeCAP")
                ' When the failure comes after opening, the normal close steps above are skipped.
                ' The objects and both open flags are therefore handed to CloseReportDbObjects
                ' instead.
                CloseReportDbObjects(objConn, objRs, blnResult, blnOpenExec)
            End Try

        End Sub

        ''' <summary>
        ''' Works the same way as the revoke CAP reader but reads the apply CAP search report table.
        ''' Both readers take the same columns, so a column change must be made in both.
        ''' </summary>
        Public Sub GetReportDetailsforApplyCAP(ByVal ReportName As String, ByRef ShareProfileName As String, Optional ByRef Description As String = Nothing, Optional ByRef User As Boolean = True)
            Dim objConn As Object = Nothing
            Dim objRs As Object = Nothing
            Dim blnResult As Boolean = False
            Dim blnOpenExec As Boolean = False
            Dim strCAPType As String = String.Empty
            Dim strUserProfile As String = String.Empty
            Dim strUniqueCAPName As String = String.Empty

            Try
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objConn = CreateObject("ADODB.Connection")
                    blnResult = OpenConnection(objConn, GObj_DataHandler.DbName(PERMISSION_MANAGER))
                Else
                    blnResult = OpenDBConnectionEx(objConn, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
                End If

                If blnResult = True Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        objRs = CreateObject("ADODB.Recordset")
                        ' The SQL branch uses the PermissionManager-prefixed form of this table
                        ' name.
                        blnOpenExec = OpenRecordSet(objRs, "Select * from [tblApplyCAPSearchReports] where [TaskName]=" & Quotes(ReportName), objConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    Else
                        blnOpenExec = OpenRecordsetEx(objConn, objRs, "Select * from [PermissionManagertblApplyCAPSearchReports] where [TaskName]=" & Quotes(ReportName))
                    End If

                    If blnOpenExec = True Then
                        Err.Clear()
                        If Err.Number = 0 Then
                            ' As in the revoke CAP reader, assignment order decides which ByRef
                            ' values are already overwritten if a later field read fails. A
                            ' missing row also ends in the Catch.
                            Description = objRs("Description").value.ToString
                            strCAPType = objRs("Type").value.ToString
                            ShareProfileName = objRs("ShareProfile").value.ToString
                            User = IIf(strUserProfile = "Y", True, False)
                        End If

                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            CloseRecordset(objRs, True) 'CloseRecordset
                        Else
                            CloseRecordsetEx(objRs)
                        End If

                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(objConn) 'Close connection 
                    Else
                        CloseDBConnectionEx(objConn) 'Close connection 
                    End If

                End If

            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetReportDetailsforApplyCAP")
                ' The logged name matches this method, which tells its failures apart from those
                ' of the revoke CAP reader.
                CloseReportDbObjects(objConn, objRs, blnResult, blnOpenExec)
            End Try

        End Sub

        ''' <summary>
        ''' Reads the grant search report saved under ReportName into the ByRef arguments.
        ''' Description and the two profile names are taken as text. blnIsAllUsers comes from the
        ''' Type column. User, LocalGroup and GlobalGroup come from their same-named columns.
        ''' </summary>
        Public Sub GetReportDetailsforGrant(ByVal ReportName As String, ByRef blnIsAllUsers As Boolean, ByRef UserProfileName As String, ByRef ShareProfileName As String, Optional ByRef Description As String = Nothing, Optional ByRef User As Boolean = True, Optional ByRef LocalGroup As Boolean = True, Optional ByRef GlobalGroup As Boolean = True)
            Dim objConn As Object = Nothing
            Dim objRs As Object = Nothing
            Dim blnResult As Boolean = False
            Dim blnOpenExec As Boolean = False
            Dim strTypeGrant As String = String.Empty
            Dim ResultAdv As String = String.Empty
            Dim ResultFaC As String = String.Empty
            Dim ResultTaO As String = String.Empty

            Try
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objConn = CreateObject("ADODB.Connection")
                    blnResult = OpenConnection(objConn, GObj_DataHandler.DbName(PERMISSION_MANAGER))
                Else
                    blnResult = OpenDBConnectionEx(objConn, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
                End If

                If blnResult = True Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        objRs = CreateObject("ADODB.Recordset")
                        blnOpenExec = OpenRecordSet(objRs, "Select * from [tblGrantSearchReports] where [TaskName]=" & Quotes(ReportName), objConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    Else
                        ' Only the first row returned for ReportName is used, as in the CAP
                        ' readers.
                        blnOpenExec = OpenRecordsetEx(objConn, objRs, "Select * from [PermissionManagertblGrantSearchReports] where [TaskName]=" & Quotes(ReportName))
                    End If
                    If blnOpenExec = True Then
                        Err.Clear()
                        If Err.Number = 0 Then
                            ' A missing row or column raises on first access and goes to the
                            ' Catch. Arguments assigned before that point keep their new values.
                            Description = objRs("Description").value.ToString
                            strTypeGrant = objRs("Type").value.ToString
                            UserProfileName = objRs("UserProfile").value.ToString
                            ShareProfileName = objRs("ShareProfile").value.ToString
                            ' Only an exact "Y" gives True. "N", a lowercase "y" or a NULL column
                            ' all give False, because DBNull's ToString is an empty string.
                            ' Example: Type = "Y" sets blnIsAllUsers to True.
                            blnIsAllUsers = IIf(strTypeGrant = "Y", True, False)
                            ResultFaC = objRs("User").value.ToString
                            User = IIf(ResultFaC = "Y", True, False)
                            ResultTaO = objRs("LocalGroup").value.ToString
                            ' The local names do not match the columns: ResultTaO holds LocalGroup
                            ' and ResultAdv holds GlobalGroup, and the two flags below are set
                            ' from them in that pairing.
                            ResultAdv = objRs("GlobalGroup").value.ToString
                            LocalGroup = IIf(ResultTaO = "Y", True, False)
                            GlobalGroup = IIf(ResultAdv = "Y", True, False)
                        End If
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            CloseRecordset(objRs, True) 'CloseRecordset
                        Else
                            CloseRecordsetEx(objRs)
                        End If

                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(objConn) 'Close connection 
                    Else
                        CloseDBConnectionEx(objConn) 'Close connection 
                    End If

                End If

            Catch ex As Exception
                ' This label is shared with the revoke report reader, so the log alone does not
                ' show which of the two failed.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetReportDetails")
                CloseReportDbObjects(objConn, objRs, blnResult, blnOpenExec)
            End Try
        End Sub

        ''' <summary>
        ''' Works the same way as the grant reader but reads the revoke search report table. The
        ''' column set and the "Y" rules are the same, so changes to one reader usually belong in
        ''' the other.
        ''' </summary>
        Public Sub GetReportDetailsforRevoke(ByVal ReportName As String, ByRef blnIsAllUsers As Boolean, ByRef UserProfileName As String, ByRef ShareProfileName As String, Optional ByRef Description As String = Nothing, Optional ByRef User As Boolean = True, Optional ByRef LocalGroup As Boolean = True, Optional ByRef GlobalGroup As Boolean = True)
            Dim objConn As Object = Nothing
            Dim objRs As Object = Nothing
            Dim blnResult As Boolean = False
            Dim blnOpenExec As Boolean = False
            Dim strTypeRevoke As String = String.Empty
            Dim ResultAdv As String = String.Empty
            Dim ResultFaC As String = String.Empty
            Dim ResultTaO As String = String.Empty

            Try
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objConn = CreateObject("ADODB.Connection")
                    blnResult = OpenConnection(objConn, GObj_DataHandler.DbName(PERMISSION_MANAGER))
                Else
                    blnResult = OpenDBConnectionEx(objConn, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
                End If

                If blnResult = True Then

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        objRs = CreateObject("ADODB.Recordset")
                        blnOpenExec = OpenRecordSet(objRs, "Select * from [tblRevokeSearchReports] where [TaskName]=" & Quotes(ReportName), objConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    Else
                        ' The SQL branch again uses the PermissionManager-prefixed table.
                        blnOpenExec = OpenRecordsetEx(objConn, objRs, "Select * from [PermissionManagertblRevokeSearchReports] where [TaskName]=" & Quotes(ReportName))
                    End If

                    If blnOpenExec = True Then
                        Err.Clear()
                        If Err.Number = 0 Then
                            Description = objRs("Description").value.ToString
                            strTypeRevoke = objRs("Type").value.ToString
                            UserProfileName = objRs("UserProfile").value.ToString
                            ShareProfileName = objRs("ShareProfile").value.ToString
                            ' Type, User, LocalGroup and GlobalGroup are True only for an exact
                            ' "Y". Example: User = "N" sets User to False.
                            blnIsAllUsers = IIf(strTypeRevoke = "Y", True, False)
                            ResultFaC = objRs("User").value.ToString
                            User = IIf(ResultFaC = "Y", True, False)
                            ResultTaO = objRs("LocalGroup").value.ToString
                            ResultAdv = objRs("GlobalGroup").value.ToString
                            LocalGroup = IIf(ResultTaO = "Y", True, False)
                            GlobalGroup = IIf(ResultAdv = "Y", True, False)

                        End If

                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            CloseRecordset(objRs, True) 'CloseRecordset
                        Else
                            CloseRecordsetEx(objRs)
                        End If

                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(objConn) 'Close connection 
                    Else
                        CloseDBConnectionEx(objConn) 'Close connection 
                    End If

                End If

            Catch ex As Exception
                ' Logged under the same name as the grant reader.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetReportDetails")
                CloseReportDbObjects(objConn, objRs, blnResult, blnOpenExec)
            End Try
        End Sub

        ''' <summary>
        ''' Appends the distinct Name values saved for strTaskName in the selected ACE types table
        ''' of the Power Search database to lstItems. The list is not cleared first, so entries
        ''' already present are kept and are not duplicated.
        ''' </summary>
        Public Sub GetSelectedAceList(ByVal strTaskName As String, ByRef lstItems As List(Of String))
            Dim objConn As Object = Nothing
            Dim objRs As Object = Nothing
            Dim blnResult As Boolean = False
            Dim blnOpenExec As Boolean = False
            Dim strOldPerm As String
            Try
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objConn = CreateObject("ADODB.Connection")
                    ' Unlike the Permission Manager readers, this one opens the Power Search
                    ' database.
                    blnResult = OpenConnection(objConn, GObj_DataHandler.DbName("Power Search"))
                Else
                    blnResult = OpenDBConnectionEx(objConn, GObj_DataHandler.SingleSQLDbName("Power Search"))
                End If
                If blnResult = True Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        objRs = CreateObject("ADODB.Recordset")
                        blnOpenExec = OpenRecordSet(objRs, "Select * from [tblSelectedAceTypes] where [TaskName]=" & Quotes(strTaskName), objConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    Else
                        ' Here the SQL table prefix comes from GetTableResName("Power Search")
                        ' rather than a fixed string, so it follows whatever that call returns for
                        ' this database.
                        blnOpenExec = OpenRecordsetEx(objConn, objRs, "Select * from [" & GObj_DataHandler.GetTableResName("Power Search") & "tblSelectedAceTypes] where [TaskName]=" & Quotes(strTaskName))
                    End If
                    If blnOpenExec = True Then
                        If Err.Number = 0 Then
                            Do While Not objRs.Eof
                                ' The value is converted to a string once, and that string is used
                                ' for both the Contains check and the add.
                                strOldPerm = objRs("Name").Value.ToString
                                ' Rows whose Name is NULL add nothing. Example: rows "Allow",
                                ' "Allow", "Deny" on an empty list give "Allow", "Deny".
                                If IsDBNull(objRs("Name").Value) = False Then
                                    If Not lstItems.Contains(strOldPerm) Then
                                        lstItems.Add(strOldPerm)
                                    End If
                                End If
                                objRs.Movenext()
                            Loop
                        End If
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            CloseRecordset(objRs, True) 'CloseRecordset
                        Else
                            CloseRecordsetEx(objRs)
                        End If
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(objConn) 'Close connection 
                    Else
                        CloseDBConnectionEx(objConn) 'Close connection 
                    End If
                End If
            Catch ex As Exception
                ' Only the log entry is written on failure. Any items appended before the error
                ' stay in lstItems.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedAceList")
            End Try
        End Sub

#End Region

    End Module
End Namespace
