' Provides the analyser's shared data-access helpers for two backends: a Jet (Access) database
' file or SQL Server, with each routine choosing its branch from
' NTFSManagerCommon.ADConnectionManager.BackEndDatabase at the moment it runs. The MDB branch
' builds late-bound ADODB connections and recordsets directly with the Jet 4.0 provider. The SQL
' branch hands opening and closing to the NTFSManagerCommon ...Ex helpers and prefixes table names
' with a per-resource string. The report routines read filter and custom-view text, clear the
' error table after optionally showing ErrorMessageForm, and map a tblStatus row to "Done",
' "Canceled" or "NotCollected". Lower-level helpers open, close and delete, quote literals for SQL
' text built by concatenation, and probe or create SQL Server databases through master. Failures
' are written with WriteToLog or swallowed and turned into a False, empty or "Error" result rather
' than rethrown.
Imports NTFSManagerAnalyser
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Imports System.Security.Permissions
Imports System.Reflection
Imports Microsoft.VisualBasic
Imports System.Configuration
Imports System.Data
Imports System.IO
Imports NTFSManagerCommon

Namespace Global.Data
#Region "Module DatabaseModule"
''' <summary>
''' Members of a VB Module are shared and can be called without qualification anywhere in the
''' namespace, so names such as Quotes, HasData and OpenRecordSet are used directly by the routines
''' below.
''' </summary>
Module DatabaseModule
    ''' <summary>
    ''' Source tag that HasData, OpenRecordSet and the SQL Server helpers pass to WriteToLog; the
    ''' other routines pass their own literal tags instead.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSManager-Manager-modglob"

    Public Const DB_NAME_ENUMERATION_DATABASE As String = "NTFSManagerMain.lst"

    ''' <summary>
    ''' Public module fields act as process-wide state: any code can read or overwrite them, so a
    ''' value set by one caller is seen by every other.
    ''' </summary>
    Public GStr_AppPath As String

    Public GStr_ResourceName As String


    ''' <summary>
    ''' The values equal ADO's LockTypeEnum constants, so they can be passed straight to a
    ''' late-bound Recordset.Open or assigned to its LockType.
    ''' </summary>
    Public Enum LockKind
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    ''' <summary>
    ''' The values equal ADO's CursorTypeEnum constants; the read-only lookups in this module use
    ''' forward-only, and OpenRecordSet defaults to dynamic.
    ''' </summary>
    Public Enum CursorKind
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    ''' <summary>
    ''' The values equal ADO's CursorLocationEnum: 2 keeps the cursor on the server, 3 builds it on
    ''' the client.
    ''' </summary>
    Public Enum CursorLocationKind
        adUseServer = 2
        adUseClient = 3
    End Enum

    ''' <summary>
    ''' These are ADO execute-option and command-type bit values; adExecuteNoRecords (&amp;H80) is
    ''' passed as the third argument of Connection.Execute in the delete helpers, so ADO builds no
    ''' recordset for a DELETE.
    ''' </summary>
    Public Const adExecuteNoRecords As Short = &H80
    Public Const adAsyncFetchNonBlocking As Short = &H40
    Public Const adCmdText As Short = &H1

    ''' <summary>
    ''' Win32 call that suspends repainting of the given window until it is called again with 0; the
    ''' handle is declared as a 32-bit Integer.
    ''' </summary>
    Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer

#Region "Functions for Custom and Filter"


    ''' <summary>
    ''' Reads every saved filter row for the handler's resource level and tab, narrowed by domain
    ''' and host only when those are non-empty, and joins their Conditions text in Sno order into
    ''' one parenthesised expression. For example, the rows "[Size]&gt;10 " and "And [Capacity
    ''' (MB)]&lt;5" yield "([Size]&gt;10 And Capacity&lt;5)". No rows gives "", and after an error
    ''' the text joined so far is still wrapped and returned. MDB reads NTFSManagerInfo.src under
    ''' GStr_Path; SQL opens the computer-specific database and uses the Info table prefix.
    ''' </summary>
    Public Function GetFilter(ByRef AObj_DataHandler As NTFSManagerAnalyser.DataHandler) As String
        'This function is used to form the filter criteria to be used in modreports.bas if conditions are present

        On Error GoTo eeOpen

        Dim strQuery As String
        Dim rds As Object = Nothing
        Dim conn As Object = Nothing
        Dim bln_isopen As Boolean = False
        Dim strFilter As String
        Dim strTablePrefix As String = String.Empty
        With AObj_DataHandler

            strFilter = ""

            ' The Jet file path is GStr_Path concatenated directly with the file name, so
            ' GStr_Path has to end with a path separator already.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                conn = CreateObject("ADODB.Connection")
                rds = CreateObject("ADODB.Recordset")
                conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & .GStr_Path & "NTFSManagerInfo.src")
            Else
                NTFSManagerCommon.OpenDBConnectionEx(conn, "NTFSSecurityManager-" & NTFSManagerAnalyser.My.Computer.Name)
                strTablePrefix = "Info"
            End If

            ' State is non-zero only when the connection opened; when it is 0 the query is skipped
            ' and the filter stays empty.
            If conn.State Then
                strQuery = "Select * from [" & strTablePrefix & "tblFilter]" & _
                            " Where RLevel=" & Quotes(.GStr_Resource) & _
                            " And STab=" & Quotes(.GStr_Tab)
                ' An empty domain or host adds no clause, so rows for every domain or host then
                ' match.
                strQuery = strQuery & IIf(Len(.GStr_Domain) = 0, "", " And [Domain Name]=" & Quotes(.GStr_Domain))
                strQuery = strQuery & IIf(Len(.GStr_Host) = 0, "", " And [Host Name]=" & Quotes(.GStr_Host)) & _
                    " Order By Sno"
                ''Open Recordset
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    rds.Open(strQuery, conn, CursorKind.adOpenForwardOnly, LockKind.adLockReadOnly)
                Else
                    NTFSManagerCommon.OpenRecordsetEx(conn, rds, strQuery)
                End If

                If rds.State Then
                    Do While Not rds.EOF
                        strFilter = strFilter & rds("Conditions").Value
                        ' The check runs on the whole accumulated text after each row, rewriting
                        ' every occurrence of the display name [Capacity (MB)] into the column
                        ' name Capacity.
                        If strFilter.Contains("[Capacity (MB)]") Then
                            strFilter = strFilter.Replace("[Capacity (MB)]", "Capacity")
                        End If
                        rds.MoveNext()
                    Loop
                    rds.Close()
                End If
                conn.Close()
            End If
            ' Clearing the references here means the cleanup after EH gets Nothing on the normal
            ' path; it only has objects to release when an error jumped out before this point.
            conn = Nothing
            rds = Nothing
        End With
EH:
        ' Len is non-zero only for a non-empty string, so an empty filter is returned as "" rather
        ' than "()".
        If Len(strFilter) Then strFilter = "(" & strFilter & ")"
        GetFilter = strFilter

        ' The cleanup uses the helper pair that matches the backend that opened the objects;
        ' CloseRecordset and CloseConnection return at once when given Nothing.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(rds)
            CloseConnection(conn)
        Else
            NTFSManagerCommon.CloseRecordsetEx(rds)
            NTFSManagerCommon.CloseDBConnectionEx(conn)
        End If

        Exit Function
        ''Error Handler
eeOpen:
        ' The error is logged and control resumes at EH, so the partial filter is still returned
        ' and any objects still referenced are closed.
        WriteToLog(Err.Number, Err.Description, "modGlob", "GetFilter")
        Resume EH

    End Function


    ''' <summary>
    ''' Returns the SFields text of the first custom-view row that matches the handler's resource
    ''' level, tab and, when set, domain and host, or "" when no row matches. Unlike GetFilter the
    ''' query has no Order By, and the text comes back as stored, without parentheses or the
    ''' Capacity rewrite. It uses the same file, database and Info prefix choice as GetFilter.
    ''' </summary>
    Public Function GetCustom(ByRef AObj_DataHandler As NTFSManagerAnalyser.DataHandler) As String

        'This function is used to form the filter criteria to be used in modreports.bas if conditions are present
        On Error GoTo eeOpen

        Dim strQuery As String
        Dim conn As Object = Nothing
        Dim rds As Object = Nothing
        Dim strFilter As String
        Dim strTablePrefix As String = String.Empty
        With AObj_DataHandler

            strFilter = ""

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                conn = CreateObject("ADODB.Connection")
                rds = CreateObject("ADODB.Recordset")

                conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & .GStr_Path & "NTFSManagerInfo.src")
            Else
                NTFSManagerCommon.OpenDBConnectionEx(conn, "NTFSSecurityManager-" & NTFSManagerAnalyser.My.Computer.Name)
                strTablePrefix = "Info"
            End If

            If conn.State Then
                strQuery = "Select SFields from [" & strTablePrefix & "tblCustomview]" & _
                             " Where RLevel=" & Quotes(.GStr_Resource) & _
                             " And STab=" & Quotes(.GStr_Tab)
                strQuery = strQuery & IIf(Len(.GStr_Domain) = 0, "", " And [Domain Name]=" & Quotes(.GStr_Domain))
                strQuery = strQuery & IIf(Len(.GStr_Host) = 0, "", " And [Host Name]=" & Quotes(.GStr_Host))
                ''Open Recordset
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    rds.Open(strQuery, conn, CursorKind.adOpenForwardOnly, LockKind.adLockReadOnly)
                Else
                    NTFSManagerCommon.OpenRecordsetEx(conn, rds, strQuery)
                End If

                If rds.State Then
                    If Not rds.EOF Then
                        ' Only the first row is read. A DBNull in SFields cannot convert to
                        ' String, so that raises an error, which the handler logs, leaving the
                        ' result empty.
                        strFilter = rds("SFields").Value
                    End If
                    rds.Close()
                End If
                conn.Close()
            End If
            conn = Nothing
            rds = Nothing
        End With
eeEx:
        GetCustom = strFilter

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(rds)
            CloseConnection(conn)
        Else
            NTFSManagerCommon.CloseRecordsetEx(rds)
            NTFSManagerCommon.CloseDBConnectionEx(conn)
        End If

        Exit Function
        ''Error Handler
eeOpen:
        ' The error is logged and control resumes at eeExit, which returns whatever strFilter held
        ' and closes the objects still referenced.
        WriteToLog(Err.Number, Err.Description, "modGlob", "GetCustom")
        Resume eeEx

    End Function

#End Region

#Region "Function to Get Report Status "
    ''' <summary>
    ''' Works out a report's state in the database Astr_DbName. If the error table has any row, it
    ''' either shows ErrorMessageForm and then empties the table (ABShowMessage True), or empties it
    ''' silently, and sets the result to "Error". It then reads tblStatus for the Src key: no row
    ''' gives "NotCollected", "C" gives "Canceled" and "D" gives "Done", each also filling
    ''' ReportGeneratedDate. Because this lookup runs after the error check, a C or D row replaces
    ''' "Error", and any other letter leaves the earlier result. On SQL Server both tables carry the
    ''' strResname prefix.
    ''' </summary>
    Public Function GetReportStatus(ByRef AStr_Key As String, _
                                    ByVal StatusOf As String, _
                                    ByVal Astr_DbName As String, _
                                    ByVal ABShowMessage As Boolean, _
                                    ByVal strResname As String, _
                                    ByRef ReportGeneratedDate As String) As String

        On Error GoTo EH

        Dim lngErrNumber As Integer
        Dim conn As Object = Nothing
        Dim rds As Object = Nothing
        Dim errfrm As ErrorMessageForm
        Dim strErrDescription As String
        Dim strQuery As String

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            conn = CreateObject("ADODB.Connection")
            rds = CreateObject("ADODB.Recordset")


            conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Astr_DbName)
        Else
            NTFSManagerCommon.OpenDBConnectionEx(conn, Astr_DbName)
        End If
        ''Open Connection
        If conn.state Then

            strQuery = String.Empty
            ' The error query text is chosen per backend; HasData opens its own connection to run
            ' it, separate from conn.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strQuery = "Select * from [" & strResname & "tblerror] order by src"

            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strQuery = "Select * from tblerror order by src"
            End If

            If (HasData(strQuery, Astr_DbName)) Then

                If ABShowMessage Then
                    errfrm = New ErrorMessageForm
                    With errfrm
                        .mstr_DbName = Astr_DbName
                        .ShowDialog()

                        ' The rows are cleared only after the modal form has returned, so the form
                        ' can read them first; MDB deletes through the open conn, SQL through
                        ' ZapSQLTable's own connection.
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            conn.Execute("Delete from tblError")
                        Else
                            ZapSQLTable("[" & strResname & "tblError]", Astr_DbName)
                        End If

                        ' Spins until conn reports state 1, ADO's open state, before the status
                        ' query reuses the same connection.
                        Do
                        Loop While conn.State <> 1
                    End With
                Else
                    ' On the silent path MDB uses DeleteTableRows, which opens its own Jet
                    ' connection, and SQL uses ZapSQLTable.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        DeleteTableRows("tblError", Astr_DbName)
                    ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        ZapSQLTable("[" & strResname & "tblError]", Astr_DbName)
                    End If

                End If
                ' Set before the status lookup, which may replace it.
                GetReportStatus = "Error"
            End If

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' An empty StatusOf drops the ReportName clause, so the first row for the key
                ' decides the status, whatever report it belongs to.
                rds.Open("Select ReportStatus,ReportDate from tblStatus" & _
                             " Where Src=" & Quotes(AStr_Key) & _
                                    IIf(StatusOf = "", "", " And ReportName=" & Quotes(StatusOf)), conn, CursorKind.adOpenForwardOnly, LockKind.adLockReadOnly)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                NTFSManagerCommon.OpenRecordsetEx(conn, rds, "Select ReportStatus,ReportDate from [" & strResname & "tblStatus]" & _
                             " Where Src=" & Quotes(AStr_Key) & _
                                    IIf(StatusOf = "", "", " And ReportName=" & Quotes(StatusOf)))
            End If


            If rds.State Then
                ''No Data Available
                If rds.EOF Then
                    ' ReportGeneratedDate receives display text rather than a date when nothing
                    ' was collected.
                    GetReportStatus = "NotCollected"
                    ReportGeneratedDate = "Not Collected"
                Else
                    ''cANCEL button Pressed
                    If rds("ReportStatus").value = "C" Then
                        GetReportStatus = "Canceled"
                        ReportGeneratedDate = rds("ReportDate").Value
                        ''DONE Report has Been Created
                    ElseIf rds("ReportStatus").value = "D" Then
                        GetReportStatus = "Done"
                        ReportGeneratedDate = rds("ReportDate").Value
                    End If
                End If
            End If
        End If

