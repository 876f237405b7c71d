' Shared data-access and connectivity helpers: late-bound ADO routines that open and close
' connections and recordsets against a Jet MDB file or a SQL Server back end, writers that record
' errors and report status to a text log and to database tables, and routines that bind to hosts
' through WMI, LDAP, the remote registry and interactive network connections. Most routines catch
' their own failures, pass them to mGlob.WriteToLog and return False or a default value instead of
' raising. Each open routine has a matching close routine that accepts Nothing and already-closed
' objects, so callers close on the normal path and again in their cleanup block. The back end is
' read from NTFSManagerCommon.ADConnectionManager.BackEndDatabase on every call, and the Ex
' routines do their work only when it selects SQL. The ConnectToComputer routines chain a ping, a
' WMI bind and a credential prompt through a connection manager object.
Option Strict Off
Option Explicit On

Imports NTFSManagerDataCom
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSManagerCommon

Namespace Global.AppConstants
Friend Module DataAccessHelpers
    ''' <summary>
    ''' Passed as the module name to each mGlob.WriteToLog call in this module, so log entries show
    ''' which helper set failed.
    ''' </summary>
    Private Const msZModuleName As String = "DataCom-mFunctions"

    ''' <summary>
    ''' Each member is a single bit, so a server type word can hold several roles and be tested with
    ''' And; for example &amp;H1003 is Workstation Or Server Or NT_2K_XP (&amp;H1 + &amp;H2 +
    ''' &amp;H1000). The values fit the servertype argument of NetServerEnum and the sv101_type
    ''' field of ServerInfo101.
    ''' </summary>
    <Flags()> _
    Public Enum ServerType As Integer
        Workstation = &H1
        Server = &H2
        SQLServer = &H4
        DomainController = &H8
        BackupDomainController = &H10
        TimeSource = &H20
        AppleFileProtocolServer = &H40
        NovellServer = &H80
        DomainMember = &H100
        PrintServer = &H200
        DialinServer = &H400
        UnixOrXenix = &H800
        NT_2K_XP = &H1000
        WinForWorkgroups = &H2000
        ServerFilePrintForNetware = &H4000
        ServerNT = &H8000                 'a server that is not a domain controller
        PotentialBrowser = &H10000        'a system that is capable of being a browser
        BackupBrowser = &H20000
        MasterBrowser = &H40000
        DomainMaster = &H80000            'Primary
        ServerOSF = &H100000
        ServerVMS = &H200000
        Windows95OrHigher = &H400000
        DFSRoot = &H800000
        ClusterNode = &H1000000
        TerminalServer = &H2000000
        ClusterVirtualServer = &H4000000
    End Enum

    ''' <summary>
    ''' Mirrors the level-101 server record returned by NetServerEnum and NetServerGetInfo; VB
    ''' structures are laid out in declaration order, so the fields must keep this order and size
    ''' for a pointer from resultbuf to marshal into it. The two strings arrive as native string
    ''' pointers.
    ''' </summary>
    Public Structure ServerInfo101
        Public sv101_platform_id As Integer
        <MarshalAs(UnmanagedType.LPTStr)> _
        Public sv101_name As String
        Public sv101_version_major As Integer
        Public sv101_version_minor As Integer
        Public sv101_type As Integer
        <MarshalAs(UnmanagedType.LPTStr)> _
        Public sv101_comment As String
    End Structure

    ''' <summary>
    ''' Passed by reference to WNetAddConnection3; ShowWindowsConnectionDialog sets only dwType and
    ''' lpRemoteName and leaves the other fields zero or Nothing.
    ''' </summary>
    Private Structure NETRESOURCE
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        <MarshalAs(UnmanagedType.LPTStr)> _
        Public lpLocalName As String
        <MarshalAs(UnmanagedType.LPTStr)> _
        Public lpRemoteName As String
        <MarshalAs(UnmanagedType.LPTStr)> _
        Public lpComment As String
        <MarshalAs(UnmanagedType.LPTStr)> _
        Public lpProvider As String
    End Structure

    Private mblnIsWebService As Boolean
    Private mstrCopiedFileName As String
    Public strUserNameCollectedDomains As String
    ''' <summary>
    ''' The NI constants hold the same text as their plain counterparts, so a string compare cannot
    ''' tell an Allow from an AllowNI value.
    ''' </summary>
    Public Const POWER_SEARCH_ALLOW As String = "Allow"
    Public Const POWER_SEARCH_DENY As String = "Deny"
    Public Const POWER_SEARCH_ALLOWNI As String = "Allow"
    Public Const POWER_SEARCH_DENYNI As String = "Deny"

    ''' <summary>
    ''' Access-mask values for the sam argument of RegOpenKeyEx; combine them with Or, for example
    ''' KEY_READ Or KEY_WOW64_64KEY.
    ''' </summary>
    Public Const KEY_WOW64_64KEY As Integer = 256
    Public Const KEY_READ As Integer = 131097
    Public Const KEY_QUERY_VALUE As Integer = 1

    ''' <summary>
    ''' Values for the NETRESOURCE type and WNetAddConnection3 flags; the &amp;H9 flags argument
    ''' used later equals CONNECT_INTERACTIVE Or CONNECT_UPDATE_PROFILE (8 + 1), and CheckNetResult
    ''' treats any result other than NO_ERROR as a failure.
    ''' </summary>
    Private Const RESOURCETYPE_DISK As Integer = 1
    Private Const CONNECT_INTERACTIVE As Integer = 8
    Private Const CONNECT_PROMPT As Integer = 16
    Private Const CONNECT_UPDATE_PROFILE As Integer = 1
    Private Const NO_ERROR As Integer = 0


#Region " Win32 API Declarations "
    Public Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer

    ''' <summary>
    ''' resultbuf receives a pointer to readentries records of the requested level, and totalentries
    ''' reports how many exist in all; at level 101 each record maps onto ServerInfo101. The domain
    ''' name is passed as a VB by-ref string.
    ''' </summary>
    Public Declare Auto Function NetServerEnum Lib "Netapi32" (ByVal servername As String, ByVal level As Integer, ByRef resultbuf As IntPtr, _
                      ByVal maxlen As Integer, ByRef readentries As Integer, ByRef totalentries As Integer, _
                      ByVal servertype As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef domainname As String, _
                      ByVal resukltptr As IntPtr) As Integer

    ''' <summary>
    ''' Single-host form of NetServerEnum; resultbuf receives a pointer to one record of the
    ''' requested level.
    ''' </summary>
    Public Declare Function NetServerGetInfo Lib "Netapi32" (ByVal servername As String, ByVal level As Integer, _
                ByRef resultbuf As IntPtr) As Integer

    ''' <summary>
    ''' sam takes the KEY_* masks above, and phkResult receives the handle of the opened key.
    ''' </summary>
    Public Declare Unicode Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExW" (ByVal hkey As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef subkey As String, ByVal options As UInteger, ByVal sam As Integer, ByRef phkResult As IntPtr) As Long

    ''' <summary>
    ''' Arguments are the owner window, the resource to connect, then password and user name
    ''' (Nothing lets the system prompt), then the connection flags; SetLastError keeps the native
    ''' error available to managed code.
    ''' </summary>
    <DllImport("mpr.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Private Function WNetAddConnection3(ByVal p0 As IntPtr, <MarshalAs(UnmanagedType.Struct)> ByRef p1 As NETRESOURCE, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef p2 As [String], _
                                        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef p3 As [String], ByVal p4 As Int32) As Int32
    End Function

    ''' <summary>
    ''' Arguments are the connection name, the update flags and a force flag;
    ''' ShowWindowsConnectionDialog passes True to force the disconnect.
    ''' </summary>
    <DllImport("mpr.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Private Function WNetCancelConnection2(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef p0 As [String], ByVal p1 As Int32, ByVal p2 As [Boolean]) As Int32
    End Function

#End Region

    ''' <summary>
    ''' Counts rows in a Jet table by running "Select count(*) as Field1 from &lt;table&gt;" with "
    ''' Where &lt;condition&gt;" appended only when a condition is given; for example table
    ''' tblServers with condition [Domain Name]='X' becomes "Select count(*) as Field1 from
    ''' tblServers Where [Domain Name]='X'". Table and condition text go into the statement
    ''' unchanged, so string values in the condition must already be quoted, for example with
    ''' Quotes. Returns 0 when the database cannot be opened, no row comes back or any step fails.
    ''' </summary>
    Public Function GetRecordCount(ByRef strTableName As String, ByRef strDatabase As String, Optional ByVal strCondition As String = "") As Integer

        On Error GoTo ErrHandle

        Dim objConnection As Object
        Dim objRecordset As Object
        Dim lngCount As Integer

        objConnection = Nothing
        objRecordset = Nothing
        lngCount = 0

        ' OpenConnection creates the connection object itself because objConnection starts as
        ' Nothing.
        If OpenConnection(objConnection, strDatabase) = True Then

            objRecordset = objConnection.Execute("Select count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))

            If objRecordset IsNot Nothing Then
                ' A non-zero State means the recordset is open; Execute can return a closed
                ' recordset for statements that yield no rows.
                If objRecordset.State Then
                    If Not objRecordset.EOF Then
                        lngCount = objRecordset("Field1").Value
                    End If

                    CloseRecordset(objRecordset)
                End If
            End If

            ' CloseConnection sets objConnection to Nothing, so the second close in the cleanup
            ' block does nothing after this normal path.
            CloseConnection(objConnection)
        End If

' Reached both by falling through after success and by Resume from the error handler, so the
' result is assigned and the objects released on both paths.
CleanUp:

        GetRecordCount = lngCount

        ' Matters when an error jumped here with the connection still open; after the normal path
        ' the variable is already Nothing.
        If objConnection IsNot Nothing Then
            CloseConnection(objConnection)
        End If

        If objConnection IsNot Nothing Then
            CloseRecordset(objRecordset)
        End If

        Exit Function

' The count is reset so a value read before the failure is not returned.
ErrHandle:
        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "GetRecordCount")
        lngCount = 0
        Resume CleanUp

    End Function

    ' Open Connection object
    Public Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean

        ' Returns True only after Open succeeds; on any error it logs and returns False, and
        ' objConnection may then hold a created but unopened connection that CloseConnection can
        ' still release.
        On Error GoTo ErrHandle

        OpenConnection = False

        ' Reuses an object the caller passed in; because the parameter is ByRef, a newly created
        ' connection becomes visible to the caller.
        If objConnection Is Nothing = True Then
            objConnection = CreateObject("ADODB.Connection")
        End If

        If objConnection Is Nothing = False Then
            With objConnection
                ' The Jet 4.0 provider is set before Open, so strDatabaseName is taken as an MDB
                ' file path rather than a full connection string.
                .Provider = "Microsoft.Jet.OLEDB.4.0"
                .Open(strDatabaseName)
            End With
            Return True
        End If

        Exit Function

ErrHandle:
        OpenConnection = False
        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "OpenConnection")
    End Function

    ' Close Connection
    Public Sub CloseConnection(ByRef objConnection As Object)

        ' Any error resumes at the next line, so a failed Close does not stop the reference from
        ' being set to Nothing and the routine never raises to its caller.
        On Error GoTo ErrHandle

        If objConnection Is Nothing = True Then
            Exit Sub
        End If

        ' State 1 is the open state; closing an object that is not open would raise, so only an
        ' open connection is closed.
        If objConnection.State = 1 Then
            objConnection.Close()
        End If

        ' After this the caller's variable is Nothing, which makes later close calls on it return
        ' at the first check.
        objConnection = Nothing

        Exit Sub

