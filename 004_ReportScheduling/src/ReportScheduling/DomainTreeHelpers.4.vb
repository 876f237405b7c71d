Namespace ReportScheduling
Partial Module DomainTreeHelpers

    'Function Name       : HasData
    'Created On          : May 25, 2005
    'Purpose             : To check the data in the table is present or not.
    'Arguments           : <AStr_Query>      <Sql Query to be performed>
    '                      <AStr_DbFullName> <database path>
    '                      DB Object
    'Return Values       : True if Data is exists otherwiseFalse.
    'Known Errors        : None
    'Global Vars Accessed: None
    Public Function HasData(ByRef AStr_Query As String, ByRef AStr_DbFullName As String) As Boolean
        ' Both start as Nothing so the cleanup below touches only objects that were assigned.
        Dim oConnection As Object = Nothing
        Dim oRs As Object = Nothing
        Dim blnReadOnly As Boolean

        ' Backend 0 uses ADO objects created here; any other value leaves creation to the Ex
        ' helpers.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = 0 Then
            oConnection = CreateObject("ADODB.Connection")
            oRs = CreateObject("ADODB.Recordset")

            ' If the connection or recordset fails to open, HasData is never assigned and returns
            ' False.
            If OpenConnection(oConnection, AStr_DbFullName) Then
                ' Only the first position is read, so a forward-only, read-only cursor suffices.
                If OpenRecordSet(oRs, AStr_Query, oConnection, CursorType.adOpenForwardOnly, _
                            LockType.adLockReadOnly) Then
                    ' EOF right after opening means no rows.
                    HasData = CBool(Not oRs.EOF)
                    blnReadOnly = True
                    CloseRecordset(oRs, blnReadOnly)
                End If
                CloseConnection(oConnection)
            End If
        Else
            If OpenDBConnectionEx(oConnection, AStr_DbFullName) Then
                If OpenRecordsetEx(oConnection, oRs, AStr_Query) Then
                    HasData = CBool(Not oRs.EOF)
                    CloseRecordsetEx(oRs)
                End If
                CloseDBConnectionEx(oConnection)
            End If
        End If

L0:
        ' Each object is closed by the helper family matching its backend.
        If Not oRs Is Nothing Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = 0 Then
                blnReadOnly = True
                CloseRecordset(oRs, blnReadOnly)
            Else
                CloseRecordsetEx(oRs)
            End If
        End If

        If Not oConnection Is Nothing Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = 0 Then
                CloseConnection(oConnection)
            Else
                CloseDBConnectionEx(oConnection)
            End If
        End If

        Exit Function
errHandler:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "HasData")
        Resume L0

    End Function
End Module
End Namespace