e99:
        ' Reached both on a normal finish and from the error handler; it sets the wait cursor and
        ' closes whichever of the two objects is still open.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        If Not rds Is Nothing Then
            If rds.State Then
                rds.Close()
            End If
        End If
        If Not conn Is Nothing Then
            If conn.State Then
                conn.Close()
            End If
        End If
        conn = Nothing
        rds = Nothing
        errfrm = Nothing
        Exit Function
EH:
        ' The number and description are copied first, because the calls that follow can reset
        ' Err.
        lngErrNumber = Err.Number
        strErrDescription = Err.Description
        ''WireError To log
        WriteToLog(lngErrNumber, strErrDescription, "modGlob", "GetReportStatus")
        ''Check if system sends Operational Erros
        If (lngErrNumber <> -2147467259) Then
            ''Report the User
            MsgBox(strErrDescription, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
            WriteToLog(lngErrNumber, strErrDescription, "modGlob", "GetReportStatus")
        End If
        ' Errors with the excluded number are only logged; all others also raise a message box.
        ' Either way the result becomes "Error" and control resumes at e99 to release the objects.
        GetReportStatus = "Error"
        Resume e99

    End Function

    'public function get report status for report executed on builtin tables


    Public Function GetReportStatusWithTableName(ByRef AStr_Key As String, _
                                   ByVal StatusOf As String, _
                                   ByVal Astr_DbName As String, _
                                   ByVal ABShowMessage As Boolean, _
                                   ByVal strErrorTableName As String, _
                                   ByVal strStatusTableName As String, _
                                   ByRef ReportGeneratedDate As String) As String

        ' Follows the same decision rules as GetReportStatus. On SQL Server, however,
        ' strErrorTableName and strStatusTableName name the error and status tables in full
        ' (brackets are added here), and the error table name is also handed to ErrorMessageForm.
        ' The MDB branch still uses the fixed names tblError and tblStatus. The result starts as
        ' "", so a status letter other than C or D with no error rows returns an empty string.
        Dim lngErrNumber As Integer
        Dim conn As Object = Nothing
        Dim rds As Object = Nothing
        Dim strErrDescription As String = String.Empty
        Dim intIsOpen As Short = 0
        Dim errfrm As ErrorMessageForm
        Dim strQuery As String = String.Empty
        GetReportStatusWithTableName = String.Empty

        ' Try/Finally takes the place of the GoTo handlers: any exception logs and yields "Error",
        ' and Finally always sets the cursor and closes the open objects.
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                'Creating Connection
                conn = CreateObject("ADODB.Connection")
                'Creating rds
                rds = CreateObject("ADODB.Recordset")
                'Opening Connection
                conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Astr_DbName)
            Else
                NTFSManagerCommon.OpenDBConnectionEx(conn, Astr_DbName)
            End If
            'Checking the Status of Connection
            If conn.State Then
                'Checking for Errors
                strQuery = String.Empty
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    strQuery = "Select * from [" & strErrorTableName & "] order by src"
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    strQuery = "Select * from tblerror order by src"
                End If

                If (HasData(strQuery, Astr_DbName)) Then
                    If ABShowMessage Then
                        errfrm = New ErrorMessageForm
                        With errfrm
                            .mstr_DbName = Astr_DbName
                            .mstr_ErrorTableName = strErrorTableName
                            .ShowDialog()
                            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                conn.Execute("Delete from tblError")
                            Else
                                ZapSQLTable("[" & strErrorTableName & "]", Astr_DbName)
                            End If
                            Do
                            Loop While conn.State <> 1
                        End With
                    Else
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            DeleteTableRows("tblError", Astr_DbName)
                        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            ZapSQLTable("[" & strErrorTableName & "]", Astr_DbName)
                        End If
                    End If
                    GetReportStatusWithTableName = "Error"
                End If

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    rds.Open("Select ReportStatus,ReportDate from tblStatus" & _
                        " Where Src=" & Quotes(AStr_Key) & _
                        IIf(StatusOf = "", "", " And ReportName=" & Quotes(StatusOf)), conn, CursorKind.adOpenForwardOnly, LockKind.adLockReadOnly)
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    NTFSManagerCommon.OpenRecordsetEx(conn, rds, "Select ReportStatus,ReportDate from [" & strStatusTableName & "]" & _
                        " Where Src=" & Quotes(AStr_Key) & _
                        IIf(StatusOf = "", "", " And ReportName=" & Quotes(StatusOf)))
                End If

                If rds.State Then
                    'Checking If No Data Available
                    If rds.EOF Then
                        GetReportStatusWithTableName = "NotCollected"
                        ReportGeneratedDate = "Not Collected"
                    Else
                        ''cANCEL button Pressed
                        If rds("ReportStatus").value = "C" Then
                            GetReportStatusWithTableName = "Canceled"
                            ' The date is passed through ToString, so the caller always receives
                            ' text.
                            ReportGeneratedDate = rds("ReportDate").Value.ToString
                            'DONE Report has Been Created
                        ElseIf rds("ReportStatus").value = "D" Then
                            GetReportStatusWithTableName = "Done"
                            ReportGeneratedDate = rds("ReportDate").Value.ToString
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Inside a Catch block VB fills the Err object from the caught exception, so
            ' Err.Number and Err.Description describe ex.
            lngErrNumber = Err.Number
            strErrDescription = Err.Description
            'Writing Error to log
            WriteToLog(lngErrNumber, strErrDescription, "modGlob", "GetReportStatusWithTableName")
            GetReportStatusWithTableName = "Error"

        Finally
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' AndAlso keeps State from being read on a Nothing object, so a failure before the
            ' objects were created does not raise again in Finally.
            If Not rds Is Nothing AndAlso rds.State Then
                rds.Close()
            End If
            If Not conn Is Nothing AndAlso conn.State Then
                conn.Close()
            End If
            conn = Nothing
            rds = Nothing
            errfrm = Nothing
        End Try

        GetReportStatusWithTableName = GetReportStatusWithTableName

    End Function