ErrHandle:
        Resume Next

    End Sub

    ' Open Recordset
    Public Function OpenRecordSet(ByRef objRecordset As Object, ByVal strQuery As String, ByRef objConnection As Object, Optional ByVal CursorType As AppDefinitions.CursorType = AppDefinitions.CursorType.adOpenDynamic, Optional ByVal LockType As AppDefinitions.RecordLockType = AppDefinitions.RecordLockType.adLockPessimistic, Optional ByVal CursorLocation As AppDefinitions.CursorLocation = AppDefinitions.CursorLocation.adUseServer) As Boolean

        ' The result starts as True and only the error handler sets it to False, so True means
        ' every property assignment and Open completed. Defaults are a dynamic cursor with
        ' pessimistic locking on a server-side cursor.
        On Error GoTo ErrHandle

        OpenRecordSet = True

        If objRecordset Is Nothing = True Then
            objRecordset = CreateObject("ADODB.Recordset")
        End If

        If objRecordset Is Nothing = False Then

            ' Lock type, cursor type, cursor location and connection are all set before Open,
            ' because the recordset reads them when it opens.
            With objRecordset
                .LockType = LockType
                .CursorType = CursorType
                .CursorLocation = CursorLocation
                .ActiveConnection = objConnection
                .Open(strQuery)
            End With

        End If

        Exit Function

ErrHandle:
        OpenRecordSet = False
        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "OpenRecordset")

    End Function

    ' Close Recordset
    Public Sub CloseRecordset(ByRef objRecordset As Object, Optional ByRef blnSetNothing As Boolean = True)

        ' Errors resume at the next line, so a failed CancelUpdate still leads to the second Close
        ' and then to the reference being cleared.
        On Error GoTo ErrHandle

        If objRecordset Is Nothing = True Then
            Exit Sub
        End If

        If objRecordset.State = 1 Then
            objRecordset.Close()
            ' A failed Close leaves the recordset open. CancelUpdate then drops a pending
            ' edit that kept the recordset from closing, and Close runs again.
            If objRecordset.State = 1 Then
                objRecordset.CancelUpdate()
                objRecordset.Close()
            End If
        End If

        ' Passing False keeps the closed recordset object, so the caller can set it up and open it
        ' again without creating a new one.
        If blnSetNothing = True Then
            objRecordset = Nothing
        End If

        Exit Sub

