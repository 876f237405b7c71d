' Holds shared database and grid helpers for scan profiles: counting table rows, saving the
' accounts shown in a ListView into tblAccountsList, validating profile names, building
' domain\computer lists and persisting two settings. Most database methods branch on
' ADConnectionManager.BackEndDatabase. The MDB back end uses OpenConnection, CloseConnection and
' CloseRecordset, and the SQL back end uses the matching Ex variants, so each object is released
' by the pair that opened it. The save methods clear rows for a ReportID and then open an empty
' recordset only to append rows with AddNew and Update. Errors are logged through WriteToLog and
' mostly swallowed, with a default result returned.
Imports System.IO
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Module DomainTreeHelpers
    ''' <summary>
    ''' File name joined to the Settings folder path in SetEnumerationSetting.
    ''' </summary>
    Public Const SQL_SERVER_SETTINGS As String = "DatabaseDetails.xml"
    ''' <summary>
    ''' Back end labels passed to CheckandCreateDatabaseSettings, chosen by
    ''' ADConnectionManager.BackEndDatabase.
    ''' </summary>
    Public Const SQL_DATABASE As String = "SQL"
    Public Const MDB_DATABASE As String = "MDB"

    ''' <summary>
    ''' Returns the row count of strTableName, with strCondition appended verbatim after Where when
    ''' it is non-empty. For example, "tblAccountsList" and "[ReportID] = 'R1'" give "Select
    ''' distinct count(*) as Field1 from tblAccountsList Where [ReportID] = 'R1'", and an empty
    ''' condition gives no Where clause. The result is -1 after a runtime error and 0 when no
    ''' connection opens or no row comes back.
    ''' </summary>
    Public Function GetRecordCount(ByVal strTableName As String, ByVal strDatabase As String, ByVal strCondition As String) As Integer
        ' Any runtime error jumps to ErrGetRecordCount, which sets -1 and resumes at
        ' ExitGetRecordCount, so the cleanup below also runs on failure.
        On Error GoTo ErrGetRecordCount

        Dim objADOConnectionObject As Object = Nothing
        Dim objADORecordsetObject As Object = Nothing
        Dim blnIsOpen As Boolean = False
        Dim blnSuccess As Boolean = False
        Dim intGetRecordCount As Integer = 0

        ' A back end that is neither MDB nor SQL leaves blnIsOpen False, and the function returns
        ' 0.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objADOConnectionObject = CreateObject("ADODB.Connection")

            objADORecordsetObject = CreateObject("ADODB.RecordSet")

            blnIsOpen = OpenConnection(objADOConnectionObject, strDatabase)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' On the SQL path no connection object is created here; the still-Nothing variable is
            ' handed to OpenDBConnectionEx.
            blnIsOpen = OpenDBConnectionEx(objADOConnectionObject, strDatabase)
        End If

        If blnIsOpen = True Then

            objADORecordsetObject = CreateObject("ADODB.RecordSet")

            ' The recordset created just above is replaced by the one Execute returns.
            objADORecordsetObject = objADOConnectionObject.Execute("Select distinct count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))

            If Not objADORecordsetObject Is Nothing Then
                ' The value is read only from an open recordset, and the EOF test covers a result
                ' with no row, which leaves the count at 0.
                If objADORecordsetObject.State Then
                    If Not objADORecordsetObject.EOF Then
                        intGetRecordCount = objADORecordsetObject("Field1").Value
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objADORecordsetObject, True)
                    Else
                        CloseRecordsetEx(objADORecordsetObject)
                    End If

                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objADOConnectionObject)
            Else
                CloseDBConnectionEx(objADOConnectionObject)
            End If
        End If
' Reached both by normal flow and by Resume from the handler, so the -1 set there becomes the
' return value.
ExitGetRecordCount:
        GetRecordCount = intGetRecordCount
        ' Releases any object still set, so a connection opened before an error is also closed.
        If Not objADOConnectionObject Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objADOConnectionObject)
            Else
                CloseDBConnectionEx(objADOConnectionObject)
            End If
        End If
        If Not objADORecordsetObject Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(objADORecordsetObject, True)
            Else
                CloseRecordsetEx(objADORecordsetObject)
            End If
        End If
        Exit Function