#End Region

#Region "GetBuiltinReportStatus"


    ''' <summary>
    ''' Returns through strStatus the ReportStatus letter stored for one report ID and folder path.
    ''' It returns "" when no row matches, the connection or recordset cannot be opened, or an
    ''' exception occurs. MDB goes through OpenConnection and OpenRecordSet on the Jet file
    ''' strReportDBName; SQL uses the NTFSManagerCommon helpers and the table named TimeStampName
    ''' followed by tblStatus.
    ''' </summary>
    Public Sub GetBuiltinReportStatus(ByRef strFolderPath As String,
                                      ByRef strReportID As String,
                                      ByRef strReportDBName As String, ByRef strStatus As String, ByVal TimeStampName As String)
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim strQuery As String

        Try
            ' Cleared first so that every early exit reports an empty status.
            strStatus = ""
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strQuery = "Select [ReportStatus] from tblStatus where [ReportName]=" & Quotes(strReportID) & " and [Folder Path]=" & Quotes(strFolderPath)

                objConnection = CreateObject("ADODB.Connection")
                objRecordSet = CreateObject("ADODB.Recordset")

                If (OpenConnection(objConnection, strReportDBName)) Then
                    ' A forward-only server cursor is enough because only the current row's status
                    ' is read.
                    If (OpenRecordSet(objRecordSet, strQuery, objConnection, CursorKind.adOpenForwardOnly, LockKind.adLockBatchOptimistic, CursorLocationKind.adUseServer)) Then
                        If Not objRecordSet.Eof Then
                            strStatus = objRecordSet("ReportStatus").value
                        End If

                    End If
                    CloseRecordset(objRecordSet)
                End If
                CloseConnection(objConnection)
            ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then

                strQuery = "Select [ReportStatus] from [" & TimeStampName & "tblStatus] where [ReportName]=" & Quotes(strReportID) & " and [Folder Path]=" & Quotes(strFolderPath)
                If (NTFSManagerCommon.OpenDBConnectionEx(objConnection, strReportDBName)) Then
                    If (NTFSManagerCommon.OpenRecordsetEx(objConnection, objRecordSet, strQuery)) Then
                        If Not objRecordSet.Eof Then
                            strStatus = objRecordSet("ReportStatus").value
                        End If

                    End If
                    NTFSManagerCommon.CloseRecordsetEx(objRecordSet)
                End If
                NTFSManagerCommon.CloseDBConnectionEx(objConnection)

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "modglob", "GetBuiltinReportStatus")
        Finally
            ' For MDB, CloseRecordset and CloseConnection already set the ByRef variables to
            ' Nothing on the normal path, so these checks act only when an exception left the
            ' objects referenced.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If (Not objRecordSet Is Nothing) Then
                    CloseRecordset(objRecordSet)
                End If
                If (Not objConnection Is Nothing) Then
                    CloseConnection(objConnection)
                End If
            Else
                If (Not objRecordSet Is Nothing) Then
                    NTFSManagerCommon.CloseRecordsetEx(objRecordSet)
                End If
                If (Not objConnection Is Nothing) Then
                    NTFSManagerCommon.CloseDBConnectionEx(objConnection)
                End If
            End If


        End Try

    End Sub

#End Region

#Region "Function To Delete Data from Tables"


    ''' <summary>
    ''' Always opens its own Jet connection, so Astr_DbName has to be an Access file path;
    ''' ZapSQLTable is the SQL Server counterpart. An empty astrCondition deletes every row;
    ''' otherwise the text goes after Where as written, so "Src='x'" gives "Delete from tblError
    ''' Where Src='x'". Returns True when the statement ran and False on any error, which is not
    ''' logged.
    ''' </summary>
    Public Function DeleteTableRows(ByVal Astr_TableName As String, _
                                ByVal Astr_DbName As String, _
                            Optional ByVal astrCondition As String = "") As Boolean

        On Error GoTo eeOpen

        Dim conn As Object

        conn = CreateObject("ADODB.Connection")
        conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Astr_DbName)
        conn.Execute("Delete from " & Astr_TableName & _
                     IIf(Len(astrCondition) > 0, _
                        " Where " & astrCondition, ""), , adExecuteNoRecords)
        conn.Close()
        conn = Nothing
        DeleteTableRows = True
        Exit Function