ErrHandle:
        Resume Next

    End Sub

    ''' <summary>
    ''' Appends one error line to the error log file under mGlob.CurrentPath, writing a banner first
    ''' when the file does not exist yet. On Error Resume Next lets a failure in any step pass
    ''' silently, so writing the log never raises to the caller.
    ''' </summary>
    Private Sub WriteToErrorLogFile(ByVal strHostName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strErrorItemDesc As String, ByVal strModuleName As String, ByVal strFunctionName As String)
        On Error Resume Next

        Dim blnWriteSplash As Boolean
        Dim intFileRef As Short
        Dim intTab As Short

        ' The attribute mask makes Dir also find the file when it is read-only, hidden or system;
        ' an empty result means the file is absent, so the banner is written once at the top of a
        ' new file.
        If Len(Dir(mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
            blnWriteSplash = True
        Else
            blnWriteSplash = False
        End If

        ' FreeFile supplies a file number not used by any other open file in this process.
        intFileRef = FreeFile()
        FileOpen(intFileRef, mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), OpenMode.Append)

        If blnWriteSplash Then
            PrintLine(intFileRef, Space(24) & "NTFS Security Manager v2.2" & Space(1) & "Error Log")
            PrintLine(intFileRef, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(intFileRef, "Copyright © 2012-2013 Pelvera. All Rights Reserved.")
            PrintLine(intFileRef, "-----------------------------------------------------------------------------------------------------------")
        End If


        intTab = 90 - Len(strModuleName & "-" & strFunctionName & Space(8) & strHostName)
        ' Print writes without ending the line, so the date and time share one line with the
        ' fields that PrintLine adds; the "0#" format pads single digits, so month 3 prints as 03.
        Print(intFileRef, VB6.Format(Month(Now()), "0#") & "-" & VB6.Format(DateAndTime.Day(Now()), "0#") & "-" & VB6.Format(Year(Now()), "####"))
        Print(intFileRef, " " & VB6.Format(Hour(Now()), "0#") & ":" & VB6.Format(Minute(Now()), "0#") & ":" & VB6.Format(Second(Now()), "0#"))

        ' Fields are separated by tabs in the order module-function, host, error number, message
        ' and item description.
        PrintLine(intFileRef, Space(3) & strModuleName & "-" & strFunctionName & vbTab & strHostName & vbTab & lngErrorNumber & vbTab & strErrorMessage & vbTab & strErrorItemDesc)

        FileClose(intFileRef)

    End Sub

    Public Sub SetErrorInfo(ByVal strReportDBName As String, ByVal strHostName As String, ByVal strReportID As String, _
                            ByVal strErrorItemDesc As String, ByVal lngErrorNumber As Integer, _
                            ByVal strErrorMessage As String, ByVal strModuleName As String, _
                            ByVal strFunctionName As String)

        ' Records an error twice: first in the text log, then as a new row in tblError of the
        ' report database. Module and function names reach only the text log; the table row stores
        ' host, report ID, error number, item description and message.
        On Error GoTo ErrHandle

        Dim objConnection As Object
        Dim objRecordset As Object

        objConnection = Nothing
        objRecordset = Nothing

        WriteToErrorLogFile(strHostName, lngErrorNumber, strErrorMessage, strErrorItemDesc, strModuleName, strFunctionName)

        If OpenConnection(objConnection, strReportDBName) = True Then

            ' The "where 1=2" filter returns no rows but still gives an updatable recordset with
            ' tblError's columns, so AddNew can append one row without reading existing data; the
            ' recordset is forward-only with optimistic locking.
            If OpenRecordSet(objRecordset, "Select * from [tblError] where 1=2", objConnection, AppDefinitions.CursorType.adOpenForwardOnly, AppDefinitions.RecordLockType.adLockOptimistic) = True Then

                objRecordset.AddNew()
                objRecordset("Src") = strHostName
                objRecordset("ReportName") = strReportID
                objRecordset("ErrorNumber") = lngErrorNumber
                objRecordset("ErrorItemName") = strErrorItemDesc
                objRecordset("ErrorMessage") = strErrorMessage
                ' Update writes the new row to the table; without it the values set after AddNew
                ' are not saved.
                objRecordset.Update()

                CloseRecordset(objRecordset)
            End If

            CloseConnection(objConnection)
        End If

' Objects already closed on the normal path are Nothing here, so these calls act only after an
' error interrupted the work.
CleanUp:

        If objConnection IsNot Nothing Then
            CloseConnection(objConnection)
        End If

        If objRecordset IsNot Nothing Then
            CloseRecordset(objRecordset)
        End If

        Exit Sub

ErrHandle:
        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "SetErrorInfo")
        Resume CleanUp

    End Sub

    Public Sub SetReportCollectionStatus(ByRef strDomainName As String, ByRef strHostName As String, ByRef strReportID As String, ByRef strReportName As String, ByRef strReportDBName As String, ByRef strStatus As String)
        ' Appends one row to tblStatus in an MDB report database, with Src set to the domain name,
        ' ReportName to strReportName and ReportStatus to strStatus. Each value passes through
        ' Quotes, so embedded single quotes are doubled.
        On Error GoTo ErrHandle

        Dim objConnection As Object

        objConnection = Nothing

        ' The connection is created here, so OpenConnection reuses this object instead of creating
        ' its own.
        objConnection = CreateObject("ADODB.Connection")

        If OpenConnection(objConnection, strReportDBName) Then

            ' adExecuteNoRecords tells ADO the statement returns no rows, so no recordset is
            ' built.
            objConnection.Execute("Insert into tblStatus ([Src], [ReportName], [ReportStatus]) Values(" & Quotes(strDomainName) & "," & Quotes(strReportName) & "," & Quotes(strStatus) & ")", , mGlob.adExecuteNoRecords)
            CloseConnection(objConnection)
        End If

CleanUp:

        If objConnection IsNot Nothing Then
            CloseConnection(objConnection)
        End If

        Exit Sub

ErrHandle:
        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "SetReportCollectionStatus")
        Resume CleanUp

    End Sub

    Public Sub SetReportStatus(ByRef strHostName As String, ByRef strReportID As String, ByRef strReportName As String, ByRef strReportDBName As String, ByRef strStatus As String)
        ' Appends one status row, choosing the store from the configured back end: for MDB,
        ' strReportDBName is an MDB path opened through OpenConnection; otherwise it is a SQL
        ' Server catalog opened through OpenDBConnectionEx. Src receives the host name.
        On Error GoTo ErrHandle
        Dim objConnection As Object
        objConnection = Nothing
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            If OpenConnection(objConnection, strReportDBName) Then
                objConnection.Execute("Insert into tblStatus ([Src], [ReportName], [ReportStatus]) Values(" & Quotes(strHostName) & "," & Quotes(strReportName) & "," & Quotes(strStatus) & ")", , mGlob.adExecuteNoRecords)
                CloseConnection(objConnection)
            End If
        Else
            If OpenDBConnectionEx(objConnection, strReportDBName) Then
                objConnection.Execute("Insert into [tblStatus] ([Src], [ReportName], [ReportStatus]) Values(" & Quotes(strHostName) & "," & Quotes(strReportName) & "," & Quotes(strStatus) & ")", , mGlob.adExecuteNoRecords)
                CloseDBConnectionEx(objConnection)
            End If
        End If

CleanUp:

        If objConnection IsNot Nothing Then
            ' The cleanup close must match the back end, because CloseDBConnectionEx does nothing
            ' unless the back end is SQL.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseDBConnectionEx(objConnection)
            Else
                CloseConnection(objConnection)
            End If
        End If

        Exit Sub

ErrHandle:
        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "SetReportStatus")
        Resume CleanUp

    End Sub

    Public Sub SetReportStatusForEnumeration(ByRef strHostName As String, ByRef strReportID As String, ByRef strReportName As String, ByRef strReportDBName As String, ByRef strStatus As String)
        ' Same as SetReportStatus except that on the SQL back end the row goes to
        ' EnumerationtblStatus; the MDB path still writes tblStatus.
        On Error GoTo ErrHandle
        Dim objConnection As Object
        objConnection = Nothing
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            If OpenConnection(objConnection, strReportDBName) Then
                objConnection.Execute("Insert into tblStatus ([Src], [ReportName], [ReportStatus]) Values(" & Quotes(strHostName) & "," & Quotes(strReportName) & "," & Quotes(strStatus) & ")", , mGlob.adExecuteNoRecords)
                CloseConnection(objConnection)
            End If
        Else
            If OpenDBConnectionEx(objConnection, strReportDBName) Then
                objConnection.Execute("Insert into [EnumerationtblStatus] ([Src], [ReportName], [ReportStatus]) Values(" & Quotes(strHostName) & "," & Quotes(strReportName) & "," & Quotes(strStatus) & ")", , mGlob.adExecuteNoRecords)
                CloseDBConnectionEx(objConnection)
            End If
        End If

CleanUp:

        If objConnection IsNot Nothing Then
            ' Picks the close routine that matches the back end, as in SetReportStatus.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseDBConnectionEx(objConnection)
            Else
                CloseConnection(objConnection)
            End If
        End If

        Exit Sub

ErrHandle:
        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "SetReportStatusForEnumeration")
        Resume CleanUp

    End Sub

    ''' <summary>
    ''' True only for the three codes listed; every other code, including 0, gives False.
    ''' </summary>
    Public Function IsCriticalErrorCode(ByVal lngErrorCode As Integer) As Boolean
        IsCriticalErrorCode = False

        If lngErrorCode = -2147016646 Or _
            lngErrorCode = -2147016689 Or _
            lngErrorCode = -2147016672 _
            Then
            IsCriticalErrorCode = True
        End If
    End Function

    Public Function WMIOpenObjectEx(ByVal strHostName As String, ByVal strWMINameSpace As String, ByVal strUserName As String, ByVal strPassword As String, ByRef objBindedObjectReference As Object, ByRef varErrorInfo As Object) As Boolean

        ' On Error Resume Next lets execution continue after each failing call, so failures are
        ' found by testing Err.Number after ConnectServer. On failure varErrorInfo becomes a
        ' two-element array holding the number in (0) and the description in (1), the layout the
        ' callers read.
        On Error Resume Next

        Dim blnResult As Boolean
        Dim lngErrNum As Integer
        Dim objLocator As Object
        Dim strErrDesc As String

        WMIOpenObjectEx = True
        blnResult = True

        objLocator = CreateObject("WbemScripting.SWbemLocator")

        If objLocator IsNot Nothing Then

            ' Clearing first makes the following Err.Number test reflect only ConnectServer.
            Err.Clear()
            objBindedObjectReference = objLocator.ConnectServer(strHostName, strWMINameSpace, strUserName, strPassword)

            'credentials cannot be used for a local connection
            If Err.Number = -2147217308 Then
                Err.Clear()
                ' The retry omits the server name, which binds to the local machine, and passes
                ' empty credentials.
                objBindedObjectReference = objLocator.ConnectServer(, strWMINameSpace, "", "")
            End If

            If Err.Number <> 0 Then
                ' The stored code is Err.Number, the code raised by ConnectServer, and the
                ' description is the error text from Err.
                lngErrNum = Err.Number
                strErrDesc = Err.Description
                ReDim varErrorInfo(1)
                varErrorInfo(0) = lngErrNum
                varErrorInfo(1) = strErrDesc
                blnResult = False
            End If

            If objBindedObjectReference IsNot Nothing Then
                ' The impersonation level is set on the bound service before callers run queries
                ' through it; the check skips it when no object was returned.
                objBindedObjectReference.Security_.ImpersonationLevel = 3
            End If

        End If

        WMIOpenObjectEx = blnResult

    End Function

    Public Function OpenLDAPConnectionEx(ByVal strHostName As String, ByVal strUserName As String, ByVal strPassword As String) As Boolean

        Dim blnResult As Boolean = False
        Dim objEntry As DirectoryEntry

        Try
            objEntry = New DirectoryEntry("LDAP://" & strHostName, strUserName, strPassword)

            If objEntry IsNot Nothing Then
                If objEntry.Guid.ToString() IsNot Nothing Then
                    If Not String.IsNullOrEmpty(objEntry.Guid.ToString()) Then
                        blnResult = True
                    End If
                End If
            End If

        Catch ex As Exception
            ' Err.Number is set from the caught exception; two codes get fixed messages and any
            ' other code shows the exception text.
            If Err.Number = -2147467259 Then
                MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            ElseIf Err.Number = -2147023677 Then
                MessageBox.Show("Logon failure : unknown username or bad password", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Else
                MessageBox.Show(ex.Message, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "OpenLDAPConnectionEx for domain=" & strHostName)
            blnResult = False
        End Try

        Return blnResult

    End Function

    Public Function Zap(ByVal strTableName As String, ByVal strDBName As String, Optional ByVal strCondition As String = "") As Boolean

        ' Deletes rows from a Jet table: "Delete from <table>", plus " Where <condition>" when one
        ' is given, so an empty condition removes every row. Zap("tblStatus", db, "Src='A'") runs
        ' "Delete from tblStatus Where Src='A'". Returns True once the statement runs; when the
        ' database cannot be opened it exits with the default False.
        On Error GoTo ErrHandle

        Dim objConnection As Object

        objConnection = Nothing

        If OpenConnection(objConnection, strDBName) = True Then
            objConnection.Execute("Delete from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""), , mGlob.adExecuteNoRecords)
            CloseConnection(objConnection)

            Return True
        End If

        Exit Function

ErrHandle:
        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "Zap")
        CloseConnection(objConnection)
        Zap = False
    End Function


    Public Function IsHostAvailable(ByVal strTargetHostName As String, ByRef lngStatusCode As Integer, ByRef varErrorInfo As Object) As Boolean

        ' Pings through WMI on the local machine (host Nothing, no credentials), querying
        ' Win32_PingStatus for the target address. lngStatusCode starts at -1, so when the bind
        ' fails or the query returns no row the result is False with a code of -1; when the bind
        ' fails, varErrorInfo already holds the error from WMIOpenObjectEx.
        On Error GoTo ErrHandle

        Dim blnAvailable As Boolean
        Dim objPing As Object = Nothing
        Dim arrPingInfo As Object
        Dim objInfo As Object
        Dim lngErrnum As Integer
        Dim strErrdesc As String


        lngStatusCode = -1

        If WMIOpenObjectEx(Nothing, "root\cimv2", Nothing, Nothing, objPing, varErrorInfo) Then

            arrPingInfo = objPing.ExecQuery("SELECT * FROM Win32_PingStatus WHERE Address = " & Quotes(strTargetHostName))
            ' Each row overwrites the code, so the last row returned decides the result.
            For Each objInfo In arrPingInfo

                If IsDBNull(objInfo.StatusCode) = False Then
                    lngStatusCode = objInfo.StatusCode
                Else
                    lngStatusCode = 11003 'show unable to resolve ip address so set status code to this
                End If

            Next

            ' Any row sets a code of zero or more, so True means the query produced a reply
            ' record; ConnectToComputer goes on to WMI only when the code is 0, so a row with
            ' 11003 still counts here but blocks the bind there.
            If lngStatusCode >= 0 Then
                blnAvailable = True
            End If

        End If

CleanUp:
        IsHostAvailable = blnAvailable

        objPing = Nothing
        arrPingInfo = Nothing

        Exit Function

ErrHandle:
        lngErrnum = Err.Number
        strErrdesc = Err.Description

        mGlob.WriteToLog(lngErrnum, strErrdesc, msZModuleName, "IsHostAvailable")

        ReDim varErrorInfo(1)
        varErrorInfo(0) = lngErrnum
        varErrorInfo(1) = strErrdesc

        blnAvailable = False
        Resume CleanUp

    End Function

    ''' <summary>
    ''' Wraps the value in single quotes and doubles any embedded single quote, so it's becomes
    ''' 'it''s'; used for every string value built into SQL text in this module.
    ''' </summary>
    Public Function Quotes(ByVal varData As Object) As String

        Return "'" & Replace(varData, "'", "''") & "'"

    End Function

    Public Function HasData(ByRef strQuery As String, ByRef strDbFullName As String) As Boolean

        ' Returns True when the query yields at least one row from the MDB file at strDbFullName,
        ' opening its own Jet connection from a full connection string rather than through
        ' OpenConnection. HasData stays False when the connection or query fails.
        On Error GoTo ErrHandle

        Dim objConn As Object
        Dim objRs As Object

        objConn = Nothing
        objRs = Nothing

        objConn = CreateObject("ADODB.Connection")
        objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDbFullName)

        If objConn.State Then

            ' Execute returns a recordset; EOF on a freshly opened recordset means it has no rows.
            objRs = objConn.Execute(strQuery)

            If objRs Is Nothing = False Then

                If objRs.State Then

                    HasData = Not objRs.EOF

                    objRs.Close()
                End If
            End If

            objConn.Close()
        End If

