Namespace ReportScheduling
''' <summary>
''' Plain public fields of a task schedule. New calls Reset_Renamed, which puts every field back to
''' empty, zero or False.
''' </summary>
Friend Class TaskSchedule
    'Public member variables
        Public m_strTaskName As String 'Name given to the task
        Public m_varMonthsSel As Object 'Array taking a b(0 to 11) values
        Public m_strStartDate As String 'MM/DD/YYYY
        Public m_blnEndDate As Boolean 'True means use EndYear else no EndDate
        Public m_strEndDate As String 'MM/DD/YYYY
        Public m_blnRepeat As Boolean 'True means repeat
        Public m_varRepeatCnt As Object 'Array holding counts
        Public m_varRepeatDur As Object 'Array holding Durations
        Public m_lRepeatFlag As Integer
        Public m_strPassword As String 'Password 
        Public m_strRunAs As String 'Run As user name
        Public m_strStartTime As String 'Start time 24 hour format
        ''' <summary>
        ''' Holds one of the schedule type codes 0 to 6 listed below. Reset_Renamed sets it to 0.
        ''' </summary>
        Public m_lScheduleType As Integer
        Public m_varvnInterval As Object 'Array of intervals
        Public m_varvmsMax As Object 'Array of max
        Public m_lRunWeek As Integer 'Which week in the month
        ''' <summary>
        ''' A bit mask of the weekday values listed below, so days combine by adding them. Monday,
        ''' Wednesday and Friday give 1 + 4 + 16 = 21.
        ''' </summary>
        Public m_lWeekDays As Integer 'Weekdays
        Public m_blnIsReCreated As Boolean 'IsReCreate flag like XP task
        Public m_strTaskParameters As String
    'Weekdays for monthly schedule
        '1 mon
        '2 tue
        '4 wed
        '8 thu
        '16 fri
        '32 sat
        '64 sun
    'Schedule Type
        '0 Once
        '1 Daily
        '2 Weekly
        '3 Monthly
        '4 OneTimeSystemStartup
        '5 OneTimeUserLogon
        '6 OneTimeWhenIdle

    Public Sub Reset_Renamed()
        m_strTaskName = ""
        ' The Object fields start as vbNullString, not as arrays. They hold no array until one is
        ' assigned.
        m_varMonthsSel = vbNullString
        m_strStartDate = ""
        m_blnEndDate = False
        m_strEndDate = ""
        m_blnRepeat = False
        m_varRepeatCnt = vbNullString
        m_varRepeatDur = vbNullString
        m_lRepeatFlag = 0
        m_strPassword = ""
        m_strRunAs = ""
        m_strStartTime = ""
        m_lScheduleType = 0
        m_varvnInterval = vbNullString
        m_varvmsMax = vbNullString
        m_lRunWeek = 0
        m_lWeekDays = 0
        m_blnIsReCreated = False
        m_strTaskParameters = ""
    End Sub

    Private Sub Class_Initialize_Renamed()
        Reset_Renamed()
    End Sub

    Public Sub New()

        Class_Initialize_Renamed()

    End Sub
End Class
End Namespace
