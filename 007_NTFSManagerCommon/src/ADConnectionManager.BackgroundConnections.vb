' Binds to Active Directory domains and forest domain controllers over LDAP and records the
' outcome in the shared ConnectionTable, ForestConnectionTable and the connection grid.
' EstablishLDAPForestConnection binds the selected grid row with a saved profile password, a
' temporary profile row or a password typed into a prompt. The invisible-mode routines walk the
' connection tables when IsFirstTimeLoad is False, rebinding rows already marked connected with
' the current credentials and rows with saved credentials with their profile password. The file
' also edits and deletes forest entries and reloads the grid, and reads the domain list from the
' MDB or SQL backend. Each public method traps its own errors and logs them through WriteToLog
' rather than raising them.
Imports System.DirectoryServices
Imports System.Windows.Forms

Partial Public Class ADConnectionManager
    ''' <summary>
    ''' Passed as the password when a connected row is rebound with IsLocal True; the local branches
    ''' of both binding methods ignore the credential arguments, so its content does not change the
    ''' bind.
    ''' </summary>
    Private Shared _NoPassword As String

    ''' <summary>
    ''' Binds to the domain controller in the selected grid row and returns True only when a saved
    ''' profile exists for the row's user name and MakeForestBinding succeeds. Without a profile it
    ''' gathers credentials and hands off to ConnectToForest, but its own return value stays False
    ''' on that path.
    ''' </summary>
    Public Shared Function EstablishLDAPForestConnection(ByVal dgConnectEntries As DataGridView) As Boolean
        Dim blnConnected As Boolean = False
        Dim blnHasSavedCreds As Boolean = False
        Dim strDCName As String = String.Empty
        Try
            processupdater.OnProcessStatusUpdate("Connecting...")
            processupdater.OnProcessStatusUpdate("Initializing connection....")

            'This one is used for forest enum purposes
            'set the global username and password variables to empty strings
            ForestEnumUserName = String.Empty
            ' Cleared before any lookup so that credentials from an earlier connection never leak
            ' into this attempt when it fails or is cancelled.
            ForestEnumPassword = String.Empty
            ' With no rows, or with no row selected, nothing is bound and the function returns
            ' False with the two globals left empty.
            If dgConnectEntries.Rows.Count > 0 Then
                'Get the selected row from the datagrid view
                If dgConnectEntries.SelectedRows.Count > 0 Then
                    'Get the domain name & UserName from the selected row
                    'Since only one row can be selected, selected rows[0] is used directly
                    strDCName = dgConnectEntries.SelectedRows(0).Cells("forestDCName").Value.ToString()
                    Dim strUserName As String = dgConnectEntries.SelectedRows(0).Cells("forestUserName").Value.ToString()
                    Dim strPassword As String = String.Empty
                    ' The grid's user name doubles as the profile key, so the password comes from
                    ' the profile store rather than from the grid.
                    If ProfileManagment.IsProfileExists(strUserName) Then
                        strPassword = ProfileManagment.GetPasswordForProfile(strUserName)

                        If MakeForestBinding(strDCName, strUserName, strPassword, False, processupdater.UpdaterUI) Then
                            processupdater.OnProcessStatusUpdate("Binding to domain controller:" & Space(1) & strDCName)

                            ' The grid cell is updated before the table, so the grid shows
                            ' Connected even if UpdateForestConnectionTable later fails and only
                            ' logs.
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Connected"
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.BackColor = System.Drawing.Color.Green

                            'In the new UI all the information are saved in the datatable. So that this variable is used
                            'to store the information which profile that has been used and what should be the password
                            'for that profile
                            ForestEnumUserName = strUserName
                            ' These globals keep the profile and password used for this DC so
                            ' later forest enumeration can reuse them without asking again.
                            ForestEnumPassword = strPassword

                            processupdater.OnProcessStatusUpdate("Updating connection information....")
                            'Mark this connection in the main connection table
                            UpdateForestConnectionTable(strDCName, "Connected")
                            blnConnected = True
                            EstablishLDAPForestConnection = True

                        Else
                            ' A failed bind leaves ForestEnumUserName and ForestEnumPassword
                            ' empty, as cleared at the start.
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Not Connected"
                            dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = System.Drawing.Color.Red
                        End If
                    Else
                        'So that we encountered the the profile does not exists in the list
                        FindLogonContextFromForestConnectionTable(strDCName, blnHasSavedCreds)

                        ' Starts from the grid's user name so the prompt and the ConnectToForest
                        ' check have a user name even when no temporary row exists.
                        ForestEnumUserName = strUserName

                        'If the table has the saved credentails, retrieve them and use it for enumeration
                        If ForestTempProfileTable IsNot Nothing Then
                            If ForestTempProfileTable.Rows.Count > 0 Then
                                ' Rows.Find searches the primary key, so ForestTempProfileTable
                                ' must be keyed on the DC name; column 1 holds the user, 2 the
                                ' password and 3 the saved flag.
                                Dim dr As DataRow = ForestTempProfileTable.Rows.Find(strDCName)
                                If dr IsNot Nothing Then
                                    ForestEnumUserName = dr(1).ToString()
                                    ForestEnumPassword = dr(2).ToString()
                                    ' The flag is only ever raised here, never lowered, so a True
                                    ' set by the earlier lookup survives a row whose flag column
                                    ' reads False.
                                    If String.Equals(dr(3).ToString(), "TRUE", StringComparison.InvariantCultureIgnoreCase) Then
                                        blnHasSavedCreds = True
                                    End If
                                End If
                            End If
                        Else
                            FindLogonContextFromForestConnectionTable(strDCName, blnHasSavedCreds)
                        End If

                        'Since passwords is not saved they will be forced to supply the password
                        If blnHasSavedCreds = False AndAlso String.IsNullOrEmpty(ForestEnumPassword) Then
                            Dim frm As New frmPasswordConnect(strDCName, strUserName)
                            frm.IsForestEnum = True
                            ' Cancelling the dialog leaves ForestEnumPassword empty, which makes
                            ' the check below skip ConnectToForest entirely.
                            If (frm.ShowDialog(processupdater.UpdaterUI) = DialogResult.OK) Then
                                ForestEnumUserName = strUserName
                                ForestEnumPassword = frm.txtPassword.Text
                            End If
                        End If
                        'If the binding is not saved then the values will be supplied from the temp profile or through dlg
                        'If the binding is saved, do connection with the first approach
                        If Not blnHasSavedCreds Then
                            'Check for the available ones and connect
                            If Not String.IsNullOrEmpty(ForestEnumUserName) _
                                AndAlso Not String.IsNullOrEmpty(ForestEnumPassword) Then
                                ConnectToForest(strDCName, blnHasSavedCreds, processupdater.UpdaterUI, dgConnectEntries)
                            End If
                        Else
                            'Because for each domain only one binding is saved. We make the binding for each and every 
                            'domain in the list with the saved profile
                            ConnectToForest(strDCName, blnHasSavedCreds, processupdater.UpdaterUI, dgConnectEntries)

                        End If
                    End If

                End If

            End If

        Catch ex As Exception
            ' Err.Number and Err.Description are filled from the caught exception, so the log
            ' records its code and message.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EstablishLDAPForestConnection")
        End Try

    End Function
    ''' <summary>
    ''' Removes every ForestConnectionTable row whose DC Name matches, after the user confirms, and
    ''' then rebuilds the grid from the table.
    ''' </summary>
    Public Shared Sub DeleteForestConnectionEntry(ByVal DCName As String, ByVal dgGrid As DataGridView)
        Dim drRows() As DataRow
        Try
            If ForestConnectionTable.Rows.Count > 0 Then
                If MessageBox.Show("Do you want to delete '" & DCName & "' from the list?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                    ' Select can return several rows with the same DC Name, and the loop removes
                    ' each of them, not just the first.
                    drRows = ForestConnectionTable.Select("[DC Name]=" & Quotes(DCName))
                    For Each row As DataRow In drRows
                        ForestConnectionTable.Rows.Remove(row)
                    Next
                End If
                ' The grid is reloaded even when the user answers No, so it always reflects the
                ' table after this call.
                LoadExistingForestConnection(dgGrid)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteForestConnectionEntry")
        Finally
            drRows = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Loads the stored settings of one forest entry into a ForestConnectSelInfo, shows
    ''' frmForestEnumeration modally to edit them, then refreshes the grid.
    ''' </summary>
    Public Shared Sub EditExistingForestConnection(ByVal strDCName As String, ByVal dgConnectEntries As DataGridView)
        Dim dr() As DataRow
        Dim connectInfo As New ForestConnectSelInfo()
        Dim frmConnect As New frmForestEnumeration()
        Try
            If ForestConnectionTable.Rows.Count > 0 Then

                processupdater.OnProcessStatusUpdate("Collecting existing connection information...")
                dr = ForestConnectionTable.Select("[DC Name]=" & Quotes(strDCName))
                For Each row As DataRow In dr
                    processupdater.OnProcessStatusUpdate("Loading connection information...")
                    ' OperationMode 1 is set on every loaded entry before the form sees it.
                    connectInfo.OperationMode = 1

                    ' When column 1 reads "1" the DC name is left unset on connectInfo; any other
                    ' value copies column 0 into DCName.
                    If Not String.Equals(row(1).ToString(), "1", StringComparison.InvariantCultureIgnoreCase) Then
                        connectInfo.DCName = row(0).ToString()
                    End If

                    ' Column 2 becomes Connect and column 4 StoreApplet, each True only for the
                    ' text True in any letter case.
                    If String.Equals(row(2).ToString(), "True", StringComparison.InvariantCultureIgnoreCase) Then
                        connectInfo.Connect = True
                    Else
                        connectInfo.Connect = False
                    End If

                    If String.Equals(row(4), "True", StringComparison.InvariantCultureIgnoreCase) Then
                        connectInfo.StoreApplet = True
                    Else
                        connectInfo.StoreApplet = False
                    End If

                    connectInfo.UserName = row(3).ToString()
                    frmConnect.ConnectInfo = connectInfo
                    ' ShowDialog blocks until the form closes, so the grid reload below sees
                    ' whatever the form changed.
                    frmConnect.ShowDialog()
                    frmConnect.Dispose()

                    ' Cleared after disposal so the Finally block does not dispose the same form a
                    ' second time.
                    frmConnect = Nothing
                    ' Only the first matching row is edited even when Select returns duplicates.
                    Exit For

                Next
                LoadExistingForestConnection(dgConnectEntries)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EditExistingForestConnection")
        Finally
            ' Disposes the form when it was never shown, as when the table is empty, no row
            ' matches, or an exception occurred first.
            If frmConnect IsNot Nothing Then
                frmConnect.Dispose()
            End If
            frmConnect = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Rebinds domain connections from ConnectionTable without showing any dialog, skipping the
    ''' work entirely on the first load.
    ''' </summary>
    Public Shared Sub ConnectUsingInVisibleMode()
        Dim blnConnect As Boolean = True
        Dim strUserName As String = String.Empty
        Dim domainName As String = String.Empty
        Dim getStatus As Boolean = False
        Dim ConnStatus As Boolean = False
        Dim strProfileName As String = String.Empty
        Dim row As DataRow
        Dim encPass As String

        Try
            If Not IsFirstTimeLoad Then
                If ConnectionTable.Rows.Count > 0 Then
                    ' Column 0 serves as both the user name and the domain name; column 3 is the
                    ' connected flag, 4 the profile name and 5 the saved-credential flag.
                    For Each row In ConnectionTable.Rows

                        strUserName = row(0).ToString()
                        domainName = row(0).ToString()
                        ' CBool accepts text such as True, False or a number; any other text
                        ' throws, and the Catch then ends the whole loop so later rows are not
                        ' tried.
                        ConnStatus = CBool(row(3).ToString())
                        strProfileName = row(4).ToString()
                        getStatus = CBool(row(5).ToString())

                        ' Rows already connected are rebound with IsLocal True, using the running
                        ' user's credentials, and the table is not updated for them.
                        If ConnStatus = True Then
                            'This means that the record connected in connection window has to be maintained
                            'so all the info are going to be fetched from the datagrid
                            'do the binding in Invisible mode with saved profile & password
                            MakeBindingInvisibleMode(strUserName, strProfileName, _NoPassword, True, processupdater.UpdaterUI)
                        Else
                            'This means that this connection not connected from the connection window and has
                            'stored creds credentials, so try to use them & get it done without prompt user again
                            If getStatus = True Then
                                ' Reset on each row so a password from the previous row is never
                                ' reused when this row's profile is missing.
                                encPass = String.Empty
                                If ProfileManagment.IsProfileExists(strProfileName) Then
                                    encPass = ProfileManagment.GetPasswordForProfile(strProfileName)

                                    If MakeBindingInvisibleMode(strUserName, strProfileName, encPass, False, processupdater.UpdaterUI) Then
                                        ' Only this saved-credential path marks a row Connected;
                                        ' rows neither connected nor saved are skipped.
                                        UpdateConnectionTable(strUserName, "Connected")
                                    End If
                                End If
                            End If
                        End If

                    Next

                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectUsingInVisible")
        End Try


    End Sub

    ''' <summary>
    ''' Retrieves the Logon credential information stored in the database.
    ''' These information are used during invisible mode connection time.
    ''' </summary>
    Public Shared Sub FindLogonContextAndAppletStatus(ByVal strDomainName As String, ByRef blnIsLocal As Boolean, ByRef blnIsSavedApplet As Boolean)
        ' Fills the two ByRef flags from ConnectionTable for one domain; when the name is empty,
        ' the table is empty or the key is not found, the caller's values are left unchanged.
        Dim intPos As Integer

        Try
            If Not String.IsNullOrEmpty(strDomainName) Then
                If ConnectionTable.Rows.Count > 0 Then
                    ' Find returns Nothing for a missing key and IndexOf(Nothing) gives -1, which
                    ' the next test uses to skip the row.
                    intPos = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                    If intPos > -1 Then
                        ' CBool on the column values throws on text it cannot convert; the Catch
                        ' logs it, and a flag already assigned before the throw keeps its new
                        ' value.
                        blnIsLocal = CBool(ConnectionTable.Rows(intPos)("Is LogonContext"))
                        blnIsSavedApplet = CBool(ConnectionTable.Rows(intPos)("Is Credential Saved"))
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindLogonContextAndAppletStatus")
        End Try

    End Sub
    ''' <summary>
    ''' Connects to all domains using invisible mode.
    ''' </summary>
    Public Shared Sub ConnectUsingInVisibleModeForDomains()
        ' Forest counterpart of ConnectUsingInVisibleMode over ForestConnectionTable, whose
        ' columns differ: 0 is the DC name, 2 the connected flag, 3 the profile name and 4 the
        ' saved-credential flag.
        Dim blnConnect As Boolean = True
        Dim strUserName As String
        Dim getStatus As Boolean
        Dim ConnStatus As Boolean
        Dim strProfileName As String
        Dim row As DataRow
        Dim encPass As String

        Try
            If Not IsFirstTimeLoad Then
                If ForestConnectionTable.Rows.Count > 0 Then

                    For Each row In ForestConnectionTable.Rows
                        ' Every per-row variable is reset at the top of the loop so nothing
                        ' carries over from the previous row.
                        ConnStatus = False
                        getStatus = False
                        strProfileName = String.Empty
                        strUserName = String.Empty
                        strUserName = row(0).ToString()
                        ConnStatus = CBool(row(2).ToString())
                        strProfileName = row(3).ToString()
                        getStatus = CBool(row(4).ToString())

                        If ConnStatus = True Then
                            'do the binding in Invisible mode with saved profile & password
                            MakeForestBindingInvisibleMode(strUserName, strProfileName, _NoPassword, True, processupdater.UpdaterUI)
                        Else
                            'This means that this connection not connected from the connection window and has
                            'stored creds credentials, so try to use them & get it done without prompt user again
                            If getStatus = True Then
                                encPass = String.Empty
                                If ProfileManagment.IsProfileExists(strProfileName) Then
                                    encPass = ProfileManagment.GetPasswordForProfile(strProfileName)

                                    ' On success with the profile password the row is marked
                                    ' Connected in ForestConnectionTable.
                                    If MakeForestBindingInvisibleMode(strUserName, strProfileName, encPass, False, processupdater.UpdaterUI) Then
                                        UpdateForestConnectionTable(strUserName, "Connected")
                                    End If
                                End If
                            End If
                        End If

                    Next
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectUsingInVisibleModeForDomains")
        End Try


    End Sub
    Public Shared Sub MakeBackGroundConnections()
        Try

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeBackGroundConnections")
        End Try

    End Sub

    ''' <summary>
    ''' Retrieves the Logon credential information stored in the database.
    ''' These information are used during invisible mode connection time.
    ''' </summary>
    Public Shared Sub FindLogonContextAndAppletStatusForForest(ByVal strDCName As String, ByRef blnIsLocal As Boolean, ByRef blnIsSavedApplet As Boolean)
        ' Same lookup as FindLogonContextAndAppletStatus, keyed on the DC name in
        ' ForestConnectionTable.
        Dim intPos As Integer

        Try
            If Not String.IsNullOrEmpty(strDCName) Then
                If ForestConnectionTable.Rows.Count > 0 Then
                    intPos = ForestConnectionTable.Rows.IndexOf(ForestConnectionTable.Rows.Find(strDCName))
                    If intPos > -1 Then
                        blnIsLocal = CBool(ForestConnectionTable.Rows(intPos)("Is LogonContext"))
                        blnIsSavedApplet = CBool(ForestConnectionTable.Rows(intPos)("Is Credential Saved"))
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindLogonContextAndAppletStatusForForest")
        End Try

    End Sub
    ''' <summary>
    ''' Writes the Connection Status column for one DC and commits the table.
    ''' </summary>
    Public Shared Sub UpdateForestConnectionTable(ByVal strDCName As String, ByVal ConnectionState As String)

        Dim intPos As Integer
        Try
            If Not String.IsNullOrEmpty(strDCName) Then
                If ForestConnectionTable.Rows.Count > 0 Then
                    ' A DC name not in the table yields -1, the Rows indexer then throws, and the
                    ' Catch logs it with the table unchanged.
                    intPos = ForestConnectionTable.Rows.IndexOf(ForestConnectionTable.Rows.Find(strDCName))

                    ForestConnectionTable.Rows(intPos)("Connection Status") = ConnectionState
                    ' AcceptChanges commits every pending change in the whole table, not just this
                    ' row, and leaves all rows Unchanged.
                    ForestConnectionTable.AcceptChanges()
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UpdateForestConnectionTable")
        End Try
    End Sub

    ''' <summary>
    ''' Appends to DomainList each distinct domain name stored in tblADDomains, clearing and
    ''' refilling the tables first when ABForced is set.
    ''' </summary>
    Public Shared Function GetDomainsADForScanProfile(ByRef DomainList As List(Of String), ByRef ABForced As Boolean) As Boolean
        ' Errors jump to L1, which logs and resumes at L0 so the recordset and connection are
        ' closed on every path.
        On Error GoTo L1
        'Declare the variables 
        Dim boolStatus As Boolean = False
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim boolRsStatus As Boolean = False
        Dim strSQLQuery As String
        Dim lCopy As Long
        Dim dlGetDatabase As Object = String.Empty

        ' Nothing later changes the result, so the function returns True on every path, even after
        ' a logged error.
        GetDomainsADForScanProfile = True

        ' A forced refresh empties both the domain and server tables in whichever backend is
        ' active, so the check below finds no data and repopulates them.
        If ABForced Then
            If BackEndDatabase = DatabaseOption.MDB Then
                Zap("tblADDomains", CurrentPath("NTFSManagerMain.lst", True), "")
                Zap("tblADServers", CurrentPath("NTFSManagerMain.lst", True), "")
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityManager-" & My.Computer.Name, "")
            End If
        End If
        ' For SQL the prefix makes the query read [MainDBtblADDomains], matching the table name
        ' cleared above.
        If BackEndDatabase = DatabaseOption.SQL Then dlGetDatabase = "MainDB"

        strSQLQuery = "Select * from " & "[" & dlGetDatabase & "tblADDomains]"
        ' The target passed to HasData is the MDB file for MDB and the computer-named SQL database
        ' otherwise; when the table is empty LoadADDomainList is called before reading.
        If Not HasData(strSQLQuery, IIf(BackEndDatabase = DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) Then
            LoadADDomainList()
        End If

        If BackEndDatabase = DatabaseOption.MDB Then
            objConn = CreateObject("ADODB.Connection")
            objRs = CreateObject("ADODB.Recordset")
            boolStatus = OpenConnection(objConn, CurrentPath("NTFSManagerMain.lst", True))
        ElseIf BackEndDatabase = DatabaseOption.SQL Then
            boolStatus = OpenDBConnectionEx(objConn, "NTFSSecurityManager-" & My.Computer.Name)
        End If

        ' When the connection fails the read is skipped, DomainList is left as the caller passed
        ' it, and cleanup still runs at L0.
        If boolStatus = True Then
            If BackEndDatabase = DatabaseOption.MDB Then
                boolRsStatus = OpenRecordSet(objRs, "Select distinct * from tblADDomains", objConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                boolRsStatus = OpenRecordsetEx(objConn, objRs, "Select distinct * from [" & dlGetDatabase & "tblADDomains]")
            End If

            'Then we are sure that everything went well
            If boolRsStatus = True Then
                lCopy = 0
                With objRs
                    Do While Not .EOF
                        ' Entries already present in the caller's list are kept and not repeated;
                        ' if DomainList holds one name and the recordset returns it, the list
                        ' stays at one entry.
                        If Not DomainList.Contains(objRs("Domain Name").Value) Then
                            DomainList.Add(objRs("Domain Name").Value)
                        End If
                        .MoveNext()
                    Loop
                End With
            End If
        End If

' Shared cleanup reached both after a normal run and through Resume from the error handler.
L0:
        If BackEndDatabase = DatabaseOption.MDB Then
            CloseRecordset(objRs, True)
        Else
            CloseRecordsetEx(objRs)
        End If
        If BackEndDatabase = DatabaseOption.MDB Then
            CloseConnection(objConn)
        Else
            CloseDBConnectionEx(objConn)
        End If
        ' Leaves before L1 so the error handler only runs after a jump from On Error.
        Exit Function

L1:
        WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-mGlob", "GetDomainsADForScanProfile")
        ' Resume clears the error state and sends control back to the cleanup at L0.
        Resume L0
    End Function

    ''' <summary>
    ''' Binds over LDAP to the primary domain controller of strDomainName and returns True when the
    ''' bind succeeds; explicit credentials are used only when IsLocal is False.
    ''' </summary>
    Public Shared Function MakeBindingInvisibleMode(ByVal strDomainName As String, ByVal Username As String, ByVal Password As String, Optional ByVal IsLocal As Boolean = False, Optional ByVal ParentWindow As IWin32Window = Nothing) As Boolean
        Dim dsEntry As New DirectoryEntry()
        Dim blnStatus As Boolean = False
        Dim strDC As String = String.Empty
        Dim boolDummy As Boolean

        Try
            ' The second argument of GetPDCName is not read afterwards.
            strDC = GetPDCName(strDomainName, boolDummy)

            ' Replace removes every pair of backslashes, so "\\DC01" becomes "DC01" for the LDAP
            ' path.
            If Not String.IsNullOrEmpty(strDC) Then
                'Remove the initial two backslashes
                strDC = strDC.Replace("\\", "").Trim()
            End If

            ' Exit Function returns False here, and the Finally block still disposes the entry.
            If String.IsNullOrEmpty(strDC) Then
                WriteToLog(0, "The specified domain does not exist or cannot be contacted.", MODULE_NAME, "MakeBindingInVisibleMode for domain=" & strDomainName)
                Exit Function
            End If

            'LDAP bind is done to windows.
            If IsLocal = False Then
                'This means that the vulnerability scan is performed remote
                'meaning that the LDAP bind is performed to the Resource domain server
                If Not String.IsNullOrEmpty(strDC) Then
                    'if the method has been invoked from CODEMODULE then Username is given as the fuly qualified domain name
                    dsEntry = New DirectoryEntry("LDAP://" & strDC, Username, Password)
                End If
            Else
                ' With IsLocal True the bind uses the credentials of the running process and
                ' ignores Username and Password.
                If Not String.IsNullOrEmpty(strDC) Then
                    dsEntry = New DirectoryEntry("LDAP://" & strDC)
                End If
            End If

            ' DirectoryEntry connects lazily, so reading Guid is what actually performs the bind;
            ' a failure throws into the Catch instead of returning.
            If (dsEntry IsNot Nothing) Then
                If (dsEntry.Guid.ToString() IsNot Nothing) Then
                    If Not String.IsNullOrEmpty(dsEntry.Guid.ToString()) Then
                        'This means that success has to returned
                        blnStatus = True
                    End If
                End If
            End If

        Catch ex As Exception
            If Err.Number <> -2147467259 Then
                ' Only for this one error number, and not for the one excluded just above, is the
                ' network connection to the controller cancelled.
                If Err.Number = -2147023677 Then
                    If Not String.IsNullOrEmpty(strDC) Then
                        Dim DomainController As String

                        DomainController = String.Empty
                        DomainController = strDC

                        If Not String.IsNullOrEmpty(DomainController) Then

                            ' WNetCancelConnection2 drops the \\DC connection with the force flag
                            ' set, even if files are open on it.
                            blnStatus = WNetCancelConnection2("\\" & DomainController, 0, True) <> 0
                        End If
                    End If
                End If
            End If

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeBindingInvisibleMode for domain=" & strDomainName)
            ' Whatever happened above, any exception makes the method return False.
            blnStatus = False
        Finally
            ' The entry is disposed on every path, including the early exit when no controller is
            ' found.
            If dsEntry IsNot Nothing Then
                dsEntry.Dispose()
            End If
        End Try

        'Return the status
        Return blnStatus

    End Function
    ''' <summary>
    ''' Binds to the RootDSE of a domain controller and returns True when reading its Guid succeeds.
    ''' </summary>
    Public Shared Function MakeForestBindingInvisibleMode(ByVal strDCName As String, ByVal Username As String, ByVal Password As String, Optional ByVal IsLocal As Boolean = False, Optional ByVal ParentWindow As IWin32Window = Nothing) As Boolean
        Dim dsEntry As DirectoryEntry
        Dim blnStatus As Boolean = False

        Try
            'LDAP bind is done to windows.
            If IsLocal = False Then
                'This means that the vulnerability scan is performed remote
                'meaning that the LDAP bind is performed to the Resource domain server
                If Not String.IsNullOrEmpty(strDCName) Then

                    ' Explicit credentials are used only when both a user name and a password are
                    ' given; otherwise the bind uses the running user.
                    If Not String.IsNullOrEmpty(Username) AndAlso Not String.IsNullOrEmpty(Password) Then

                        ' ServerBind tells ADSI the path names a specific server, and Secure
                        ' requests authenticated binding with the given account.
                        dsEntry = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE", Username, Password, AuthenticationTypes.Secure Or AuthenticationTypes.ServerBind)
                    Else

                        dsEntry = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE")

                    End If
                Else
                    ' Without a DC name the path has no server, so ADSI picks a controller of the
                    ' current user's domain.
                    dsEntry = New DirectoryEntry("LDAP://RootDSE")

                End If
            Else
                ' With IsLocal True the given DC is bound with the running user's credentials,
                ' ignoring Username and Password.
                dsEntry = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE")
            End If

            If (dsEntry IsNot Nothing) Then
                If (dsEntry.Guid.ToString() IsNot Nothing) Then
                    If Not String.IsNullOrEmpty(dsEntry.Guid.ToString()) Then
                        'This means that success has to returned
                        blnStatus = True
                    End If
                End If
            End If


        Catch ex As Exception
            ' A failed bind surfaces here as an exception; it is logged with the DC name and the
            ' method returns False.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeForestBindingInvisibleMode for DC=" & strDCName)
            blnStatus = False
        End Try

        'Return the status
        Return blnStatus
    End Function

    ''' <summary>
    ''' Hands the IVMODE tag to processupdater.StartProcess; what that tag runs is decided inside
    ''' processupdater.
    ''' </summary>
    Public Shared Sub ShowStatusForExistingBindings()
        Try

            processupdater.StartProcess(Nothing, "IVMODE", Nothing)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusForExistingBindings")
        End Try

    End Sub
    ''' <summary>
    ''' Hands the DOMENUM tag to processupdater.StartProcess in the same way.
    ''' </summary>
    Public Shared Sub ShowStatusForDomainEnumeration()
        Try
            processupdater.StartProcess(Nothing, "DOMENUM", Nothing)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusForDomainEnumeration")
        End Try

    End Sub
    ''' <summary>
    ''' Wraps LoadADDomainList between two status messages so the progress display shows the start
    ''' and end of the enumeration.
    ''' </summary>
    Public Shared Sub MakeDomainEnumeration()
        Try
            processupdater.OnProcessStatusUpdate("Initializing domain enumeration....")
            LoadADDomainList()
            processupdater.OnProcessStatusUpdate("Finishing domain enumeration....")
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDomainEnumeration")
        End Try

    End Sub

End Class
