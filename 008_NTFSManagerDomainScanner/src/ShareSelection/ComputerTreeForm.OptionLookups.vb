' Looks up stored scan settings for the share-selection form, reading a report's host input option
' with its profile, and a domain's scan option. Each function picks the MDB path (ADODB objects
' with OpenConnection/OpenRecordSet) or the other back end (the Ex helpers) from
' ADConnectionManager.BackEndDatabase, and re-checks it at every open and close. The flow is to
' build a bracketed table name and a WHERE clause of quoted values, open a connection, then a
' recordset, and copy fields from the first row only. Both return 0 when nothing is read, and on
' any error they log and resume at an exit label that closes the recordset and connection.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility
Imports NTFSManagerCommon
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon.mVariables
Imports NTFSManagerCommon.ADConnectionManager
Imports DomainCommon = NTFSManagerCommon.DomainCommon

Namespace ShareSelection
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the Host Input Option stored for strReportName and passes back the row's Profile
    ''' Name and Profile Type through the ByRef arguments.
    ''' </summary>
    Public Function GetPermissionReportHostInputOption(ByVal strReportName As String, ByRef strProfileName As String, ByRef ProfileType As ScanProfileTypeEnum) As Short
        On Error GoTo GetPermissionReportHostInputOptionErrHandler
        Dim objDBCon As Object, rsDBHostInputOption As Object
        Dim bSuccess As Boolean, bRsSuccess As Boolean
        Dim strDBName As String
        ' The outputs are cleared first, so a failed connection, a failed query or a missing row
        ' leaves strProfileName as Nothing and ProfileType at its default enum value.
        bSuccess = False : bRsSuccess = False : strProfileName = Nothing : ProfileType = Nothing
        Dim strResourcePath As String = String.Empty
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            strDBName = _dataHandler.DbName("Reports")
        Else
            strDBName = _dataHandler.SingleSQLDbName("Reports")
            strResourcePath = _dataHandler.GetTableResName("Reports")
        End If
        ' On the MDB path strResourcePath stays empty, so the table name is just
        ' "[tblReportHostInputSettings]". Otherwise the prefix from GetTableResName goes inside
        ' the same brackets.
        Dim strTableName As String = "[" & strResourcePath & "tblReportHostInputSettings]"
        Dim strCondition As String = " WHERE [Report Name] = " & NTFSManagerCommon.mGlob.Quotes(strReportName)
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            objDBCon = CreateObject("ADODB.Connection")
            bSuccess = OpenConnection(objDBCon, strDBName)
        Else
            bSuccess = OpenDBConnectionEx(objDBCon, strDBName)
        End If
        ' Set before the success checks, so any path that reads no row returns 0.
        GetPermissionReportHostInputOption = 0
        If bSuccess Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                rsDBHostInputOption = CreateObject("ADODB.Recordset")
                bRsSuccess = OpenRecordSet(rsDBHostInputOption, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strTableName & strCondition, objDBCon, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            Else
                bRsSuccess = OpenRecordsetEx(objDBCon, rsDBHostInputOption, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strTableName & strCondition)
            End If
            If bRsSuccess Then
                ' Only the first matching row is read. Any further rows for the same report name
                ' are ignored.
                If Not rsDBHostInputOption.EOF Then
                    ' With Option Strict Off these late-bound field values are converted
                    ' implicitly. If a conversion raises an error partway, the fields already
                    ' assigned keep their values when the handler resumes at the exit label.
                    GetPermissionReportHostInputOption = rsDBHostInputOption.Fields("Host Input Option").Value
                    strProfileName = rsDBHostInputOption.Fields("Profile Name").Value
                    ProfileType = rsDBHostInputOption.Fields("Profile Type").Value
                End If
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rsDBHostInputOption, True)
                Else
                    CloseRecordsetEx(rsDBHostInputOption)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objDBCon)
            Else
                CloseDBConnectionEx(objDBCon)
            End If
        End If
' Reached both after normal completion and from the error handler. The close helpers therefore run
' again after the closes above, and with an unassigned recordset when the connection did not open.
GetPermissionReportHostInputOptionExit:
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            CloseRecordset(rsDBHostInputOption, True)
        Else
            CloseRecordsetEx(rsDBHostInputOption)
        End If
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            CloseConnection(objDBCon)
        Else
            CloseDBConnectionEx(objDBCon)
        End If
        Exit Function
