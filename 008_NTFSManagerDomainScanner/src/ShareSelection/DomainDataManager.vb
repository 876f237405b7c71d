' Keeps a local cache of domains and their computers in an Access (Jet) database or a SQL back
' end, and fills it from live domain enumeration only when the cached table has no matching rows.
' Every data method checks ADConnectionManager.BackEndDatabase to choose between the Jet helpers
' in this class (OpenConnection, OpenRecordSet, CloseRecordset, CloseConnection) and the Ex
' helpers, and to choose the table names. The callers GetComputerList, GetDomainList and
' GetDomainListAD test the cache with GetRecordCount and, when it reports zero, enumerate and
' write rows through SaveComputerList or SaveDomainList. The Profile setters must be called before
' the methods that use those objects, and errors are logged to ErrorLogFileName under the
' "Utility" section. Name and IP lookups go through one lazily created PingUtil kept in a field.
Imports System
Imports System.DirectoryServices
Imports Microsoft.VisualBasic
Imports NTFSManagerCommon
Imports NTFSManagerDomainScanner
Imports NTFSManagerUtilityLib
Imports System.Windows.Forms
Imports System.Data.OleDb

Namespace ShareSelection
Friend Class DomainDataManager
    ''' <summary>
    ''' Section name passed to WriteToLogFile and WriteToLog for every error this class logs.
    ''' </summary>
    Const LogFileSection = "Utility"
    ''' <summary>
    ''' When ISEmpty reports this empty, the error handlers skip logging and only return their
    ''' failure values.
    ''' </summary>
    Private mErrorInfoLogFileName As String
    Private mAppPath As String
    Private mProfileObj As ScanProfile
    Private mUserProfileobj As UserProfile
    ''' <summary>
    ''' Shared by LookupIPAddress and GetComputerDomainName; created on first use and cleared by the
    ''' constructor.
    ''' </summary>
    Dim objUtilObj As NTFSManagerUtilityLib.PingUtil

    ''' <summary>
    ''' Needed before GetComputerList, GetDomainList or GetDomainListAD, which call into this object
    ''' without checking it for Nothing.
    ''' </summary>
    Public WriteOnly Property ProfileObject() As ScanProfile
        Set(ByVal Value As ScanProfile)
            mProfileObj = Value
        End Set
    End Property
    ''' <summary>
    ''' Needed before GetComputerListForUserProfile, the only method that reads it.
    ''' </summary>
    Public WriteOnly Property UserProfileObject() As UserProfile
        Set(ByVal Value As UserProfile)
            mUserProfileobj = Value
        End Set
    End Property

    Public Property ErrorLogFileName() As String
        Get
            ErrorLogFileName = mErrorInfoLogFileName
        End Get
        Set(ByVal Value As String)
            mErrorInfoLogFileName = Value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            AppPath = mAppPath
        End Get
        Set(ByVal Value As String)
            mAppPath = Value
        End Set
    End Property
    ''' <summary>
    ''' Counts the server rows whose domain and host both match, and answers True only for a count
    ''' above zero. GetRecordCount returns -1 on its own errors, so a failed query also gives False.
    ''' </summary>
    Function IsDomainMember(ByVal strDatabaseName As String, ByVal strDomainName As String, ByVal strHostName As String) As Boolean
        On Error GoTo ErrOut
        ' GetRecordCount returns Integer; a count too large for Short raises a conversion error,
        ' which ErrOut turns into False.
        Dim intResult As Short
        Dim strCondition As String
        Dim strTableName As String = String.Empty
        IsDomainMember = False
        ' The finished condition reads "[Domain Name]=" plus Quotes(domain), then " AND [Host
        ' Name]=" plus Quotes(host).
        strCondition = "[Domain Name]=" & Quotes(strDomainName) & " AND [Host Name]=" & Quotes(strHostName)

        ' The Jet database uses plain table names; the other back end uses the same names with the
        ' SCPRCOMP prefix.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            strTableName = "[tblServers]"
        Else
            strTableName = "[SCPRCOMPtblServers]"
        End If
        intResult = GetRecordCount(strTableName, strDatabaseName, strCondition)
        If intResult > 0 Then
            IsDomainMember = True
        End If