eeOpen:
        DeleteTableRows = False
        Exit Function


    End Function
#End Region


#Region " Function To Create Database "
    ''' <summary>
    ''' Creates a new, empty Jet database file at AStr_Path through an ADOX catalog; returns True on
    ''' success and False if Create raises.
    ''' </summary>
    Public Function CreateMDB(ByRef AStr_Path As String) As Boolean
        ''Error Handler
        On Error GoTo eeProc
        Dim cat As Object
        ' Set to True up front so that only the error path changes it.
        CreateMDB = True

        'Creating Catalog Object
        cat = CreateObject("ADOX.Catalog")
        cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_Path)
        cat = Nothing

        Exit Function
eeProc:
        CreateMDB = False
    End Function
#End Region

#Region " Function To Create any table of database in case it is not present "
    ''' <summary>
    ''' Opens the Jet file at Astr_path and, when the open call reports success, reads tblViewReport
    ''' into a server-side recordset. The EH label is reached both by falling through and by any
    ''' error, so the function returns True on every path.
    ''' </summary>
    Public Function CreateTable(ByRef Astr_path As String) As Boolean
        On Error GoTo EH
        Dim rds As Object = Nothing
        Dim conn As Object = Nothing
        Dim bln_isOpen As Boolean = False
        Dim Bln_hasdata As Boolean = False
        Dim Str_Query As String

        Dim STRTablesList As New List(Of String)   'tables name to be checked

        conn = CreateObject("ADODB.Connection")
        bln_isOpen = conn.open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Astr_path)

        ' Only an exact, case-insensitive match of the whole path string with TempScheduleInfo
        ' adds tblScheduledReports to the list of names.
        If (String.Equals(Astr_path, "TempScheduleInfo", StringComparison.InvariantCultureIgnoreCase)) Then
            STRTablesList.Add("tblScheduledReports")
        End If

        If bln_isOpen Then
            rds = CreateObject("ADODB.Recordset")
            Bln_hasdata = OpenRecordSet(rds, "Select * from [tblViewReport]", conn, CursorKind.adOpenForwardOnly, LockKind.adLockReadOnly, CursorLocationKind.adUseServer)
        End If

EH:
        CreateTable = True
        Str_Query = Astr_path
        Exit Function
    End Function


#End Region


#Region " Function to Check as to weather data is present in given table "

    '----------------------------------------------------------------------------------------------
    ' Description: Function to check weather data is present in given table of database
    ' Parameters : String to be passed to Base
    ' Returns    : Boolean value
    '----------------------------------------------------------------------------------------------
    Public Function HasData(ByRef AStr_Query As String, ByRef AStr_DbFullName As String) As Boolean
        ' Returns True when AStr_Query yields at least one row in AStr_DbFullName, which is a Jet
        ' file path for MDB or a name passed to OpenDBConnectionEx for SQL. No rows, a connection
        ' that does not open, or an exception before the row check leaves the default False.
        Dim conn As Object = Nothing
        Dim rds As Object = Nothing
        Try
            ''Connection For Datbase Updating
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                conn = CreateObject("ADODB.Connection")
                rds = CreateObject("ADODB.Recordset")

                conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DbFullName)
                ''Database Opened ?
                If conn.State Then
                    rds.Open(AStr_Query, conn, CursorKind.adOpenForwardOnly, LockKind.adLockReadOnly)
                    If rds.State Then
                        ' On a freshly opened forward-only cursor, not being at EOF means at least
                        ' one row exists; no row is fetched beyond the first.
                        HasData = Not rds.Eof
                        rds.Close()
                    End If
                    conn.Close()
                End If
                CloseRecordset(rds)
                CloseConnection(conn)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If NTFSManagerCommon.OpenDBConnectionEx(conn, AStr_DbFullName) Then
                    If NTFSManagerCommon.OpenRecordsetEx(conn, rds, AStr_Query) Then
                        If rds.State Then
                            HasData = Not rds.Eof
                            NTFSManagerCommon.CloseRecordsetEx(rds)
                        End If
                    End If
                    NTFSManagerCommon.CloseDBConnectionEx(conn)
                End If

            End If


        Catch ex As Exception
            ''Writing Error To Log
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "HasData")
        Finally
            ' On MDB the objects were already closed above, so only the references are cleared. On
            ' SQL the Ex close helpers run again, so that an exception path still releases them.
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                conn = Nothing
                rds = Nothing
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                NTFSManagerCommon.CloseRecordsetEx(rds)
                NTFSManagerCommon.CloseDBConnectionEx(conn)
            End If
        End Try
    End Function

#End Region

#Region "    "
    ''' <summary>
    ''' Produces a SQL string literal: each single quote is doubled and the result is wrapped in
    ''' quotes, so it's becomes 'it''s'. Data is Object, so numbers are turned into text by Replace
    ''' before wrapping.
    ''' </summary>
    Public Function Quotes(ByVal Data As Object) As String
        Quotes = "'" & Replace(Data, "'", "''") & "'"
    End Function

    ''' <summary>
    ''' Does the same with double quotes: a"b becomes "a""b", outer quotes included.
    ''' </summary>
    Public Function DoubleQuotes(ByVal Data As Object) As String
        ''Create String
        DoubleQuotes = """" & Replace(Data, """", """""") & """"
        ''End Of Function
    End Function

#End Region

#Region "Function To Update Default Value to Field"
    ''' <summary>
    ''' Maps a database null (DBNull) to the supplied default and passes every other value, Nothing
    ''' included, through unchanged.
    ''' </summary>
    Public Function ReplaceNull(ByRef AData As Object, ByRef AStr_Default As String) As Object
        If IsDBNull(AData) Then
            ReplaceNull = AStr_Default
        Else
            ReplaceNull = AData
        End If
    End Function
#End Region

#Region " Function For Getting Full path of program along with Program Name "

    '----------------------------------------------------------------------------------------------
    ' Description: Function for Getting Full path of program along with Program Name
    ' Parameters : Name of the program
    ' Returns    : String type
    '----------------------------------------------------------------------------------------------

    Public Function ProgramFilePath(ByRef AStr_FileName As String, _
                              Optional ByVal IncludeBackSlash As Boolean = True) As String
        ' Adds a backslash only when StartupPath does not already end with one, so startup folder
        ' C:\Tools and name x.lst give C:\Tools\x.lst. With IncludeBackSlash False the name is
        ' appended directly, so it has to start with its own separator.
        If IncludeBackSlash Then
            ProgramFilePath = System.Windows.Forms.Application.StartupPath & _
                              IIf(Not (Right(System.Windows.Forms.Application.StartupPath, 1) = "\"), "\", "") & _
                             AStr_FileName
        Else
            ProgramFilePath = System.Windows.Forms.Application.StartupPath & _
                              AStr_FileName
        End If

        ''End Of Function
    End Function
#End Region


#Region "Function to Open Connection of Database"
    ''' <summary>
    ''' Opens a Jet connection with strDatabaseName as the connection string after setting the
    ''' provider, and creates the ADODB object first if the caller passed Nothing. On failure it
    ''' logs and returns False, and because the parameter is ByRef the caller's variable becomes
    ''' Nothing, so callers must not use the object after a False result.
    ''' </summary>
    Public Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean

        '----------------------------------------------------------------------------------------------
        ' Description: Function To Open Connection to the Database
        ' Parameters :
        ' Returns   :   
        '----------------------------------------------------------------------------------------------

        ''Error Handler
        On Error GoTo eeOpen
        Dim blnERR As Boolean = False
        OpenConnection = False

        ' Initialize the object variable.
        If objConnection Is Nothing Then
            objConnection = CreateObject("ADODB.Connection")
        End If
        If Not objConnection Is Nothing Then
            With objConnection
                .Provider = "Microsoft.Jet.OLEDB.4.0"
                ' With Provider already set, a plain file path is enough as the connection string.
                .Open(strDatabaseName)
            End With
            OpenConnection = True

        End If
        'Done OK
        ''Clear Resources
eeCleanUp:
        If blnERR Then
            ' Runs only after an error, reached through Resume eeCleanUp.
            If Not objConnection Is Nothing Then objConnection = Nothing
        End If
        Exit Function
eeOpen:
        OpenConnection = False
        blnERR = True
        WriteToLog(Err.Number, Err.Description, "modGlob", "OpenConnection")
        Resume eeCleanUp
    End Function
#End Region

#Region "Function to Open RecordSet of Database"
    ''' <summary>
    ''' Sets lock type, cursor type, cursor location and connection on the recordset and then opens
    ''' it, creating the object first if it is Nothing. The defaults are a dynamic server cursor
    ''' with pessimistic locking, which allows edits; read-only callers pass forward-only and
    ''' read-only. A failure is logged, returns False and sets the caller's ByRef variable to
    ''' Nothing.
    ''' </summary>
    Public Function OpenRecordSet(ByRef objRecordset As Object, _
                                    ByVal strQuery As String, _
                                    ByVal objConnection As Object, _
                                    Optional ByVal CursorType As CursorKind = CursorKind.adOpenDynamic, _
                                    Optional ByVal LockType As LockKind = LockKind.adLockPessimistic, _
                                    Optional ByVal CurorLocation As CursorLocationKind = CursorLocationKind.adUseServer) As Boolean
        '----------------------------------------------------------------------------------------------
        ' Description: Function to Open RecordSet of Database
        ' Parameters :
        ' Returns   :   
        '----------------------------------------------------------------------------------------------

        ''Error Handler
        On Error GoTo eeOpen
        Dim blnERR As Boolean
        ' Starts True; only the error handler sets it to False.
        OpenRecordSet = True
        blnERR = False

        If objRecordset Is Nothing Then
            objRecordset = CreateObject("ADODB.Recordset")
        End If
        If Not objRecordset Is Nothing Then
            With objRecordset
                'Setting Lock Type for RecordSet
                .LockType = LockType
                'Setting Cursor Type for RecordSet
                .CursorType = CursorType

                ' These properties are set before Open because ADO applies them when the recordset
                ' opens, and they cannot be changed on an open recordset.
                .CursorLocation = CurorLocation

                'Setting Connection
                .ActiveConnection = objConnection

                'Opening RecordSet 
                .Open(strQuery)
            End With
        End If
        'Done OK
        ''Clear Resources