GetPermissionReportHostInputOptionErrHandler:
        ' Logs the error number and description, then Resume jumps to the exit label, which clears
        ' the error and returns whatever result was set so far.
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetPermissionReportHostInputOption")
        Resume GetPermissionReportHostInputOptionExit
    End Function

    ''' <summary>
    ''' Returns the Scan Option stored for strDomainName. blnFromSchedule chooses the
    ''' TempScheduleInfo store instead of Schedule, and strTaskName and strReport narrow the match
    ''' only when supplied.
    ''' </summary>
    Public Function GetDomainScanOption(ByRef strDomainName As String, Optional ByRef strReport As String = "", Optional ByVal strTaskName As String = "", Optional ByVal blnFromSchedule As Boolean = False) As Short
        On Error GoTo GetDBDomainScanOptionErrHandler
        Dim objDBCon As Object, rsDBDomainScanOption As Object
        Dim bSuccess As Boolean, bRsSuccess As Boolean
        Dim strTableName As String, strDBName As String
        bSuccess = False : bRsSuccess = False
        Dim strResourcePath As String = String.Empty

        ' Only the database name differs between the two MDB branches. On the other back end, the
        ' resource path and database name both come from the chosen store.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            If blnFromSchedule Then
                strTableName = "tblDomainScanOption"
                strDBName = _dataHandler.DbName("TempScheduleInfo")
            Else
                strTableName = "tblDomainScanOption"
                strDBName = _dataHandler.DbName("Schedule")
            End If
        Else
            If blnFromSchedule Then
                strResourcePath = _dataHandler.GetTableResName("TempScheduleInfo")
                strTableName = "[" & strResourcePath & "tblDomainScanOption]"
                strDBName = _dataHandler.SingleSQLDbName("TempScheduleInfo")
            Else
                strResourcePath = _dataHandler.GetTableResName("Schedule")
                strTableName = "[" & strResourcePath & "tblDomainScanOption]"
                strDBName = _dataHandler.SingleSQLDbName("Schedule")
            End If
        End If
        Dim strCondition As String = " where [Domain Name] = " & NTFSManagerCommon.mGlob.Quotes(strDomainName)
        ' Example: domain D, task T and an empty report give " where [Domain Name] = " plus quoted
        ' D, then " And [TaskName] = " plus quoted T, with no Report Name clause.
        If Not NTFSManagerCommon.mGlob.ISEmpty(strTaskName) Then strCondition = strCondition & " And [TaskName] = " & NTFSManagerCommon.mGlob.Quotes(strTaskName)
        If Not NTFSManagerCommon.mGlob.ISEmpty(strReport) Then strCondition = strCondition & " And [Report Name] = " & NTFSManagerCommon.mGlob.Quotes(strReport)

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            objDBCon = CreateObject("ADODB.Connection")
            bSuccess = OpenConnection(objDBCon, strDBName)
            ' The recordset is created and opened only after the connection succeeds. Otherwise
            ' bRsSuccess stays False and nothing is read.
            If bSuccess Then
                rsDBDomainScanOption = CreateObject("ADODB.Recordset")
                bRsSuccess = OpenRecordSet(rsDBDomainScanOption, "Select * from " & strTableName & strCondition, objDBCon, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            End If
        Else
            bSuccess = OpenDBConnectionEx(objDBCon, strDBName)
            If bSuccess Then
                bRsSuccess = OpenRecordsetEx(objDBCon, rsDBDomainScanOption, "Select * from " & strTableName & strCondition)
            End If
        End If
        GetDomainScanOption = 0
        If bSuccess Then
            If bRsSuccess Then
                ' Only the first row's Scan Option is used, and with no matching row the function
                ' returns 0.
                If Not rsDBDomainScanOption.EOF Then GetDomainScanOption = rsDBDomainScanOption.Fields("Scan Option").Value
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rsDBDomainScanOption, True)
                Else
                    CloseRecordsetEx(rsDBDomainScanOption)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objDBCon)
            Else
                CloseDBConnectionEx(objDBCon)
            End If
        End If
' Runs on every exit, so the recordset and connection are closed again here even after the
' normal-path closes above.
GetDomainScanOptionExit:
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            CloseRecordset(rsDBDomainScanOption, True)
        Else
            CloseRecordsetEx(rsDBDomainScanOption)
        End If
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            CloseConnection(objDBCon)
        Else
            CloseDBConnectionEx(objDBCon)
        End If
        Exit Function
GetDBDomainScanOptionErrHandler:
        ' After logging, control resumes at the exit label, so the caller gets 0 unless Scan
        ' Option had already been read.
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainScanOption")
        Resume GetDomainScanOptionExit
    End Function
End Class
End Namespace