' The success path also runs on into this block, so it serves as the common cleanup; the State
' checks stop objects that were already closed above from being closed again.
ErrHandle:
        If objRs Is Nothing = False Then
            If objRs.State Then
                objRs.Close()
            End If
        End If

        If objConn.State Then
            objConn.Close()
        End If

        objRs = Nothing
        objConn = Nothing

    End Function


    Public Sub GetComputersInDomain(ByVal strDomainName As String, ByVal strDatabaseName As String)

        ' Fills tblServers for a domain only when the database has no rows for it yet, so the
        ' support component enumerates each domain once per database.
        On Error GoTo ErrHandle

        Dim objARKInfo As Object
        Dim strQuery As String

        strQuery = "Select * from tblServers where [Domain Name]=" & Quotes(strDomainName)

        If HasData(strQuery, strDatabaseName) = False Then

            objARKInfo = CreateObject("NTFSManagerSupport.ARKInfo")

            ' The support component is told where the error log file is before it starts work, so
            ' its errors go to the same file as this module's.
            objARKInfo.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)

            objARKInfo.GetComputersInDomain(strDomainName, strDatabaseName, 0)

        End If

CleanUp:
        objARKInfo = Nothing
        Exit Sub

ErrHandle:
        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "GetComputersInDomain")
        Resume CleanUp

    End Sub

    ' Convert WMI Date format (YYYYMMDDHHMMSS) to Normal date time format
    Public Function WMIDateToString(ByVal dtmDate As Object) As DateTime

        ' Slices a WMI datetime string by position: year from characters 1-4, month 5-6, day 7-8,
        ' hour 9-10, minute 11-12, second 13-14. The month number is replaced by its name, so "03"
        ' becomes the third month's name and CDate reads an unambiguous textual month whatever the
        ' day/month order of the current culture. Asterisks, which WMI uses for unspecified parts,
        ' become zeros; if the result cannot be parsed, the error handler returns the fixed
        ' fallback date.
        On Error GoTo ErrHandle

        Dim strDateTime As String
        Dim mMonth As String
        Dim mDay As String
        Dim mYear As String
        Dim mHour As String
        Dim mMinute As String
        Dim mSecond As String
        Dim lMonth As Integer
        Dim dtmValueDate As DateTime

        mMonth = Mid(dtmDate, 5, 2)
        mDay = Mid(dtmDate, 7, 2)

        mYear = Left(dtmDate, 4)

        mHour = Mid(dtmDate, 9, 2)
        mMinute = Mid(dtmDate, 11, 2)
        mSecond = Mid(dtmDate, 13, 2)

        If ISEmpty(mMonth) = False Then
            ' A month of "**" is left as text and becomes "00" at the Replace below, which CDate
            ' then rejects.
            If InStr(mMonth, "*") = 0 Then
                lMonth = mMonth
                mMonth = MonthName(lMonth)
            End If
        End If

        strDateTime = mDay & "/" & mMonth & "/" & mYear & " " & mHour & ":" & mMinute & ":" & mSecond
        strDateTime = Replace(strDateTime, "*", "0")

        dtmValueDate = CDate(strDateTime)
        strDateTime = FormatDateTime(dtmValueDate, DateFormat.GeneralDate)

