' Written for the build: DomainTreeHelpers members that their callers use and no piece declares,
' each written from its callers and the pieces beside it (the report windows' NodeClicked/SetWidth,
' the domain profile the tree fill reads, the Access forms of the task copies in
' DomainTreeHelpers.TaskCriteriaSql, the criteria read-back the export wizards call, the loading twin of
' SaveAccountsListForScanProfilePowerExport, and a saved power search's level options).

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' The domain profile whose domains fill the report tree; empty lists every domain.
    ''' </summary>
    Public DomainProfileName As String = String.Empty

    ''' <summary>
    ''' A report window's tree node was picked (or the window came back): caption the window for
    ''' the node and show its report. The root ("net") node is no domain or host: it has no report
    ''' (the report windows leave "net" nodes alone), so the grid is emptied instead.
    ''' </summary>
    Public Sub NodeClicked(ByRef AFrm As Object, ByVal ABForced As Boolean, ByRef ReportDate As String, ByRef ReportStatus As String, ByVal ShowDialog As Boolean)
        On Error GoTo ErrHandler
        SetCaption(AFrm, ABForced)
        If AFrm.tvwEnterprise.SelectedNode IsNot Nothing AndAlso AFrm.tvwEnterprise.SelectedNode.ImageKey = "net" Then
            AFrm.Grd1.ColumnCount = 0
        Else
            ShowReport(ABForced, ShowDialog, ReportDate, ReportStatus)
        End If
        Exit Sub
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "NodeClicked")
    End Sub

    ''' <summary>
    ''' Sizes the results panel to the room right of ALeft after the tree is shown or hidden.
    ''' </summary>
    Public Sub SetWidth(ByRef AFrm As Object, ByVal ALeft As Integer)
        AFrm.PannelRes.Width = AFrm.ClientSize.Width - ALeft
    End Sub

    ''' <summary>
    ''' Access form of MoveCriteriaInfoOfReportsForTaskSQL: copies tblCriteria1/tblCriteria2 rows from
    ''' mTaskNewDb into mTaskOLDDbS ("Temp": the task's rows, the target emptied; else every row,
    ''' the task's old rows removed first).
    ''' </summary>
    Private Sub MoveCriteriaForTask(ByRef mode As String, ByRef mTaskNewDb As String, ByRef mTaskOLDDbS As String, Optional ByRef mTaskName As String = "")
        CopyTaskRows(mode, mTaskNewDb, mTaskOLDDbS, "tblCriteria1", mTaskName, Nothing, "ReportID", "Criteria1")
        CopyTaskRows(mode, mTaskNewDb, mTaskOLDDbS, "tblCriteria2", mTaskName, Nothing, "ReportID", "Criteria2")
    End Sub

    ''' <summary>
    ''' Access form of MoveCustomDataForTaskSQL: the custom list rows, kept under task "Task" and
    ''' report "Report114".
    ''' </summary>
    Private Sub MoveCustomDataForTask(ByRef mode As String, ByRef mTaskNewDb As String, ByRef mTaskOLDDbS As String)
        CopyTaskRows(mode, mTaskNewDb, mTaskOLDDbS, "tbltCustomList", "Task", "Report114", "NodeText", "NodeTag")
    End Sub

    Private Sub CopyTaskRows(ByVal mode As String, ByVal strSourceDB As String, ByVal strTargetDB As String, ByVal strTable As String, ByVal strTaskName As String, ByVal strReportID As String, ByVal strField1 As String, ByVal strField2 As String)
        On Error GoTo err_Handler
        Dim cn As Object = Nothing, cn1 As Object = Nothing, rs As Object = Nothing, rs1 As Object = Nothing
        cn = CreateObject("ADODB.Connection")
        cn1 = CreateObject("ADODB.Connection")
        If OpenConnection(cn, strSourceDB) AndAlso OpenConnection(cn1, strTargetDB) Then
            ' The target's rows go first: all of them for "Temp", else the task's own.
            If OpenRecordSet(rs1, "Select * from [" & strTable & "]", cn1, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic) Then
                Do While Not rs1.EOF
                    If mode = "Temp" OrElse Nvl(rs1("TaskName").Value) = strTaskName Then rs1.Delete()
                    rs1.MoveNext()
                Loop
                If OpenRecordSet(rs, "Select * from [" & strTable & "]", cn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly) Then
                    Do While Not rs.EOF
                        If mode <> "Temp" OrElse Nvl(rs("TaskName").Value) = strTaskName Then
                            rs1.AddNew()
                            ' With an empty task name the TaskName column is left unset.
                            If Not ISEmpty(strTaskName) Then rs1("TaskName").Value = strTaskName
                            rs1("ReportID").Value = IIf(strReportID Is Nothing, rs("ReportID").Value, strReportID)
                            If strField1 <> "ReportID" Then rs1(strField1).Value = rs(strField1).Value
                            rs1(strField2).Value = rs(strField2).Value
                            rs1.Update()
                        End If
                        rs.MoveNext()
                    Loop
                End If
            End If
        End If
CleanUp:
        CloseRecordset(rs, True)
        CloseRecordset(rs1, True)
        CloseConnection(cn)
        CloseConnection(cn1)
        Exit Sub
err_Handler:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveTaskRows-" & strTable)
        Resume CleanUp
    End Sub

    ''' <summary>
    ''' Reads a report's saved criteria back from the temporary schedule database: which = "2" fills
    ''' only criteria1, "1" only criteria2, anything else both. A side with no rows is left as it is.
    ''' </summary>
    Public Sub GetCriteriaSettings(ByRef reportID As String, ByRef criteria1 As Object, ByRef criteria2 As Object, ByVal which As String)
        Dim strDB As String = IIf(ADConnectionManager.BackEndDatabase = DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
        Dim strPrefix As String = IIf(ADConnectionManager.BackEndDatabase = DatabaseOption.MDB, "", StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo"))
        Dim lst As List(Of String)
        If which <> "1" Then
            lst = ReadCriteria(strDB, strPrefix & "tblCriteria1", "Criteria1", reportID)
            If lst.Count > 0 Then criteria1 = lst.ToArray()
        End If
        If which <> "2" Then
            lst = ReadCriteria(strDB, strPrefix & "tblCriteria2", "Criteria2", reportID)
            If lst.Count > 0 Then criteria2 = lst.ToArray()
        End If
    End Sub

    Private Function ReadCriteria(ByVal strDB As String, ByVal strTable As String, ByVal strField As String, ByVal reportID As String) As List(Of String)
        Dim lst As New List(Of String)
        Dim cn As Object = Nothing, rs As Object = Nothing
        Dim blnOpen As Boolean
        Try
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                cn = CreateObject("ADODB.Connection")
                If OpenConnection(cn, strDB) Then blnOpen = OpenRecordSet(rs, "Select * from [" & strTable & "]", cn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            ElseIf OpenDBConnectionEx(cn, strDB) Then
                blnOpen = OpenRecordsetEx(cn, rs, "Select * from [" & strTable & "]")
            End If
            If blnOpen Then
                Do While Not rs.EOF
                    If Nvl(rs("ReportID").Value) = reportID Then lst.Add(Nvl(rs(strField).Value))
                    rs.MoveNext()
                Loop
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetCriteriaSettings")
        End Try
        If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
            CloseRecordset(rs, True)
            CloseConnection(cn)
        Else
            CloseRecordsetEx(rs)
            CloseDBConnectionEx(cn)
        End If
        Return lst
    End Function

    ''' <summary>
    ''' Fills the list with the accounts SaveAccountsListForScanProfilePowerExport saved for the
    ''' report (text = account name, tag = server name).
    ''' </summary>
    Public Sub LoadAccountsListForScanProfilePowerExport(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim cn As Object = Nothing, rs As Object = Nothing
        Dim blnOpen As Boolean
        Try
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                cn = CreateObject("ADODB.Connection")
                If OpenConnection(cn, strDBName) Then blnOpen = OpenRecordSet(rs, "Select * from [tblAccountsList]", cn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            ElseIf OpenDBConnectionEx(cn, strDBName) Then
                blnOpen = OpenRecordsetEx(cn, rs, "Select * from [" & strResName & "tblAccountsList]")
            End If
            If blnOpen Then
                objListView.Items.Clear()
                Do While Not rs.EOF
                    If Nvl(rs("ReportID").Value) = strReportID Then
                        objListView.Items.Add(Nvl(rs("Account Name").Value)).Tag = Nvl(rs("ServerName").Value)
                    End If
                    rs.MoveNext()
                Loop
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "LoadAccountsListForScanProfilePowerExport")
        End Try
        If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
            CloseRecordset(rs, True)
            CloseConnection(cn)
        Else
            CloseRecordsetEx(rs)
            CloseDBConnectionEx(cn)
        End If
    End Sub

    ''' <summary>
    ''' A saved power search's level options (frmSearchMain). Of these only IsBasic is stored (tblSearchReports,
    ''' read by GetReportDetails); the others stay as passed.
    ''' </summary>
    Public Sub GetReportLevelOptions(ByVal ReportName As String, ByRef LoadOptions As String, ByRef LocalAdmin As String, ByRef MachineName As String, ByRef IsBasic As String)
        GetReportDetails(ReportName, False, 0, String.Empty, IsBasic:=IsBasic)
    End Sub

End Module
End Namespace
