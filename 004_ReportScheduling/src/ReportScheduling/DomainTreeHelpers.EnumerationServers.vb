' Stores and reloads the domain controller and workstation servers chosen for a task's account
' enumeration, in either an MDB or a SQL back end, selected by
' ADConnectionManager.BackEndDatabase. The three save routines run the same steps on different
' tables: Zap is called with the task's TaskName criterion, a connection opens, one row is added
' through an empty recordset, and then the recordset and connection close in the order they were
' opened. GetSavedSearchAccountEnumerationDetails reads tblAccountEnumerationInfo rows back into
' the caller's dictionaries. Each routine catches its own exceptions and logs them instead of
' passing them to the caller.
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Writes one revoke-enumeration row for strTaskName into tblRevokeAccountEnumerationInfo in
    ''' strDBName. strResName is used only on the SQL path, as a prefix on the table name. If the
    ''' back end is neither MDB nor SQL, bSuccess stays False and nothing is written.
    ''' </summary>
    Sub SaveSelectedServerForAccountEnumerationforRevoke(ByRef strTaskName As String, ByRef strDBName As String, ByVal strResName As String, ByVal strDCServerName As String, ByVal strDCDomainName As String, ByVal DCOptionSlected As Integer, ByVal strWkServerName As String, ByVal strWkDomainName As String)
        Dim bSuccess = False
        Dim mConn As Object
        Dim mRS As Object
        Dim mOpenSucess = False
        mConn = Nothing
        mRS = Nothing
        Try

            ' On the MDB path the ADODB connection object is created here, but it is opened only
            ' after Zap has run with the TaskName criterion.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                mConn = CreateObject("ADODB.Connection")
                Zap("tblRevokeAccountEnumerationInfo", strDBName, "[TaskName] = " & Quotes(strTaskName))
                bSuccess = OpenConnection(mConn, strDBName)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' On SQL the table name is the resource prefix joined to the base name inside one
                ' bracket pair, so strResName "X" gives "[XtblRevokeAccountEnumerationInfo]".
                ZapSQLTable("[" & strResName & "tblRevokeAccountEnumerationInfo]", strDBName, "[TaskName] = " & Quotes(strTaskName))
                bSuccess = OpenDBConnectionEx(mConn, strDBName)

            End If

            ' A failed open skips both the insert and the close calls, so no half-opened
            ' connection reaches CloseConnection or CloseDBConnectionEx.
            If bSuccess Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mRS = CreateObject("ADODB.Recordset")
                    ' The filter 1=2 is never true, so the recordset has the table's columns but
                    ' no rows, which is all AddNew needs.
                    mOpenSucess = OpenRecordSet(mRS, "Select * from [tblRevokeAccountEnumerationInfo] where 1=2", mConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    mOpenSucess = OpenRecordsetEx(mConn, mRS, "Select * from [" & strResName & "tblRevokeAccountEnumerationInfo] where 1=2")
                End If
                If mOpenSucess Then

                    ' The values are staged field by field on the new row, and nothing is written
                    ' until Update.
                    mRS.AddNew()
                    mRS("TaskName").Value = strTaskName
                    mRS("DCServerName").Value = strDCServerName
                    mRS("DCDomainName").Value = strDCDomainName
                    mRS("DCOption").Value = DCOptionSlected
                    mRS("WkServerName").Value = strWkServerName
                    mRS("WkDomainName").Value = strWkDomainName
                    mRS.Update()

                    ' Each back end uses its own close helper for the recordset, matching the
                    ' helper that opened it.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Dim bMSRSwap As Boolean = True
                        CloseRecordset(mRS, bMSRSwap)
                    Else

                        CloseRecordsetEx(mRS)
                    End If

                End If
                ' The connection is closed after the recordset, whether or not the recordset
                ' opened.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(mConn)
                Else

                    CloseDBConnectionEx(mConn)
                End If
            End If

        Catch e As System.Exception
            ' The error is logged from Err, which a caught .NET exception also fills in, and the
            ' caller gets no sign of failure.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SaveSelectedServerForAccountEnumeration")
        End Try

    End Sub
    ''' <summary>
    ''' Same steps as the revoke variant, but on tblCopyAccountEnumerationInfo, for copy tasks.
    ''' </summary>
    Sub SaveSelectedServerForAccountEnumerationforCopy(ByRef strTaskName As String, ByRef strDBName As String, ByVal strResName As String, ByVal strDCServerName As String, ByVal strDCDomainName As String, ByVal DCOptionSlected As Integer, ByVal strWkServerName As String, ByVal strWkDomainName As String)
        Dim bSuccess = False
        Dim mConn As Object
        Dim mRS As Object
        Dim mOpenSucess = False
        mConn = Nothing
        mRS = Nothing
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                mConn = CreateObject("ADODB.Connection")
                Zap("tblCopyAccountEnumerationInfo", strDBName, "[TaskName] = " & Quotes(strTaskName))
                bSuccess = OpenConnection(mConn, strDBName)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' On SQL the base table name is again prefixed with strResName inside the
                ' brackets.
                ZapSQLTable("[" & strResName & "tblCopyAccountEnumerationInfo]", strDBName, "[TaskName] = " & Quotes(strTaskName))
                bSuccess = OpenDBConnectionEx(mConn, strDBName)

            End If

            If bSuccess Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mRS = CreateObject("ADODB.Recordset")
                    ' The never-true filter again gives an empty recordset with the right columns
                    ' for the single AddNew.
                    mOpenSucess = OpenRecordSet(mRS, "Select * from [tblCopyAccountEnumerationInfo] where 1=2", mConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    mOpenSucess = OpenRecordsetEx(mConn, mRS, "Select * from [" & strResName & "tblCopyAccountEnumerationInfo] where 1=2")
                End If
                If mOpenSucess Then

                    mRS.AddNew()
                    mRS("TaskName").Value = strTaskName
                    mRS("DCServerName").Value = strDCServerName
                    mRS("DCDomainName").Value = strDCDomainName
                    mRS("DCOption").Value = DCOptionSlected
                    mRS("WkServerName").Value = strWkServerName
                    mRS("WkDomainName").Value = strWkDomainName
                    mRS.Update()

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Dim bMSRSwap As Boolean = True
                        CloseRecordset(mRS, bMSRSwap)
                    Else

                        CloseRecordsetEx(mRS)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(mConn)
                Else

                    CloseDBConnectionEx(mConn)
                End If
            End If

        Catch e As System.Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SaveSelectedServerForAccountEnumeration")
        End Try

    End Sub
    ''' <summary>
    ''' Same steps as the other two save routines, on tblAccountEnumerationInfo.
    ''' GetSavedSearchAccountEnumerationDetails reads this table back.
    ''' </summary>
    Sub SaveSelectedServerForAccountEnumeration(ByRef strTaskName As String, ByRef strDBName As String, ByVal strResName As String, ByVal strDCServerName As String, ByVal strDCDomainName As String, ByVal DCOptionSlected As Integer, ByVal strWkServerName As String, ByVal strWkDomainName As String)
        Dim bSuccess = False
        Dim mConn As Object
        Dim mRS As Object
        Dim mOpenSucess = False
        mConn = Nothing
        mRS = Nothing
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                mConn = CreateObject("ADODB.Connection")
                ' On the MDB path, Zap runs with a criterion limited to this task's TaskName
                ' before the connection below is opened.
                Zap("tblAccountEnumerationInfo", strDBName, "[TaskName] = " & Quotes(strTaskName))
                bSuccess = OpenConnection(mConn, strDBName)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ZapSQLTable("[" & strResName & "tblAccountEnumerationInfo]", strDBName, "[TaskName] = " & Quotes(strTaskName))
                bSuccess = OpenDBConnectionEx(mConn, strDBName)

            End If

            If bSuccess Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mRS = CreateObject("ADODB.Recordset")
                    mOpenSucess = OpenRecordSet(mRS, "Select * from [tblAccountEnumerationInfo] where 1=2", mConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    mOpenSucess = OpenRecordsetEx(mConn, mRS, "Select * from [" & strResName & "tblAccountEnumerationInfo] where 1=2")
                End If
                If mOpenSucess Then

                    mRS.AddNew()
                    mRS("TaskName").Value = strTaskName
                    mRS("DCServerName").Value = strDCServerName
                    mRS("DCDomainName").Value = strDCDomainName
                    mRS("DCOption").Value = DCOptionSlected
                    mRS("WkServerName").Value = strWkServerName
                    mRS("WkDomainName").Value = strWkDomainName
                    mRS.Update()

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Dim bMSRSwap As Boolean = True
                        CloseRecordset(mRS, bMSRSwap)
                    Else

                        CloseRecordsetEx(mRS)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(mConn)
                Else

                    CloseDBConnectionEx(mConn)
                End If
            End If

        Catch e As System.Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SaveSelectedServerForAccountEnumeration")
        End Try

    End Sub
    ''' <summary>
    ''' Loads the saved server choices for one task from tblAccountEnumerationInfo, always in the
    ''' "Power Search" database. Entries are added to the caller's dictionaries, keyed by server name
    ''' with the domain as the value, and existing entries are kept. dctSelectedDC and dctSelectedWK
    ''' must not be Nothing.
    ''' </summary>
    Sub GetSavedSearchAccountEnumerationDetails(ByVal strTaskName As String, ByVal strTabName As String, ByRef dctSelectedDC As Dictionary(Of String, String), ByRef iDCoptionSelected As Integer, ByRef dctSelectedWK As Dictionary(Of String, String))

        ' The connection and recordset are untyped late-bound ADODB objects on the MDB path, or
        ' whatever OpenDBConnectionEx and OpenRecordsetEx assign on the SQL path.
        Dim mConn, mRS As Object
        mConn = Nothing
        mRS = Nothing
        Dim bSuccess As Boolean
        bSuccess = False
        Dim mOpenSucess = False

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                mConn = CreateObject("ADODB.Connection")
                bSuccess = OpenConnection(mConn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                ' Every non-MDB option is handled as SQL here. The save routines handle only an
                ' explicit SQL value.
                bSuccess = OpenDBConnectionEx(mConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If

            If bSuccess Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mRS = CreateObject("ADODB.Recordset")
                    mOpenSucess = OpenRecordSet(mRS, "Select * from [tblAccountEnumerationInfo] where [TaskName]=" & Quotes(strTaskName), mConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    ' The SQL table prefix comes from GetTableResName for "Power Search", not from
                    ' a parameter as in the save routines.
                    mOpenSucess = OpenRecordsetEx(mConn, mRS, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") & "tblAccountEnumerationInfo] where [TaskName]=" & Quotes(strTaskName))
                End If
                If mOpenSucess Then
                    ' Rows are read only if no error is pending in Err at this point.
                    If Err.Number = 0 Then
                        While Not mRS.Eof

                            ' VB's And does not short-circuit, so ContainsKey runs even for an
                            ' empty name. A server seen again keeps its first domain, so rows
                            ' ("SRV1","A") then ("SRV1","B") leave SRV1 mapped to A.
                            If Not String.IsNullOrEmpty(mRS("DCServerName").Value.ToString) And Not dctSelectedDC.ContainsKey(mRS("DCServerName").Value.ToString) Then
                                dctSelectedDC.Add(mRS("DCServerName").Value.ToString, mRS("DCDomainName").Value.ToString)
                            End If

                            ' Each row overwrites the option, so with several rows the last one
                            ' read wins. An empty or non-numeric value makes CInt throw, and the
                            ' rest of the read is skipped.
                            iDCoptionSelected = CInt(mRS("DCOption").Value.ToString())

                            ' Workstation entries follow the same rules as DC entries: empty names
                            ' are skipped, and the first domain seen for a name is kept.
                            If Not String.IsNullOrEmpty(mRS("WkServerName").Value.ToString) And Not dctSelectedWK.ContainsKey(mRS("WkServerName").Value.ToString) Then
                                dctSelectedWK.Add(mRS("WkServerName").Value.ToString, mRS("WkDomainName").Value.ToString)
                            End If
                            ' Without this advance the loop would never reach Eof.
                            mRS.Movenext()

                        End While
                    End If

                    ' The recordset is closed only when it opened. The connection below is closed
                    ' whenever it opened.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Dim bMSRSwap As Boolean = True
                        CloseRecordset(mRS, bMSRSwap)
                    Else

                        CloseRecordsetEx(mRS)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(mConn)
                Else

                    CloseDBConnectionEx(mConn)
                End If
            End If

        Catch e As System.Exception
            ' A failure partway through leaves any entries already added in the dictionaries, plus
            ' whatever iDCoptionSelected held last.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedSearchSearchAccountDetails")
        End Try

    End Sub

End Module
End Namespace