CleanUp:
        WMIDateToString = dtmValueDate
        Exit Function

ErrHandle:
        dtmValueDate = #1/1/1601#
        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "WMIDateToString")
        Resume CleanUp

    End Function

    Public Function ConnectToComputer(ByRef objConnMGR As Object, ByVal strDomainName As String, ByVal strHostName As String, ByVal strWMINameSpace As String, _
                                        ByVal strUserName As String, ByVal strPassword As String, ByRef objBindedObjectReference As Object, _
                                        ByRef blnCanPingHost As Boolean, ByVal lngWndHandle As Integer, _
                                        ByRef ConnectionStatusValue As AppDefinitions.ConnectionStatus, _
                                        ByRef blnConnectionObjectAdded As Boolean, ByRef varErrorInfo As Object) As Boolean

        ' Tries to reach a host in three stages: an optional WMI ping, a WMI bind, and on an
        ' access error a credential prompt whose result is stored in the connection manager. The
        ' ByRef arguments report back ping success, the connection status, whether a manager entry
        ' was added, and varErrorInfo as a number/description pair.
        On Error GoTo ErrHandle

        Dim blnWMIOpen As Boolean
        Dim objConnAsInfo As Object = Nothing
        Dim strUsrName As String
        Dim strPswd As String
        Dim strGenKey As String
        Dim objDlgConnectAs As ConnectAsDialog
        Dim lngHostRespCode As Integer
        Dim enmConnectionStatusValue As AppDefinitions.ConnectionStatus

        blnWMIOpen = False
        lngHostRespCode = -1
        enmConnectionStatusValue = ConnectionStatusValue
        blnConnectionObjectAdded = False

        ' On entry blnCanPingHost asks for a ping; on return it holds whether the ping query
        ' produced a reply record.
        If blnCanPingHost Then
            blnCanPingHost = IsHostAvailable(strHostName, lngHostRespCode, varErrorInfo)
            If blnCanPingHost = False Then
                ' The ping error is logged and cleared so later checks of varErrorInfo see only
                ' what the WMI bind reports.
                If Not IsNothing(varErrorInfo) Then
                    mGlob.WriteToLog(varErrorInfo(0), varErrorInfo(1) & " - pinged " & strHostName, msZModuleName, "ConnectToComputer")
                    varErrorInfo = Nothing
                End If
            End If
        End If

        ' The bind runs when no ping was done, when the ping query failed, or when the reply code
        ' is 0; a reply with another code, say 11003, skips to the Else branch and reports that
        ' code with "Unable to Bind to computer".
        If blnCanPingHost = False Or lngHostRespCode = 0 Then

            blnWMIOpen = WMIOpenObjectEx(strHostName, strWMINameSpace, strUserName, strPassword, objBindedObjectReference, varErrorInfo)

            ' A non-zero window handle means there is a UI to show the credential dialog; with 0 a
            ' failed bind is simply returned as False.
            If lngWndHandle Then
                If blnWMIOpen = False Then
                    If Not IsNothing(varErrorInfo) Then

                        ' Only these three bind errors lead to the credential prompt; any other
                        ' error is returned unchanged in varErrorInfo.
                        If ((varErrorInfo(0) = -2147024896) Or (varErrorInfo(0) = -2147217405) Or (varErrorInfo(0) = -2147024891)) Then

                            If Not (objConnMGR Is Nothing) Then
                                ' An existing manager entry for the domain replaces the status the
                                ' caller passed, so a domain already marked connected or cancelled
                                ' is not prompted again.
                                If objConnMGR.GetConnectionObject(strDomainName, objConnAsInfo) Then
                                    'Now that connection exists
                                    'fetch info about connection
                                    enmConnectionStatusValue = objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyConnectionStatus)
                                    strUsrName = objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyUserName)
                                    strPswd = objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyPassword)
                                    objConnAsInfo = Nothing
                                End If

                                ' The dialog is shown only while the domain is not connected.
                                If enmConnectionStatusValue = AppDefinitions.ConnectionStatus.ConMGRConnectionStatusNotConnected Then

                                    objConnAsInfo = New NTFSManagerCommon.ConnectAsInfo
                                    objConnAsInfo.SetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyDomainName, strDomainName)
                                    objConnAsInfo.SetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyHostName, strHostName)

                                    objDlgConnectAs = New ConnectAsDialog

                                    objDlgConnectAs.ConnectAsInfoObject = objConnAsInfo
                                    objDlgConnectAs.ShowDialog()

                                    If objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyLoginCanceled) = False Then

                                        strUsrName = objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyUserName)
                                        strPswd = objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyPassword)

                                        ' The entered credentials are stored under the domain as
                                        ' connected; a non-blank key means the manager accepted
                                        ' them, and the function then returns True with
                                        ' blnConnectionObjectAdded set and status Connected,
                                        ' without binding WMI again.
                                        strGenKey = AddUserContextInfoOfDomainToConnMGR(objConnMGR, strDomainName, strHostName, strUsrName, strPswd, AppDefinitions.ConnectionStatus.ConMGRConnectionStatusConnected)

                                        If ISEmpty(strGenKey) = False Then
                                            blnConnectionObjectAdded = True
                                            ConnectionStatusValue = AppDefinitions.ConnectionStatus.ConMGRConnectionStatusConnected
                                            blnWMIOpen = True
                                        End If
                                    Else
                                        ' A cancelled dialog carries the last connection error: a
                                        ' non-zero code either reports invalid credentials with
                                        ' the stored description or is treated as a user cancel,
                                        ' and 0 is always a user cancel with code 1223.
                                        lngHostRespCode = objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMgrPropertyLastConnectionError)
                                        If lngHostRespCode Then
                                            If lngHostRespCode = -2147221164 Then 'invalid credentials
                                                ConnectionStatusValue = AppDefinitions.ConnectionStatus.ConMGRConnectionStatusNotConnected
                                                ReDim varErrorInfo(1)
                                                varErrorInfo(0) = lngHostRespCode
                                                varErrorInfo(1) = objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMgrPropertyLastConnectionErrorDesc)
                                            Else
                                                'actually user chose not to enter credentials again
                                                ConnectionStatusValue = AppDefinitions.ConnectionStatus.ConMGRConnectionStatusCancelled
                                                ReDim varErrorInfo(1)
                                                varErrorInfo(0) = 1223S
                                                varErrorInfo(1) = "The operation was canceled by the user."
                                            End If
                                        Else
                                            ConnectionStatusValue = AppDefinitions.ConnectionStatus.ConMGRConnectionStatusCancelled
                                            ReDim varErrorInfo(1)
                                            varErrorInfo(0) = 1223S
                                            varErrorInfo(1) = "The operation was canceled by the user."
                                        End If
                                    End If


                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Else
            blnWMIOpen = False
            ReDim varErrorInfo(1)
            varErrorInfo(0) = lngHostRespCode
            varErrorInfo(1) = "Unable to Bind to computer"
        End If