ExitHere:
        Exit Function
ErrOut:
        If Not ISEmpty(mErrorInfoLogFileName) Then

            WriteToLogFile(mErrorInfoLogFileName, Err.Number, Err.Description, LogFileSection, "IsDomainMember")
        End If
        IsDomainMember = False
        Resume ExitHere
    End Function

    ''' <summary>
    ''' Returns the row count of a table, optionally filtered by a SQL condition; 0 when the query
    ''' yields no row, and -1 when any step raises an error. It opens and closes its own connection,
    ''' so callers pass only the database name.
    ''' </summary>
    Function GetRecordCount(ByVal strTableName As String, ByVal strDatabase As String, Optional ByVal strCondition As String = "") As Integer
        On Error GoTo ErrOut
        Dim blnResult As Boolean
        Dim RecordCount As Integer
        Dim objConnection, objRecordSet As Object
        objConnection = Nothing
        objRecordSet = Nothing
        blnResult = False
        GetRecordCount = 0

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            blnResult = OpenConnection(objConnection, strDatabase)
        Else
            blnResult = OpenDBConnectionEx(objConnection, strDatabase)
        End If

        If blnResult Then
            ' For table "[tblServers]" and a condition, the query is "Select count(*) as Field1
            ' from [tblServers] Where " plus the condition; with an empty condition the Where
            ' clause is left off and every row is counted.
            objRecordSet = objConnection.Execute("Select count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))
            If Not (objRecordSet Is Nothing) Then
                ' A nonzero State means the recordset opened, since a closed ADO recordset reports
                ' 0.
                If objRecordSet.State Then
                    If Not objRecordSet.EOF Then
                        RecordCount = objRecordSet("Field1").Value
                    End If
                    ' The recordset and connection are closed here on the normal path; the Jet
                    ' closers set the references to Nothing, so the guarded closes under ExitHere
                    ' skip them.
                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRecordSet)
                    Else
                        CloseRecordsetEx(objRecordSet)
                    End If
                End If
            End If
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
' Reached on both the normal and the error path, so this block releases whatever the error left
' open. On the error path RecordCount is already -1.
ExitHere:
        GetRecordCount = RecordCount
        If objConnection IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRecordSet)
            Else
                CloseRecordsetEx(objRecordSet)
            End If
        End If

        If objConnection IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If

        Exit Function
ErrOut:
        If Not ISEmpty(mErrorInfoLogFileName) Then
            WriteToLogFile(mErrorInfoLogFileName, Err.Number, Err.Description, LogFileSection, "GetRecordCount")
        End If
        RecordCount = -1
        Resume ExitHere
    End Function

    ''' <summary>
    ''' Opens objConnection on a Jet database file with the Jet 4.0 OLE DB provider. A connection
    ''' object passed in is reused; Nothing makes a new ADODB.Connection. True means Open returned
    ''' without raising.
    ''' </summary>
    Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean
        On Error GoTo ErrOut
        OpenConnection = False
        If objConnection Is Nothing Then
            objConnection = CreateObject("ADODB.Connection")
        End If
        If Not (objConnection Is Nothing) Then
            With objConnection
                .Provider = "Microsoft.Jet.OLEDB.4.0"
                .Open(strDatabaseName)
            End With
            OpenConnection = True
        End If
ExitHere:
        Exit Function

