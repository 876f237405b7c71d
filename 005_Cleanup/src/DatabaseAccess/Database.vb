' Holds the file-name and connection constants plus a small set of late-bound ADO helpers for
' opening and closing SQL Server connections and recordsets. A caller opens a connection with
' OpenDBConnectionEx and passes it to OpenRecordsetEx with a query. It then releases both objects
' through CloseRecordsetEx and CloseDBConnectionEx, which accept Nothing or already-closed
' objects. The open helpers catch every exception and report failure only as a False return. The
' enums carry the standard ADO cursor and lock values so they can be passed straight to the COM
' objects.
Namespace DatabaseAccess
Module Database

    ' Current database version
    Public Const PRODUCT_VERSION_NUMBER As String = "2.0.00"
    Public Const PRODUCT_VERSION_SHORTCUT As String = "NTFS Security Managerv2.0.lnk"

    ' MS-Access Database filenames
    Public Const DB_NAME_SETTINGS_DATABASE As String = "NTFSManagerInfo.src"
    Public Const SQLDB_NAME_SETTINGS_DATABASE As String = "NTFSSecurityManager"

    Public Const DATABASE_PROFILE As String = "DATABASEPROFILE"
    Public Const DATABASE_PROFILE_FILE As String = "DATABASEPROFILE.XML"
    Public Const DATABASE_DETAILS As String = "Database Details"
    Public Const DB_NAME_ENUMERATION_DATABASE As String = "NTFSManagerMain.lst"

    Public Const SQL_SERVER_SETTINGS As String = "DatabaseDetails.xml"

    Private strDatabasePath As String = String.Empty

    ''' <summary>
    ''' Opens an ADO connection to the given database of the configured SQL Server
    ''' </summary>
    Public Function OpenDBConnectionEx(ByRef objCnSrc As Object, ByVal strDestDBId As String) As Boolean
        Dim blnReturnValue As Boolean
        Dim strConnection As String
        Dim intErrorNumber As Integer
        Dim strServerName As String = String.Empty
        Dim strUserName As String = String.Empty
        strConnection = String.Empty
        blnReturnValue = False
        ' Clearing the reference first means the caller never keeps an earlier connection through
        ' this call; on failure it holds either Nothing or an unopened connection object, which
        ' CloseDBConnectionEx can still release.
        objCnSrc = Nothing
        Dim strErrorDescription As String

        Try
            ' The connection is created late-bound through COM, so every member call below is
            ' resolved at run time.
            objCnSrc = CreateObject("ADODB.Connection")

            ' Mode and server details come from the shared connection manager, giving for example
            ' Provider=sqloledb;Data Source=SRV;Initial Catalog=DB;User ID=u;Password=p. If the
            ' mode matches neither branch, ConnectionString stays unset, the open below fails and
            ' the function returns False.
            If NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = AuthenticationMode.SQLAuthentication Then
                objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & NTFSManagerCommon.ADConnectionManager.SQLServerName & _
                                            ";Initial Catalog=" & strDestDBId & _
                                            ";User ID=" & NTFSManagerCommon.ADConnectionManager.SQLServerUserName & _
                                            ";Password=" & NTFSManagerCommon.ADConnectionManager.SQLServerUserPassword
            ElseIf NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = AuthenticationMode.WindowsAuthentication Then
                ' Integrated Security=SSPI signs in as the Windows identity of the running
                ' process, so no user name or password is placed in the string.
                objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & NTFSManagerCommon.ADConnectionManager.SQLServerName & _
                                            ";Initial Catalog=" & strDestDBId & _
                                            ";Integrated Security=SSPI"
            End If

            ' Open raises an error on a bad server, catalog or credentials; the Catch turns that
            ' into a False return.
            objCnSrc.open()
            blnReturnValue = True
        Catch ex As Exception
            intErrorNumber = Err.Number
            strErrorDescription = Err.Description
            blnReturnValue = False
        End Try

        Return blnReturnValue
    End Function

    ''' <summary>
    ''' Closes an open ADO connection
    ''' </summary>
    Public Sub CloseDBConnectionEx(ByRef objCnSrc As Object)
        ' With Resume Next in the handler, a failing step such as reading State on a broken object
        ' is skipped and execution carries on, so the caller's reference is still cleared.
        On Error GoTo ErrorHandler
        Err.Clear()
        If Not objCnSrc Is Nothing Then
            Err.Clear()
            ' State 1 is ADO's open state; only an open connection is closed, because closing an
            ' already-closed one raises an error.
            If objCnSrc.state = 1 Then
                objCnSrc.Close()
            End If
            Err.Clear()
            ' The parameter is ByRef, so this clears the caller's own variable.
            objCnSrc = Nothing
        End If
        Exit Sub
ErrorHandler:
        Resume Next
    End Sub

    ''' <summary>
    ''' Closes an open ADO recordset
    ''' </summary>
    Public Sub CloseRecordsetEx(ByRef objRsSrc As Object)
        ' Same skip-on-error pattern as CloseDBConnectionEx, applied to a recordset.
        On Error GoTo ErrorHandler
        Err.Clear()
        If Not objRsSrc Is Nothing Then
            Err.Clear()
            If objRsSrc.state = 1 Then
                objRsSrc.Close()
            End If
            Err.Clear()
            objRsSrc = Nothing
        End If
        Exit Sub
ErrorHandler:
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens an ADO recordset for the given query on the given connection
    ''' </summary>
    Public Function OpenRecordsetEx(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String) As Boolean
        Dim blnReturnValue As Boolean = False

        Try
            ' A recordset passed in is reused; a new one is created only when the caller has none,
            ' and the ByRef parameter hands it back.
            If objRsSrc Is Nothing Then
                objRsSrc = CreateObject("ADODB.Recordset")
            End If

            ' An open recordset must be closed before Open can be called on it again.
            If objRsSrc.state = 1 Then
                objRsSrc.Close()
            End If
            Err.Clear()

            ' A keyset cursor (1) with optimistic locking (3) gives a scrollable, updatable
            ' recordset whose rows are locked only while an update is written.
            objRsSrc.open(strQuery, objCnSrc, CursorType.adOpenKeyset, LockType.adLockOptimistic)
            blnReturnValue = True
        Catch ex As Exception
            blnReturnValue = False
        End Try

        Return blnReturnValue
    End Function

    Public Enum DatabaseType
        MDB = 0
        SQL = 1
    End Enum

    ''' <summary>
    ''' Chooses which connection-string form OpenDBConnectionEx builds; it is compared with the
    ''' connection manager's current mode.
    ''' </summary>
    Public Enum AuthenticationMode
        WindowsAuthentication = 0
        SQLAuthentication = 1
    End Enum

    ''' <summary>
    ''' Values equal ADO's cursor type constants and are passed to Recordset.Open as plain integers.
    ''' </summary>
    Public Enum CursorType
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3

    End Enum

    ''' <summary>
    ''' Values equal ADO's lock type constants.
    ''' </summary>
    Public Enum LockType
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4

    End Enum
End Module
End Namespace