ErrGetRecordCount:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetRecordCount")
        intGetRecordCount = -1
        Resume ExitGetRecordCount
    End Function
    ''' <summary>
    ''' Fills dctUserAccount with the accounts saved for ProfileName through
    ''' NTFSManagerDomainScanner.UserProfile. Returns True only when GetProfileDetails reports
    ''' success; an exception is logged and gives False.
    ''' </summary>
    Public Function GetSavedUserAccounts(ByVal ProfileName As String, ByRef dctUserAccount As Dictionary(Of String, List(Of String))) As Boolean
        Dim blnReturn As Boolean = False
        Dim objUserProfile As New NTFSManagerDomainScanner.UserProfile
        Try
            ' The application path and error log path are set on the profile object before
            ' GetProfileDetails is called.
            objUserProfile.AppPath = CurrentPath(String.Empty, False)
            objUserProfile.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            If objUserProfile.GetProfileDetails(ProfileName, dctUserAccount) Then
                blnReturn = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedUserAccounts")
        End Try
        Return blnReturn
    End Function
    ''' <summary>
    ''' Writes one tblAccountsList row per ListView item, taking the account from the item text and
    ''' the server from the Tag of its second subitem. Only the MDB connection and recordset helpers
    ''' are used here, whatever the back end.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfile(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        On Error GoTo ErrHandler
        Dim intCounter As Integer
        Dim objADOConnection As Object = Nothing
        Dim objADORecordSet As Object = Nothing

        ' Deleting the existing rows for this ReportID first makes the save a replace, so saving
        ' again does not duplicate accounts. A failed step is logged and stops the save; rows added
        ' before it remain saved, and the error reaches the caller once the connection is released.
        Zap("tblAccountsList", strDBName, "[ReportID] = " & Quotes(strReportID))
        objADOConnection = CreateObject("ADODB.Connection")

        If OpenConnection(objADOConnection, strDBName) = True Then
            objADORecordSet = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows, so the recordset carries the table's columns for
            ' AddNew without loading existing data.
            If OpenRecordSet(objADORecordSet, "Select * from [tblAccountsList] where 1=2", objADOConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic) = True Then
                Dim strAccountName As String
                For intCounter = 0 To objListView.Items.Count - 1
                    objADORecordSet.AddNew()
                    ' TaskName is set only when ISEmpty reports the trimmed task name as
                    ' non-empty; otherwise the column keeps its default.
                    If Not (ISEmpty(Trim(strTaskName))) Then
                        objADORecordSet("TaskName").Value = strTaskName
                    End If
                    strAccountName = String.Empty
                    ' Items with only one column have no subitem 1, so they are saved with an
                    ' empty server name.
                    If objListView.Items(intCounter).SubItems.Count > 1 Then strAccountName = objListView.Items(intCounter).SubItems(1).Tag
                    If Not String.IsNullOrEmpty(strAccountName) Then
                        ' A leading UNC prefix is stripped, so "\\FS01" is stored as "FS01".
                        If strAccountName.StartsWith("\\") Then
                            strAccountName = strAccountName.Remove(0, 2)
                        End If
                    End If
                    objADORecordSet("ServerName").Value = strAccountName
                    objADORecordSet("Account Name").Value = objListView.Items(intCounter).Text
                    objADORecordSet("ReportID").Value = strReportID
                    objADORecordSet.Update()
                Next
                CloseRecordset(objADORecordSet, True)
            End If
            CloseConnection(objADOConnection)
        End If
        Exit Sub
ErrHandler:
        ' The exception is captured before the logging and close calls, so the original error is
        ' the one rethrown after cleanup.
        Dim exSave As Exception = Err.GetException()
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SaveAccountsListForScanProfile")
        CloseRecordset(objADORecordSet, True)
        CloseConnection(objADOConnection)
        Throw exSave
    End Sub
    ''' <summary>
    ''' Saves the same account rows as SaveAccountsListForScanProfile but works with either back
    ''' end. On SQL the table name gets the strResName prefix, so "R5_" targets
    ''' [R5_tblAccountsList]. The server name comes from the item's own Tag. Errors are logged and
    ''' not rethrown.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfilePowerExport(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim blnSuccess As Boolean = False
        Dim intCounter As Integer
        Dim objADOConnection As Object = Nothing
        Dim objADORecordSet As Object = Nothing
        Dim blnIsOpen As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap("tblAccountsList", strDBName, "[ReportID] = " & Quotes(strReportID))
                objADOConnection = CreateObject("ADODB.Connection")

                blnIsOpen = OpenConnection(objADOConnection, strDBName)
            Else
                ZapSQLTable("[" & strResName & "tblAccountsList]", strDBName, "[ReportID] = " & Quotes(strReportID))
                blnIsOpen = OpenDBConnectionEx(objADOConnection, strDBName)
            End If

            If blnIsOpen = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objADORecordSet = CreateObject("ADODB.Recordset")
                    blnSuccess = OpenRecordSet(objADORecordSet, "Select * from [tblAccountsList] where 1=2", objADOConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnSuccess = OpenRecordsetEx(objADOConnection, objADORecordSet, "Select * from [" & strResName & "tblAccountsList] where 1=2")
                End If
                If blnSuccess = True Then
                    Dim strAccountName As String
                    For intCounter = 0 To objListView.Items.Count - 1
                        objADORecordSet.AddNew()
                        If Not (ISEmpty(Trim(strTaskName))) Then
                            objADORecordSet("TaskName").Value = strTaskName
                        End If
                        strAccountName = objListView.Items(intCounter).Tag
                        If Not String.IsNullOrEmpty(strAccountName) Then
                            If strAccountName.StartsWith("\\") Then
                                strAccountName = strAccountName.Remove(0, 2)
                            End If
                        End If
                        ' ServerName is left unset when no name remains, whereas
                        ' SaveAccountsListForScanProfile writes an empty string.
                        If Not String.IsNullOrEmpty(strAccountName) Then
                            objADORecordSet("ServerName").Value = strAccountName
                        End If
                        objADORecordSet("Account Name").Value = objListView.Items(intCounter).Text
                        objADORecordSet("ReportID").Value = strReportID
                        objADORecordSet.Update()
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SaveAccountsListForScanProfilePowerExport")
        Finally
            ' Runs on every exit, so the connection and recordset are handed to
            ' CloseReportDbObjects after success or an error.
            CloseReportDbObjects(objADOConnection, objADORecordSet)
        End Try
    End Sub
    ''' <summary>
    ''' Sets every cell of the grid to a white background; an exception is logged under the name
    ''' SetDefault.
    ''' </summary>
    Private Function ResetRowColors(ByVal dgGrid As DataGridView) As Boolean
        Try
            For i As Integer = 0 To dgGrid.Rows.Count - 1
                For j As Integer = 0 To dgGrid.Columns.Count - 1
                    dgGrid.Rows(i).Cells(j).Style.BackColor = Color.White
                Next
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SetDefault")
        End Try
    End Function
    Public Sub SearchData(ByVal SearchKey As String, ByVal dgGrid As DataGridView)
        Try

            Dim objSearch As New NTFSManagerDomainScanner.FindData

            If Not String.IsNullOrEmpty(SearchKey) Then
                ' The cell colours are reset before FindDataInReport runs, and an empty or null
                ' key leaves the grid unchanged.
                ResetRowColors(dgGrid)
                Call objSearch.FindDataInReport(dgGrid, SearchKey)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SearchData")
        End Try
    End Sub
    ''' <summary>
    ''' Accepts a name of the form left, separator, right, where itemtocheck is the separator. It
    ''' requires the separator once, neither first nor last, with no space just before or after it,
    ''' a right part other than ".", none of the characters HasInvalidProfileNameChars rejects, and
    ''' different left and right parts. With "\" as separator, "CORP\jsmith" passes, while
    ''' "CORP\CORP", "CORP \x" and "\x" fail.
    ''' </summary>
    Public Function IsValidProfileName(ByVal strAccountName As String, ByVal itemtocheck As String) As Boolean
        Try
            IsValidProfileName = False
            Dim strAccountNameRemainder As String
            Dim strAccountDomainName As String
            Dim strTrimmedAccountName As String

            strTrimmedAccountName = Trim(strAccountName)

            ' String.IndexOf returns 0 for an empty separator, so an empty itemtocheck fails the
            ' greater-than-zero test below.
            Dim intIndexOfFirstSlash As Short = strTrimmedAccountName.IndexOf(itemtocheck)

            If (Not String.IsNullOrEmpty(strTrimmedAccountName) AndAlso _
                intIndexOfFirstSlash > 0 AndAlso _
                intIndexOfFirstSlash <> strTrimmedAccountName.Length - 1) Then

                strAccountDomainName = strTrimmedAccountName.Substring(0, intIndexOfFirstSlash)
                strAccountNameRemainder = strTrimmedAccountName.Substring(intIndexOfFirstSlash + 1)

                If (Not strAccountDomainName.EndsWith(Space(1)) AndAlso _
                    Not strAccountNameRemainder.StartsWith(Space(1))) Then
                    strTrimmedAccountName = Trim(strAccountDomainName) + itemtocheck + _
                                    Trim(strAccountNameRemainder)

                    ' Equal first and last positions mean the separator occurs exactly once;
                    ' "A\B\C" stops here with False.
                    If strTrimmedAccountName.IndexOf(itemtocheck) = strTrimmedAccountName.LastIndexOf(itemtocheck) Then
                        If Not strTrimmedAccountName.Substring(strTrimmedAccountName.IndexOf(itemtocheck) + 1) = "." Then
                            If Not HasInvalidProfileNameChars(strTrimmedAccountName) Then
                                ' With a single separator this compares the whole left part to the
                                ' whole right part, so "PC1\PC1" is rejected.
                                If (Mid(strTrimmedAccountName, 1, InStr(1, strTrimmedAccountName, itemtocheck) - 1) <> (Mid(strTrimmedAccountName, InStrRev(strTrimmedAccountName, itemtocheck) + 1))) Then
                                    IsValidProfileName = True

                                End If
                            Else
                                ' A name with a rejected character leaves the function here,
                                ' returning the False set at the start.
                                Exit Function
                            End If
                        End If
                    End If

                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "IsValidProfileName")
            IsValidProfileName = False
        Finally

        End Try
    End Function
    ''' <summary>
    ''' True when any listed character appears, so "CORP\a*b" is rejected. The backslash is not in
    ''' the list, which lets it act as a separator in IsValidProfileName. An exception such as a
    ''' null argument is logged, and the function returns False.
    ''' </summary>
    Public Function HasInvalidProfileNameChars(ByVal strAccountName As String) As Boolean
        Try
            HasInvalidProfileNameChars = False

            If (strAccountName.IndexOfAny(New Char() {"/"c, """"c, "["c, "]"c, ":"c, "|"c, "<"c, ">"c, "+"c, "="c, ";"c, ","c, "?"c, "*"c}) = -1) Then
                HasInvalidProfileNameChars = False
            Else
                HasInvalidProfileNameChars = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "HasInvalidProfileNameChars")
        End Try
    End Function
    ''' <summary>
    ''' Clears computerlist, then adds "domain\computer" for each computer that
    ''' GetComputerListForScanProfile returns for each domain of the profile. Duplicates are
    ''' skipped, so domain "CORP" with computers "PC1" and "PC1" yields one "CORP\PC1". The lists
    ''' are late-bound Objects enumerated with For Each. An error is logged and leaves whatever
    ''' entries were already added.
    ''' </summary>
    Public Sub GetDomianwithComputerListView(ByVal profilename As String, ByRef computerlist As List(Of String))
        Try
            Dim Domainlist As New Object
            Dim objComputerList As New Object
            Dim itmX As Object
            computerlist.Clear()
            If GetDomainListForScanProfile(profilename, Domainlist, objComputerList) = True Then
                If Not (Domainlist Is Nothing) Then
                    For Each itmX In Domainlist
                        Dim strComputer As New Object
                        Dim DomainComputerlist As New Object
                        GetComputerListForScanProfile(profilename, itmX, strComputer, DomainComputerlist)
                        For Each itmY As String In strComputer
                            If Not computerlist.Contains(itmX & "\" & itmY) Then
                                computerlist.Add(itmX & "\" & itmY)
                            End If
                        Next
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetDomianComputerListView")
        End Try
    End Sub
    ''' <summary>
    ''' Stores "Y" or "N" as the ShowConfigPane value in tblCustomPropertySettings of the Filter
    ''' database. On SQL the table name is prefixed with GetTableResName("Filter"). The Boolean is
    ''' only read, even though it is passed ByRef.
    ''' </summary>
    Public Sub SetConfigPaneVisibleSetting(ByRef blnActionPaneAlertSetting As Boolean)
        Dim objADOConnection As Object = Nothing
        Dim objADORecordset As Object = Nothing
        Dim blnSuccess As Boolean

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objADOConnection = CreateObject("ADODB.Connection")
                objADORecordset = CreateObject("ADODB.Recordset")
                blnSuccess = OpenConnection(objADOConnection, StartupHelpers.GObj_DataHandler.DbName("Filter"))
                If blnSuccess = True Then
                    ' mGlob.adExecuteNoRecords is passed as the Execute options argument for an
                    ' Update that returns no rows.
                    objADOConnection.Execute("Update tblCustomPropertySettings set [Property Value] = '" & IIf(blnActionPaneAlertSetting = True, "Y", "N") & "' WHERE [Property Name] = 'ShowConfigPane'", , mGlob.adExecuteNoRecords)
                    CloseConnection(objADOConnection)
                End If
            Else
                blnSuccess = OpenDBConnectionEx(objADOConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter"))
                If blnSuccess = True Then
                    objADOConnection.Execute("Update [" & StartupHelpers.GObj_DataHandler.GetTableResName("Filter") & "tblCustomPropertySettings] set [Property Value] = '" & IIf(blnActionPaneAlertSetting = True, "Y", "N") & "' WHERE [Property Name] = 'ShowConfigPane'", , mGlob.adExecuteNoRecords)
                    CloseDBConnectionEx(objADOConnection)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mGlob", "SetConfigPaneVisibleSetting")
        Finally
            CloseRecordset(objADORecordset, True)
            CloseConnection(objADOConnection)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the current ADConnectionManager settings to DatabaseDetails.xml in the Settings
    ''' folder through CheckandCreateDatabaseSettings. The back end is written as "MDB" or "SQL",
    ''' and Windows authentication as True.
    ''' </summary>
    Public Sub SetEnumerationSetting()
        Dim objADOConnection As Object = Nothing
        Dim objADORecordset As Object = Nothing
        Try
            ' The inner Try logs a failure and swallows it, while the outer Finally still releases
            ' the connection and recordset variables through the helpers for the current back end.
            Try
                CheckandCreateDatabaseSettings(Path.Combine(CurrentPath("Settings", True), SQL_SERVER_SETTINGS), IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, MDB_DATABASE, SQL_DATABASE), _
                                 IIf(ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication, True, False), _
                                  ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, _
                                  ADConnectionManager.EnumerationMode, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate)
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "mGlob", "SetEnumerationSetting")
            End Try
        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(objADORecordset, True)
            Else
                CloseRecordsetEx(objADORecordset)
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objADOConnection)
            Else
                CloseDBConnectionEx(objADOConnection)
            End If
        End Try
    End Sub

End Module
End Namespace