CleanUp:

        objConnAsInfo = Nothing
        ConnectToComputer = blnWMIOpen

        Exit Function

' Any unexpected error is logged and the function returns whatever blnWMIOpen held at that point.
ErrHandle:
        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "ConnectToComputer")
        Resume CleanUp

    End Function

    Public Function ConnectToComputer_WMIRegistry(ByRef objConnMGR As Object, ByVal strDomainName As String, ByVal strHostName As String, ByVal strWMINameSpace As String, _
                                        ByVal strUserName As String, ByVal strPassword As String, ByRef objBindedObjectReference As Object, _
                                        ByRef blnCanPingHost As Boolean, ByVal lngWndHandle As Integer, _
                                        ByRef ConnectionStatusValue As AppDefinitions.ConnectionStatus, _
                                        ByRef blnConnectionObjectAdded As Boolean, ByRef varErrorInfo As Object, Optional ByVal currentowner As Windows.Forms.Form = Nothing) As Boolean

        ' Same flow as ConnectToComputer, with two differences: the credential dialog is shown
        ' modal to currentowner, and when the manager already records the domain as connected,
        ' blnConnectionObjectAdded is set to True although no prompt is shown.
        On Error GoTo ErrHandle

        Dim blnWMIOpen As Boolean
        Dim objConnAsInfo As Object = Nothing
        Dim strUsrName As String
        Dim strPswd As String
        Dim strGenKey As String
        Dim objDlgConnectAs As ConnectAsDialog
        Dim lngHostRespCode As Integer
        Dim enmConnectionStatusValue As AppDefinitions.ConnectionStatus


        blnWMIOpen = False
        lngHostRespCode = -1
        enmConnectionStatusValue = ConnectionStatusValue
        blnConnectionObjectAdded = False

        If blnCanPingHost Then
            blnCanPingHost = IsHostAvailable(strHostName, lngHostRespCode, varErrorInfo)
            If blnCanPingHost = False Then
                If Not IsNothing(varErrorInfo) Then
                    mGlob.WriteToLog(varErrorInfo(0), varErrorInfo(1) & " - pinged " & strHostName, msZModuleName, "ConnectToComputer")
                    varErrorInfo = Nothing
                End If
            End If
        End If

        If blnCanPingHost = False Or lngHostRespCode = 0 Then

            blnWMIOpen = WMIOpenObjectEx(strHostName, strWMINameSpace, strUserName, strPassword, objBindedObjectReference, varErrorInfo)

            If lngWndHandle Then
                If blnWMIOpen = False Then
                    If Not IsNothing(varErrorInfo) Then

                        If ((varErrorInfo(0) = -2147024896) Or (varErrorInfo(0) = -2147217405) Or (varErrorInfo(0) = -2147024891)) Then

                            If Not (objConnMGR Is Nothing) Then
                                If objConnMGR.GetConnectionObject(strDomainName, objConnAsInfo) Then
                                    'Now that connection exists
                                    'fetch info about connection
                                    enmConnectionStatusValue = objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyConnectionStatus)
                                    strUsrName = objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyUserName)
                                    strPswd = objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyPassword)
                                    objConnAsInfo = Nothing
                                End If

                                If enmConnectionStatusValue = AppDefinitions.ConnectionStatus.ConMGRConnectionStatusNotConnected Then

                                    objConnAsInfo = New NTFSManagerCommon.ConnectAsInfo
                                    objConnAsInfo.SetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyDomainName, strDomainName)
                                    objConnAsInfo.SetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyHostName, strHostName)

                                    objDlgConnectAs = New ConnectAsDialog

                                    objDlgConnectAs.ConnectAsInfoObject = objConnAsInfo
                                    ' Passing Nothing as owner gives the same result as ShowDialog
                                    ' with no owner.
                                    objDlgConnectAs.ShowDialog(currentowner)

                                    If objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyLoginCanceled) = False Then

                                        strUsrName = objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyUserName)
                                        strPswd = objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyPassword)

                                        strGenKey = AddUserContextInfoOfDomainToConnMGR(objConnMGR, strDomainName, strHostName, strUsrName, strPswd, AppDefinitions.ConnectionStatus.ConMGRConnectionStatusConnected)

                                        If ISEmpty(strGenKey) = False Then
                                            blnConnectionObjectAdded = True
                                            ConnectionStatusValue = AppDefinitions.ConnectionStatus.ConMGRConnectionStatusConnected
                                            blnWMIOpen = True
                                        End If
                                    Else
                                        lngHostRespCode = objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMgrPropertyLastConnectionError)
                                        If lngHostRespCode Then
                                            If lngHostRespCode = -2147221164 Then 'invalid credentials
                                                ConnectionStatusValue = AppDefinitions.ConnectionStatus.ConMGRConnectionStatusNotConnected
                                                ReDim varErrorInfo(1)
                                                varErrorInfo(0) = lngHostRespCode
                                                varErrorInfo(1) = objConnAsInfo.GetInfo(AppDefinitions.ConnectionProperty.ConMgrPropertyLastConnectionErrorDesc)
                                            Else
                                                'actually user chose not to enter credentials again
                                                ConnectionStatusValue = AppDefinitions.ConnectionStatus.ConMGRConnectionStatusCancelled
                                                ReDim varErrorInfo(1)
                                                varErrorInfo(0) = 1223S
                                                varErrorInfo(1) = "The operation was canceled by the user."
                                            End If
                                        Else
                                            ConnectionStatusValue = AppDefinitions.ConnectionStatus.ConMGRConnectionStatusCancelled
                                            ReDim varErrorInfo(1)
                                            varErrorInfo(0) = 1223S
                                            varErrorInfo(1) = "The operation was canceled by the user."
                                        End If
                                    End If
                                Else
                                    ' This branch runs when the stored status is anything other
                                    ' than NotConnected; only a Connected status marks the manager
                                    ' entry as present.
                                    If enmConnectionStatusValue = AppDefinitions.ConnectionStatus.ConMGRConnectionStatusConnected Then
                                        blnConnectionObjectAdded = True
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Else
            blnWMIOpen = False
            ReDim varErrorInfo(1)
            varErrorInfo(0) = lngHostRespCode
            varErrorInfo(1) = "Unable to Bind to computer"
        End If

CleanUp:

        objConnAsInfo = Nothing
        ConnectToComputer_WMIRegistry = blnWMIOpen

        Exit Function

