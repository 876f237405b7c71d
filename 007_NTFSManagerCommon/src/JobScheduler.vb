' The product's scheduler component (ProgId NTFSSecAudScheduleMgr.JobScheduler), written from its
' callers in 004 (DomainTreeHelpers, PowerExportForm, ArchiveExportForm, ScheduledTasksForm) and
' 005 (CleanupWizardView, ScheduleTaskSettings). It kept the tasks in the Windows Task Scheduler, a
' host not here; each task stands in the data folder as Tasks\<name>.job (XML), as the host keeps a
' .job file for each. Nothing runs the stored tasks: that was the host's part. The password is held
' while a task is edited but is not written, as no one here logs on with it.
Namespace NTFSSecAudScheduleMgr

    <System.Runtime.InteropServices.ProgId("NTFSSecAudScheduleMgr.JobScheduler")> _
    Public Class JobScheduler

        Private mEditedTask As ScheduledJob

        Public Property ScheduleHandle As String

        Friend Shared Function TaskFile(ByVal strTaskName As String) As String
            Return System.IO.Path.Combine(mGlob.CurrentPath("Tasks", True), strTaskName & ".job")
        End Function

        ''' <summary>Stores a new task under that name; it is the one EditTask and SaveTask work on.</summary>
        Public Sub AddTask(ByVal strTaskName As String)
            If System.IO.File.Exists(TaskFile(strTaskName)) Then Throw New System.IO.IOException("The task " & strTaskName & " already exists.")
            mEditedTask = New ScheduledJob With {.Name = strTaskName}
            mEditedTask.Save()
        End Sub

        Public Function EditTask(ByVal strTaskName As String) As ScheduledJob
            If mEditedTask Is Nothing OrElse mEditedTask.Name <> strTaskName Then mEditedTask = Job(strTaskName)
            Return mEditedTask
        End Function

        Public Sub SaveTask()
            mEditedTask.Save()
        End Sub

        ''' <summary>The stored task; raises an error when there is none of that name.</summary>
        Public Function Job(ByVal strTaskName As String) As ScheduledJob
            Using stream As System.IO.Stream = System.IO.File.OpenRead(TaskFile(strTaskName))
                Return CType(New System.Xml.Serialization.XmlSerializer(GetType(ScheduledJob)).Deserialize(stream), ScheduledJob)
            End Using
        End Function

        ''' <summary>The stored tasks' file names ("name.job").</summary>
        Public Function GetTasks(ByRef varTasks As Object) As Object()
            Dim strFolder As String = mGlob.CurrentPath("Tasks", True)
            If System.IO.Directory.Exists(strFolder) Then
                varTasks = System.IO.Directory.GetFiles(strFolder, "*.job").Select(Function(f) CObj(System.IO.Path.GetFileName(f))).ToArray()
            Else
                varTasks = New Object() {}
            End If
            Return varTasks
        End Function

        Public Sub DeleteTask(ByVal strTaskName As String)
            System.IO.File.Delete(TaskFile(strTaskName))
        End Sub

    End Class

    ''' <summary>A stored task: what it starts, as whom, and its schedule.</summary>
    Public Class ScheduledJob

        Public Property Name As String
        Public Property Account As String = ""
        <System.Xml.Serialization.XmlIgnore()> Public Property Password As String
        Public Property ApplicationName As String = ""
        Public Property Parameters As String = ""
        Public Property IdleMinutes As Integer
        Public Property IdleDeadline As Integer
        Public Property Trigger As New JobSchedule

        Friend Sub Save()
            System.IO.Directory.CreateDirectory(mGlob.CurrentPath("Tasks", True))
            Using stream As System.IO.Stream = System.IO.File.Create(JobScheduler.TaskFile(Name))
                Call New System.Xml.Serialization.XmlSerializer(GetType(ScheduledJob)).Serialize(stream, Me)
            End Using
        End Sub

        ' The product's callers use schedule 1 only; a task keeps one.
        Public Function EditSchedule(ByVal index As Integer) As JobSchedule
            Return Trigger
        End Function

        Public Function Schedule(ByVal index As Integer) As JobSchedule
            Return Trigger
        End Function

        ''' <summary>The schedules' descriptions, as the scheduled tasks list shows them.</summary>
        Public Function GetSchedules(ByRef varSchedules As Object) As Object()
            varSchedules = New Object() {Trigger.Description(IdleMinutes)}
            Return varSchedules
        End Function

        Public Sub SetTaskIdleTime(ByVal nIdle As Integer, ByVal nDeadline As Integer)
            IdleMinutes = nIdle : IdleDeadline = nDeadline
        End Sub

        Public Sub GetTaskIdleTime(ByRef nIdle As Object, ByRef nDeadline As Object)
            nIdle = IdleMinutes : nDeadline = IdleDeadline
        End Sub

    End Class

    ''' <summary>
    ''' When a task runs. ScheduleType: 0 daily, 1 weekly, 2 monthly on a day, 3 monthly on a week's
    ''' day, 4 once, 5 at system startup, 6 at logon, 7 when idle. Dates are "mm/dd/yyyy", the time "hh:mm".
    ''' </summary>
    Public Class JobSchedule

        Public Property ScheduleType As Integer
        Public Property Interval As Integer = 1
        Public Property Days As String = ""
        Public Property Months As String = ""
        Public Property Week As Integer
        Public Property Day As Integer
        Public Property StartDate As String = ""
        Public Property StartTime As String = ""
        Public Property EndDate As String = ""
        Public Property RepeatDuration As Integer
        Public Property RepeatCount As Integer
        Public Property RepeatFlag As Integer

        Public Sub SetDaysInterval(ByVal nDays As Integer)
            ScheduleType = 0 : Interval = nDays
        End Sub

        Public Sub GetDaysInterval(ByRef nDays As Object)
            nDays = Interval
        End Sub

        ''' <summary>Every nWeeks weeks on the days given as "MONDAY | FRIDAY".</summary>
        Public Sub SetWeekInfo(ByVal nWeeks As Integer, ByVal strDays As String)
            ScheduleType = 1 : Interval = nWeeks : Days = strDays
        End Sub

        Public Sub GetWeekInfo(ByRef nWeeks As Object, ByRef strDays As Object)
            nWeeks = Interval : strDays = Days
        End Sub

        Public Sub SetMonthlyDateInfo(ByVal nDay As Integer, ByVal strMonths As String)
            ScheduleType = 2 : Interval = nDay : Months = strMonths
        End Sub

        Public Sub GetMonthlyDateInfo(ByRef nDay As Object, ByRef strMonths As Object)
            nDay = Interval : strMonths = Months
        End Sub

        ''' <summary>On week nWeek (0 first .. 4 last) of the months, on day nDay (0 Monday .. 6 Sunday).</summary>
        Public Sub SetMonthlyDOWInfo(ByVal nWeek As Integer, ByVal nDay As Integer, ByVal strMonths As String)
            ScheduleType = 3 : Week = nWeek : Day = nDay : Months = strMonths
        End Sub

        Public Sub GetMonthlyDOWInfo(ByRef nWeek As Object, ByRef nDay As Object, ByRef strMonths As Object)
            nWeek = Week : nDay = Day : strMonths = Months
        End Sub

        ''' <summary>Repeat every nCount minutes for nDuration minutes; all zero: no repetition.</summary>
        Public Sub SetRepeatTask(ByVal nDuration As Integer, ByVal nCount As Integer, ByVal nFlag As Integer)
            RepeatDuration = nDuration : RepeatCount = nCount : RepeatFlag = nFlag
        End Sub

        Public Sub GetRepeatTask(ByRef nCount As Object, ByRef nDuration As Object, ByRef nFlag As Object)
            nCount = RepeatCount : nDuration = RepeatDuration : nFlag = RepeatFlag
        End Sub

        ''' <summary>For example "At 14:30 every 2 day(s), starting 03/07/2024".</summary>
        Friend Function Description(ByVal nIdleMinutes As Integer) As String
            Dim strText As String = "At " & StartTime
            Select Case ScheduleType
                Case 0 : strText &= " every " & Interval & " day(s)"
                Case 1 : strText &= " every " & Days & " of every " & Interval & " week(s)"
                Case 2 : strText &= " on day " & Interval & " of " & Months
                Case 3 : strText &= " on the " & Split("First,Second,Third,Fourth,Last", ",")(Week) & " " & WeekdayName(Day + 1, False, FirstDayOfWeek.Monday) & " of " & Months
                Case 4 : strText &= " on " & StartDate
                Case 5 : Return "Run at system startup"
                Case 6 : Return "Run at user logon"
                Case 7 : Return "Run if idle for " & nIdleMinutes & " minute(s)"
            End Select
            If ScheduleType < 4 Then strText &= ", starting " & StartDate
            If RepeatCount <> 0 Then strText &= ", repeating every " & RepeatCount & " minute(s) for " & RepeatDuration & " minute(s)"
            If EndDate <> "" Then strText &= ", ending " & EndDate
            Return strText
        End Function

    End Class

End Namespace
