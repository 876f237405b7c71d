' Keeps the forest connection manager's per-domain-controller profiles in two shared DataTables,
' both keyed on "DC Name". ForestConnectionTable holds each entry's option, logon-context flag,
' user name, saved-credential flag and status. ForestTempProfileTable holds user name and password
' for entries whose credentials were not saved. Saving a connection row also writes a temp
' credential row when the saved flag is False, and the lookups read both tables through the
' primary key. Connected entries are walked to fetch a password, bind to each forest through its
' domain controller, and insert each domain's NetBIOS name and forest name into the domains table
' of the MDB or SQL back end, skipping names already present. Every method catches its exceptions
' and writes them to the log instead of raising them.
Imports Microsoft.Win32
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Drawing.Printing
Imports System.runtime.Serialization
Imports System.Drawing
Imports System.Data.OleDb


Imports System.Net.Sockets

Imports System.Security.Permissions
Imports System.DirectoryServices

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.DateAndTime
Imports Pelvera.Common
Imports Pelvera.Common.Utilities

Imports System.Windows.Forms
Imports Pelvera.Windows.Application
Imports System.Security.Cryptography
Imports Pelvera.Windows.Management


Partial Public Class ADConnectionManager

#Region "Connection Variables"

#End Region

#Region "Forest Connection Manager"


    ''' <summary>
    ''' Drops the temp credential row for one DC name, for example when an entry no longer needs a
    ''' held password. Nothing happens when the table is Nothing or empty. Rows.Remove takes the row
    ''' out of the collection at once, so no AcceptChanges call is needed afterwards.
    ''' </summary>
    Public Shared Sub RemoveEntryFromForestTempTable(ByVal DomainName As String)
        Try
            Dim objDatarowcoll As DataRow()
            Dim objDatarow As DataRow
            Dim blnSaveTempProfile As Boolean = True
            If Not ForestTempProfileTable Is Nothing Then
                If ForestTempProfileTable.Rows.Count > 0 Then
                    ' Rows.Contains throws when the table has no primary key, so the key is set
                    ' again before the lookup. Because DataTable comparisons ignore case by
                    ' default, "dc1" matches a stored "DC1".
                    ForestTempProfileTable.PrimaryKey = New DataColumn() {ForestTempProfileTable.Columns("DC Name")}
                    If ForestTempProfileTable.Rows.Contains(DomainName) Then
                        objDatarowcoll = Nothing
                        ' Contains has already shown that a row exists. The Select filter then
                        ' gathers the matching rows, and the loop removes them.
                        objDatarowcoll = ForestTempProfileTable.Select("[DC Name]=" & Quotes(DomainName))
                        For Each objDatarow In objDatarowcoll
                            ForestTempProfileTable.Rows.Remove(objDatarow)
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ' The error is logged and swallowed, so the caller gets no signal that the removal
            ' failed.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveEntryFromForestTempTable")
        End Try
    End Sub


    ''' <summary>
    ''' Save Current Credentials of Connection Made with Blnk Domain
    ''' </summary>
    ''' <param name="DomainName"></param>
    ''' <param name="Username"></param>
    ''' <param name="Password"></param>
    ''' <remarks></remarks>
    Public Shared Function SaveInForestConnectionTable(ByVal parent As Windows.Forms.IWin32Window, ByVal DomainName As String, ByVal OptionSelected As Integer, ByVal IsLogonContext As Boolean, ByVal Username As String, ByVal IsSaveAplet As Boolean, ByVal Status As String, ByVal password As String, Optional ByVal IsEditMode As Boolean = False) As Boolean
        ' Becomes the return value: True when a row was written, False when the user declined to
        ' overwrite an existing profile. If an exception is thrown, the function falls through the
        ' Catch and returns the Boolean default, False.
        Dim blnSaveConectionTable As Boolean = True
        Try
            Dim RW, Row, drow As DataRow
            Dim objDatarowcoll As DataRow()
            Dim drowfound As DataRow
            ' An empty table needs no duplicate check, so the new row is added directly. Its
            ' schema is built first if the table has no columns yet.
            If ForestConnectionTable.Rows.Count <= 0 Then
                If ForestConnectionTable.Columns.Count = 0 Then
                    With ForestConnectionTable
                        .Columns.Add("DC Name", System.Type.GetType("System.String"))
                        ' The key is set as soon as "DC Name" exists, so later Contains and Find
                        ' calls work. Adding a second row with the same DC name throws a
                        ' ConstraintException.
                        .PrimaryKey = New DataColumn() {.Columns("DC Name")}
                        .Columns.Add("Option Selected", System.Type.GetType("System.Int32"))
                        .Columns.Add("Is LogonContext", System.Type.GetType("System.Boolean"))
                        .Columns.Add("User Name", System.Type.GetType("System.String"))
                        .Columns.Add("Is Credential Saved", System.Type.GetType("System.Boolean"))
                        .Columns.Add("Connection Status", System.Type.GetType("System.String"))
                    End With
                End If
                Row = ForestConnectionTable.NewRow
                Row("DC Name") = DomainName
                Row("Option Selected") = OptionSelected
                Row("Is LogonContext") = IsLogonContext
                Row("User Name") = Username
                Row("Is Credential Saved") = IsSaveAplet
                Row("Connection Status") = Status
                ForestConnectionTable.Rows.Add(Row)
                Row = Nothing
                ' The connection table never holds the password. When the user chose not to save
                ' credentials (IsSaveAplet False), the password goes to the temp table so later
                ' lookups can still find it by DC name.
                If Not IsSaveAplet Then
                    SaveInForestTempTable(DomainName, Username, password, IsLogonContext)
                End If
            Else
                ' The table may have been filled without a key, for example by loading it, so the
                ' key is set again before Contains.
                ForestConnectionTable.PrimaryKey = New DataColumn() {ForestConnectionTable.Columns("DC Name")}
                If ForestConnectionTable.Rows.Contains(DomainName) Then
                    ' In edit mode an existing row is replaced without asking. Otherwise the user
                    ' decides whether to overwrite.
                    If IsEditMode Then
                        objDatarowcoll = Nothing
                        objDatarowcoll = ForestConnectionTable.Select("[DC Name]=" & Quotes(DomainName))
                        For Each drowfound In objDatarowcoll
                            ForestConnectionTable.Rows.Remove(drowfound)
                        Next
                    Else
                        ' Answering No leaves the existing row untouched and makes the function
                        ' return False. Answering Yes removes the old row first, so the re-add
                        ' below does not break the primary key. Example: "DC1" exists, the user
                        ' answers Yes, the old row is removed, the new row is appended and True is
                        ' returned.
                        If System.Windows.Forms.MessageBox.Show(parent, "The profile already exist. Do you want to update it?", "NTFS Security Manager", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Information) = DialogResult.No Then
                            blnSaveConectionTable = False
                        Else
                            objDatarowcoll = Nothing
                            objDatarowcoll = ForestConnectionTable.Select("[DC Name]=" & Quotes(DomainName))
                            For Each drow In objDatarowcoll
                                ForestConnectionTable.Rows.Remove(drow)
                            Next
                        End If
                    End If
                End If
                ' The replacement row is appended at the end of the table, so an updated entry
                ' moves to the last position in row order.
                If blnSaveConectionTable Then
                    RW = ForestConnectionTable.NewRow
                    RW("DC Name") = DomainName
                    RW("Option Selected") = OptionSelected
                    RW("Is LogonContext") = IsLogonContext
                    RW("User Name") = Username
                    RW("Is Credential Saved") = IsSaveAplet
                    RW("Connection Status") = Status
                    ForestConnectionTable.Rows.Add(RW)
                    RW = Nothing
                    ' This branch matches the empty-table branch. Any existing temp row for the DC
                    ' is replaced inside SaveInForestTempTable.
                    If Not IsSaveAplet Then
                        SaveInForestTempTable(DomainName, Username, password, IsLogonContext)
                    End If
                End If
            End If
            ' Marks every row unchanged, so the table keeps no pending-change state for later code
            ' to rely on.
            ForestConnectionTable.AcceptChanges()
            Return blnSaveConectionTable
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveInForestConnectionTable")
        End Try
    End Function

    ''' <summary>
    ''' Save Entries in Temp table for those user chooses not save password option
    ''' </summary>
    ''' <param name="DcName"></param>
    ''' <param name="Username"></param>
    ''' <param name="strpassword"></param>
    ''' <param name="IsLocal"></param>
    ''' <remarks></remarks>
    Public Shared Sub SaveInForestTempTable(ByVal DcName As String, ByVal Username As String, ByVal strpassword As String, ByVal IsLocal As Boolean)
        ' Upserts one temp credential row per DC name. Column order is DC Name, User Name,
        ' Password, IsLocal, and FindCredentialsofForestConnectionManager reads the password by
        ' ordinal 2. Reordering these columns would therefore break that lookup.
        Try
            Dim row As DataRow
            Dim blnSaveTempProfile As Boolean
            Dim objDatarow As DataRow
            Dim objDatarowcoll As DataRow()
            Dim objDatarowfound As DataRow
            ' With no rows yet, the schema is created if missing and the row is added without a
            ' duplicate check.
            If ForestTempProfileTable.Rows.Count <= 0 Then
                If ForestTempProfileTable.Columns.Count <= 0 Then
                    With ForestTempProfileTable
                        .Columns.Add("DC Name", System.Type.GetType("System.String"))
                        .PrimaryKey = New DataColumn() {.Columns("DC Name")}
                        .Columns.Add("User Name", System.Type.GetType("System.String"))
                        .Columns.Add("Password", System.Type.GetType("System.String"))
                        ' IsLocal is typed String, so the Boolean argument is stored as its text
                        ' form, "True" or "False".
                        .Columns.Add("IsLocal", System.Type.GetType("System.String"))
                    End With
                End If
                row = ForestTempProfileTable.NewRow
                row("DC Name") = DcName
                row("User Name") = Username
                row("Password") = strpassword

                row("IsLocal") = IsLocal
                ForestTempProfileTable.Rows.Add(row)
                row = Nothing
            Else
                blnSaveTempProfile = True
                ' The key is set again so that Contains works even if the table was built
                ' elsewhere without one.
                ForestTempProfileTable.PrimaryKey = New DataColumn() {ForestTempProfileTable.Columns("DC Name")}
                ' An existing row for the same DC is removed first. The new row then replaces it
                ' instead of raising a ConstraintException.
                If ForestTempProfileTable.Rows.Contains(DcName) Then
                    objDatarowcoll = Nothing
                    objDatarowcoll = ForestTempProfileTable.Select("[DC Name]=" & Quotes(DcName))
                    For Each objDatarowfound In objDatarowcoll
                        ForestTempProfileTable.Rows.Remove(objDatarowfound)
                    Next
                End If
                If blnSaveTempProfile Then
                    objDatarow = ForestTempProfileTable.NewRow
                    objDatarow("DC Name") = DcName
                    objDatarow("Password") = strpassword
                    objDatarow("User Name") = Username
                    objDatarow("IsLocal") = IsLocal
                    ForestTempProfileTable.Rows.Add(objDatarow)
                    objDatarow = Nothing
                End If
            End If
            ' Commits the add and remove operations so the table carries no row-state history.
            ForestTempProfileTable.AcceptChanges()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveInForestTempTable")
        End Try
    End Sub

    ''' <summary>
    ''' Find the Logon context of the corresponding DC name
    ''' </summary>
    ''' <param name="strDcName"></param>
    ''' <param name="blnIsLocal"></param>
    ''' <remarks></remarks>
    Public Shared Sub FindLogonContextFromForestConnectionTable(ByVal strDcName As String, ByRef blnIsLocal As Boolean)
        ' Writes the stored "Is LogonContext" value into blnIsLocal. The ByRef argument keeps
        ' whatever value the caller passed when the DC name is empty, the table is empty, or no
        ' row matches.
        Try
            If Not String.IsNullOrEmpty(strDcName) Then
                If ForestConnectionTable.Rows.Count > 0 Then
                    ' Rows.Find returns Nothing when no key matches, and IndexOf(Nothing) gives
                    ' -1, so the check below catches a miss. Find needs a primary key; without one
                    ' it throws, and the exception is logged with blnIsLocal left unchanged.
                    Dim row As Integer = ForestConnectionTable.Rows.IndexOf(ForestConnectionTable.Rows.Find(strDcName))
                    If row > -1 Then
                        ' The object from the cell is converted implicitly to Boolean.
                        blnIsLocal = ForestConnectionTable.Rows(row)("Is LogonContext")
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindLogonContextFromForestConnectionTable")
        End Try
    End Sub


    ''' <summary>
    ''' Get the Credentials of the Corresponding DC name
    ''' </summary>
    ''' <param name="strDcName"></param>
    ''' <param name="strUserName"></param>
    ''' <param name="strPassword"></param>
    ''' <remarks></remarks>
    Public Shared Sub FindCredentialsofForestConnectionManager(ByVal strDcName As String, ByVal strUserName As String, ByRef strPassword As String)
        ' Fills strPassword from the profile store when a profile exists for the user name.
        ' Otherwise it falls back to the temp table, keyed by DC name, so strDcName matters only
        ' in that fallback. When neither source has an entry, strPassword keeps its incoming
        ' value.
        Try
            If ProfileManagment.IsProfileExists(strUserName) Then
                strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
            ElseIf (ForestTempProfileTable.Rows.Count > 0) Then
                If ForestTempProfileTable.Rows.Contains(strDcName) Then
                    Dim objTableRow As DataRow = ForestTempProfileTable.Rows.Find(strDcName)
                    If Not (objTableRow Is Nothing) Then
                        ' Ordinal 2 is the Password column, in the order SaveInForestTempTable
                        ' creates the columns.
                        strPassword = objTableRow(2).ToString
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindCredentialsofForestConnectionManager")
        End Try
    End Sub


    ''' <summary>
    ''' Adds the domains of the forest the current process belongs to, with no explicit domain
    ''' controller or credentials, to the back-end domains table. Names already stored are skipped.
    ''' </summary>
    Public Sub LoadADDomainListFromConnectedEntries()
        Dim ado As New DirectoryServices.DirectoryEntry
        Dim ADOCon, ADORs As Object
        Dim rc As Boolean
        Dim strDomainName As String = String.Empty

        ADOCon = Nothing
        ADORs = Nothing
        rc = False

        Try
            ' The MDB back end goes through late-bound ADODB COM objects created here. The SQL
            ' back end opens its connection through OpenDBConnectionEx with a name built from the
            ' machine name.
            If BackEndDatabase = DatabaseOption.MDB Then

                ADOCon = CreateObject("ADODB.Connection")
                ADORs = CreateObject("ADODB.Recordset")
                rc = OpenConnection(ADOCon, CurrentPath("NTFSManagerMain.lst", True))

            ElseIf BackEndDatabase = DatabaseOption.SQL Then

                rc = OpenDBConnectionEx(ADOCon, "NTFSSecurityManager-" & My.Computer.Name)

            End If

            If rc Then
                Dim Rd As Boolean = False
                If BackEndDatabase = DatabaseOption.MDB Then
                    ' The "where 1=2" filter returns no rows. The recordset is opened only for its
                    ' schema, so that AddNew can append rows to the table.
                    Rd = OpenRecordSet(ADORs, "select * from [tblADDomains] where 1=2", ADOCon, cursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
                ElseIf BackEndDatabase = DatabaseOption.SQL Then
                    Rd = OpenRecordsetEx(ADOCon, ADORs, "select * from [MainDBtblADDomains] where 1=2")
                End If
                If Rd Then
                    Dim objForest As DirectoryServices.ActiveDirectory.Forest = DirectoryServices.ActiveDirectory.Forest.GetCurrentForest()
                    Dim objCollection As DirectoryServices.ActiveDirectory.DomainCollection = objForest.Domains
                    For Each objdomain As DirectoryServices.ActiveDirectory.Domain In objCollection
                        strDomainName = String.Empty
                        ' Passing empty DC and credential arguments makes the NetBIOS lookup use
                        ' the current context, the same way the forest was obtained.
                        strDomainName = GetNetBiosDomainName(objdomain.Name.ToString, String.Empty, String.Empty, String.Empty, Nothing)

                        Dim strQuery As String
                        If BackEndDatabase = DatabaseOption.MDB Then
                            strQuery = "Select * from [tblADDomains] where [Domain Name]=" & Quotes(strDomainName)
                        Else
                            strQuery = "Select * from [MainDBtblADDomains] where [Domain Name]=" & Quotes(strDomainName)
                        End If
                        ' HasData runs a separate query to skip domains already in the table. IIf
                        ' evaluates both branches, so CurrentPath is called even for the SQL back
                        ' end.
                        If Not HasData(strQuery, IIf(BackEndDatabase = DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) Then
                            ' An empty NetBIOS name, meaning the lookup produced nothing, is not
                            ' inserted.
                            If Not String.IsNullOrEmpty(strDomainName) Then
                                ADORs.Addnew()
                                ADORs("Domain Name") = strDomainName
                                ADORs("Forest Name") = objdomain.Name.ToString()
                                ADORs.Update()
                            End If
                        End If

                    Next

                End If
                ' The recordset is closed only inside the connection-opened branch, using the
                ' close routine that matches the back end.
                If BackEndDatabase = DatabaseOption.MDB Then

                    CloseRecordset(ADORs, True)

                Else

                    CloseRecordsetEx(ADORs)

                End If
            End If
            If BackEndDatabase = DatabaseOption.MDB Then

                CloseConnection(ADOCon)

            Else

                CloseDBConnectionEx(ADOCon)

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadADDomainListFromConnectedEntries")
        Finally
            ' The Finally block only drops the late-bound references. Closing is done inside the
            ' Try block.
            If Not ADOCon Is Nothing Then
                ADOCon = Nothing
            End If
            If Not ADORs Is Nothing Then
                ADORs = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' This Api will get all the ForestName list which is 'connected status' so we will get the domain list 
    ''' from each of the connected forest
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub GetConnectedForestEntries()
        ' Goes through every row of ForestConnectionTable. For each row marked "Connected" that
        ' yields both a user name and a password, it adds that forest's domains to the back-end
        ' table without clearing it first.
        Dim blnIsLocal As Boolean = False
        Dim strDCName As String = String.Empty
        Dim strConnectionStatus As String = String.Empty
        Try

            If ForestConnectionTable.Rows.Count > 0 Then

                For Each DataRowSelected As DataRow In ForestConnectionTable.Rows
                    If Not DataRowSelected Is Nothing Then
                        ' Column ordinals follow the schema built in SaveInForestConnectionTable:
                        ' 0 DC Name, 2 Is LogonContext, 3 User Name, 5 Connection Status. The user
                        ' name goes into the shared ForestEnumUserName field, so after the loop
                        ' that field and ForestEnumPassword hold the last processed row's values.
                        ' ConnectToForest reads those same fields.
                        ForestEnumUserName = DataRowSelected(3).ToString()
                        strConnectionStatus = DataRowSelected(5).ToString()
                        ' The cell's text is either "True" or "False", and CBool turns it back
                        ' into a Boolean.
                        blnIsLocal = CBool(DataRowSelected(2).ToString())
                        strDCName = DataRowSelected(0).ToString()
                        ' The password is cleared for each row so that a password found for an
                        ' earlier row is never reused when this row's lookup finds nothing.
                        ForestEnumPassword = String.Empty
                        ' The match is ordinal and case-sensitive on exactly "Connected", while
                        ' IsDomainControlerConnected ignores case.
                        If String.Equals(strConnectionStatus, "Connected") Then
                            FindCredentialsofForestConnectionManager(strDCName, ForestEnumUserName, ForestEnumPassword)
                            ' A row with no recoverable password is skipped, even when it uses the
                            ' logon context.
                            If Not String.IsNullOrEmpty(ForestEnumUserName) AndAlso Not String.IsNullOrEmpty(ForestEnumPassword) Then
                                GetADDomainListForConnectedEntries(False, blnIsLocal, strDCName, ForestEnumUserName, ForestEnumPassword)
                            End If

                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetConnectedForestEntries")
        End Try
    End Sub

    ''' <summary>
    ''' Forest Connection Manager--Creating binding for the users choosen DC name
    ''' </summary>
    ''' <param name="blnCleanUp"></param>
    ''' <param name="blnIsLocalConnection"></param>
    ''' <param name="strDcName"></param>
    ''' <param name="UserName"></param>
    ''' <param name="Password"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetADDomainListForConnectedEntries(ByVal blnCleanUp As Boolean, ByVal blnIsLocalConnection As Boolean, ByVal strDcName As String, ByVal UserName As String, ByVal Password As String)
        ' Binds to the forest reached through strDcName, or to the current forest when strDcName
        ' is empty. It then inserts each domain's NetBIOS name and forest name into the back-end
        ' domains table, skipping names already present.
        Dim ado As New DirectoryServices.DirectoryEntry
        Dim ADOCon, ADORs As Object
        Dim rc As Boolean
        Dim strDomainName As String = String.Empty
        Dim strSearchQuery As String = String.Empty

        ADOCon = Nothing
        ADORs = Nothing
        rc = False

        Try
            ' When blnCleanUp is True, the domains table is passed to Zap or ZapSQLTable with an
            ' empty condition before any forest is read.
            If blnCleanUp Then
                If BackEndDatabase = DatabaseOption.MDB Then
                    Zap("tblADDomains", CurrentPath("NTFSManagerMain.lst", True), "")
                Else

                    ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                End If
            End If
            If BackEndDatabase = DatabaseOption.MDB Then

                ADOCon = CreateObject("ADODB.Connection")

                ADORs = CreateObject("ADODB.Recordset")

                rc = OpenConnection(ADOCon, CurrentPath("NTFSManagerMain.lst", True))

            ElseIf BackEndDatabase = DatabaseOption.SQL Then

                rc = OpenDBConnectionEx(ADOCon, "NTFSSecurityManager-" & My.Computer.Name)

            End If

            If rc Then
                Dim Rd As Boolean = False
                If BackEndDatabase = DatabaseOption.MDB Then
                    ' Opening with "where 1=2" returns an empty recordset whose schema AddNew uses
                    ' below.
                    Rd = OpenRecordSet(ADORs, "Select * from [tblADDomains] where 1=2", ADOCon, cursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
                ElseIf BackEndDatabase = DatabaseOption.SQL Then
                    Rd = OpenRecordsetEx(ADOCon, ADORs, "Select * from [MainDBtblADDomains] where 1=2")
                End If
                If Rd Then

                    Dim objForest As DirectoryServices.ActiveDirectory.Forest
                    ' With a DC name, the forest is reached through that server. Without one, the
                    ' current forest is used.
                    If Not String.IsNullOrEmpty(strDcName) Then
                        'Binding is created to the Dc name selected by user.
                        Dim objDirectoryContext As DirectoryServices.ActiveDirectory.DirectoryContext
                        'If the connection is remote then get the forest using the entered user name and Password
                        If Not blnIsLocalConnection AndAlso Not String.IsNullOrEmpty(UserName) AndAlso Not String.IsNullOrEmpty(Password) Then
                            objDirectoryContext = New DirectoryServices.ActiveDirectory.DirectoryContext(DirectoryServices.ActiveDirectory.DirectoryContextType.DirectoryServer,
                                                                                                                                        strDcName, UserName, Password)
                        Else
                            objDirectoryContext = New DirectoryServices.ActiveDirectory.DirectoryContext(DirectoryServices.ActiveDirectory.DirectoryContextType.DirectoryServer,
                                                                                                                                             strDcName)

                        End If
                        ' GetForest throws when the server cannot be contacted or the credentials
                        ' are rejected. The exception is logged in the Catch block and nothing is
                        ' inserted.
                        objForest = DirectoryServices.ActiveDirectory.Forest.GetForest(objDirectoryContext)
                    Else
                        objForest = DirectoryServices.ActiveDirectory.Forest.GetCurrentForest()
                    End If

                    Dim objCollection As DirectoryServices.ActiveDirectory.DomainCollection = objForest.Domains

                    For Each objdomain As DirectoryServices.ActiveDirectory.Domain In objCollection
                        strDomainName = String.Empty
                        Dim strTableName, strCondition As String
                        strTableName = String.Empty
                        strCondition = String.Empty
                        ' The DC name and credentials are passed on, so the NetBIOS lookup binds
                        ' the same way the forest did.
                        strDomainName = GetNetBiosDomainName(objdomain.Name.ToString, strDcName, UserName, Password, Nothing)
                        If BackEndDatabase = DatabaseOption.MDB Then
                            strTableName = "[tblADDomains]"
                            strCondition = "[Domain Name]=" & Quotes(strDomainName.ToUpper)
                            ' The duplicate check compares against the upper-cased name, while the
                            ' row inserted below stores strDomainName as returned. For example,
                            ' "corp" is looked up as 'CORP' but stored as "corp".
                            strSearchQuery = "Select distinct [Domain Name] from [tblADDomains] where [Domain Name]=" & Quotes(strDomainName.ToUpper)
                        Else
                            strTableName = "[MainDBtblADDomains]"
                            strSearchQuery = "Select distinct [Domain Name] from [MainDBtblADDomains] where [Domain Name]=" & Quotes(strDomainName.ToUpper)
                            strCondition = "[Domain Name]=" & Quotes(strDomainName.ToUpper)
                        End If

                        ' HasData opens its own connection to the same back end to run the query.
                        ' Only names it reports as absent are appended through ADORs.
                        If Not HasData(strSearchQuery, IIf(BackEndDatabase = DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) Then

                            If Not String.IsNullOrEmpty(strDomainName) Then
                                ADORs.Addnew()
                                ADORs("Domain Name") = strDomainName
                                ADORs("Forest Name") = objdomain.Name.ToString
                                ADORs.Update()
                            End If

                        End If

                    Next

                End If
                ' Each back end closes its recordset with its own routine, and only after a
                ' successful connection.
                If BackEndDatabase = DatabaseOption.MDB Then

                    CloseRecordset(ADORs, True)

                Else

                    CloseRecordsetEx(ADORs)

                End If
            End If
            If BackEndDatabase = DatabaseOption.MDB Then

                CloseConnection(ADOCon)

            Else

                CloseDBConnectionEx(ADOCon)

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetADDomainListForConnectedEntries")
        Finally
            ' The Finally block only releases the references. The connection is closed in the Try
            ' block on the normal path.
            If Not ADOCon Is Nothing Then
                ADOCon = Nothing
            End If
            If Not ADORs Is Nothing Then
                ADORs = Nothing
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Find whether Domain control is connected.
    ''' </summary>
    ''' <param name="strDCName"></param>
    ''' <param name="strUserName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsDomainControlerConnected(ByVal strDCName As String, ByRef strUserName As String) As Boolean
        ' Returns True only when the row for strDCName has the status "Connected", compared
        ' without regard to case. In that case it also copies the row's user name into
        ' strUserName. In every other case strUserName is untouched and the result is False,
        ' including when an exception such as a missing primary key or a DBNull cell is logged.
        Try
            Dim blnIsConnected As Boolean = False
            If Not String.IsNullOrEmpty(strDCName) Then
                If ForestConnectionTable.Rows.Count > 0 Then
                    ' Find returns Nothing on a miss, and IndexOf turns that into -1.
                    Dim row As Integer = ForestConnectionTable.Rows.IndexOf(ForestConnectionTable.Rows.Find(strDCName))
                    If row > -1 Then
                        If String.Equals(ForestConnectionTable.Rows(row)("Connection Status"), "Connected", StringComparison.InvariantCultureIgnoreCase) Then
                            blnIsConnected = True
                            strUserName = ForestConnectionTable.Rows(row)("User Name")
                        End If
                    End If
                End If
            End If
            Return blnIsConnected
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsDomainControlerConnected")
        End Try
    End Function

    ''' <summary>
    ''' Enumerate the domain of the connected forest
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function EnumerateDomainsInForest_temp() As Boolean
        ' Shows frmForestManager modally, then walks the connected entries no matter how the
        ' dialog was closed, and returns True. On an exception the result is the Boolean default,
        ' False.
        Try
            'This function calls the form named frmForestManager for choosing the list of domains to be added from the connected entries
            Dim objForestManager As New frmForestManager
            objForestManager.ShowDialog()
            ' Runs after the dialog closes, so any connection statuses changed in the form are
            ' already in ForestConnectionTable when the rows are walked.
            GetConnectedForestEntries()
            objForestManager = Nothing
            Return True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateDomainsInForest")
        End Try
    End Function
    ''' <summary>
    ''' Enumerate the domain of the connected forest
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function EnumerateDomainsInForest() As Boolean
        ' Shows frmAddDomainsFromForest modally and returns True only when it closes with OK.
        ' Cancel, other results and exceptions all give False.
        Try
            Dim rc As Boolean = False
            'This function calls the form named frmAddDomainsFromForest for choosing the list of domains to be added from the connected entries
            Dim objForestManager As New frmAddDomainsFromForest
            If objForestManager.ShowDialog = Windows.Forms.DialogResult.OK Then
                rc = True
            End If
            objForestManager = Nothing
            Return rc
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateDomainsInForest")
        End Try
    End Function

    ''' <summary>
    ''' used for Connect through Forest Connection Manager
    ''' </summary>
    ''' <param name="strDCName"></param>
    ''' <param name="IsLocal"></param>
    ''' <remarks></remarks>
    Public Shared Sub ConnectToForest(ByVal strDCName As String, ByVal IsLocal As Boolean, ByVal parent As Windows.Forms.IWin32Window, ByVal dgConnectEntries As DataGridView)
        ' Binds to strDCName using the shared ForestEnumUserName and ForestEnumPassword fields as
        ' credentials. Those fields must already be set, for example by the form or by
        ' GetConnectedForestEntries.
        Try
            If MakeForestBinding(strDCName, ForestEnumUserName, ForestEnumPassword, IsLocal, parent) Then
                ' The grid must have a selected row. With none, SelectedRows(0) throws, the
                ' exception is logged, and the following steps are skipped.
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Connected"
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Color.Green
                ' After a successful binding, the credentials go into the temp table whatever the
                ' saved-credential flag of the entry is. The connection row's status is then set
                ' to "Connected", which is the status GetConnectedForestEntries looks for.
                SaveInForestTempTable(strDCName, ForestEnumUserName, ForestEnumPassword, IsLocal)
                UpdateForestConnectionTable(strDCName, "Connected")
            Else
                ' On failure only the grid cell changes. ForestConnectionTable keeps its previous
                ' status.
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Not Connected"
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Color.Red
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToForest")
        End Try
    End Sub

#End Region

End Class
