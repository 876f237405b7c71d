' Creates, updates and checks scheduled tasks through a late-bound COM job scheduler object. Each
' function creates its own scheduler object with CreateObject and sets the same ScheduleHandle
' before calling anything else on it, so no scheduler state carries over between calls. SaveTask
' adds the task by name in Create mode, then reopens it with EditTask to apply the account,
' program path, trigger, dates and repeat settings, and commits everything with the scheduler's
' SaveTask. The other functions check a task name or a day-of-month choice before saving, report
' problems to the user in message boxes, and log scheduler failures through WriteToLog.
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSManagerCommon

Namespace ReportScheduling

#Region " Module DomainTreeHelpers "
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' File name passed to ProgramFilePath to get the program that a created or recreated task
    ''' runs.
    ''' </summary>
    Public Const SCHEDULER_NAME As String = "NTFSAuditorSchedule.exe"

    ''' <summary>
    ''' Returns False only if the scheduler cannot be created, AddTask fails in Create mode, or the
    ''' final commit fails. Any other error is passed over by On Error Resume Next, so True can come
    ''' back with some settings not applied. strMode is compared case-sensitively with "Create", and
    ''' any other value edits an existing task.
    ''' </summary>
    Public Function SaveTask(ByRef strMode As String, ByRef ATaskInfo As TaskSchedule) As Boolean

        On Error Resume Next

        SaveTask = True
        Err.Clear()
        Dim objComScheduleObj As Object
        Dim varComTaskObject As Object
        Dim varComExecScheduleObj As Object
        Dim strTempVar As String
        Dim lTempVal As Integer
        Dim vTempVal1 As Object
        Dim vTempVal2 As Object
        Dim vTempVal3 As Object
        Dim lTempVal2 As Integer

        objComScheduleObj = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        If Err.Number <> 0 Then
            WriteToLog(Err.Number, Err.Description, "ModGlob", "SaveTask")
            Cursor.Current = Cursors.Default
            SaveTask = False
            Exit Function
        End If

        objComScheduleObj.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"

        ' The task must be added first so that EditTask below can find it by this name.
        If strMode = "Create" Then
            strTempVar = ATaskInfo.m_strTaskName
            objComScheduleObj.AddTask(ATaskInfo.m_strTaskName)
            If Err.Number <> 0 Then
                WriteToLog(Err.Number, Err.Description, "ModGlob", "SaveTask")
                Cursor.Current = Cursors.Default
                SaveTask = False
                Exit Function
            End If
        End If

        varComTaskObject = objComScheduleObj.EditTask(ATaskInfo.m_strTaskName)
        If ATaskInfo.m_strRunAs <> "" Then
            ' Credentials are set only when a run-as account is given and the password is neither
            ' "." nor blank. For example, a password of "." leaves Account and Password unassigned
            ' on the task object.
            If ATaskInfo.m_strPassword <> "." And Len(Trim(ATaskInfo.m_strPassword)) > 0 Then
                varComTaskObject.Account = ATaskInfo.m_strRunAs
                strTempVar = ATaskInfo.m_strRunAs
                varComTaskObject.Password = ATaskInfo.m_strPassword
                strTempVar = ATaskInfo.m_strPassword
            End If
        End If

        ' Only new or recreated tasks get the program path and parameters; a plain edit leaves
        ' these properties unassigned.
        If strMode = "Create" Or ATaskInfo.m_blnIsReCreated = True Then
            varComTaskObject.ApplicationName = ProgramFilePath(SCHEDULER_NAME, True)
            varComTaskObject.Parameters = ATaskInfo.m_strTaskParameters
        End If

        Err.Clear()
        ' All trigger, date and repeat settings below go to this single schedule object returned
        ' by EditSchedule(1).
        varComExecScheduleObj = varComTaskObject.EditSchedule(1)

        ' Types 0 to 3 set the trigger details through calls that take the interval, max, month or
        ' week fields. Types 4 to 7 only set ScheduleType to the same number, and type 7 also
        ' passes m_varvnInterval twice to SetTaskIdleTime. Any other value leaves the trigger
        ' untouched.
        Select Case ATaskInfo.m_lScheduleType
            Case 0
                varComExecScheduleObj.SetDaysInterval(ATaskInfo.m_varvnInterval)
                vTempVal1 = ATaskInfo.m_varvnInterval
            Case 1
                varComExecScheduleObj.SetWeekInfo(ATaskInfo.m_varvnInterval, ATaskInfo.m_varvmsMax)
                vTempVal1 = ATaskInfo.m_varvnInterval
                vTempVal2 = ATaskInfo.m_varvmsMax
            Case 2
                ' Assigning to the Integer converts the Variant interval before it is passed to
                ' SetMonthlyDateInfo.
                lTempVal = ATaskInfo.m_varvnInterval
                vTempVal2 = ATaskInfo.m_varMonthsSel
                varComExecScheduleObj.SetMonthlyDateInfo(lTempVal, vTempVal2)
            Case 3
                lTempVal = ATaskInfo.m_lRunWeek
                lTempVal2 = ATaskInfo.m_lWeekDays
                vTempVal3 = ATaskInfo.m_varMonthsSel
                ' The weekday value goes before the run-week value in this call, the reverse of
                ' the order in which they are read.
                varComExecScheduleObj.SetMonthlyDOWInfo(lTempVal2, lTempVal, vTempVal3)
            Case 4
                varComExecScheduleObj.ScheduleType = 4
            Case 5
                varComExecScheduleObj.ScheduleType = 5
            Case 6
                varComExecScheduleObj.ScheduleType = 6
            Case 7
                varComExecScheduleObj.ScheduleType = 7
                lTempVal = ATaskInfo.m_varvnInterval
                varComTaskObject.SetTaskIdleTime(lTempVal, lTempVal)
        End Select

        ' Only types 0 through 4 get start and end dates and repeat settings; 5, 6, 7 and unknown
        ' types skip this block.
        Select Case ATaskInfo.m_lScheduleType
            Case 0, 1, 2, 3, 4

                ' The stored start date is rewritten as mm/dd/yyyy text before it is assigned.
                strTempVar = VB6.Format(ATaskInfo.m_strStartDate, "mm/dd/yyyy")
                varComExecScheduleObj.StartDate = strTempVar
                strTempVar = ATaskInfo.m_strStartTime
                varComExecScheduleObj.StartTime = strTempVar

                If ATaskInfo.m_blnEndDate = True Then
                    strTempVar = VB6.Format(ATaskInfo.m_strEndDate, "mm/dd/yyyy")
                    varComExecScheduleObj.EndDate = strTempVar
                Else
                    ' An empty string is assigned as the end date when the task has none.
                    varComExecScheduleObj.EndDate = ""
                End If

                If ATaskInfo.m_blnRepeat = True Then
                    varComExecScheduleObj.SetRepeatTask(ATaskInfo.m_varRepeatDur, ATaskInfo.m_varRepeatCnt, ATaskInfo.m_lRepeatFlag)
                    vTempVal1 = ATaskInfo.m_varRepeatDur
                    vTempVal2 = ATaskInfo.m_varRepeatCnt
                    lTempVal = ATaskInfo.m_lRepeatFlag
                    varComExecScheduleObj.SetRepeatTask(vTempVal1, vTempVal2, lTempVal)
                Else
                    ' With repeat off, zeros are passed for duration, count and flag.
                    varComExecScheduleObj.SetRepeatTask(0, 0, 0)
                End If

        End Select

        ' Clearing here means the check below sees only an error raised by the commit itself.
        Err.Clear()
        objComScheduleObj.SaveTask()
        ' A failed commit returns False and shows a warning that blames the account information,
        ' worded for a new or an existing task. Nothing is logged on this path.
        If Err.Number <> 0 Then
            SaveTask = False
            If strMode = "Create" Then
                MsgBox("The new task has been created, but may not run because the account information could not be set." & vbCrLf & "The specific error is:" & vbCrLf & Err.Description & vbCrLf, MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Else
                MsgBox("The task may not run because the account information could not be set." & vbCrLf & "The specific error is:" & vbCrLf & Err.Description & vbCrLf, MsgBoxStyle.Exclamation, "NTFS Security Manager")
            End If
        End If

        objComScheduleObj = Nothing
        varComTaskObject = Nothing
        varComExecScheduleObj = Nothing

    End Function

    ''' <summary>
    ''' An empty name gives False and a prompt. The lookup for an existing job runs only in Create
    ''' mode, so any other mode accepts any non-empty name.
    ''' </summary>
    Public Function IsTaskNameValid(ByRef strTaskName As Object, Optional ByVal strMode As String = "Create") As Boolean

        On Error Resume Next

        IsTaskNameValid = True
        If Len(strTaskName) = 0 Then
            IsTaskNameValid = False
            MsgBox("Enter a name for the Task.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Function
        End If

        Dim objComScheduleObj As Object
        Dim varComTaskObject As Object

        If strMode = "Create" Then

            objComScheduleObj = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")

            objComScheduleObj.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
            ' A failure to create the scheduler or set its handle is logged and cleared, and the
            ' lookup below still runs.
            If Err.Number <> 0 Then
                WriteToLog(Err.Number, Err.Description, "ModGlob", "IsTaskNameValid")
                Err.Clear()
            End If

            Err.Clear()
            ' A Job call without an error means a task with this name already exists, so the name
            ' is rejected.
            varComTaskObject = objComScheduleObj.Job(strTaskName)
            If Err.Number = 0 Then
                IsTaskNameValid = False
                MsgBox("The Task Name that you have specified already exists.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                Exit Function
            End If

        End If

        objComScheduleObj = Nothing
        varComTaskObject = Nothing

    End Function

    ''' <summary>
    ''' Returns False when an existing task name matches ignoring case and ".job", and True
    ''' otherwise. Any exception is swallowed after CheckTaskName is already True, so a failed
    ''' enumeration reports the name as unused.
    ''' </summary>
    Public Function CheckTaskName(ByRef strtaskname As Object) As Boolean

        Dim tasks As Object(), task As Object
        Dim AtEnumJobs As New Object
        Dim _str As String
        Dim taskName As String = String.Empty
        Dim objComScheduleObj As Object
        CheckTaskName = False
        Try
            CheckTaskName = True
            objComScheduleObj = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
            objComScheduleObj.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
            tasks = objComScheduleObj.GetTasks(AtEnumJobs)
            taskName = strtaskname.ToString()
            For Each task In tasks
                _str = String.Empty
                _str = CStr(task)
                ' For example, the entry "Nightly.job" becomes "nightly" and matches the input
                ' "NIGHTLY". The Replace is case-sensitive and removes ".job" anywhere in the
                ' name.
                _str = Trim(_str.Replace(".job", ""))
                _str = _str.ToLower
                taskName = taskName.ToLower
                If String.Compare(taskName, _str, True) = 0 Then
                    CheckTaskName = False
                    Exit For
                End If
            Next
        Catch ex As Exception

        Finally
            objComScheduleObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A blank month list returns False without a message. Otherwise the day is tried against each
    ''' "|"-separated month in turn, and the first one that forms a valid date gives True.
    ''' </summary>
    Public Function ValidDayofMonth(ByRef strMonthsSel As String, ByRef strDayofMonth As Short) As Boolean

        ValidDayofMonth = False

        If Len(Trim(strMonthsSel)) = 0 Then Exit Function

        ValidDayofMonth = True
        Dim strMonths() As String = Split(strMonthsSel, "|")

        Dim iCnt As Short
        Dim szDate As String

        For iCnt = 0 To UBound(strMonths)
            ' The text is built as day/month/current year. Whether it counts as a date depends on
            ' how IsDate parses it under the current culture settings.
            szDate = CStr(strDayofMonth) & "/" & Trim(strMonths(iCnt)) & "/" & Year(Now)
            If IsDate(szDate) = True Then
                Exit For
            End If
        Next iCnt

        ' The loop counter only ends past UBound when no month produced a valid date.
        If iCnt > UBound(strMonths) Then
            ValidDayofMonth = False
            MsgBox("The day of the month specified does not occur in any of the months specified.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
        End If

    End Function

    ''' <summary>
    ''' An empty name returns False without creating the scheduler. Otherwise the result is True
    ''' only when the Job lookup raises no error, so a scheduler that could not be created also
    ''' gives False.
    ''' </summary>
    Public Function IsTaskExists(ByRef strTaskName As String) As Boolean

        On Error Resume Next

        IsTaskExists = False

        If Len(strTaskName) = 0 Then Exit Function

        Dim objComScheduleObj As Object
        Dim varComTaskObject As Object

        Err.Clear()
        objComScheduleObj = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")

        objComScheduleObj.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
        If Err.Number <> 0 Then
            WriteToLog(Err.Number, Err.Description, "ModGlob", "IsTaskExists")
            Err.Clear()
        End If

        Err.Clear()
        varComTaskObject = objComScheduleObj.Job(strTaskName)
        If Err.Number = 0 Then
            IsTaskExists = True
        End If

        objComScheduleObj = Nothing
        varComTaskObject = Nothing

    End Function

End Module
#End Region

End Namespace