eeCleanUp:
        If blnERR Then
            If Not objRecordset Is Nothing Then objRecordset = Nothing
        End If
        Exit Function
eeOpen:
        OpenRecordSet = False
        blnERR = True
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenRecordset")
        Resume eeCleanUp

    End Function
#End Region

#Region "Function to Close Connection of Database"
    ''' <summary>
    ''' Closes the connection only when State is 1 (open), and always releases the caller's
    ''' reference. An error in Close is logged and Resume Next carries on with the following
    ''' statement, so the variable is still set to Nothing.
    ''' </summary>
    Public Sub CloseConnection(ByRef objConnection As Object)

        '----------------------------------------------------------------------------------------------
        ' Description: Function to Close Connection of Database
        ' Parameters :
        ' Returns   :   
        '----------------------------------------------------------------------------------------------

        On Error GoTo eeClose
        If objConnection Is Nothing Then Exit Sub
        If (objConnection.State = 1) Then
            objConnection.Close()
        End If
        objConnection = Nothing
eeex:
        Exit Sub
eeClose:
        WriteToLog(Err.Number, Err.Description, "modGlob", "CloseConnection")
        Resume Next
    End Sub
#End Region

#Region "Function to Close RecordSet of Database"
    ''' <summary>
    ''' Closes an open recordset; if it still reports open, pending edits are cancelled with
    ''' CancelUpdate and Close is tried again. The reference is released unless blnSetNothing is
    ''' False, which lets a caller keep the object. Errors are logged and skipped with Resume Next,
    ''' so the remaining steps still run.
    ''' </summary>
    Public Sub CloseRecordset(ByRef objRecordset As Object, Optional ByRef blnSetNothing As Boolean = True)

        '----------------------------------------------------------------------------------------------
        ' Description: Function to Close RecordSet of Database
        ' Parameters :
        ' Returns   :   
        '----------------------------------------------------------------------------------------------

        On Error GoTo eeClose
        If objRecordset Is Nothing Then Exit Sub
        If (objRecordset.State = 1) Then
            objRecordset.Close()
            If (objRecordset.State = 1) Then
                objRecordset.CancelUpdate()
            End If
            If (objRecordset.State = 1) Then
                objRecordset.Close()
            End If
        End If
        If (blnSetNothing) Then objRecordset = Nothing
eeex:
        Exit Sub
eeClose:
        WriteToLog(Err.Number, Err.Description, "modGlob", "CloseRecordset")
        Resume Next
    End Sub
#End Region
    ''Function to check as to weather a given string is empty
#Region "Function to Check as to weather sting is empty"
    Public Function ISEmpty(ByVal strName As String) As Boolean

        ' Trim removes surrounding spaces, so "   " counts as empty; VB's Trim also turns Nothing
        ' into "", so Nothing is empty too.
        If ((Trim(strName)) = "") Then
            ISEmpty = True
        Else
            ISEmpty = False
        End If

    End Function
#End Region


#Region "Update Shares table with domain"
    ''' <summary>
    ''' Writes domainname into the DomainName column of every share row whose ServerName equals the
    ''' server name with a \\ prefix; for example, FS01 matches \\FS01. Rows are changed one at a
    ''' time through an updatable recordset, and each Update saves the current row before MoveNext
    ''' moves on. Exceptions are logged and not rethrown.
    ''' </summary>
    Public Function UpdateSharesWithDomainInfo(ByVal servername As String, _
                                               ByVal CollectionKey As String, _
                                               ByVal dbname As String, _
                                               ByVal domainname As String, _
                                               ByVal strResName As String) As Boolean
        'Var declare
        Try
            Dim conn As Object = Nothing
            Dim rds As Object = Nothing
            Dim strsharestab As String
            Dim strupdatequery As String

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                conn = CreateObject("ADODB.Connection")
                rds = CreateObject("ADODB.Recordset")

                If OpenConnection(conn, dbname) Then
                    strsharestab = "Select * from [tblShares] where [ServerName]=" & Quotes("\\" & servername)
                    ' Optimistic locking is used here because rows are written; a read-only
                    ' recordset, as used elsewhere, would reject the field assignment.
                    If OpenRecordSet(rds, strsharestab, conn, CursorKind.adOpenForwardOnly, LockKind.adLockOptimistic, CursorLocationKind.adUseServer) Then
                        Do While Not rds.eof
                            rds("DomainName") = domainname
                            rds.Update()
                            rds.MoveNext()
                        Loop
                    End If
                    CloseRecordset(rds)
                End If
                CloseConnection(conn)

            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                NTFSManagerCommon.OpenDBConnectionEx(conn, dbname)

                ' On SQL Server the shares table carries the strResName prefix, so strResName R1
                ' gives [R1tblShares].
                strupdatequery = "Select * from [" & strResName & "tblShares] where [ServerName]=" & Quotes("\\" & servername)

                NTFSManagerCommon.OpenRecordsetEx(conn, rds, strupdatequery)

                Do While Not rds.eof
                    rds("DomainName") = domainname
                    rds.Update()
                    rds.MoveNext()
                Loop

                NTFSManagerCommon.CloseRecordsetEx(rds)
                NTFSManagerCommon.CloseDBConnectionEx(conn)

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Mglob", "UpdateSharesWithDomainInfo")
        End Try

    End Function
#End Region

#Region "functions for SQL server Data"

    ''' <summary>
    ''' Counts the entries in sys.databases with the given name on master through a parameterised
    ''' SqlCommand, and returns True when the count is above zero. Any other backend, a failed open
    ''' or an exception returns False.
    ''' </summary>
    Public Function CheckSQLExistence(ByVal SQLDBName As String) As Boolean

        Dim ret As Boolean = False

        Dim sqlconObj As New SqlConnection
        Dim strquery As String = String.Empty
        Dim sqlCMD As Object = Nothing
        Dim val As Integer = 0
        Dim strServername As String = String.Empty
        CheckSQLExistence = False
        Dim errmsg As String = String.Empty

        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strquery = "Select count(*) from sys.databases where name= @name"

                If (NTFSManagerCommon.OpenSQLConnection(sqlconObj, "Master")) Then

                    sqlCMD = New SqlCommand(strquery, sqlconObj)
                    ' A Nothing name is replaced by "" so the parameter always carries a value.
                    sqlCMD.Parameters.AddWithValue("@name", If(SQLDBName, String.Empty))
                    ' sqlCMD is declared Object, so the scalar count is converted to Integer by
                    ' late binding.
                    val = sqlCMD.ExecuteScalar

                    If val > 0 Then
                        CheckSQLExistence = True
                    Else
                        CheckSQLExistence = False
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSQLExistence")

        Finally

            ' The master connection is closed on every path.
            NTFSManagerCommon.CloseSQLConnection(sqlconObj, False)
            sqlconObj = Nothing
            sqlCMD = Nothing

        End Try

        Return CheckSQLExistence

    End Function

    ''' <summary>
    ''' Issues CREATE DATABASE over a connection to master and returns True once Execute returns
    ''' without error; on any other backend nothing happens and the result is False.
    ''' </summary>
    Public Function CreateSQLDatabase(ByVal SQLDBName As String) As Boolean

        Dim sqlconObj As Object = Nothing
        Dim strCreateDB As String
        Dim retvalue As Boolean = False

        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                If (NTFSManagerCommon.OpenDBConnectionEx(sqlconObj, "Master")) Then

                    ' Any ] in the name is doubled so the name stays inside the bracket
                    ' delimiters, so a]b becomes [a]]b].
                    strCreateDB = "Create database [" & Replace(SQLDBName, "]", "]]") & "]"

                    sqlconObj.execute(strCreateDB, , adExecuteNoRecords)
                    retvalue = True
                End If
                NTFSManagerCommon.CloseDBConnectionEx(sqlconObj)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreateSQLDatabase")

        Finally
            NTFSManagerCommon.CloseDBConnectionEx(sqlconObj)
            sqlconObj = Nothing

        End Try
        CreateSQLDatabase = retvalue

    End Function

