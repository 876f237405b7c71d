' Reads per-report folder and permission options from a report output database and records report
' status rows there. Each method branches on ADConnectionManager.BackEndDatabase: the Access (MDB)
' path uses bare table names, and the SQL path prefixes each table name with
' _dataHandler.Gstr_TableTimeStamp. When IsSearchReport is set, lookups match the report name
' against TaskName; otherwise they match it against ReportID. Options come back through ByRef
' parameters. If no row matches, parameters that were not reset keep the caller's values.
Imports NTFSManagerCommon
Imports Data

Partial Public Class Reports

    ''' <summary>
    ''' Copies Include subFolders, Folder Level and DomainName from the first tblSharedFoldersList
    ''' row that matches both the folder path and the report key. Any later matching rows are
    ''' ignored. pstrDomainName is not reset, so it keeps the caller's value when no row matches.
    ''' </summary>
    Private Sub GetFolderOptionsForSharedFolder(ByRef pstrFolderName As Object, ByVal pstrOutputDBName As String, ByVal pstrReportName As String, ByRef pbIncludeSubFolder As Boolean, ByRef pintFolderLevel As Short, ByRef pstrDomainName As String)
        Dim lrstTemp As Object = Nothing
        Dim lCn As Object = Nothing
        Dim lstrRepName As String = String.Empty
        Dim lstrSQL As String
        Try
            ' These defaults stand when no row matches, when the recordset fails to open, or when
            ' the backend is neither MDB nor SQL.
            pbIncludeSubFolder = False
            pintFolderLevel = 0
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' The Jet provider opens the MDB file named by pstrOutputDBName directly. The SQL
                ' branch passes the same argument to mGlob.OpenDBConnectionEx instead.
                lCn = CreateObject("ADODB.Connection")
                lCn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pstrOutputDBName)
                ' State is late-bound and treated as a Boolean, so any non-zero state counts as
                ' open.
                If lCn.State Then
                    lrstTemp = CreateObject("ADODB.Recordset")
                    lstrSQL = String.Empty
                    If IsSearchReport Then
                        lstrSQL = "SELECT * FROM [tblSharedFoldersList] WHERE [Folder Path] = " & DatabaseModule.Quotes(pstrFolderName) & " AND [TaskName] = " & DatabaseModule.Quotes(pstrReportName)
                    Else
                        lstrSQL = "SELECT * FROM [tblSharedFoldersList] WHERE [Folder Path] = " & DatabaseModule.Quotes(pstrFolderName) & " AND [ReportID] = " & DatabaseModule.Quotes(pstrReportName)
                    End If
                    ' A forward-only, read-only cursor is enough because the code reads at most
                    ' the first row.
                    lrstTemp.Open(lstrSQL, lCn, DatabaseModule.CursorKind.adOpenForwardOnly, DatabaseModule.LockKind.adLockReadOnly)
                    If lrstTemp.State Then
                        If Not lrstTemp.EOF Then
                            pbIncludeSubFolder = lrstTemp("Include subFolders").Value
                            pintFolderLevel = lrstTemp("Folder Level").Value
                            pstrDomainName = lrstTemp("DomainName").Value
                        End If
                        lrstTemp.Close()
                    End If
                    lCn.Close()
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                mGlob.OpenDBConnectionEx(lCn, pstrOutputDBName)
                If lCn.State Then
                    lstrSQL = String.Empty
                    If IsSearchReport Then
                        ' The prefix goes inside the brackets. For example, a prefix of "X_"
                        ' yields [X_tblSharedFoldersList].
                        lstrSQL = "SELECT * FROM [" & _dataHandler.Gstr_TableTimeStamp & "tblSharedFoldersList] WHERE [Folder Path] = " & DatabaseModule.Quotes(pstrFolderName) & " AND [TaskName] = " & DatabaseModule.Quotes(pstrReportName)
                    Else
                        lstrSQL = "SELECT * FROM [" & _dataHandler.Gstr_TableTimeStamp & "tblSharedFoldersList] WHERE [Folder Path] = " & DatabaseModule.Quotes(pstrFolderName) & " AND [ReportID] = " & DatabaseModule.Quotes(pstrReportName)
                    End If
                    mGlob.OpenRecordsetEx(lCn, lrstTemp, lstrSQL)
                    If lrstTemp.State Then
                        If Not lrstTemp.EOF Then
                            pbIncludeSubFolder = lrstTemp("Include subFolders").Value
                            pintFolderLevel = lrstTemp("Folder Level").Value
                            pstrDomainName = lrstTemp("DomainName").Value
                        End If
                        lrstTemp.Close()
                    End If
                    lCn.Close()
                End If
            End If
        Catch ex As Exception
            ' Only objects that still report an open state are closed here. Err.Number and
            ' Err.Description are then logged, since VB fills Err for exceptions caught by Try as
            ' well.
            If Not lrstTemp Is Nothing AndAlso lrstTemp.State Then
                lrstTemp.Close()
            End If
            If Not lCn Is Nothing AndAlso lCn.State Then
                lCn.Close()
            End If
            lCn = Nothing
            lrstTemp = Nothing
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "GetFolderOptionsForSharedFolder")
        End Try
    End Sub

    ''' <summary>
    ''' Maps the "Y"/other text flags in tblFolderPermReportLevelOptions onto Booleans. Only
    ''' pbHideIdenticalPermissions is reset first. Include Files is read only for search reports, so
    ''' for other reports pbIncludeFiles always keeps the caller's value. Errors jump to Cleanup
    ''' without being logged.
    ''' </summary>
    Private Sub GetReportLevelOptionsForFolderPermissions(ByVal pstrOutputDBName As String, ByVal pstrReportName As String, ByRef pbHideIdenticalPermissions As Boolean, ByRef pbIncludeFiles As Boolean, ByRef pbIncludeMembership As Boolean, ByRef pbIncludeSID As Boolean)
        On Error GoTo Cleanup
        Dim lCn As Object = Nothing
        Dim lrstTemp As Object = Nothing
        Dim lstrSQL As String
        pbHideIdenticalPermissions = False

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' The MDB branch opens and closes through DatabaseModule helpers. The SQL branch uses
            ' the mGlob *Ex helpers instead.
            If DatabaseModule.OpenConnection(lCn, pstrOutputDBName) Then
                lstrSQL = String.Empty
                If IsSearchReport Then
                    lstrSQL = "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [TaskName] = " & DatabaseModule.Quotes(pstrReportName)
                Else
                    lstrSQL = "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [ReportID] = " & DatabaseModule.Quotes(pstrReportName)
                End If
                If DatabaseModule.OpenRecordSet(lrstTemp, lstrSQL, lCn, DatabaseModule.CursorKind.adOpenForwardOnly, DatabaseModule.LockKind.adLockReadOnly, DatabaseModule.CursorLocationKind.adUseServer) Then
                    If Not lrstTemp.EOF Then
                        ' Only the exact text "Y" gives True. Any other value, such as "N", gives
                        ' False.
                        pbHideIdenticalPermissions = IIf(lrstTemp("Hide Identical Permissions").Value = "Y", True, False)
                        pbIncludeMembership = IIf(lrstTemp("Include Membership").Value = "Y", True, False)
                        pbIncludeSID = IIf(lrstTemp("Include SID").Value = "Y", True, False)
                        If IsSearchReport Then
                            pbIncludeFiles = IIf(lrstTemp("Include Files").Value = "Y", True, False)
                        End If
                    End If
                    DatabaseModule.CloseRecordset(lrstTemp, True)
                End If
                DatabaseModule.CloseConnection(lCn)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If mGlob.OpenDBConnectionEx(lCn, pstrOutputDBName) Then
                Dim strSQL As String
                strSQL = String.Empty
                If IsSearchReport Then
                    strSQL = "SELECT * FROM [" & _dataHandler.Gstr_TableTimeStamp & "tblFolderPermReportLevelOptions]  WHERE [TaskName] = " & DatabaseModule.Quotes(pstrReportName)
                Else
                    strSQL = "SELECT * FROM [" & _dataHandler.Gstr_TableTimeStamp & "tblFolderPermReportLevelOptions]  WHERE [ReportID] = " & DatabaseModule.Quotes(pstrReportName)
                End If

                ' The SQL branch reads the same four flags as the MDB branch, just in a different
                ' order, so the results are identical for the same row.
                If mGlob.OpenRecordsetEx(lCn, lrstTemp, strSQL) Then
                    If Not lrstTemp.EOF Then
                        pbHideIdenticalPermissions = IIf(lrstTemp("Hide Identical Permissions").Value = "Y", True, False)
                        If IsSearchReport Then
                            pbIncludeFiles = IIf(lrstTemp("Include Files").Value = "Y", True, False)
                        End If
                        pbIncludeMembership = IIf(lrstTemp("Include Membership").Value = "Y", True, False)
                        pbIncludeSID = IIf(lrstTemp("Include SID").Value = "Y", True, False)
                    End If
                    mGlob.CloseRecordsetEx(lrstTemp)
                End If
                mGlob.CloseDBConnectionEx(lCn)
            End If
        End If

' Both normal completion and any error land here. The MDB branch closes only objects still open,
' because the helpers above may already have closed them. The SQL branch calls the Ex close
' helpers a second time.
Cleanup:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If Not lrstTemp Is Nothing AndAlso lrstTemp.State Then
                lrstTemp.Close()
            End If

            If Not lCn Is Nothing AndAlso lCn.State Then
                lCn.Close()
            End If
            lCn = Nothing
            lrstTemp = Nothing
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            mGlob.CloseRecordsetEx(lrstTemp)
            mGlob.CloseDBConnectionEx(lCn)
        End If
    End Sub

    ''' <summary>
    ''' Inserts one tblstatus row holding strOutputDBName as the folder path, strReportID as the
    ''' report name, and the status, window handle and report date. The connection itself comes from
    ''' strOutputDBConn, not from strOutputDBName. Errors are logged and execution resumes at
    ''' CleanUp, so closing still happens.
    ''' </summary>
    Private Sub SetFolderPermissionReportStatus(ByRef strOutputDBName As String, ByRef strReportID As String, ByRef strOutputDBConn As String, ByRef ReportStatus As String, ByRef CHandle As String, strReportDate As String)
        On Error GoTo ErrHandler
        ' 128 is ADO's adExecuteNoRecords, which tells Execute that the insert returns no rowset.
        Const adExecuteNoRecords As Short = 128
        Dim sqlConn As New SqlClient.SqlConnection
        Dim cmd1 As SqlClient.SqlCommand
        Dim ldbSharedReportsOutputData As Object
        Dim RepName As String
        ldbSharedReportsOutputData = CreateObject("ADODB.Connection")
        RepName = strReportID
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If DatabaseModule.OpenConnection(ldbSharedReportsOutputData, strOutputDBConn) Then
                ' Each text value is wrapped in single quotes with embedded quotes doubled, so
                ' O'Brien becomes 'O''Brien'. The date goes through DatabaseModule.Quotes like the
                ' lookup keys above.
                ldbSharedReportsOutputData.Execute("insert into tblstatus ([Folder Path], [ReportName], [ReportStatus],[CurrentWindowHandle],[ReportDate])  values('" & Replace(strOutputDBName, "'", "''") & "','" & Replace(strReportID, "'", "''") & "','" & Replace(ReportStatus, "'", "''") & "','" & Replace(CHandle, "'", "''") & "'," & DatabaseModule.Quotes(strReportDate) & ")", , adExecuteNoRecords)
                DatabaseModule.CloseConnection(ldbSharedReportsOutputData)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If mGlob.OpenDBConnectionEx(ldbSharedReportsOutputData, strOutputDBConn) Then
                ' The SQL statement matches the MDB one except for the timestamp-prefixed
                ' tblstatus table name.
                ldbSharedReportsOutputData.Execute("insert into [" & _dataHandler.Gstr_TableTimeStamp & "tblstatus] ([Folder Path], [ReportName], [ReportStatus],[CurrentWindowHandle],[ReportDate])  values('" & Replace(strOutputDBName, "'", "''") & "','" & Replace(strReportID, "'", "''") & "','" & Replace(ReportStatus, "'", "''") & "','" & Replace(CHandle, "'", "''") & "'," & DatabaseModule.Quotes(strReportDate) & ")", , adExecuteNoRecords)
                mGlob.CloseDBConnectionEx(ldbSharedReportsOutputData)
            End If
        End If
' Reached on success and through Resume from ErrHandler. Either way, the ADO connection is passed
' to DatabaseModule.CloseConnection whenever the object exists, even if a branch already closed
' it.
CleanUp:
        If Not ldbSharedReportsOutputData Is Nothing Then
            DatabaseModule.CloseConnection(ldbSharedReportsOutputData)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            cmd1 = Nothing
            mGlob.CloseDBConnectionEx(sqlConn)
        End If
        Exit Sub
ErrHandler:
        ' The module name logged here is "Reports", whereas GetFolderOptionsForSharedFolder logs
        ' under a different module label. Keep this in mind when searching the log.
        mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "SetFolderPermissionReportStatus")
        Resume CleanUp
    End Sub

End Class
