' Reads the saved settings of copy tasks back from the permission database. It supports an Access
' (MDB) back end, using late-bound ADODB objects, and a SQL back end, using the Ex helper
' routines. Each routine runs the same sequence: open a connection, open a forward-only recordset
' on one table filtered or listed by TaskName, walk the rows to EOF, then close the recordset and
' connection with the helpers that match the back end. The TaskName values listed by
' LoadSavedReportsforCopy are the keys the other three routines filter on. Exceptions are caught
' and logged, so callers get whatever was gathered before the failure.
Namespace ReportScheduling
Partial Module DomainTreeHelpers

        ''' <summary>
        ''' Builds a map from TaskName to Description over every saved copy task. Rows with a null
        ''' TaskName and the UNSAVED_SEARCH entry are left out. The parameter chooses the database
        ''' name passed to DbName or SingleSQLDbName. If the connection or recordset fails to open,
        ''' the returned dictionary is empty rather than Nothing.
        ''' </summary>
        Public Function LoadSavedReportsforCopy(ByVal PERMISSION_MANAGER As String) As Dictionary(Of String, String)
            Dim bOpen As Boolean
            Dim dbCon As Object = Nothing
            Dim rs As Object = Nothing
            Dim blnDbOpen As Boolean
            Dim objDictionary As Dictionary(Of String, String)
            Dim blnSuccess As Boolean
            bOpen = False
            blnSuccess = False
            objDictionary = New Dictionary(Of String, String)
            Try
                ' Only the MDB path creates the ADODB connection object before opening. The SQL
                ' path hands the still-Nothing variable to OpenDBConnectionEx.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    dbCon = CreateObject("ADODB.Connection")
                    bOpen = OpenConnection(dbCon, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
                Else
                    bOpen = OpenDBConnectionEx(dbCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
                End If
                If bOpen Then
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        rs = CreateObject("ADODB.Recordset")
                        ' The same table is read under a "PermissionManager" prefix on SQL and
                        ' without it on MDB.
                        blnSuccess = OpenRecordSet(rs, "Select * from [" & "tblCopySearchReports]", dbCon, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    Else
                        blnSuccess = OpenRecordsetEx(dbCon, rs, "Select * from [" & "PermissionManagertblCopySearchReports]")
                    End If
                    If blnSuccess Then
                        ' Clears the legacy Err state, so any error code left over from the open
                        ' helpers is not reported later as if it came from the read loop.
                        Err.Clear()
                        Do Until rs.Eof
                            If Not IsDBNull(rs("TaskName").value) Then
                                ' The match ignores case, so a row whose TaskName differs from
                                ' UNSAVED_SEARCH only in letter case is still skipped.
                                If Not String.Equals(CStr(rs("TaskName").value), UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) Then
                                    ' Dictionary.Add throws on a repeated TaskName. Control then
                                    ' jumps to the Catch, and the caller receives only the entries
                                    ' added before that row. A null Description becomes an empty
                                    ' string through DBNull.ToString.
                                    objDictionary.Add(CStr(rs("TaskName").value), rs("Description").value.ToString)
                                End If
                            End If
                            ' MoveNext sits outside both filters, so skipped rows still advance
                            ' the cursor; the loop would never reach EOF otherwise.
                            rs.MoveNext

                        Loop
                        ' Closing must use the helper family that opened the objects, so the back
                        ' end is tested again here.
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            blnDbOpen = True
                            CloseRecordset(rs, blnDbOpen)
                        Else
                            CloseRecordsetEx(rs)
                        End If
                    End If
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(dbCon)
                    Else
                        CloseDBConnectionEx(dbCon)
                    End If
                End If
            Catch ex As Exception
                ' Err.Number and Err.Description are filled from the caught exception, so the log
                ' carries its code and message under the name LoadSavedSearchReports.
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadSavedSearchReports")
                CloseReportDbObjects(dbCon, rs, bOpen, blnSuccess)
            End Try
            Return objDictionary
        End Function
        ''' <summary>
        ''' Returns the apply-rule flags of one task through ByRef arguments. It reads the
        ''' module-level PERMISSION_MANAGER rather than a parameter to pick the database. Each flag
        ''' becomes True only when its column holds "Y". If several rows share the TaskName, the
        ''' last row read wins. If no row matches or the open fails, the arguments keep the values
        ''' the caller passed in.
        ''' </summary>
        Public Sub GetSelectedApplyRulesforCopy(ByVal strTaskName As String, ByRef ResetAllExplicitAccount As Boolean, ByRef RemoveExplicit As Boolean, ByRef ResetExistAccount As Boolean, ByRef ModifyExistAccount As Boolean, ByRef AllowInheritance As Boolean, ByRef Copyinheritance As Boolean, ByRef RemoveInheritance As Boolean, ByRef SelectAll As Boolean, ByRef SelectExplicitOnly As Boolean, ByRef SelectInheritOnly As Boolean, ByRef IncludeDescendants As Boolean)
            Dim bOpen As Boolean
            Dim dbCon As Object = Nothing
            Dim rs As Object = Nothing
            Dim blnDbOpen As Boolean
            Dim blnSuccess As Boolean
            bOpen = False
            blnSuccess = False
            Try
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    dbCon = CreateObject("ADODB.Connection")
                    bOpen = OpenConnection(dbCon, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
                Else
                    bOpen = OpenDBConnectionEx(dbCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
                End If
                If bOpen Then
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        rs = CreateObject("ADODB.Recordset")
                        blnSuccess = OpenRecordSet(rs, "Select * from [" & "tblCopySelectedApplyRules] where [TaskName]=" & Quotes(strTaskName), dbCon, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    Else
                        blnSuccess = OpenRecordsetEx(dbCon, rs, "Select * from [" & "PermissionManagertblCopySelectedApplyRules] where [TaskName]=" & Quotes(strTaskName))
                    End If
                    If blnSuccess Then
                        ' The rows are read only while no legacy error is pending. The recordset
                        ' is still closed either way.
                        If Err.Number = 0 Then
                            Do Until rs.EOF
                                ' Any stored value other than "Y", for example "N", sets the flag
                                ' to False.
                                ResetAllExplicitAccount = IIf(rs("ResetAllAccountMode").Value = "Y", True, False)
                                RemoveExplicit = IIf(rs("RemoveExplicitAccount").Value = "Y", True, False)
                                ResetExistAccount = IIf(rs("ResetExistAccountMode").Value = "Y", True, False)
                                ModifyExistAccount = IIf(rs("ModifyExistAccountMode").Value = "Y", True, False)
                                AllowInheritance = IIf(rs("AllowInheritance").Value = "Y", True, False)
                                Copyinheritance = IIf(rs("CopyInheritance").Value = "Y", True, False)
                                RemoveInheritance = IIf(rs("RemoveInheritance").Value = "Y", True, False)
                                IncludeDescendants = IIf(rs("IncludeDescendants").value = "Y", True, False)
                                SelectAll = IIf(rs("SelectAll").Value = "Y", True, False)
                                SelectExplicitOnly = IIf(rs("SelectExplicitOnly").Value = "Y", True, False)
                                SelectInheritOnly = IIf(rs("SelectInheritOnly").Value = "Y", True, False)
                                rs.Movenext
                            Loop
                        End If
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            blnDbOpen = True
                            CloseRecordset(rs, blnDbOpen)
                        Else
                            CloseRecordsetEx(rs)
                        End If
                    End If
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(dbCon)
                    Else
                        CloseDBConnectionEx(dbCon)
                    End If
                End If
            Catch ex As Exception
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedApplyRulesforCopy")
            End Try
        End Sub
        ''' <summary>
        ''' Returns one string per saved account row for the task, with fields joined by "--&gt;".
        ''' For example, a row with "Users", "Allow", "Read" and a null ApplyTo yields
        ''' "Users--&gt;Allow--&gt;Read". The ByRef name is only read and never changed.
        ''' </summary>
        Public Function GetSelectedAccountsForCopy(ByRef strReportName As String) As List(Of String)
            Dim bOpen As Boolean
            Dim dbCon As Object = Nothing
            Dim rs As Object = Nothing
            Dim blnDbOpen As Boolean
            Dim objList As List(Of String)
            Dim blnSuccess As Boolean
            bOpen = False
            blnSuccess = False
            objList = New List(Of String)
            Try
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    dbCon = CreateObject("ADODB.Connection")
                    bOpen = OpenConnection(dbCon, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    bOpen = OpenDBConnectionEx(dbCon, "NTFSSecurityManager-" & My.Computer.Name)
                End If
                If bOpen Then
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        rs = CreateObject("ADODB.Recordset")
                        ' This read uses a read-only lock, whereas the other MDB reads in this
                        ' module ask for optimistic locking.
                        blnSuccess = OpenRecordSet(rs, "Select * from [" & "tblCopyCheckedAccounts] where [TaskName] = " & Quotes(strReportName), dbCon, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                    ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        blnSuccess = OpenRecordsetEx(dbCon, rs, "Select * from [" & "PermissionManagertblCopyCheckedAccounts] where [TaskName] = " & Quotes(strReportName))
                    End If
                    If blnSuccess Then
                        Do Until rs.EOF
                            If Not IsDBNull(rs("ApplyTo").Value) Then
                                ' ApplyTo is appended as a fourth segment only when it is not
                                ' null. A consumer that splits on "-->" must therefore accept
                                ' three or four parts.
                                objList.Add(rs("Account Name").Value + "-->" + rs("Access Type").Value + "-->" + rs("Rights").Value + "-->" + rs("ApplyTo").Value)
                                ' Each branch advances the cursor itself, so every row moves the
                                ' loop forward.
                                rs.MoveNext
                            Else
                                objList.Add(rs("Account Name").Value + "-->" + rs("Access Type").Value + "-->" + rs("Rights").Value)
                                rs.MoveNext
                            End If
                        Loop
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            blnDbOpen = True
                            CloseRecordset(rs, blnDbOpen)
                        Else
                            CloseRecordsetEx(rs)
                        End If
                    End If
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(dbCon)
                    Else
                        CloseDBConnectionEx(dbCon)
                    End If
                End If
            Catch ex As Exception
                ' The error is logged under the name GetSelectedAccountsForSearch, which is the
                ' text to look for in the log for this routine.
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedAccountsForSearch")
                CloseReportDbObjects(dbCon, rs, bOpen, blnSuccess)
            End Try
            Return objList
        End Function
        ''' <summary>
        ''' Appends the saved target folder paths of one task to the caller's list. The list is not
        ''' cleared first, so repeated calls accumulate entries. A list passed as Nothing makes Add
        ''' throw, and that exception is caught and logged.
        ''' </summary>
        Public Sub GetSavedTargetFolderListforCopy(ByVal strTaskName As String, ByRef lstItems As List(Of String))
            Dim bOpen As Boolean
            Dim dbCon As Object = Nothing
            Dim rs As Object = Nothing
            Dim blnDbOpen As Boolean
            Dim blnSuccess As Boolean
            bOpen = False
            blnSuccess = False
            Try
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    dbCon = CreateObject("ADODB.Connection")
                    bOpen = OpenConnection(dbCon, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
                Else
                    bOpen = OpenDBConnectionEx(dbCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
                End If
                If bOpen Then
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        rs = CreateObject("ADODB.Recordset")
                        blnSuccess = OpenRecordSet(rs, "Select * from [" & "tblCopyTargetFoldersList] where [TaskName]=" & Quotes(strTaskName), dbCon, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    Else
                        ' On SQL, the table prefix comes from GetTableResName("Power Search")
                        ' rather than a fixed literal.
                        blnSuccess = OpenRecordsetEx(dbCon, rs, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") & "tblCopyTargetFoldersList] where [TaskName]=" & Quotes(strTaskName))
                    End If
                    If blnSuccess Then
                        If Err.Number = 0 Then
                            Do Until rs.EOF
                                ' Null folder paths are skipped. The cursor still advances below,
                                ' so the loop ends at EOF.
                                If Not IsDBNull(rs("Folder Path").value) Then
                                    lstItems.Add(rs("Folder Path").value.toString)
                                End If
                                rs.Movenext
                            Loop
                        End If
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            blnDbOpen = True
                            CloseRecordset(rs, blnDbOpen)
                        Else
                            CloseRecordsetEx(rs)
                        End If
                    End If
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(dbCon)
                    Else
                        CloseDBConnectionEx(dbCon)
                    End If
                End If
            Catch ex As Exception
                ' Failures are logged under the name GetSavedTargetFolderList, and the caller
                ' keeps any paths already added.
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedTargetFolderList")
            End Try
        End Sub
End Module
End Namespace