ErrOut:
        If Not ISEmpty(mErrorInfoLogFileName) Then
            WriteToLogFile(mErrorInfoLogFileName, Err.Number, Err.Description, LogFileSection, "OpenConnection")
        End If
        OpenConnection = False
        Resume ExitHere
    End Function

    ''' <summary>
    ''' Opens a query into objRecordset on an open connection. The defaults are a dynamic,
    ''' pessimistically locked, server-side cursor; the save methods pass forward-only and
    ''' optimistic instead. The result starts True and becomes False only when a step raises.
    ''' </summary>
    Function OpenRecordSet(ByRef objRecordset As Object, ByVal strQuery As String, ByRef objConnection As Object, Optional ByVal CursorType As ScanProfileConstants.CursorType = ScanProfileConstants.CursorType.adOpenDynamic, Optional ByVal LockType As ScanProfileConstants.LockType = ScanProfileConstants.LockType.adLockPessimistic, Optional ByVal CursorLocation As ScanProfileConstants.CursorLocation = ScanProfileConstants.CursorLocation.adUseServer) As Boolean
        On Error GoTo ErrOut
        OpenRecordSet = True
        ' A recordset passed in is reused; Nothing makes a new ADODB.Recordset.
        If objRecordset Is Nothing Then
            objRecordset = CreateObject("ADODB.Recordset")
        End If
        If Not (objRecordset Is Nothing) Then
            With objRecordset
                .LockType = LockType
                .CursorType = CursorType
                .CursorLocation = CursorLocation
                .ActiveConnection = objConnection
                .Open(strQuery)
            End With
        End If
ExitHere:
        Exit Function

ErrOut:
        If Not ISEmpty(mErrorInfoLogFileName) Then
            WriteToLogFile(mErrorInfoLogFileName, Err.Number, Err.Description, LogFileSection, "CloseRecordset")
        End If
        OpenRecordSet = False

        Resume ExitHere
    End Function

    ''' <summary>
    ''' Closes an open recordset and, unless blnSetNothing is False, sets the caller's reference to
    ''' Nothing, so a second call with the same variable does nothing.
    ''' </summary>
    Sub CloseRecordset(ByRef objRecordset As Object, Optional ByRef blnSetNothing As Boolean = True)
        On Error GoTo ErrOut
        If Not (objRecordset Is Nothing) Then
            ' 1 is the ADO open state; a recordset that is already closed or still opening is left
            ' as it is.
            If objRecordset.State = 1 Then
                ' A Close that fails on a pending edit cancels it and closes again.
                On Error Resume Next
                objRecordset.Close()
                If Err.Number Then
                    objRecordset.CancelUpdate()
                    objRecordset.Close()
                End If
            End If
        End If
ExitHere:
        ' Runs after the error path too, so the reference is released even when Close failed.
        If blnSetNothing Then
            objRecordset = Nothing
        End If
        Exit Sub
ErrOut:
        If Not ISEmpty(mErrorInfoLogFileName) Then
            WriteToLogFile(mErrorInfoLogFileName, Err.Number, Err.Description, LogFileSection, "CloseRecordset")
        End If
        Resume ExitHere
    End Sub

    ''' <summary>
    ''' Closes an open connection and always sets the caller's reference to Nothing, even when Close
    ''' raised.
    ''' </summary>
    Sub CloseConnection(ByRef objConnection As Object)
        On Error GoTo ErrOut
        If Not (objConnection Is Nothing) Then
            If objConnection.State = 1 Then
                objConnection.Close()
            End If
        End If
ExitHere:
        objConnection = Nothing
        Exit Sub
ErrOut:
        If Not ISEmpty(mErrorInfoLogFileName) Then
            WriteToLogFile(mErrorInfoLogFileName, Err.Number, Err.Description, LogFileSection, "CloseConnection")
        End If
        Resume ExitHere
    End Sub

    ''' <summary>
    ''' Runs a DELETE on the given table through a connection of its own. An empty condition removes
    ''' every row in the table. True means the statement ran without raising; the number of deleted
    ''' rows is not checked.
    ''' </summary>
    Function DeleteRecords(ByVal strTableName As String, ByVal strDatabaseName As String, Optional ByVal strCondition As String = "") As Boolean
        On Error GoTo ErrOut
        Dim objConnection As Object
        Dim blnResult As Boolean
        objConnection = Nothing
        blnResult = False

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            If OpenConnection(objConnection, strDatabaseName) Then
                ' adExecuteNoRecords tells ADO that the statement returns no rows, so no recordset
                ' is built.
                objConnection.Execute("Delete from " & strTableName & IIf(Len(strCondition) > 0, " WHERE " & strCondition, ""), , mGlob.adExecuteNoRecords)
                blnResult = True
            End If
        Else
            If OpenDBConnectionEx(objConnection, strDatabaseName) Then
                objConnection.Execute("Delete from " & strTableName & IIf(Len(strCondition) > 0, " WHERE " & strCondition, ""), , mGlob.adExecuteNoRecords)
                blnResult = True
            End If
        End If