ErrHandle:
        ' Errors here are logged under the name ConnectToComputer, so the log does not tell the
        ' two variants apart.
        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "ConnectToComputer")
        Resume CleanUp

    End Function

    Public Function AddUserContextInfoOfDomainToConnMGR(ByRef objConMGR As Object, ByVal strDomainName As String, ByVal strHostName As String, ByVal strAccount As String, ByVal strAuthInfo As String, ByVal ConnectionStatusValue As AppDefinitions.ConnectionStatus) As String

        ' Builds a credential object keyed by the domain name (the connection ID equals
        ' strDomainName) and adds it to the manager. Returns the domain name as the key when
        ' AddConnection accepts it; it returns Nothing when the manager refuses or is Nothing,
        ' which callers test with ISEmpty because Trim of Nothing gives "".
        Dim objCredentials As Object
        Dim strDomain As String
        Dim strAcc As String

        If objConMGR Is Nothing = False Then

            strDomain = strDomainName
            strAcc = strAccount

            objCredentials = New NTFSManagerCommon.ConnectAsInfo

            objCredentials.SetInfo(AppDefinitions.ConnectionProperty.ConMgrPropertyConnectionID, strDomain)
            objCredentials.SetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyDomainName, strDomainName)
            objCredentials.SetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyHostName, strHostName)
            objCredentials.SetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyUserName, strAcc)
            objCredentials.SetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyPassword, strAuthInfo)
            objCredentials.SetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyConnectionStatus, ConnectionStatusValue)

            If objConMGR.AddConnection(objCredentials) Then
                AddUserContextInfoOfDomainToConnMGR = strDomain
            Else
                AddUserContextInfoOfDomainToConnMGR = Nothing
            End If
        End If

        objCredentials = Nothing

    End Function

    ''' <summary>
    ''' Nothing, "" and strings of spaces all count as empty; "  " trims to "" and gives True.
    ''' </summary>
    Public Function ISEmpty(ByVal strName As String) As Boolean

        If Trim(strName) = "" Then
            ISEmpty = True
        Else
            ISEmpty = False
        End If

    End Function

    Public Function IsRegistryAccessAllowed(ByVal strHostName As String, ByVal Registrypath As String) As Boolean
        ' Opens HKEY_LOCAL_MACHINE on the remote host and then the given subkey read-only, closing
        ' both. True means both calls returned without an exception, even when the subkey does not
        ' exist and OpenSubKey returned Nothing; any exception gives False and is logged.
        Dim lngErrorNumber As Long
        Dim strErrorMessage As String
        IsRegistryAccessAllowed = False
        Try
            Dim baseKey As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, strHostName)
            Dim ref As RegistryKey = baseKey.OpenSubKey(Registrypath, False)
            If ref IsNot Nothing Then
                ref.Close()
            End If
            baseKey.Close()
            IsRegistryAccessAllowed = True
            Return IsRegistryAccessAllowed
        Catch ex As Exception
            lngErrorNumber = Err.Number
            strErrorMessage = Err.Description
            ' Error 5 gets a fixed text naming the host; other errors get the host name appended
            ' to the original description.
            If Err.Number = 5 Then
                strErrorMessage = "Access is Denied for" & Space(1) & strHostName
            Else
                strErrorMessage &= strHostName
            End If
            IsRegistryAccessAllowed = False
            mGlob.WriteToLog(lngErrorNumber, strErrorMessage, msZModuleName, "IsRegistryAccessAllowed")
        End Try

    End Function

    Public Function ShowWindowsConnectionDialog(ByVal handle As Integer, ByVal Servername As String) As Boolean
        ' Returns True at once when the remote registry is already reachable; otherwise it asks
        ' the system to connect to \\server with no user name or password, which lets the
        ' interactive flags show the credential prompt. A non-zero result becomes an exception in
        ' CheckNetResult, and the Catch then forces a disconnect of \\server and returns False.
        Dim newConnection As New NETRESOURCE
        ShowWindowsConnectionDialog = False

        Dim uniPath As String = String.Empty
        Try

            uniPath = "\\" & Servername

            ' 1 is the value of RESOURCETYPE_DISK declared above.
            newConnection.dwType = 1
            newConnection.lpRemoteName = uniPath

            Dim regPath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"


            If (Not IsRegistryAccessAllowed(Servername, regPath)) Then

                ' The handle becomes the owner window of any prompt; callers that pass 0 get a
                ' prompt with no owner.
                Dim hwnd As New IntPtr(handle)


                Dim [result] As Integer = WNetAddConnection3(hwnd, newConnection, Nothing, Nothing, &H9)
                CheckNetResult([result])


                ShowWindowsConnectionDialog = True
            Else

                ShowWindowsConnectionDialog = True
            End If
        Catch ex As Exception
            Dim retval As Integer = WNetCancelConnection2(uniPath, 0, True)
            ShowWindowsConnectionDialog = False
        End Try

    End Function

    ''' <summary>
    ''' Turns a non-zero WNet result into a Win32Exception carrying that code, so the caller handles
    ''' it in its Catch block.
    ''' </summary>
    Private Sub CheckNetResult(ByVal result As Integer)
        If result <> NO_ERROR Then
            Throw New Win32Exception(result)
        End If
    End Sub

    ''' <summary>
    ''' When ispowerexport is False, it checks registry access and falls back to the connection
    ''' prompt with no owner window; when True it only checks registry access and never prompts. Any
    ''' exception is logged and gives False.
    ''' </summary>
    Public Function Checkconnectionstatus(ByVal servername As String, ByVal ispowerexport As Boolean) As Boolean
        Dim isConnected As Boolean = False
        Try

            If Not ispowerexport Then

                If IsRegistryAccessAllowed(servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") Then
                    isConnected = True
                Else

                    If ShowWindowsConnectionDialog(0, servername) Then
                        isConnected = True
                    Else
                        isConnected = False
                    End If

                End If

            Else
                If IsRegistryAccessAllowed(servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") Then
                    isConnected = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "Checkconnectionstatus")
        End Try
        Return (isConnected)
    End Function

    ''' <summary>
    ''' Same as Checkconnectionstatus with the meaning reversed: the prompt fallback runs only when
    ''' ispowerexport is "Y". The compare is case-sensitive under the default binary text compare,
    ''' so "y" takes the registry-only path.
    ''' </summary>
    Public Function CheckSessionStatus(ByVal servername As String, ByVal ispowerexport As String) As Boolean

        Dim isConnected As Boolean = False
        Try

            If ispowerexport = "Y" Then

                If IsRegistryAccessAllowed(servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") Then
                    isConnected = True
                Else

                    If ShowWindowsConnectionDialog(0, servername) Then
                        isConnected = True
                    Else
                        isConnected = False
                    End If

                End If
            Else
                If IsRegistryAccessAllowed(servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") Then
                    isConnected = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "CheckSessionStatus")
        End Try
        Return (isConnected)
    End Function

    ''' <summary>
    ''' Same as CheckSessionStatus, but the handle is passed on as the owner window of the
    ''' connection prompt.
    ''' </summary>
    Public Function CheckSessionStatusWithHandle(ByVal handle As Integer, ByVal servername As String, ByVal ispowerexport As String) As Boolean

        Dim isConnected As Boolean = False
        Try

            If ispowerexport = "Y" Then

                If IsRegistryAccessAllowed(servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") Then
                    isConnected = True
                Else

                    If ShowWindowsConnectionDialog(handle, servername) Then
                        isConnected = True
                    Else
                        isConnected = False
                    End If

                End If
            Else
                If IsRegistryAccessAllowed(servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") Then
                    isConnected = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "CheckSessionStatusWithHandle")
        End Try
        Return (isConnected)
    End Function

    Public Function OpenSQLConnection(ByRef objConnectionObject As System.Data.SqlClient.SqlConnection, Optional ByVal strDatabaseName As String = "Master") As Boolean
        ' Opens a SqlClient connection to the configured server, using user name and password for
        ' SQL authentication or SSPI for Windows authentication; for example server SRV with
        ' Windows authentication and the default catalog gives "Data Source=SRV;Initial
        ' Catalog=Master;Integrated Security=SSPI". A new connection object is assigned to the
        ' ByRef argument on each call. When the auth mode is neither value, the string stays
        ' empty, the open fails, the error is logged and the result is False.
        Dim bolRes As Boolean = False
        Dim str As String = String.Empty

        Try

            If NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = AuthenticationMode.SQLAuthentication Then
                str = "Data Source=" & (NTFSManagerCommon.ADConnectionManager.SQLServerName) & ";" & _
                      "Initial Catalog=" & strDatabaseName & ";" & _
                      "User ID=" & NTFSManagerCommon.ADConnectionManager.SQLServerUserName & ";" & _
                      "Password=" & NTFSManagerCommon.ADConnectionManager.SQLServerUserPassword
            ElseIf NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = AuthenticationMode.WindowsAuthentication Then
                str = "Data Source=" & (NTFSManagerCommon.ADConnectionManager.SQLServerName) & ";" & _
                        "Initial Catalog=" & strDatabaseName & ";" & _
                        "Integrated Security=SSPI"
            End If

            objConnectionObject = New SqlClient.SqlConnection(str)
            objConnectionObject.Open()

            bolRes = True

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "OpenSQLConnection")
            bolRes = False
        Finally

        End Try

        OpenSQLConnection = bolRes
    End Function

    ''' <summary>
    ''' Returns True only when it closed a connection that was open; a closed connection gives
    ''' False, and a Nothing reference raises inside Try, is logged and also gives False. The
    ''' Finally block clears the reference on every path when SetNothing is True.
    ''' </summary>
    Public Function CloseSQLConnection(ByRef objConnectionObject As System.Data.SqlClient.SqlConnection, Optional ByVal SetNothing As Boolean = False) As Boolean
        Dim bolRes As Boolean = False
        Try
            If objConnectionObject.State = ConnectionState.Open Then
                objConnectionObject.Close()
                bolRes = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "CloseSQLConnection")
            bolRes = False
        Finally
            If SetNothing = True Then
                objConnectionObject = Nothing
            End If
        End Try
        CloseSQLConnection = bolRes
    End Function

    Public Function ZapSQLTable(ByVal Astr_TableName As String, _
                                                                   ByVal Astr_DbName As String, _
                                                                   Optional ByVal astrCondition As String = "") As Boolean

        ' SQL Server form of Zap: connects through OpenDBConnectionEx, where Astr_DbName is a
        ' catalog name, and runs "Delete from <table>" with an optional Where clause. Returns True
        ' only after the delete runs.
        Dim objConnection As Object
        Dim bolRes As Boolean = False

        objConnection = Nothing
        Try

            If OpenDBConnectionEx(objConnection, Astr_DbName) = True Then

                objConnection.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , mGlob.adExecuteNoRecords)
                CloseDBConnectionEx(objConnection)

                bolRes = True
            End If
            ' On the SQL path CloseDBConnectionEx has already set objConnection to Nothing, so
            ' this call returns at its first check.
            CloseConnection(objConnection)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "ZapSQLTable")
            CloseDBConnectionEx(objConnection)
        End Try
        ZapSQLTable = bolRes
    End Function

    Public Function OpenDBConnectionEx(ByRef objCnSrc As Object, ByVal strDestDBId As String) As Boolean

        ' Replaces objCnSrc with a new ADO connection using the sqloledb provider and opens it,
        ' but only when the back end is SQL; for example Windows authentication on server SRV and
        ' catalog Reports gives "Provider=sqloledb;Data Source=SRV;Initial
        ' Catalog=Reports;Integrated Security=SSPI". When the back end is not SQL, control runs on
        ' into the ErrHandle block, which logs and returns False.
        On Error GoTo ErrHandle

        Dim lngErrorNum As Integer
        Dim strErrDesc As String
        Dim bolRes As Boolean = False
        Dim strSQLServerName As String = String.Empty
        Dim strSQLUserName As String = String.Empty

        strSQLServerName = String.Empty

        ' Clearing first means a failed open or a non-SQL back end leaves the caller with Nothing,
        ' whatever object it passed in.
        objCnSrc = Nothing

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            objCnSrc = CreateObject("ADODB.Connection")
            If NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = AuthenticationMode.SQLAuthentication Then
                objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & NTFSManagerCommon.ADConnectionManager.SQLServerName & ";" & _
                                            "Initial Catalog=" & strDestDBId & ";" & _
                                            "User ID=" & NTFSManagerCommon.ADConnectionManager.SQLServerUserName & ";" & _
                                            "Password=" & NTFSManagerCommon.ADConnectionManager.SQLServerUserPassword

            ElseIf NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = AuthenticationMode.WindowsAuthentication Then
                objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & NTFSManagerCommon.ADConnectionManager.SQLServerName & ";" & _
                                            "Initial Catalog=" & strDestDBId & ";" & _
                                            "Integrated Security=SSPI"
            End If
            objCnSrc.open()
            bolRes = True
            Return bolRes
        End If

