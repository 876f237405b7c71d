' Holds helpers for checking principal names and account names, deleting temporary .ark database
' files, showing the copy-permission detail dialog, and reading saved report rows. The three
' report readers follow the same pattern. Each one picks the MDB or SQL backend from
' ADConnectionManager.BackEndDatabase and opens a connection through
' StartupHelpers.GObj_DataHandler. It then opens a recordset on a table whose SQL-side name
' carries a "PermissionManager" prefix, reads the rows, and closes the recordset before the
' connection. Every method wraps its work in Try/Catch, logs failures through WriteToLog and never
' rethrows, so callers get a default or partial result instead of an exception.
Imports NTFSManagerCommon
Imports System.IO
Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Compares the whole input with a fixed list of principal display names, using invariant,
    ''' case-insensitive equality. For example, "everyone" and "nt authority" return True, but
    ''' "Everyone2" or "NT Authority\System" return False because a partial match does not count. A
    ''' null input is unequal to every entry and yields False.
    ''' </summary>
    Public Function IsWellKnownSID(ByVal InputName As String) As Boolean
        ' Default result, which stays in place when no branch matches or when the Catch runs.
        IsWellKnownSID = False
        Try

            If String.Equals(InputName, "Everyone", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Null Authority", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Nobody", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "World Authority", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Local Authority", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Local", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Console Logon", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Creator Authority", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Creator Owner", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Creator Group", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Creator Owner Server", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Creator Group Server", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Owner Rights", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Non-unique Authority", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "NT Authority", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Dialup", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Network", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Batch", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Interactive", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Logon Session", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Service", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Anonymous", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Proxy", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Principal Self", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Authenticated Users", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Restricted Code", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Terminal Server Users", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Remote Interactive Logon", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "This Organization", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Local System", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "NT Authority", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            ElseIf String.Equals(InputName, "Service", StringComparison.InvariantCultureIgnoreCase) = True Then
                IsWellKnownSID = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "IsWellKnownSID")
        End Try
    End Function

    Public Function HasInvalidAccountNameChars(ByVal strAccountName As String) As Boolean
        Try
            ' Assigned before the test so that a throw, such as IndexOfAny on a null name, leaves
            ' the result False after the Catch logs it.
            HasInvalidAccountNameChars = False
            If strAccountName.IndexOfAny(New Char() {"/", ControlChars.Quote, "[", "]", ":", "|", "<", ">", "+", "=", ";", ",", "?", "*", "@"}) = -1 Then
                HasInvalidAccountNameChars = False
            Else
                HasInvalidAccountNameChars = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "HasInvalidAccountNameChars")
        End Try
    End Function

    Sub DeleteAllTempDBsInAppPath(ByVal strAppPath As String)
        Dim arrAllDBs() As String
        Dim tmpDBName As String
        Try
            ' The listing is taken up front, but only the reuse branch below walks it.
            arrAllDBs = Directory.GetFiles(strAppPath, "*.ark")
            Dim strMasterDB As String
            Dim blnTempVal As Boolean
            ' With reuse on, the enumerator database must survive so its enumeration can be used
            ' again, and every other .ark file in strAppPath is deleted. With reuse off, all .ark
            ' files in the folder from mGlob.CurrentPath are removed.
            If My.Settings.ReuseEnumeration = True Then
                strMasterDB = ""
                ' When no shared data handler exists yet, a temporary one rooted at strAppPath is
                ' created only to ask for the enumerator database name. blnTempVal records that
                ' this method owns it.
                If StartupHelpers.GObj_DataHandler Is Nothing Then
                    StartupHelpers.GObj_DataHandler = New NTFSManagerAnalyser.DataHandler
                    StartupHelpers.GObj_DataHandler.GStr_Path = strAppPath
                    blnTempVal = True
                End If
                strMasterDB = StartupHelpers.GObj_DataHandler.DbName("Enumerator")


                For Each dbFile As String In arrAllDBs
                    ' Only bare file names are compared, ignoring case. For example, master
                    ' "C:\App\Enum.ark" and listed "c:\app\ENUM.ARK" match, so that file is kept,
                    ' while "Temp1.ark" differs and is deleted.
                    If String.Compare(Path.GetFileName(strMasterDB), Path.GetFileName(dbFile), True, System.Globalization.CultureInfo.InvariantCulture) <> 0 Then
                        Kill(dbFile)
                    End If
                Next

                ' Clears the temporary handler so the global is left as Nothing, as it was found.
                If blnTempVal = True Then
                    StartupHelpers.GObj_DataHandler = Nothing
                End If
            Else
                tmpDBName = ""
                ' Kill accepts a wildcard, so this removes every .ark file in that folder, the
                ' enumerator database included. If no file matches, Kill raises an error that the
                ' Catch logs.
                Kill(mGlob.CurrentPath(tmpDBName, False) & "\*.ark")
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "NTFSMANAGER-Main-mGlob", "DeleteAllTempDBsInAppPath")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a SearchSettingsForm, loads it with the task, source and target paths, selected
    ''' accounts and report name, then shows it modally. ShowDialog blocks until the user closes the
    ''' form, so the caller resumes only after that.
    ''' </summary>
    Public Sub LoadAppliedCopypermissionsDetail(ByVal Managertask As String, ByVal sourcepathlst As List(Of String), ByVal targetpathlst As List(Of String), ByVal selectedAccountlist As ListView, ByVal Reportname As String)
        Try
            Dim appliedcopypermission As New SearchSettingsForm
            appliedcopypermission.LoadAppliedpermissionDetailsforCopy(Managertask, sourcepathlst, targetpathlst, selectedAccountlist, Reportname)

            ' Set after loading and before ShowDialog so the button is present when the form
            ' appears.
            appliedcopypermission.ViewLogButton.Visible = True
            appliedcopypermission.ShowDialog()
            appliedcopypermission = Nothing


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CmdDetails_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Reads one saved copy report by task name and returns its settings through the ByRef
    ''' arguments. Those are the description, the source and target share profile names, and four
    ''' flags where only a stored "Y" gives True; "N", empty or null all give False. For example,
    ''' Type "Y" with User "N" gives blnIsAllUsers True and User False.
    ''' </summary>
    Public Sub GetReportDetailsforCopy(ByVal ReportName As String, ByRef blnIsAllUsers As Boolean, ByRef SourceShareProfileName As String, ByRef TargetShareProfileName As String, Optional ByRef Description As String = Nothing, Optional ByRef User As Boolean = True, Optional ByRef LocalGroup As Boolean = True, Optional ByRef GlobalGroup As Boolean = True)
        Dim AdoCnSearchReport As Object = Nothing
        Dim AdoRsSearchReport As Object = Nothing
        Dim blnOpenConnection As Boolean = False
        Dim blnRecordOpen As Boolean = False
        Dim strType As String = String.Empty
        Dim userCheck, localgroupCheck, globalgroupCheck As String
        userCheck = String.Empty
        localgroupCheck = String.Empty
        globalgroupCheck = String.Empty
        Try
            ' The MDB backend opens the database file named by DbName, and any other backend opens
            ' the single SQL database from SingleSQLDbName. GObj_DataHandler must already be set;
            ' otherwise the dereference throws and the Catch logs it.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                AdoCnSearchReport = CreateObject("ADODB.Connection")
                blnOpenConnection = OpenConnection(AdoCnSearchReport, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnOpenConnection = OpenDBConnectionEx(AdoCnSearchReport, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If blnOpenConnection Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    AdoRsSearchReport = CreateObject("ADODB.Recordset")
                    ' The MDB table and its prefixed SQL counterpart hold the same report rows. A
                    ' forward-only cursor is enough because only the current row is read.
                    blnRecordOpen = OpenRecordSet(AdoRsSearchReport, "Select * from [tblCopySearchReports] where [TaskName]=" & Quotes(ReportName), AdoCnSearchReport, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnRecordOpen = OpenRecordsetEx(AdoCnSearchReport, AdoRsSearchReport, "Select * from [PermissionManagertblCopySearchReports] where [TaskName]=" & Quotes(ReportName))
                End If

                If blnRecordOpen Then
                    Err.Clear()
                    If Err.Number = 0 Then
                        ' Only the first matching row is read. If no row matches, reading a field
                        ' at end of file raises an error and the Catch runs. Any ByRef argument
                        ' not yet assigned then keeps the value the caller passed in.
                        Description = AdoRsSearchReport("Description").value.ToString
                        strType = AdoRsSearchReport("Type").value.ToString
                        SourceShareProfileName = AdoRsSearchReport("SourceShareProfile").value.ToString()
                        TargetShareProfileName = AdoRsSearchReport("TargetShareProfile").value.ToString()
                        blnIsAllUsers = IIf(strType = "Y", True, False)
                        userCheck = AdoRsSearchReport("User").value.ToString
                        User = IIf(userCheck = "Y", True, False)
                        localgroupCheck = AdoRsSearchReport("LocalGroup").value.ToString
                        globalgroupCheck = AdoRsSearchReport("GlobalGroup").value.ToString
                        LocalGroup = IIf(localgroupCheck = "Y", True, False)
                        GlobalGroup = IIf(globalgroupCheck = "Y", True, False)

                    End If
                    ' The recordset is closed before its connection on both backends.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(AdoRsSearchReport, True)
                    Else
                        CloseRecordsetEx(AdoRsSearchReport)
                    End If

                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(AdoCnSearchReport)
                Else
                    CloseDBConnectionEx(AdoCnSearchReport)
                End If
            End If

        Catch ex As Exception
            ' Logged under "GetReportDetails". CloseReportDbObjects receives both objects plus the
            ' two flags showing how far opening got.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetReportDetails")
            CloseReportDbObjects(AdoCnSearchReport, AdoRsSearchReport, blnOpenConnection, blnRecordOpen)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a TaskName-to-Description map of every saved revoke-CAP report, skipping rows with a
    ''' null name and the UNSAVED_SEARCH placeholder. The PERMISSION_MANAGER parameter names the
    ''' database to open. The map is empty when the connection or recordset fails to open.
    ''' </summary>
    Public Function LoadSavedReportsforRevokeCAP(ByVal PERMISSION_MANAGER As String) As Dictionary(Of String, String)


        Dim AdoCnSearchReport As Object = Nothing
        Dim AdoRsSearchReport As Object = Nothing
        Dim blnOpenConnection As Boolean = False
        Dim blnRecordOpen As Boolean = False
        Dim revokeCAPList As New Dictionary(Of String, String)

        Try

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                AdoCnSearchReport = CreateObject("ADODB.Connection")
                blnOpenConnection = OpenConnection(AdoCnSearchReport, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnOpenConnection = OpenDBConnectionEx(AdoCnSearchReport, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If blnOpenConnection Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    AdoRsSearchReport = CreateObject("ADODB.Recordset")
                    blnRecordOpen = OpenRecordSet(AdoRsSearchReport, "Select * from [tblRevokeCAPSearchReports]", AdoCnSearchReport, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnRecordOpen = OpenRecordsetEx(AdoCnSearchReport, AdoRsSearchReport, "Select * from [PermissionManagertblRevokeCAPSearchReports]")
                End If

                If blnRecordOpen Then
                    Err.Clear()
                    ' Scans forward to end of file, advancing with MoveNext at the end of each
                    ' pass whether or not the row was kept.
                    Do While Not AdoRsSearchReport.Eof
                        If Not IsDBNull(AdoRsSearchReport("TaskName").value) Then
                            ' The placeholder name is skipped under invariant, case-insensitive
                            ' comparison, so any casing of it is excluded.
                            If Not String.Equals(AdoRsSearchReport("TaskName").value, UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) Then
                                ' Dictionary.Add throws on a repeated TaskName. The default
                                ' comparer is case-sensitive, so "Q1" and "q1" both fit, but two
                                ' "Q1" rows do not; on that throw the Catch logs and the entries
                                ' added so far are returned. A null Description becomes an empty
                                ' string.
                                revokeCAPList.Add(AdoRsSearchReport("TaskName").value, AdoRsSearchReport("Description").value.ToString)
                            End If
                        End If
                        AdoRsSearchReport.MoveNext()
                    Loop
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(AdoRsSearchReport, True)
                    Else
                        CloseRecordsetEx(AdoRsSearchReport)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(AdoCnSearchReport)
                Else
                    CloseDBConnectionEx(AdoCnSearchReport)
                End If
            End If

        Catch ex As Exception
            ' Logged under "LoadSavedSearchReports". Cleanup gets the open flags so it can tell
            ' which objects were reached.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadSavedSearchReports")
            CloseReportDbObjects(AdoCnSearchReport, AdoRsSearchReport, blnOpenConnection, blnRecordOpen)
        End Try
        ' Returned outside the Try, so callers always receive a dictionary, never Nothing.
        Return revokeCAPList
    End Function

    ''' <summary>
    ''' Mirrors LoadSavedReportsforRevokeCAP but reads the apply-CAP report tables, returning
    ''' TaskName-to-Description pairs for every named, saved report.
    ''' </summary>
    Public Function LoadSavedReportsforApplyCAP(ByVal PERMISSION_MANAGER As String) As Dictionary(Of String, String)


        Dim AdoCnSearchReport As Object = Nothing
        Dim AdoRsSearchReport As Object = Nothing
        Dim blnOpenConnection As Boolean = False
        Dim blnRecordOpen As Boolean = False
        Dim applyCAPList As New Dictionary(Of String, String)

        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                AdoCnSearchReport = CreateObject("ADODB.Connection")
                blnOpenConnection = OpenConnection(AdoCnSearchReport, StartupHelpers.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnOpenConnection = OpenDBConnectionEx(AdoCnSearchReport, StartupHelpers.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If blnOpenConnection Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    AdoRsSearchReport = CreateObject("ADODB.Recordset")
                    ' Apply-CAP rows come from tblApplyCAPSearchReports on MDB and from its
                    ' PermissionManager-prefixed table on SQL.
                    blnRecordOpen = OpenRecordSet(AdoRsSearchReport, "Select * from [tblApplyCAPSearchReports]", AdoCnSearchReport, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnRecordOpen = OpenRecordsetEx(AdoCnSearchReport, AdoRsSearchReport, "Select * from [PermissionManagertblApplyCAPSearchReports]")
                End If

                If blnRecordOpen Then
                    Err.Clear()
                    Do While Not AdoRsSearchReport.Eof
                        If Not IsDBNull(AdoRsSearchReport("TaskName").value) Then
                            ' Rows with the unsaved-search placeholder are left out of the map,
                            ' compared ignoring case.
                            If Not String.Equals(AdoRsSearchReport("TaskName").value, UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) Then

                                ' The same duplicate rule applies: a repeated TaskName throws, and
                                ' the method returns what was collected before the throw.
                                applyCAPList.Add(AdoRsSearchReport("TaskName").value, AdoRsSearchReport("Description").value.ToString)
                            End If
                        End If
                        AdoRsSearchReport.MoveNext()
                    Loop
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(AdoRsSearchReport, True)
                    Else
                        CloseRecordsetEx(AdoRsSearchReport)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(AdoCnSearchReport)
                Else
                    CloseDBConnectionEx(AdoCnSearchReport)
                End If
            End If

        Catch ex As Exception
            ' Shares its log method name with the revoke loader, so the log text alone does not
            ' tell the two apart.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadSavedSearchReports")
            CloseReportDbObjects(AdoCnSearchReport, AdoRsSearchReport, blnOpenConnection, blnRecordOpen)
        End Try
        ' An empty map means either no saved apply reports or a failure to open, which this return
        ' value cannot distinguish.
        Return applyCAPList
    End Function

End Module
End Namespace
