' Reads one scheduled job from a COM scheduler into a TaskSchedule object, and enables or disables
' the form's schedule controls. LoadTaskDetails creates the scheduler by ProgID and fetches the
' job by name. It copies type-specific fields from the job's first schedule entry, then fills in
' dates, start time and repeat settings for the date-based types. NormalizeDate turns a
' month/day/year string into day-MonthName-year for one of those types. SetControlsEnabled stands
' alone and toggles the common controls plus those of the schedule type currently shown in
' cboScheduleTask.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Management
Imports NTFSManagerCommon
Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False only when tASKOBJ is Nothing or an error is pending right after the scheduler
    ''' is created and its handle is set. Under Resume Next, errors in later steps are skipped and
    ''' leave the result True.
    ''' </summary>
    Private Function LoadTaskDetails(ByRef sTaskName As String, ByRef tASKOBJ As TaskSchedule) As Boolean
        On Error Resume Next
        Dim bRet As Boolean
        Dim oScheduler As Object
        Dim mTaskInfo As Object
        Dim oFolderTasks As Object
        oFolderTasks = Nothing
        mTaskInfo = Nothing
        oScheduler = Nothing
        Dim varStartTime As Object
        Dim varDays As Object
        Dim varWeekInt As Object
        Dim varWeekSel As Object
        Dim varMonthDaySel As Object
        Dim varMonthInt As Object
        Dim varMonthSel As Object
        varStartTime = Nothing
        varDays = Nothing
        varWeekInt = Nothing
        varWeekSel = Nothing
        varMonthDaySel = Nothing
        varMonthInt = Nothing
        varMonthSel = Nothing
        bRet = True

        If tASKOBJ Is Nothing Then
            bRet = False
            Exit Function
        End If

        Err.Clear()
        oScheduler = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        oScheduler.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"

        ' Any nonzero error number counts as a failure here; it is logged under the names shown,
        ' and the reads below still run.
        If Err.Number Then
            Call mGlob.WriteToLog(Err.Number, Err.Description, "ModGlob", "GetTaskDetails")
            Err.Clear()
            bRet = False
        End If
        tASKOBJ.m_strTaskName = sTaskName
        mTaskInfo = oScheduler.Job(sTaskName)
        ' Only the first schedule entry of the job is read, so any further entries are not loaded.
        varStartTime = mTaskInfo.Schedule(1)
        tASKOBJ.m_strRunAs = mTaskInfo.Account
        tASKOBJ.m_lScheduleType = varStartTime.ScheduleType
        ' Each type fills different TaskSchedule fields. Types 5 and 6 copy nothing here, and type
        ' 7 reads idle settings from the job itself rather than from the schedule, reusing the
        ' week and month variables as output holders.
        Select Case varStartTime.ScheduleType
            Case 0
                Call varStartTime.GetDaysInterval(tASKOBJ.m_varvnInterval)
            Case 1
                Call varStartTime.GetWeekInfo(varWeekInt, varWeekSel)
                tASKOBJ.m_varvnInterval = varWeekInt
                tASKOBJ.m_varvmsMax = varWeekSel

            Case 2
                Call varStartTime.GetMonthlyDateInfo(varMonthInt, varMonthSel)
                tASKOBJ.m_varvnInterval = varMonthInt
                tASKOBJ.m_varMonthsSel = varMonthSel

            Case 3
                Call varStartTime.GetMonthlyDOWInfo(varWeekInt, varWeekSel, varMonthSel)
                tASKOBJ.m_lRunWeek = varWeekInt
                tASKOBJ.m_lWeekDays = varWeekSel
                tASKOBJ.m_varMonthsSel = varMonthSel

            Case 4
                tASKOBJ.m_strStartDate = NormalizeDate(varStartTime.StartDate)
            Case 5
            Case 6
            Case 7
                Call mTaskInfo.GetTaskIdleTime(varWeekInt, varMonthSel)
                tASKOBJ.m_varvnInterval = varWeekInt
                tASKOBJ.m_varvmsMax = varMonthSel
        End Select

        ' Types 0 to 4 get dates, start time and repeat data. Every other type has its end-date
        ' and repeat flags forced to False.
        Select Case varStartTime.ScheduleType
            Case 0, 1, 2, 3, 4
                ' ParseExact requires exactly the MM/dd/yyyy shape, and CStr then renders the Date
                ' in the current culture's format. If parsing fails, Resume Next skips the
                ' assignment and the field keeps its previous value.
                tASKOBJ.m_strStartDate = CStr(Date.ParseExact(varStartTime.StartDate, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture))
                tASKOBJ.m_strEndDate = CStr(Date.ParseExact(varStartTime.EndDate, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture))
                tASKOBJ.m_strStartTime = varStartTime.StartTime
                tASKOBJ.m_blnEndDate = varStartTime.EndDate <> ""
                ' The outputs are reset because varWeekInt and varWeekSel may still hold values
                ' from the type switch above. The third repeat output is never stored.
                varDays = Nothing
                varWeekInt = Nothing
                varWeekSel = Nothing
                Call varStartTime.GetRepeatTask(varDays, varWeekInt, varWeekSel)
                tASKOBJ.m_varRepeatCnt = CInt(varDays)
                tASKOBJ.m_varRepeatDur = CInt(varWeekInt)
                ' Repeat counts as on only when both values are nonzero; a count of 5 with a
                ' duration of 0 gives False.
                tASKOBJ.m_blnRepeat = (tASKOBJ.m_varRepeatCnt <> 0) And (tASKOBJ.m_varRepeatDur <> 0)
            Case Else
                tASKOBJ.m_blnEndDate = False
                tASKOBJ.m_blnRepeat = False
        End Select
        varStartTime = Nothing
        mTaskInfo = Nothing
        oFolderTasks = Nothing
        oScheduler = Nothing
        LoadTaskDetails = bRet
    End Function

    ''' <summary>
    ''' Splits on "/" first and falls back to "-". For example, "12/5/40" gives Month 12, then
    ''' remainder "5/40", Day 5, Year 40, and returns "5-December-40", with the month name taken
    ''' from the current culture.
    ''' </summary>
    Private Function NormalizeDate(ByVal sDate As String) As String
        On Error Resume Next
        Err.Clear()
        Dim Day As Short
        Dim Month As Short
        ' With no "/" present, InStr returns 0, Mid gets a length of -1 and raises, and that error
        ' sends control to the "-" branch.
        Month = CShort(Mid(sDate, 1, InStr(sDate, "/") - 1))
        Dim Year As Short
        If Err.Number = 0 Then
            sDate = Mid(sDate, InStr(sDate, "/") + 1)
            Day = CShort(Mid(sDate, 1, InStr(sDate, "/") - 1))
            sDate = Mid(sDate, InStr(sDate, "/") + 1)
            Year = CShort(sDate)
        Else
            Err.Clear()
            Month = CShort(Mid(sDate, 1, InStr(sDate, "-") - 1))
            If Err.Number = 0 Then
                sDate = Mid(sDate, InStr(sDate, "-") + 1)
                Day = CShort(Mid(sDate, 1, InStr(sDate, "-") - 1))
                sDate = Mid(sDate, InStr(sDate, "-") + 1)
                Year = CShort(sDate)
            End If
        End If
        NormalizeDate = CStr(Day) & "-" & MonthName(CInt(Month), False) & "-" & CStr(Year)
    End Function

    ''' <summary>
    ''' Enabled controls get the Window background and disabled ones the Control background, so the
    ''' look follows the state.
    ''' </summary>
    Private Sub SetControlsEnabled(Optional ByVal bFlag As Boolean = True)
        TxtTaskName.Enabled = bFlag
        TxtTaskName.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(TxtTaskName.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        cboScheduleTask.Enabled = bFlag
        cboScheduleTask.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(cboScheduleTask.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        cmdAdvanced.Enabled = bFlag
        dtpStartTime.Enabled = bFlag
        FrmScheduleInfo0.Enabled = bFlag
        FrmScheduleInfo1.Enabled = bFlag
        FrmScheduleInfo2.Enabled = bFlag
        FrmScheduleInfo3.Enabled = bFlag
        FrmScheduleInfo4.Enabled = bFlag
        ' Only the controls of the schedule type whose text is currently selected are toggled; the
        ' other types' controls keep whatever state they had.
        Select Case cboScheduleTask.Text
            Case "Daily"
                UDDay.Enabled = bFlag
            Case "Weekly"
                WeeksIntervalUpDown.Enabled = bFlag
                chkday0.Enabled = bFlag
                chkday1.Enabled = bFlag
                chkday2.Enabled = bFlag
                chkday3.Enabled = bFlag
                chkday4.Enabled = bFlag
                chkday5.Enabled = bFlag
                chkday6.Enabled = bFlag
            Case "When idle"
                UDMin.Enabled = bFlag
            Case "Monthly"
                OptDay.Enabled = bFlag
                OptThe.Enabled = bFlag
                UDMonthDay.Enabled = bFlag
                WeekComboBox.Enabled = bFlag
                ' Copying the combo's color, already set above from bFlag, gives these combos the
                ' same enabled or disabled shade.
                WeekComboBox.BackColor = cboScheduleTask.BackColor
                cboday.Enabled = bFlag
                cboday.BackColor = cboScheduleTask.BackColor
                cmdMonths.Enabled = bFlag
            Case "Once"
                DtpOnce.Enabled = bFlag
        End Select
    End Sub
End Class
End Namespace
