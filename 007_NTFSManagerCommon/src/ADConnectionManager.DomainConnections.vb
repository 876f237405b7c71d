' Keeps each domain's connection state in step with its backing store, which is either a set of
' local database files or a SQL database, chosen by BackEndDatabase. Some methods work on that
' store through ADO connections and recordsets: the domain-scan method rebuilds a domain's host
' list from cached AD server rows or a live enumeration, and the combo loader fills a list of
' known domains, reloading the table first when it is empty. The others work on the shared
' in-memory ConnectionTable and TempProfileTable and on a DataGridView: editing a connection in a
' dialog, selecting a domain row, masking a stored password, reading connection status and binding
' to a server. Errors are logged rather than raised, so callers get defaults such as False, an
' empty mask or an unchanged grid.
Imports System.DirectoryServices
Imports System.Drawing
Imports System.Windows.Forms
Imports Pelvera.Win32
Imports Pelvera.Common.CommonLib
Imports Pelvera.Common.SmartInspectDotNet
Imports Pelvera.Common.Licensing

Partial Public Class ADConnectionManager

    ''' <summary>
    ''' Builds the host list for one domain. When GetBindingOptions succeeds, host names come from
    ''' stored tblADServers rows if that table already has the domain, or else from a live
    ''' enumeration with the shared enumeration credentials. When it fails, the domain's server rows
    ''' are deleted and the list stays empty. Existing summary host rows are then cleared, and each
    ''' host is written twice: once through a recordset on the info store and once by an INSERT on
    ''' the server-enumeration connection.
    ''' </summary>
    Public Shared Sub SaveComputerListForADEntireDomainScan(ByVal strDomainName As String, ByVal strDatabaseName As String, ByVal strResName As String)
        ' Any runtime error jumps to L1, which logs it and resumes at L0, so the cleanup block
        ' still closes whatever was opened.
        On Error GoTo L1
        Dim StrHostName As String = String.Empty
        Dim WHR As String = String.Empty
        Dim LocalWhere As String = String.Empty
        Dim Info_ADOSource As Object = Nothing
        Dim Info_ADOServerEnum As Object = Nothing
        Dim Info_SourceOpened As Boolean = False
        Dim Info_IsOpened As Boolean = False
        Dim flg_RRServerEnumOpened As Boolean = False
        Dim Info_RR As Object = Nothing
        Dim IsLocalBind As Boolean = False
        Dim strEnumHostName As String = String.Empty
        Dim hashADServerList As Dictionary(Of String, String) = New Dictionary(Of String, String)
        ' DBName holds a table-name prefix. It is empty for the file store. On SQL, tables are
        ' reached through one per-machine database name and told apart by prefixes such as MainDB,
        ' Dom and Info.
        Dim DBName As Object = String.Empty
        Dim AStrSQL1 As String = String.Empty

        Dim Param As String
        Dim TempTabName As String

        If BackEndDatabase = DatabaseOption.SQL Then
            DBName = "MainDB"
        End If

        ' GetBindingOptions fills IsLocalBind by reference. On False, no enumeration happens and
        ' hashADServerList stays empty, so the loop below writes no hosts.
        If GetBindingOptions(strDomainName, IsLocalBind, Nothing) = True Then
            ' Single quotes in the domain name are doubled, so a name such as a'b.local stays one
            ' SQL string literal.
            WHR = "Select * from [" & DBName & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'"
            ' The file store gets a file path and SQL gets the per-machine database name. IIf
            ' evaluates both branches, so CurrentPath runs even on SQL.
            TempTabName = IIf(BackEndDatabase = DatabaseOption.MDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)
            If mGlob.HasData(WHR, TempTabName) Then
                ' Reuses the cached server list, which is filled into hashADServerList by
                ' reference. Only its keys are used later, as host names.
                StoredADComputersForDomain(strDomainName, hashADServerList)
            Else
                ' With no cached rows, the computers are enumerated live and the returned
                ' dictionary replaces the empty one.
                hashADServerList = EnumerateComputersTreeNode(strDomainName, ServerEnumUserName, ServerEnumPassword, IsLocalBind)
            End If
        Else
            If BackEndDatabase = DatabaseOption.MDB Then
                mGlob.Zap("tblADServers", strDatabaseName, "[Domain Name]=" & mGlob.Quotes(strDomainName))
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                mGlob.ZapSQLTable("[" & DBName & "tblADServers]", strDatabaseName, "[Domain Name]=" & mGlob.Quotes(strDomainName))
            End If
        End If

        ' The summary host list is cleared in two stores before it is refilled. The main store
        ' loses every row for the domain, while the info store loses only rows whose TaskName is
        ' null, so rows tied to a task survive there.
        If BackEndDatabase = DatabaseOption.MDB Then
            AStrSQL1 = "tblDomainSummaryHostsList"
            ' Both the column and the quoted name are lower-cased, so MyDomain and mydomain match
            ' the same rows.
            LocalWhere = "lcase([Domain Name]) = " & LCase(mGlob.Quotes(strDomainName))
            Param = AStrSQL1
            mGlob.Zap(Param, mGlob.CurrentPath("NTFSManagerMain.lst", True), LocalWhere)
            LocalWhere = LocalWhere & " And TaskName is null"
            Param = AStrSQL1
            mGlob.Zap(Param, mGlob.CurrentPath("NTFSManagerInfo.src", True), LocalWhere)
        ElseIf BackEndDatabase = DatabaseOption.SQL Then
            ' On SQL, the main-store table is prefixed with strResName, while the info-store table
            ' always uses the Info prefix.
            AStrSQL1 = "[" & strResName & "tblDomainSummaryHostsList]"
            LocalWhere = "LOWER([Domain Name]) = " & LCase(mGlob.Quotes(strDomainName))
            mGlob.ZapSQLTable(AStrSQL1, "NTFSSecurityManager-" & My.Computer.Name, LocalWhere)
            LocalWhere = LocalWhere & " And TaskName is null"
            mGlob.ZapSQLTable("[InfotblDomainSummaryHostsList]", "NTFSSecurityManager-" & My.Computer.Name, LocalWhere)
        End If

        ' Info_ADOSource carries the recordset inserts into the info store, and Info_ADOServerEnum
        ' carries the direct INSERT statements. On SQL, both open the same per-machine database.
        If BackEndDatabase = DatabaseOption.MDB Then
            Info_ADOSource = CreateObject("ADODB.Connection")
            Info_SourceOpened = mGlob.OpenConnection(Info_ADOSource, mGlob.CurrentPath("NTFSManagerInfo.src", True))
        ElseIf BackEndDatabase = DatabaseOption.SQL Then
            Info_SourceOpened = mGlob.OpenDBConnectionEx(Info_ADOSource, "NTFSSecurityManager-" & My.Computer.Name)
        End If
        If Info_SourceOpened = True Then
            If BackEndDatabase = DatabaseOption.MDB Then
                Info_ADOServerEnum = CreateObject("ADODB.Connection")
                flg_RRServerEnumOpened = mGlob.OpenConnection(Info_ADOServerEnum, mGlob.CurrentPath("ArkDom.ark", True))
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                flg_RRServerEnumOpened = mGlob.OpenDBConnectionEx(Info_ADOServerEnum, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If flg_RRServerEnumOpened = True Then
                If BackEndDatabase = DatabaseOption.MDB Then
                    Info_RR = CreateObject("ADODB.Recordset")
                    ' WHERE 1=2 returns no rows. This gives an empty, updatable recordset with the
                    ' table's columns, used only for AddNew and Update.
                    Info_IsOpened = mGlob.OpenRecordSet(Info_RR, "SELECT * FROM " & AStrSQL1 & " WHERE 1=2", Info_ADOSource, mGlob.CursorTypeEnum.adOpenDynamic, mGlob.LockTypeEnum.adLockPessimistic)
                ElseIf BackEndDatabase = DatabaseOption.SQL Then
                    Info_IsOpened = mGlob.OpenRecordsetEx(Info_ADOSource, Info_RR, "SELECT * FROM [InfotblDomainSummaryHostsList] WHERE 1=2")
                End If
                If Info_IsOpened = True Then
                    ' Dictionary keys are unique, so each host name is written at most once per
                    ' store in one call.
                    For Each strEnumHostName In hashADServerList.Keys
                        Info_RR.AddNew()
                        Info_RR("Domain Name").Value = strDomainName
                        StrHostName = strEnumHostName
                        Info_RR("Host Name").Value = StrHostName
                        Info_RR.Update()
                        ' DBName is reset here because it still holds the MainDB prefix set
                        ' earlier. On SQL the INSERT targets the Dom-prefixed table; on the file
                        ' store it targets the unprefixed table in the server-enumeration file.
                        DBName = String.Empty
                        If BackEndDatabase = DatabaseOption.SQL Then
                            DBName = "Dom"
                        End If
                        ' ADO reports State 0 when closed, and any non-zero value passes this
                        ' test. The INSERT is therefore skipped once the connection has dropped,
                        ' while the recordset insert above still happens.
                        If Info_ADOServerEnum.state Then
                            Info_ADOServerEnum.Execute("Insert into [" & DBName & "tblDomainSummaryHostsList] ([Domain Name],[Host Name]) " _
                                                                & "values " & "(" & mGlob.Quotes(strDomainName) & "," & mGlob.Quotes(StrHostName) & ")", , mGlob.adExecuteNoRecords)
                        End If
                    Next
                    If BackEndDatabase = DatabaseOption.MDB Then
                        mGlob.CloseRecordset(Info_RR, True)
                    Else
                        mGlob.CloseRecordsetEx(Info_RR)
                    End If
                End If
                If BackEndDatabase = DatabaseOption.MDB Then
                    mGlob.CloseConnection(Info_ADOServerEnum)
                Else
                    mGlob.CloseDBConnectionEx(Info_ADOServerEnum)
                End If
            End If
            If BackEndDatabase = DatabaseOption.MDB Then
                mGlob.CloseConnection(Info_ADOSource)
            Else
                mGlob.CloseDBConnectionEx(Info_ADOSource)
            End If
        End If
' L0 is reached both after normal completion and from the error handler. It closes the recordset
' and both connections whatever stage the method reached, including objects still Nothing.
L0:
        If BackEndDatabase = DatabaseOption.MDB Then
            mGlob.CloseRecordset(Info_RR, True)
        Else
            mGlob.CloseRecordsetEx(Info_RR)
        End If
        If BackEndDatabase = DatabaseOption.MDB Then
            mGlob.CloseConnection(Info_ADOServerEnum)
        Else
            mGlob.CloseDBConnectionEx(Info_ADOServerEnum)
        End If

        If BackEndDatabase = DatabaseOption.MDB Then
            mGlob.CloseConnection(Info_ADOSource)
        Else
            mGlob.CloseDBConnectionEx(Info_ADOSource)
        End If

        Exit Sub

L1:
        ' Resume L0 clears the error and runs cleanup, so the caller never sees the failure.
        mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveComputerListForADEntireDomainScan")
        Resume L0

    End Sub


    ''' <summary>
    ''' Finds the ConnectionTable rows for the domain, copies the first one into a ConnectionSelInfo
    ''' in edit mode, shows the enumeration dialog modally, then reloads the grid. Columns are read
    ''' by position: 0 domain name, 1 selection flag, 2 connect flag, 3 user name, 4 store flag.
    ''' </summary>
    Public Shared Sub EditExistingConnection(ByVal strDomainName As String, ByVal dgConnectEntries As DataGridView)
        Dim ConnInfo As New ConnectionSelInfo
        Dim frmEnumeration As New frmEnumeration
        Dim CurrRow As DataRow
        Dim DomainIndex As Integer

        Dim CollectedRows() As DataRow
        Try
            ' An empty table skips everything, including the grid reload.
            If ConnectionTable.Rows.Count <= 0 Then
                Exit Try
            End If
            processupdater.OnProcessStatusUpdate("Collecting existing connection information...")
            CollectedRows = ConnectionTable.Select("[Domain Name]=" & mGlob.Quotes(strDomainName))

            For Each CurrRow In CollectedRows
                processupdater.OnProcessStatusUpdate("Loading connection information...")

                ConnInfo.OperationMode = Global.NTFSManagerCommon.frmEnumeration.Mode.Edit

                ' A value of 1 marks a domain picked from a list. Any other value is treated as a
                ' typed-in name. The name is copied in both cases.
                If String.Equals(CurrRow(1).ToString, "1", StringComparison.InvariantCultureIgnoreCase) Then
                    ConnInfo.SelectDomain = True
                    DomainIndex = -1
                    ConnInfo.DomainName = CurrRow(0).ToString
                Else
                    ConnInfo.EnterDomainName = True
                    ConnInfo.DomainName = CurrRow(0).ToString
                End If

                ' Comparison ignores case, so True, TRUE and true all set the flag; anything else,
                ' including an empty cell, clears it.
                If String.Equals(CurrRow(2).ToString, "True", StringComparison.InvariantCultureIgnoreCase) Then
                    ConnInfo.Connect = True
                Else
                    ConnInfo.Connect = False
                End If

                If String.Equals(CStr(CurrRow(4)), "True", StringComparison.InvariantCultureIgnoreCase) Then
                    ConnInfo.StoreApplet = True
                Else
                    ConnInfo.StoreApplet = False
                End If

                ConnInfo.UserName = CurrRow(3).ToString
                frmEnumeration.ConnectInfo = ConnInfo
                frmEnumeration.Text = "Edit domain"
                frmEnumeration.ShowDialog()
                ' Setting the form to Nothing after disposal keeps the Finally block from
                ' disposing it a second time.
                frmEnumeration.Dispose()
                frmEnumeration = Nothing
                ' Only the first matching row is edited, even when several rows share the domain
                ' name.
                Exit For
            Next
            ' Runs after the dialog closes so the grid reflects any changes. It also runs when no
            ' row matched.
            LoadExistingConnection(dgConnectEntries)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EditExistingConnection")
        Finally
            If frmEnumeration IsNot Nothing Then
                frmEnumeration.Dispose()
            End If
            frmEnumeration = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Scans the grid for a cell equal to DomainToProcess and selects a row. Row 0 is selected when
    ''' the name is empty or nothing matches. After the first match, any non-matching cell ends a
    ''' row's scan, so later rows are tested only on their first cell, and a later row whose first
    ''' cell matches replaces the choice. Example: with matches at row 1 column 2 and row 4 column
    ''' 0, row 4 is selected.
    ''' </summary>
    Public Shared Sub SelectDomainInGrid(ByVal dgConnectEntries As DataGridView, ByVal DomainToProcess As String)
        Dim CurrentCell As DataGridViewCell
        Dim CurrentRow As Integer
        Dim DomRowNumber As Long = 0
        Dim DomainFound As Boolean = False
        Try
            If dgConnectEntries.Rows.Count > 0 Then
                If String.IsNullOrEmpty(DomainToProcess) = False Then
                    For CurrentRow = 0 To dgConnectEntries.Rows.Count - 1
                        For Each CurrentCell In dgConnectEntries.Rows(CurrentRow).Cells
                            If CurrentCell.Value = DomainToProcess Then
                                DomRowNumber = CurrentRow
                                DomainFound = True
                                Exit For
                            Else
                                If DomainFound = True Then
                                    Exit For
                                End If
                            End If
                        Next
                    Next
                End If
                dgConnectEntries.Rows(DomRowNumber).Selected = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SelectDomainInGrid")
        End Try
    End Sub


    ''' <summary>
    ''' Returns through Password a run of asterisks as long as the stored password, never the
    ''' password itself. The source is the saved profile when strProfileName names an existing
    ''' profile; otherwise it is the TempProfileTable row keyed by StrDomainName, whose column 2
    ''' holds the password. Example: a 6-character password yields ******. An empty profile name or
    ''' a missing row yields an empty string, and an error leaves Password unchanged.
    ''' </summary>
    Public Shared Sub SetPassWordChar(ByVal strProfileName As String, ByRef Password As String, ByVal StrDomainName As String)

        Dim profilePassWord As String = String.Empty
        Dim connPassWord As String = String.Empty
        Dim strProf As String = String.Empty
        Try
            strProf = strProfileName
            If String.IsNullOrEmpty(strProf) = False Then
                If ProfileManagment.IsProfileExists(strProf) = True Then
                    'getting password from profile table
                    connPassWord = ProfileManagment.GetPasswordForProfile(strProf)
                    For Each PswdChar As Char In connPassWord
                        profilePassWord = profilePassWord & "*"
                    Next
                Else
                    If (TempProfileTable.Rows.Count > 0) Then
                        'Need to check whether the context contains the primary key which is domainname
                        If TempProfileTable.Rows.Contains(StrDomainName) Then
                            Dim profRow As DataRow = TempProfileTable.Rows.Find(StrDomainName)
                            If profRow Is Nothing = False Then
                                connPassWord = profRow(2).ToString
                                For Each PswdChar As Char In connPassWord
                                    profilePassWord = profilePassWord & "*"
                                Next
                            End If
                        End If
                    End If
                End If
            End If
            Password = profilePassWord
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetPassWordChar")
        End Try
    End Sub


    ''' <summary>
    ''' Looks up the domain by ConnectionTable's primary key. Returns True only when Connection
    ''' Status is Connected in any letter case, and then fills strUserName from the same row. On
    ''' False or on a logged error, strUserName is left as it was, and the function returns the
    ''' default False.
    ''' </summary>
    Public Shared Function IsDomainConnected(ByVal strDomainName As String, ByRef strUserName As String) As Boolean
        Dim IsConnected As Boolean = False
        Dim RowIndex As Integer
        Try
            If String.IsNullOrEmpty(strDomainName) = False AndAlso ConnectionTable.Rows.Count > 0 Then
                ' Find returns Nothing for an unknown key, and IndexOf(Nothing) gives -1, which
                ' the next test rejects.
                RowIndex = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                If RowIndex > -1 Then
                    If String.Equals(CStr(ConnectionTable.Rows(RowIndex).Item("Connection Status")), "Connected", StringComparison.InvariantCultureIgnoreCase) = True Then
                        IsConnected = True
                        strUserName = ConnectionTable.Rows(RowIndex).Item("User Name")
                    End If
                End If
            End If
            Return IsConnected
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsDomainConnected")
        End Try
    End Function


    ''' <summary>
    ''' Binds to the domain with the shared enumeration credentials and marks the grid's first
    ''' selected row Connected in green or Not Connected in red. The grid needs a selected row: with
    ''' none, SelectedRows(0) throws and the error is only logged. On success, the credentials go to
    ''' the temp table and ConnectionTable is updated, so IsDomainConnected then reports True.
    ''' </summary>
    Public Shared Sub ConnectToServer(ByVal strDomainName As String, ByVal IsLocal As Boolean, ByVal parent As System.Windows.Forms.IWin32Window, ByVal dgConnectEntries As DataGridView)

        Dim StrUsername As String
        Dim strPassword As String
        Dim IsLocalbind As Boolean
        Dim OwnerWin As System.Windows.Forms.IWin32Window
        Dim strHostname As String = Nothing

        Try

            StrUsername = ADConnectionManager.ServerEnumUserName
            strPassword = ADConnectionManager.ServerEnumPassword
            IsLocalbind = IsLocal
            OwnerWin = parent

            If (MakeBinding(strDomainName, StrUsername, strPassword, IsLocalbind, OwnerWin, strHostname)) Then
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = Color.Green
                ' The values saved here are reread from the shared properties, not taken from the
                ' locals passed to MakeBinding.
                SaveInTempTable(strDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, IsLocal)
                UpdateConnectionTable(strDomainName, "Connected")
            Else
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = Color.Red
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServer")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every TempProfileTable row for the domain. It does nothing when the table is Nothing
    ''' or empty.
    ''' </summary>
    Public Shared Sub RemoveEntryFromTempTable(ByVal DomainName As String)
        Dim DomainFound As Boolean
        Dim RemoveDetails() As DataRow
        Dim RemoveDetail As DataRow
        Try
            DomainFound = True
            If Not TempProfileTable Is Nothing AndAlso TempProfileTable.Rows.Count > 0 Then
                'Need to check whether the context contains the primary key which is domainname
                Dim cols(0) As DataColumn
                cols(0) = TempProfileTable.Columns("Domain Name")
                ' The primary key is set on each call so that Contains works. Setting it throws if
                ' existing rows share a domain name, and the Catch only logs that.
                TempProfileTable.PrimaryKey = cols
                If TempProfileTable.Rows.Contains(DomainName) Then
                    RemoveDetails = Nothing
                    ' Select returns the matches as an array, so removing rows inside the loop
                    ' does not disturb the enumeration.
                    RemoveDetails = TempProfileTable.Select("[Domain Name]=" & mGlob.Quotes(DomainName))
                    For Each RemoveDetail In RemoveDetails
                        TempProfileTable.Rows.Remove(RemoveDetail)
                    Next
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveEntryFromTempTable")
        End Try
    End Sub


    ''' <summary>
    ''' True only when tblADDomains, MainDB-prefixed on SQL, holds a row with exactly this domain
    ''' name. A store error is logged and yields False.
    ''' </summary>
    Public Shared Function IsValidDomainName(ByVal DomainName As String) As Boolean

        Dim IsDomainInDB As Boolean = False
        Dim DBName As Object = String.Empty

        If BackEndDatabase = DatabaseOption.SQL Then
            DBName = "MainDB"
        End If

        Try
            Dim MainWHR As String = "Select [Domain Name] from [" & DBName & "tblADDomains] where [Domain Name]=" & mGlob.Quotes(DomainName)
            Dim TempTabName As String = IIf(BackEndDatabase = DatabaseOption.MDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)
            If mGlob.HasData(MainWHR, TempTabName) Then
                IsDomainInDB = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsValidDomainName")
        End Try
        Return IsDomainInDB
    End Function


    ''' <summary>
    ''' Gives the same result as IsValidDomainName for the same domain name, using the same query
    ''' and the same store choice.
    ''' </summary>
    Public Shared Function CheckIsValidDomainName(ByVal DomainName As String, ByVal strHostName As String, ByVal UserName As String, ByVal strPassword As String) As Boolean
        Dim IsDomainInDB As Boolean = False
        Dim DBName As Object = String.Empty

        If BackEndDatabase = DatabaseOption.SQL Then
            DBName = "MainDB"
        End If

        Try
            Dim MainWHR As String = "Select [Domain Name] from [" & DBName & "tblADDomains] where [Domain Name]=" & mGlob.Quotes(DomainName)
            Dim TempTabName As String = IIf(BackEndDatabase = DatabaseOption.MDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)
            If mGlob.HasData(MainWHR, TempTabName) Then
                IsDomainInDB = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckIsValidDomainName")
        End Try
        Return IsDomainInDB
    End Function

    ''' <summary>
    ''' Adds each distinct domain name from tblADDomains to the combo box, skipping names already
    ''' listed. It returns True even when the store cannot be opened or an error is logged. With
    ''' ABForced, both cached tables are zapped with an empty filter first, so the HasData check
    ''' below can trigger LoadADDomainList to refill them.
    ''' </summary>
    Public Shared Function GetDomainsComboAD(ByRef cboReference As System.Windows.Forms.ComboBox, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
        On Error GoTo L1

        Dim Info_ADOSource As Object = Nothing
        Dim Info_RR As Object = Nothing
        Dim Info_SourceOpened As Boolean = False
        Dim Info_RROpened As Boolean = False
        Dim DBName As Object = String.Empty
        GetDomainsComboAD = True

        If ABForced Then
            If BackEndDatabase = DatabaseOption.MDB Then
                mGlob.Zap("tblADDomains", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
                mGlob.Zap("tblADServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                mGlob.ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                mGlob.ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityManager-" & My.Computer.Name, "")
            End If
        End If

        If BackEndDatabase = DatabaseOption.SQL Then
            DBName = "MainDB"
        End If

        Dim MainWHR As String = "Select * from [" & DBName & "tblADDomains]"

        Dim TempTabName As String = IIf(BackEndDatabase = DatabaseOption.MDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)

        ' An empty domain table is refilled before it is read, so the combo is not left empty
        ' merely because the cache was cleared.
        If mGlob.HasData(MainWHR, TempTabName) = False Then
            LoadADDomainList()
        End If

        If BackEndDatabase = DatabaseOption.MDB Then
            Info_ADOSource = CreateObject("ADODB.Connection")
            Info_RR = CreateObject("ADODB.Recordset")
            Info_SourceOpened = mGlob.OpenConnection(Info_ADOSource, mGlob.CurrentPath("NTFSManagerMain.lst", True))
        ElseIf BackEndDatabase = DatabaseOption.SQL Then
            Info_SourceOpened = mGlob.OpenDBConnectionEx(Info_ADOSource, "NTFSSecurityManager-" & My.Computer.Name)
        End If
        If Info_SourceOpened = True Then
            If BackEndDatabase = DatabaseOption.MDB Then
                ' A forward-only, read-only cursor is enough for one pass. The Contains test below
                ' also skips names added to the combo by earlier calls.
                Info_RROpened = mGlob.OpenRecordSet(Info_RR, "Select distinct * from tblADDomains", Info_ADOSource, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                Info_RROpened = mGlob.OpenRecordsetEx(Info_ADOSource, Info_RR, "Select distinct * from [" & DBName & "tblADDomains]")
            End If
            If Info_RROpened = True Then
                Do While Not Info_RR.EOF
                    If cboReference.Items.Contains(Info_RR("Domain Name").Value) = False Then
                        cboReference.Items.Add(Info_RR("Domain Name").Value)
                    End If
                    Info_RR.MoveNext()
                Loop
            End If
        End If

' Runs after normal completion and after an error, closing the recordset and connection in the
' matching style for the back end.
L0:
        If BackEndDatabase = DatabaseOption.MDB Then
            mGlob.CloseRecordset(Info_RR, True)
        Else
            mGlob.CloseRecordsetEx(Info_RR)
        End If

        If BackEndDatabase = DatabaseOption.MDB Then
            mGlob.CloseConnection(Info_ADOSource)
        Else
            mGlob.CloseDBConnectionEx(Info_ADOSource)
        End If

        Exit Function

L1:
        ' Resume L0 clears the error and closes the store objects; the function still returns the
        ' True set at the start.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-mGlob", "GetDomainsComboAD")
        Resume L0

    End Function

End Class