' The connection is closed on both the normal and the error path before the result is returned.
ExitHere:
        If Not (objConnection Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
        DeleteRecords = blnResult
        Exit Function
ErrOut:
        If Not ISEmpty(mErrorInfoLogFileName) Then
            WriteToLogFile(mErrorInfoLogFileName, Err.Number, Err.Description, LogFileSection, "DeleteRecords")
        End If
        DeleteRecords = False
        Resume ExitHere


    End Function
    ''' <summary>
    ''' Refreshes the computer list of one domain from Active Directory when binding options are
    ''' found for it; when none are found, Zap is called on tblServers in NTFSManagerMain.lst with
    ''' that domain as its condition. In both cases it returns True and resets the busy state,
    ''' window lock and cursor. It has no error handler of its own, so errors raised by the calls it
    ''' makes reach its caller.
    ''' </summary>
    Public Function GetComputerListAD(ByVal strDomainName As String) As Boolean
        Dim blnWithPassword As Boolean
        Dim blnResult As Boolean
        Dim strLocalValues As String
        Dim blnLocalBinding As Boolean
        Dim strBindingUserName As String
        Dim strBindingPwd As String
        Dim strDomainWithBackSlash As String
        strDomainWithBackSlash = String.Empty
        GetComputerListAD = False

        strLocalValues = strDomainName
        blnWithPassword = False
        If ADConnectionManager.GetBindingOptions(strLocalValues, blnLocalBinding) Then
            ' The shared credentials are cleared before GetBindingCredentials fills them, so a
            ' value left from an earlier domain is not passed on.
            ADConnectionManager.ServerEnumUserName = String.Empty
            ADConnectionManager.ServerEnumPassword = String.Empty
            ADConnectionManager.GetBindingCredentials(strLocalValues, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding)
            EnumerateComputerListAD(ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, strLocalValues)
        Else
            Zap("tblServers", mGlob.CurrentPath("NTFSManagerMain.lst"), "[Domain Name]=" & Quotes(strLocalValues))
        End If
        GetComputerListAD = True
        Processing = False
        ' Calling LockWindowUpdate with 0 releases any window whose drawing is locked.
        LockWindowUpdate(0&)
        Windows.Forms.Cursor.Current = Cursors.Default
    End Function

    ''' <summary>
    ''' Enumerates computers of a domain and saves them, but only when the servers table has no rows
    ''' for that domain yet, so an existing list is left in place.
    ''' </summary>
    Public Sub EnumerateComputerListAD(ByVal UserName As String, ByVal Password As String, ByVal LocalBinding As Boolean, ByVal strDomainName As String)
        On Error GoTo Errout
        Dim strDefaultData As String = String.Empty
        Dim strQuery As String
        Dim objRecordSet As Object
        Dim txtExclude As String
        ' On the SQL back end the table name gets the prefix "MainDB", giving [MainDBtblServers];
        ' with MDB the prefix is empty and the table is [tblServers].
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
            strDefaultData = "MainDB"
        End If
        ' Single quotes are doubled so a domain named O'Neil becomes 'O''Neil' inside the SQL
        ' literal.
        strQuery = "Select * from [" & strDefaultData & "tblServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'"
        ' With MDB the data source passed to HasData is the Hosts.lst path; otherwise it is
        ' "NTFSSecurityManager-" followed by this computer's name.
        If Not mGlob.HasData(strQuery, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("Hosts.lst"), "NTFSSecurityManager-" & My.Computer.Name)) Then
            ADConnectionManager.SaveADComputerListToDBforScanprofile(strDomainName, ADConnectionManager.EnumerateComputersTreeNode(strDomainName, UserName, Password, LocalBinding))
        End If
Errout:
        mGlob.WriteToLog(Err.Number, Err.Description, LogFileSection, "EnumerateComputerListAD")
    End Sub
    ''' <summary>
    ''' Makes sure the servers table holds computers for a domain. Only when GetRecordCount returns
    ''' exactly 0 does it enumerate through the scan profile and save what it found; a count of -1
    ''' from a failed query skips enumeration and still returns True.
    ''' </summary>
    Function GetComputerList(ByVal strDatabaseName As String, ByVal strDomainName As String) As Boolean
        On Error GoTo ErrOut
        Dim blnResult As Boolean
        Dim intResult As Integer
        Dim strCondition As String
        Dim varComputerList As Object
        Dim inComputersFound As Object
        Dim strTableName As String
        varComputerList = Nothing
        inComputersFound = Nothing
        strTableName = String.Empty
        strCondition = "[Domain Name]=" & Quotes(strDomainName)
        blnResult = True
        ' With the SQL back end the bracketed name becomes [SCPRCOMPtblServers]; with MDB the
        ' prefix is empty and it becomes [tblServers].
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
            strTableName = "SCPRCOMP"
        End If
        intResult = GetRecordCount("[" & strTableName & "tblServers]", strDatabaseName, strCondition)
        If intResult = 0 Then
            blnResult = mProfileObj.EnumerateDomain(strDomainName, varComputerList, inComputersFound, 0)
            If blnResult Then
                ' inComputersFound is an Object filled by EnumerateDomain, so this comparison is
                ' late-bound; a successful enumeration that finds nothing leaves the table empty
                ' and still returns True.
                If inComputersFound > 0 Then
                    blnResult = SaveComputerList(strDatabaseName, strDomainName, varComputerList)
                End If
            End If
        End If
ExitHere:
        If Not IsNothing(varComputerList) Then
            varComputerList = Nothing
        End If
        GetComputerList = blnResult
        Exit Function

ErrOut:
        If Not ISEmpty(mErrorInfoLogFileName) Then
            WriteToLogFile(mErrorInfoLogFileName, Err.Number, Err.Description, LogFileSection, "GetComputerList")
        End If
        blnResult = False
        Resume ExitHere
    End Function


    ''' <summary>
    ''' Appends one row per element of varComputerList, each holding the domain and one host name,
    ''' through an updatable recordset. True means at least one row was written; Nothing or a
    ''' failure to open returns False.
    ''' </summary>
    Function SaveComputerList(ByVal strDatbaseName As String, ByVal strDomainName As String, ByVal varComputerList As Object) As Boolean
        On Error GoTo ErrOut
        Dim i As Integer
        Dim intUbound As Integer
        Dim objConnection As Object
        Dim objRecordset As Object
        Dim blnResult As Boolean
        Dim blnResult1 As Boolean
        Dim blnResult2 As Boolean
        objConnection = Nothing
        objRecordset = Nothing
        blnResult1 = False
        blnResult2 = False
        blnResult = False
        If Not IsNothing(varComputerList) Then
            ' The wait cursor set here is reset to the default under ExitHere on every path.
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                blnResult1 = OpenConnection(objConnection, strDatbaseName)
            Else
                blnResult1 = OpenDBConnectionEx(objConnection, strDatbaseName)
            End If
            If blnResult1 Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    ' WHERE 1=2 matches no rows, so the recordset opens with the table's columns
                    ' but fetches nothing, ready for AddNew.
                    blnResult2 = OpenRecordSet(objRecordset, "SELECT * FROM [tblServers] WHERE 1=2", objConnection, ScanProfileConstants.CursorType.adOpenForwardOnly, ScanProfileConstants.LockType.adLockOptimistic)
                Else
                    blnResult2 = OpenRecordsetEx(objConnection, objRecordset, "SELECT * FROM [SCPRCOMPtblServers] WHERE 1=2")
                End If
                If blnResult2 Then
                    ' The list is indexed from 0 to its upper bound; a list of three host names
                    ' writes three rows.
                    intUbound = UBound(varComputerList)
                    For i = 0 To intUbound
                        objRecordset.AddNew()
                        objRecordset("Domain Name") = strDomainName
                        objRecordset("Host Name") = varComputerList(i)
                        ' Each Update writes its row at once, so an error later in the loop leaves
                        ' the rows already written in place and the method returns False.
                        objRecordset.Update()
                        blnResult = True
                    Next
                End If
            End If
        End If
' Reached on both the normal and the error path; the recordset is closed before its connection.
ExitHere:
        SaveComputerList = blnResult
        If objRecordset IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRecordset)
            Else
                CloseRecordsetEx(objRecordset)
            End If
        End If
        If objConnection IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
        If Not IsNothing(varComputerList) Then
            varComputerList = Nothing
        End If
        Windows.Forms.Cursor.Current = Cursors.Default
        Exit Function
ErrOut:
        If Not ISEmpty(mErrorInfoLogFileName) Then
            WriteToLogFile(mErrorInfoLogFileName, Err.Number, Err.Description, LogFileSection, "SaveComputerList")
        End If
        blnResult = False
        Resume ExitHere
    End Function

    ''' <summary>
    ''' Fills the domains table from the scan profile only when GetRecordCount returns exactly 0.
    ''' True when the table already has rows or the fetch and save succeed. It has no error handler,
    ''' so an error raised by GetDomains reaches the caller.
    ''' </summary>
    Public Function GetDomainList(ByVal strDatabaseName As String) As Boolean
        Dim blnResult As Boolean
        Dim intResult As Integer
        Dim strTableName As String
        Dim varDomainList As Object
        Dim inDomainsFound As Object
        varDomainList = Nothing
        inDomainsFound = Nothing
        strTableName = String.Empty
        blnResult = True

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            strTableName = "[tblDomains]"
        Else
            strTableName = "[SCPRCOMPtblDomains]"
        End If

        intResult = GetRecordCount(strTableName, strDatabaseName)
        If intResult = 0 Then
            blnResult = mProfileObj.GetDomains(varDomainList, inDomainsFound)
            If blnResult Then
                ' A successful fetch that finds no domains leaves the table empty and still
                ' returns True.
                If inDomainsFound > 0 Then
                    blnResult = SaveDomainList(strDatabaseName, varDomainList)
                End If
            End If
        End If
        If Not IsNothing(varDomainList) Then
            varDomainList = Nothing
        End If
        GetDomainList = blnResult
    End Function

    ''' <summary>
    ''' Appends one row per element of varDomainList, writing only the Domain Name column, with the
    ''' same empty-recordset method and cleanup as SaveComputerList. True means at least one row was
    ''' written.
    ''' </summary>
    Function SaveDomainList(ByVal strDatbaseName As String, ByVal varDomainList As Object) As Boolean
        On Error GoTo ErrOut
        Dim i As Integer
        Dim intUbound As Integer
        Dim objConnection As Object
        Dim objRecordset As Object
        Dim blnResult As Boolean
        Dim blnResult1 As Boolean
        Dim blnResult2 As Boolean
        objConnection = Nothing
        objRecordset = Nothing
        blnResult1 = False
        blnResult2 = False
        blnResult = False
        If Not IsNothing(varDomainList) Then
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                blnResult1 = OpenConnection(objConnection, strDatbaseName)
            Else
                blnResult1 = OpenDBConnectionEx(objConnection, strDatbaseName)
            End If
            If blnResult1 Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    ' WHERE 1=2 gives an empty, updatable recordset with the table's columns, so
                    ' no existing rows are read.
                    blnResult2 = OpenRecordSet(objRecordset, "SELECT * FROM [tblDomains] WHERE 1=2", objConnection, ScanProfileConstants.CursorType.adOpenForwardOnly, ScanProfileConstants.LockType.adLockOptimistic)
                Else
                    blnResult2 = OpenRecordsetEx(objConnection, objRecordset, "SELECT * FROM [SCPRCOMPtblDomains] WHERE 1=2")
                End If
                If blnResult2 Then
                    intUbound = UBound(varDomainList)
                    For i = 0 To intUbound
                        objRecordset.AddNew()
                        objRecordset("Domain Name") = varDomainList(i)
                        objRecordset.Update()
                        blnResult = True
                    Next
                End If
            End If
        End If
' Reached on both paths; the recordset, then the connection, are closed and the cursor is reset.
ExitHere:
        SaveDomainList = blnResult
        If objRecordset IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRecordset)
            Else
                CloseRecordsetEx(objRecordset)
            End If
        End If

        If objConnection IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If

        If Not IsNothing(varDomainList) Then
            varDomainList = Nothing
        End If
        Windows.Forms.Cursor.Current = Cursors.Default
        Exit Function
ErrOut:
        If Not ISEmpty(mErrorInfoLogFileName) Then
            WriteToLogFile(mErrorInfoLogFileName, Err.Number, Err.Description, LogFileSection, "SaveDomainList")
        End If
        blnResult = False
        Resume ExitHere

    End Function
    ''' <summary>
    ''' Passes an IP address to PingUtil.LookupIPAddress, which returns the NetBIOS domain and
    ''' computer names through the ByRef arguments. varErrorInfo is set only when a step raises, to
    ''' a two-element array of error number and description, and the result is then False.
    ''' </summary>
    Public Function LookupIPAddress(ByVal strIPaddress As String, ByVal blnEstablishSession As Boolean, ByRef strNetbiosDomainName As String, ByRef strNETBIOSComputerName As String, ByRef varErrorInfo As Object) As Boolean
        On Error GoTo ErrOut
        Dim intErrorNumber As Integer
        Dim strErrorDescription As String
        LookupIPAddress = False
        If objUtilObj Is Nothing Then
            objUtilObj = New NTFSManagerUtilityLib.PingUtil
        End If
        If Not objUtilObj Is Nothing Then
            LookupIPAddress = objUtilObj.LookupIPAddress(strIPaddress, blnEstablishSession, strNetbiosDomainName, strNETBIOSComputerName)
        End If
ExitHere:
        Exit Function
ErrOut:
        ' The error number and text are copied first, so the values written to the log are the
        ' ones from the failed call.
        intErrorNumber = Err.Number
        strErrorDescription = Err.Description
        varErrorInfo = New Object(1) {}
        varErrorInfo(0) = intErrorNumber
        varErrorInfo(1) = Err.Description
        If Not ISEmpty(mErrorInfoLogFileName) Then
            WriteToLogFile(mErrorInfoLogFileName, intErrorNumber, strErrorDescription, LogFileSection, "LookupIPAddress")
        End If
        LookupIPAddress = False
        Resume ExitHere
    End Function
    Function IsValidIPAddress(ByVal strIPaddress As String) As Boolean
        Dim blnResult As Boolean
        Dim blnInvalid As Boolean
        Dim varAddressSplit() As String
        blnResult = False
        blnInvalid = False
        If Not ISEmpty(Trim(strIPaddress)) Then
            varAddressSplit = Split(strIPaddress, ".")
            If Not IsNothing(varAddressSplit) Then
                If UBound(varAddressSplit) = 3 Then
                    Dim bytOctet As Byte
                    For Each strOctet As String In varAddressSplit
                        ' NumberStyles.None rejects signs, spaces and separators inside a part,
                        ' and an empty part from input such as "1..2.3" fails the parse too.
                        If strOctet.Length > 3 OrElse Not Byte.TryParse(strOctet, System.Globalization.NumberStyles.None, System.Globalization.CultureInfo.InvariantCulture, bytOctet) Then
                            blnInvalid = True
                        End If
                    Next
                    ' Every part is checked even after one fails; a single bad part makes the
                    ' whole address invalid.
                    If Not blnInvalid Then
                        blnResult = True
                    End If
                End If
                varAddressSplit = Nothing
            End If
        End If
        IsValidIPAddress = blnResult
    End Function
    ''' <summary>
    ''' Releases the shared PingUtil so the next lookup creates a new one.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        objUtilObj = Nothing
    End Sub

    Public Sub New()
        MyBase.New()
        ' Starts the object with no PingUtil; LookupIPAddress and GetComputerDomainName create it
        ' on first use.
        Class_Terminate_Renamed()
    End Sub

    ''' <summary>
    ''' Asks PingUtil.GetComputerDomainName for the NetBIOS domain of a computer, with the given
    ''' credentials and session flag, and returns it through strNetbiosDomainName. On an error
    ''' varErrorInfo holds the number and description, and the result is False.
    ''' </summary>
    Public Function GetComputerDomainName(ByVal strComputerName As String, ByVal blnEstablishSession As Boolean, ByVal strUserName As String, ByVal strPassword As String, ByRef strNetbiosDomainName As String, ByRef varErrorInfo As Object) As Boolean
        On Error GoTo ErrOut
        Dim intErrorNumber As Integer
        Dim strErrorDescription As String
        GetComputerDomainName = False
        If objUtilObj Is Nothing Then
            objUtilObj = New NTFSManagerUtilityLib.PingUtil
        End If
        If Not objUtilObj Is Nothing Then
            GetComputerDomainName = objUtilObj.GetComputerDomainName(strComputerName, blnEstablishSession, strUserName, strPassword, strNetbiosDomainName)
        End If
ExitHere:
        Exit Function
ErrOut:
        intErrorNumber = Err.Number
        strErrorDescription = Err.Description
        varErrorInfo = New Object(1) {}
        varErrorInfo(0) = intErrorNumber
        varErrorInfo(1) = Err.Description
        If Not ISEmpty(mErrorInfoLogFileName) Then
            WriteToLogFile(mErrorInfoLogFileName, intErrorNumber, strErrorDescription, LogFileSection, "GetComputerDomainName")
        End If
        GetComputerDomainName = False
        Resume ExitHere
    End Function

    ''' <summary>
    ''' Same cache check and save as GetComputerList, but the enumeration uses the user profile
    ''' object, so UserProfileObject must be set first. As there, only a count of exactly 0 triggers
    ''' enumeration.
    ''' </summary>
    Function GetComputerListForUserProfile(ByVal strDatabaseName As String, ByVal strDomainName As String) As Boolean
        On Error GoTo ErrOut
        Dim blnResult As Boolean
        Dim intResult As Integer
        Dim strCondition As String
        Dim varComputerList As Object
        Dim inComputersFound As Object
        Dim strTableName As String
        varComputerList = Nothing
        inComputersFound = Nothing
        strTableName = String.Empty
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            strTableName = "[tblServers]"
        Else
            strTableName = "[SCPRCOMPtblServers]"
        End If
        strCondition = "[Domain Name]=" & Quotes(strDomainName)
        blnResult = True
        intResult = GetRecordCount(strTableName, strDatabaseName, strCondition)
        If intResult = 0 Then
            blnResult = mUserProfileobj.EnumerateDomain(strDomainName, varComputerList, inComputersFound, 0)
            If blnResult Then
                If inComputersFound > 0 Then
                    blnResult = SaveComputerList(strDatabaseName, strDomainName, varComputerList)
                End If
            End If
        End If
ExitHere:
        If Not IsNothing(varComputerList) Then
            varComputerList = Nothing
        End If
        GetComputerListForUserProfile = blnResult
        Exit Function
ErrOut:
        If Not ISEmpty(mErrorInfoLogFileName) Then
            WriteToLogFile(mErrorInfoLogFileName, Err.Number, Err.Description, LogFileSection, "GetComputerList")
        End If
        blnResult = False
        Resume ExitHere
    End Function

    ''' <summary>
    ''' Asks the scan profile to load the domain list from Active Directory only when the domains
    ''' table has no rows. The result stays True on every path through this method; the load step
    ''' returns no value for it to check.
    ''' </summary>
    Public Function GetDomainListAD(ByVal strDatabaseName As String) As Boolean
        Dim blnResult As Boolean
        Dim blnResult1 As Boolean
        Dim intResult As Integer
        Dim strTableName As String
        Dim varDomainList As Object
        Dim inDomainsFound As Object
        varDomainList = Nothing
        inDomainsFound = Nothing
        strTableName = String.Empty
        blnResult1 = True

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            strTableName = "[tblDomains]"
        Else
            strTableName = "[SCPRCOMPtblDomains]"
        End If

        intResult = GetRecordCount(strTableName, strDatabaseName)
        If intResult = 0 Then
            mProfileObj.LoadADDomainListforScanProfile()
        End If

        If Not IsNothing(varDomainList) Then
            varDomainList = Nothing
        End If
        GetDomainListAD = blnResult1
    End Function

End Class
End Namespace