ErrHandle:
        lngErrorNum = Err.Number
        strErrDesc = Err.Description
        bolRes = False
        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "OpenDBConnectionEx")
        Return bolRes

        Return bolRes

    End Function

    Public Sub CloseDBConnectionEx(ByRef objCnSrc As Object)

        ' Closes and releases an ADO connection only when the back end is SQL; on any other back
        ' end the object is left as it is, so MDB connections need CloseConnection. Errors are
        ' logged and Resume Next continues, so a failed Close still reaches the line that sets the
        ' reference to Nothing.
        On Error GoTo ErrHandle

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            Err.Clear()
            If objCnSrc Is Nothing = False Then
                Err.Clear()
                If objCnSrc.state = 1 Then
                    objCnSrc.Close()
                End If
                Err.Clear()
                objCnSrc = Nothing
            End If

        End If

        Exit Sub

ErrHandle:

        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "CloseDBConnectionEx")
        Resume Next

    End Sub

    Public Sub CloseRecordsetEx(ByRef objRsSrc As Object)

        ' Recordset counterpart of CloseDBConnectionEx, with the same SQL-only rule and the same
        ' Resume Next so the reference is still cleared after a failed Close.
        On Error GoTo ErrHandle

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            Err.Clear()
            If objRsSrc Is Nothing = False Then
                Err.Clear()
                If objRsSrc.state = 1 Then
                    objRsSrc.Close()
                End If
                Err.Clear()
                objRsSrc = Nothing
            End If
        End If

        Exit Sub

ErrHandle:

        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "CloseRecordsetEx")
        Resume Next

    End Sub

    Public Function OpenRecordsetEx(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String) As Boolean

        ' On the SQL back end it reuses or creates the recordset, closes it if open so it can take
        ' a new query, and opens strQuery on objCnSrc with a keyset cursor and optimistic locking.
        ' Returns True after Open succeeds; on another back end, or on any error, execution
        ' reaches the handler, which logs and returns False.
        On Error GoTo ErrHandle

        Dim blnRes As Boolean = False

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            If objRsSrc Is Nothing Then
                objRsSrc = CreateObject("ADODB.Recordset")
            End If

            If objRsSrc.state = 1 Then
                objRsSrc.Close()
            End If
            Err.Clear()
            objRsSrc.open(strQuery, objCnSrc, AppDefinitions.CursorType.adOpenKeyset, AppDefinitions.RecordLockType.adLockOptimistic)

            blnRes = True

            Return blnRes
        End If

ErrHandle:

        mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "OpenRecordsetEx")
        blnRes = False
        Return blnRes

        Return blnRes

    End Function

    Public Function IsValidDBInputs(ByVal Servername As String, ByVal IsWindows As Boolean, ByVal Username As String, ByVal password As String)
        ' Requires a server name in every case and a user name and password only for SQL
        ' authentication; IsValidDBInputs("SRV", True, "", "") gives True because credentials are
        ' not checked for Windows authentication. Each GoTo error1 skips the assignment of True,
        ' so any missing input returns False. With no As clause the function returns its Boolean
        ' as Object.
        Dim bolRes As Boolean = False
        Try
            If (String.IsNullOrEmpty(Servername)) Then
                GoTo error1
            End If
            If Not IsWindows Then

                If (String.IsNullOrEmpty(Username)) Then
                    GoTo error1
                End If
                If (String.IsNullOrEmpty(password)) Then
                    GoTo error1
                End If
            End If
            bolRes = True

error1:
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, msZModuleName, "IsValidDBInputs")
        End Try
        Return bolRes
    End Function

End Module
End Namespace
