' Reads saved copy-task settings and writes CAP report history rows, and every routine branches on
' ADConnectionManager.BackEndDatabase between an Access (MDB) file opened through ADODB and the
' SQL back end reached through the Ex helpers. The two Get routines look rows up by task name: one
' appends saved folder paths to a caller's list, and the other reads a stored index and uses it to
' pick an entry from such a list, so that list must be filled first. The two Add routines build
' one text row from paths, chosen options and error messages, run a delete on the ViewReport table
' and then insert the row. Each routine opens a connection, then a recordset, does its work, and
' closes the recordset before the connection, logging any exception through WriteToLog.
Imports NTFSManagerCommon

Namespace ReportScheduling
    Partial Module DomainTreeHelpers

#Region " Public Procedure Body"
        ''' <summary>
        ''' Appends the non-null Folder Path value of each tblCopySourceFoldersList row whose
        ''' TaskName matches strTaskName. The list is never cleared, so calling twice with the same
        ''' list duplicates entries. If the connection or query fails, the list is left as it was.
        ''' </summary>
        Public Sub GetSavedSourceFolderListforCopy(ByVal strTaskName As String, ByRef lstItems As List(Of String))
            Dim objCon, objRs As Object
            Dim ret, rst As Boolean
            Dim retStatus As Boolean

            objCon = Nothing : objRs = Nothing
            ret = False
            rst = False
            Try
                ' The MDB branch creates the ADODB connection object here and opens it with the
                ' MDB file name, while the SQL branch hands objCon to OpenDBConnectionEx with the
                ' single SQL database name.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objCon = CreateObject("ADODB.Connection")
                    ret = OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
                Else
                    ret = OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
                End If
                ' Open recordset containing chosen source folders
                If ret Then
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        objRs = CreateObject("ADODB.Recordset")
                        ' The task name reaches the SQL text only through Quotes, and the same
                        ' statement shape is used on both back ends.
                        rst = OpenRecordSet(objRs, "Select * from [tblCopySourceFoldersList] where [TaskName]=" & Quotes(strTaskName), objCon, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    Else
                        ' On SQL the table name is the GetTableResName("Power Search") text placed
                        ' directly in front of tblCopySourceFoldersList inside one bracket pair.
                        rst = OpenRecordsetEx(objCon, objRs, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") & "tblCopySourceFoldersList] where [TaskName]=" & Quotes(strTaskName))
                    End If
                    If rst Then
                        ' Reading is skipped while the VB Err object holds an earlier error
                        ' number, but the recordset is still closed below.
                        If Err.Number = 0 Then
                            Do Until objRs.Eof
                                ' Rows with a null path are skipped, so the list can grow by fewer
                                ' items than the number of matching rows.
                                If Not IsDBNull(objRs("Folder Path").value) Then
                                    lstItems.Add(objRs("Folder Path").value.ToString)
                                End If
                                objRs.Movenext()
                            Loop
                        End If
                        ' Each back end is closed with its own helper, so opening and closing must
                        ' take the same branch.
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            retStatus = True
                            CloseRecordset(objRs, retStatus)
                        Else
                            CloseRecordsetEx(objRs)
                        End If
                    End If
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(objCon)
                    Else
                        CloseDBConnectionEx(objCon)
                    End If
                End If

            Catch ex As Exception
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedSearchShareFolderList")
            End Try

        End Sub
        ''' <summary>
        ''' Looks up the ShareIndex saved for the task and returns the matching entry of lstItems in
        ''' SourceName. When several rows match, the last non-null value wins. When none match, the
        ''' index stays 0, so the first list entry is returned. Example: with lstItems {"\\srv\a",
        ''' "\\srv\b"} and a stored index of 1, SourceName becomes "\\srv\b".
        ''' </summary>
        Public Sub GetSavedSourceFolderNameforCopy(ByVal strTaskName As String, ByVal lstItems As List(Of String), ByRef SourceName As String)

            Dim objCon, objRs As Object
            Dim ret, rst As Boolean
            Dim retStatus As Boolean
            Dim shareIndex As Integer
            objCon = Nothing : objRs = Nothing
            ret = False
            rst = False
            ' Zero is the fallback index used whenever no usable ShareIndex value is read.
            shareIndex = 0
            Try
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objCon = CreateObject("ADODB.Connection")
                    ret = OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
                Else
                    ret = OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
                End If
                ' Open recordset containing chosen share index
                If ret Then
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        objRs = CreateObject("ADODB.Recordset")
                        rst = OpenRecordSet(objRs, "Select * from [tblCopyShareIndex] where [TaskName]=" & Quotes(strTaskName), objCon, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    Else
                        rst = OpenRecordsetEx(objCon, objRs, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") & "tblCopyShareIndex] where [TaskName]=" & Quotes(strTaskName))
                    End If
                    If rst Then
                        If Err.Number = 0 Then
                            Do Until objRs.Eof
                                If Not IsDBNull(objRs("ShareIndex").value) Then
                                    ' Each row overwrites shareIndex, so only the final non-null
                                    ' row counts.
                                    shareIndex = CInt(objRs("ShareIndex").value)
                                End If
                                objRs.Movenext()
                            Loop
                        End If
                        ' Runs even when reading was skipped, so it then uses index 0. An empty
                        ' list or an index past its end throws, and the Catch logs it, leaving
                        ' SourceName with whatever the caller passed in.
                        SourceName = lstItems(shareIndex).ToString()
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            retStatus = True
                            CloseRecordset(objRs, retStatus)
                        Else
                            CloseRecordsetEx(objRs)
                        End If
                    End If
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(objCon)
                    Else
                        CloseDBConnectionEx(objCon)
                    End If
                End If
            Catch ex As Exception
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedSearchShareFolderList")
            End Try

        End Sub
        ''' <summary>
        ''' Writes one history row for an apply run. The options become one sentence-style string,
        ''' the paths become one comma-separated string, and the status becomes either a success
        ''' phrase or the error texts. The ViewReport delete runs before the insert.
        ''' </summary>
        Public Sub AddApplyCAPReport(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal Reportname As String, ByVal selectedoptions As List(Of String), ByVal IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String))
            Dim objCon, objRs As Object
            Dim DBPath As String
            Dim ret, rst As Boolean
            Dim retStatus As Boolean
            Dim strAction, str, pathname As String
            Dim strDateTime As String
            Dim lastChar As Char
            Dim strstatus As String

            objCon = Nothing : objRs = Nothing
            ret = False
            rst = False
            DBPath = Nothing : strDateTime = Nothing
            pathname = Nothing
            strstatus = Nothing : strAction = Nothing
            Try

                ' Stores the current time as text in the current culture's default date format,
                ' and the Date column receives that string rather than a date value.
                strDateTime = String.Format(CStr(DateTime.Now))

                For Each str In selectedoptions
                    ' Takes the final character so each option ends with exactly one added period.
                    ' An empty option string makes Substring throw, and then no row is written.
                    ' Example: {"Apply ACL", "Set owner."} yields "Apply ACL. Set owner."
                    lastChar = CChar(str.Substring(str.Length - 1, 1))
                    If lastChar <> "." Then
                        str = str & "."
                    End If
                    ' strAction starts as Nothing, which VB compares equal to "", so the first
                    ' option gets no leading space.
                    If strAction <> "" Then
                        strAction += " "
                    End If
                    strAction = strAction + str
                Next

                For Each path In pathlst
                    ' Paths are joined with ", ", so {"C:\A", "D:\B"} becomes "C:\A, D:\B". An
                    ' empty pathlst leaves pathname as Nothing.
                    If pathname <> "" Then
                        pathname += ", "
                    End If
                    pathname = pathname + path
                Next

                If IsErrorFreeStatus Then
                    strstatus = "Task Completed Successfully"
                Else
                    ' Error texts follow "Errors: " with no separator, so {"x failed", "y failed"}
                    ' appear as "x failedy failed".
                    strstatus = "Task completed with the following errors." & vbNewLine
                    strstatus += "Errors: "
                    For Each Errordesc In ErrorDescription
                        strstatus += Errordesc
                    Next
                End If
                ' Delete all old records pertaining to view report
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The delete runs on its own, before this routine opens a connection, and its
                    ' filter text is passed exactly as written.
                    Zap("tblCAPHistory", StartupHelpers.GObj_DataHandler.DbName("ViewReport"), "[TaskName] = ViewReport")
                    objCon = CreateObject("ADODB.Connection")
                    ret = OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName("ViewReport"))
                Else
                    ' On SQL the table name carries the ViewReport prefix, matching the name
                    ' queried below.
                    ZapSQLTable("[ViewReporttblCAPHistory]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"), "[TaskName] =ViewReport")
                    ret = OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"))
                End If
                If ret Then
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        objRs = CreateObject("ADODB.Recordset")
                        ' The 1=2 condition matches no rows, so the recordset opens empty but with
                        ' the table's columns, ready for AddNew.
                        rst = OpenRecordSet(objRs, "Select * from [tblCAPHistory] where 1=2", objCon, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    Else
                        rst = OpenRecordsetEx(objCon, objRs, "Select * from [ViewReporttblCAPHistory] where 1=2")
                    End If
                    If rst Then
                        ' Clearing Err right before the check lets the insert run regardless of
                        ' errors raised earlier in this procedure.
                        Err.Clear()
                        If Err.Number = 0 Then
                            objRs.AddNew()
                            ' Field names must match the tblCAPHistory columns exactly, including
                            ' the spaces.
                            objRs("TaskName") = Managertask
                            objRs("Share Path") = pathname
                            objRs("Policy Name") = policyname
                            objRs("Action Performed") = strAction
                            objRs("Date") = strDateTime
                            objRs("Task Status") = strstatus
                            ' Update commits the single new row, and only after this is the row
                            ' stored.
                            objRs.Update()
                        End If
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            retStatus = True
                            CloseRecordset(objRs, retStatus)
                        Else
                            CloseRecordsetEx(objRs)
                        End If
                    End If
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(objCon)
                    Else
                        CloseDBConnectionEx(objCon)
                    End If
                End If

            Catch ex As Exception
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "AddApplyCAPReport")
                ' On any exception the connection and recordset are handed to
                ' CloseReportDbObjects, since the normal close steps inside the Try may not have
                ' run.
                CloseReportDbObjects(objCon, objRs)
            End Try

        End Sub
        ''' <summary>
        ''' Writes one history row for a revoke run, using the same text building, the same
        ''' ViewReport delete and the same table as AddApplyCAPReport. Nothing in the row marks it
        ''' as a revoke beyond the values the caller passes in.
        ''' </summary>
        Public Sub AddRevokeCAPReport(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal Reportname As String, ByVal selectedoptions As List(Of String), ByVal IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String))
            Dim objCon, objRs As Object
            Dim DBPath As String
            Dim ret, rst As Boolean
            Dim retStatus As Boolean
            Dim strAction, str, pathname As String
            Dim strDateTime As String
            Dim lastChar As Char
            Dim strstatus As String

            objCon = Nothing : objRs = Nothing
            ret = False
            rst = False
            DBPath = Nothing : strDateTime = Nothing
            pathname = Nothing
            strstatus = Nothing : strAction = Nothing
            Try
                ' The time text follows the current culture, exactly as in the apply routine.
                strDateTime = String.Format(CStr(DateTime.Now))

                For Each str In selectedoptions
                    ' An empty option string throws here as well, and then nothing is inserted.
                    lastChar = CChar(str.Substring(str.Length - 1, 1))
                    If lastChar <> "." Then
                        str = str & "."
                    End If
                    If strAction <> "" Then
                        strAction += " "
                    End If
                    strAction = strAction + str
                Next

                For Each path In pathlst
                    If pathname <> "" Then
                        pathname += ", "
                    End If
                    pathname = pathname + path
                Next

                If IsErrorFreeStatus Then
                    strstatus = "Task Completed Successfully"
                Else
                    ' The status is a header line followed by all error texts run together.
                    strstatus = "Task completed with the following errors." & vbNewLine
                    strstatus += "Errors: "
                    For Each Errordesc In ErrorDescription
                        strstatus += Errordesc
                    Next
                End If
                ' Delete all old records pertaining to view report
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' This delete targets the same table and filter as the apply routine, so apply
                    ' and revoke rows pass through the same delete before insertion.
                    Zap("tblCAPHistory", StartupHelpers.GObj_DataHandler.DbName("ViewReport"), "[TaskName] = ViewReport")
                    objCon = CreateObject("ADODB.Connection")
                    ret = OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName("ViewReport"))
                Else
                    ZapSQLTable("[ViewReporttblCAPHistory]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"), "[TaskName] =ViewReport")
                    ret = OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"))
                End If
                If ret Then
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        objRs = CreateObject("ADODB.Recordset")
                        ' An empty recordset is opened only to add the new row.
                        rst = OpenRecordSet(objRs, "Select * from [tblCAPHistory] where 1=2", objCon, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    Else
                        rst = OpenRecordsetEx(objCon, objRs, "Select * from [ViewReporttblCAPHistory] where 1=2")
                    End If
                    If rst Then
                        Err.Clear()
                        If Err.Number = 0 Then
                            objRs.AddNew()
                            objRs("TaskName") = Managertask
                            objRs("Share Path") = pathname
                            objRs("Policy Name") = policyname
                            objRs("Action Performed") = strAction
                            objRs("Date") = strDateTime
                            objRs("Task Status") = strstatus
                            ' Update commits the revoke row.
                            objRs.Update()
                        End If
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            retStatus = True
                            CloseRecordset(objRs, retStatus)
                        Else
                            CloseRecordsetEx(objRs)
                        End If
                    End If
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(objCon)
                    Else
                        CloseDBConnectionEx(objCon)
                    End If
                End If

            Catch ex As Exception
                ' The log entry carries this routine's name, and the cleanup call that follows
                ' releases whatever objects were opened.
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "AddRevokeCAPReport")
                CloseReportDbObjects(objCon, objRs)
            End Try

        End Sub

#End Region

    End Module
End Namespace
