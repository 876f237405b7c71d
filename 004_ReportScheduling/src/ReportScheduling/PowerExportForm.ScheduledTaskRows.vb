' Two form routines back the editing of a scheduled task. DeleteStaleScheduleRows turns a list
' control's items into a quoted, comma-separated list. It then deletes rows in schedule, report,
' scan-option or criteria tables whose report column is not in that list, optionally only for one
' task, against either an MDB or a SQL back end. LoadTaskSettings fills a TaskSchedule from
' storage and, when the task exists, copies its type, interval, days and start time into the
' form's controls.
Imports Pelvera.NTFSManager.Common

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

#Region "NTFS Scheduling"
''' <summary>
''' The only use of txtCtrl is its Items collection, reached late-bound. Which tables are pruned
''' depends on SaveSearch and TaskName.
''' </summary>
Private Sub DeleteStaleScheduleRows(ByRef txtCtrl As Object, ByRef SaveSearch As Boolean, Optional ByRef TaskName As String = "", Optional ByRef blnRestore As Boolean = False)
    Dim cn As Object = Nothing
    Dim blnissave As Boolean = False, strlSQL As String = String.Empty

    Dim lIndex As Short = 0, strReportList As String = ""
    ' With no items the routine leaves every table untouched instead of building an empty "not in
    ' ()" list.
    If txtCtrl.Items.Count = 0 Then Exit Sub
    For lIndex = 0 To txtCtrl.Items.Count - 1
        strReportList = strReportList & mGlob.Quotes(txtCtrl.Items(lIndex)) & ","
    Next
    strReportList = Strings.Left(strReportList, Len(strReportList) - 1)

    ' For MDB strlSQL stays empty, so table names are bare. For SQL the prefix from
    ' GetTableResName is placed inside the brackets before each table name. If neither option
    ' matches, blnissave stays False and nothing is deleted.
    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
        cn = CreateObject("ADODB.Connection")
        blnissave = mGlob.OpenConnection(cn, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))

    ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
        blnissave = mGlob.OpenDBConnectionEx(cn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
        strlSQL = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
    End If
    If blnissave = True Then
        ' A non-empty TaskName limits each delete to that task's rows. Otherwise rows outside the
        ' list are removed for every task.
        If mGlob.ISEmpty(TaskName) = False Then
            cn.Execute("Delete from [" & strlSQL & "tblScheduledReports] where [TaskName] = " _
                  & mGlob.Quotes(TaskName) & " and  [Report Name] not in (" & strReportList & ")", , mGlob.adExecuteNoRecords)
            cn.Execute("Delete from [" & strlSQL & "tblSchedules] where [TaskName] = " _
                           & mGlob.Quotes(TaskName) & " and [STab] not in (" & strReportList & ")", , mGlob.adExecuteNoRecords)
        Else
            cn.Execute("Delete from [" & strlSQL & "tblScheduledReports] where [Report Name] not in (" & strReportList & ")", , mGlob.adExecuteNoRecords)
            cn.Execute("Delete from [" & strlSQL & "tblSchedules] where [STab] not in (" & strReportList & ")", , mGlob.adExecuteNoRecords)
        End If
        ' After the two schedule tables, SaveSearch selects the second pair to prune. True means
        ' the domain scan tables matched on [Report Name]. False means the criteria tables, where
        ' the same list is compared against [ReportID].
        If SaveSearch Then
            If mGlob.ISEmpty(TaskName) = False Then

                cn.Execute("Delete from [" & strlSQL & "tblDomainScanOption] where [TaskName] = " _
                  & mGlob.Quotes(TaskName) & " and [Report Name] not in (" & strReportList & ")", , mGlob.adExecuteNoRecords)

                cn.Execute("Delete from [" & strlSQL & "tblDomainSummaryHostsList] where [TaskName] = " _
                  & mGlob.Quotes(TaskName) & " and [Report Name] not in (" & strReportList & ")", , mGlob.adExecuteNoRecords)
            Else

                cn.Execute("Delete from [" & strlSQL & "tblDomainScanOption] where [Report Name] not in (" & strReportList & ")", , mGlob.adExecuteNoRecords)

                cn.Execute("Delete from [" & strlSQL & "tblDomainSummaryHostsList] where [Report Name] not in (" & strReportList & ")", , mGlob.adExecuteNoRecords)

            End If
        Else
            If mGlob.ISEmpty(TaskName) = False Then
                cn.Execute("Delete from [" & strlSQL & "tblCriteria1] where [TaskName] = " _
                         & mGlob.Quotes(TaskName) & " and [ReportID] not in (" & strReportList & ")", , mGlob.adExecuteNoRecords)
                cn.Execute("Delete from [" & strlSQL & "tblCriteria2] where [TaskName] = " _
                         & mGlob.Quotes(TaskName) & " and [ReportID] not in (" & strReportList & ")", , mGlob.adExecuteNoRecords)
            Else
                cn.Execute("Delete from [" & strlSQL & "tblCriteria1] where [ReportID] not in (" & strReportList & ")", , mGlob.adExecuteNoRecords)
                cn.Execute("Delete from [" & strlSQL & "tblCriteria2] where [ReportID] not in (" & strReportList & ")", , mGlob.adExecuteNoRecords)
            End If
        End If
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseConnection(cn)
        Else
            Call mGlob.CloseDBConnectionEx(cn)
        End If
    End If
    cn = Nothing
End Sub
''' <summary>
''' Returns False only when LoadSchedule or LoadTaskDetails returns False. Because of On Error
''' Resume Next, runtime errors in the control assignments below do not stop it, and it still
''' returns True.
''' </summary>
Private Function LoadTaskSettings(ByRef strTaskName As String, ByRef m_Temp As TaskSchedule) As Boolean
    On Error Resume Next
    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

    ' LoadSchedule fills m_Temp before the task details are read. The wait cursor is restored
    ' before each early exit.
    Dim blnret As Boolean = LoadSchedule(m_Temp)
    If blnret = False Then
        LoadTaskSettings = blnret
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Function
    End If
    Err.Clear()

    Dim blnTaskAvailable As Boolean = DomainTreeHelpers.IsTaskExists(strTaskName)
    blnret = LoadTaskDetails(strTaskName, m_Temp)
    If blnret = False Then
        LoadTaskSettings = blnret
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Function
    End If

    m_Temp.m_blnIsReCreated = Not blnTaskAvailable
    TxtTaskName.Text = m_Temp.m_strTaskName
    txtRunas.Text = m_Temp.m_strRunAs
    ' When the task does not exist, only the name and run-as fields are shown.
    If blnTaskAvailable = True Then
        ' Types below 3 map straight to the combo index, and higher types drop by one. So types 2
        ' and 3 both select index 2, and type 5 selects index 4. The Monthly branch tells such
        ' cases apart by comparing against CScheduleType_Monthly.
        cboScheduleTask.SelectedIndex = IIf(m_Temp.m_lScheduleType < 3, m_Temp.m_lScheduleType, m_Temp.m_lScheduleType - 1)
        Select Case cboScheduleTask.Text
            Case "Daily"
                UDDay.Value = m_Temp.m_varvnInterval
            Case "Weekly"
                WeeksIntervalUpDown.Value = m_Temp.m_varvnInterval
                ' A day box is checked when its caption, with the ampersand removed and
                ' uppercased, appears anywhere in m_varvmsMax.
                chkday0.CheckState = IIf(InStr(m_Temp.m_varvmsMax, UCase(Replace(chkday0.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                chkday1.CheckState = IIf(InStr(m_Temp.m_varvmsMax, UCase(Replace(chkday1.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                chkday2.CheckState = IIf(InStr(m_Temp.m_varvmsMax, UCase(Replace(chkday2.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                chkday3.CheckState = IIf(InStr(m_Temp.m_varvmsMax, UCase(Replace(chkday3.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                chkday4.CheckState = IIf(InStr(m_Temp.m_varvmsMax, UCase(Replace(chkday4.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                chkday5.CheckState = IIf(InStr(m_Temp.m_varvmsMax, UCase(Replace(chkday5.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                chkday6.CheckState = IIf(InStr(m_Temp.m_varvmsMax, UCase(Replace(chkday6.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            Case "Monthly"
                If m_Temp.m_lScheduleType = CScheduleType.CScheduleType_Monthly Then
                    OptDay.Checked = True
                    ' The option handler is called directly so the dependent controls are in place
                    ' before their values are set.
                    OnMonthlyOptionChanged(OptDay, New System.EventArgs())
                    UDMonthDay.Value = m_Temp.m_varvnInterval
                Else
                    OptThe.Checked = True
                    OnReportCheckedChanged(OptThe, New System.EventArgs())
                    WeekComboBox.SelectedIndex = m_Temp.m_lRunWeek
                    cboday.SelectedIndex = m_Temp.m_lWeekDays
                End If
            Case "Once"
                DtpOnce.Value = m_Temp.m_strStartDate
            Case "At System startup"
            Case "At Logon"
            Case "When idle"
                UDMin.Value = m_Temp.m_varvnInterval
        End Select
        ' Only the first four combo entries take a start time. It is built from the stored date
        ' and time inside # delimiters.
        Select Case cboScheduleTask.SelectedIndex
            Case 0 To 3
                dtpStartTime.Value = "#" & m_Temp.m_strStartDate & " " & m_Temp.m_strStartTime & "#"
        End Select
    End If
    LoadTaskSettings = True
    System.Windows.Forms.Cursor.Current = Cursors.Default
End Function
#End Region

End Class
End Namespace