#Region "Function To Delete Data from Tables"

    ''' <summary>
    ''' SQL Server counterpart of DeleteTableRows: it opens Astr_DbName through OpenDBConnectionEx
    ''' and deletes all rows, or only those matching astrCondition. The table name is inserted as
    ''' written, so callers pass it bracketed, as the report status routines do. Returns True only
    ''' when the delete ran; a failed open or an exception gives False.
    ''' </summary>
    Public Function ZapSQLTable(ByVal Astr_TableName As String, _
                             ByVal Astr_DbName As String, _
                       Optional ByVal astrCondition As String = "") As Boolean
        Dim returnValue As Boolean
        Dim conn As Object
        conn = Nothing

        Dim ErrorMsg As String = String.Empty
        Try
            If (NTFSManagerCommon.OpenDBConnectionEx(conn, Astr_DbName)) Then
                conn.Execute("Delete from " & Astr_TableName & _
                             IIf(Len(astrCondition) > 0, _
                                " Where " & astrCondition, ""), , adExecuteNoRecords)
                returnValue = True
                NTFSManagerCommon.CloseDBConnectionEx(conn)
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ZapSQLTable")
            NTFSManagerCommon.CloseDBConnectionEx(conn)

        End Try

        ZapSQLTable = returnValue

    End Function

    ''' <summary>
    ''' Runs the same delete on a connection the caller already opened and leaves that connection
    ''' open, so several deletes can share it. It acts only when State equals ConnectionState.Open,
    ''' whose value 1 matches ADO's open state; a closed connection returns False without raising.
    ''' </summary>
    Public Function ZapSQLTableWithConnection(ByVal objConnection As Object, ByVal Astr_TableName As String, _
                             ByVal Astr_DbName As String, _
                       Optional ByVal astrCondition As String = "") As Boolean
        Dim returnValue As Boolean
        Dim ErrorMsg As String = String.Empty
        Try
            If (objConnection.State = ConnectionState.Open) Then
                objConnection.Execute("Delete from " & Astr_TableName & _
                             IIf(Len(astrCondition) > 0, _
                                " Where " & astrCondition, ""), , adExecuteNoRecords)
                returnValue = True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ZapSQLTableWithConnection")

        End Try

        ZapSQLTableWithConnection = returnValue

    End Function

#End Region

    ''' <summary>
    ''' Runs strQuery, which therefore has to return a Host Name column, and stores each row's Host
    ''' Name text in VarServerlist. ReDim Preserve sets the upper bound to the row count each time,
    ''' so two rows leave bounds 0 to 2, with entries 0 and 1 filled and entry 2 Nothing. Returns
    ''' True when the read completed, even with no rows, in which case the array is left as passed.
    ''' </summary>
    Public Function GetServerList(ByVal strDataBaseName As String, ByVal strQuery As String, ByRef VarServerlist() As Object) As Boolean

        Dim ret As Boolean = False

        Dim sqlconObj As New SqlConnection
        Dim sqlCMD As SqlCommand
        Dim num As Integer = 0

        Try
            ' The open result is not checked; if the connection is not open, ExecuteReader raises
            ' and the Catch path returns False.
            NTFSManagerCommon.OpenSQLConnection(sqlconObj, String.Empty)

            sqlCMD = New SqlCommand(strQuery, sqlconObj)
            Dim reader As SqlDataReader = sqlCMD.ExecuteReader

            If reader.HasRows Then
                Do While (reader.Read())
                    num = num + 1

                    ReDim Preserve VarServerlist(num)
                    VarServerlist(num - 1) = reader("Host Name").ToString
                Loop

            End If
            reader.Close()
            ret = True

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetServerList")

        Finally
            ' The connection is closed on every path, so it goes back to the pool.
            NTFSManagerCommon.CloseSQLConnection(sqlconObj, False)

        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Checks only that the required fields are present: always a server name, and also a user name
    ''' and a password when IsWindows is False. For example, server DB1 with IsWindows True and
    ''' blank credentials passes, while IsWindows False with an empty password fails. No return type
    ''' is declared, so the Boolean comes back as Object.
    ''' </summary>
    Public Function IsValidDBInputs(ByVal Servername As String, _
                                    ByVal IsWindows As Boolean, _
                                    ByVal Username As String, _
                                    ByVal password As String)

        Dim succ As Boolean = False

        Try
            If (String.IsNullOrEmpty(Servername)) Then
                Return succ

            End If

            If IsWindows = False Then
                If String.IsNullOrEmpty(Username) Then
                    Return succ
                End If

                If String.IsNullOrEmpty(password) Then
                    Return succ
                End If

            End If

            succ = True

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsValidDBInputs")

        End Try

        Return succ

    End Function

#End Region
End Module
#End Region
End Namespace
