' Holds the state of one scheduled report task as get/set properties: its name, mode, type, report
' category, export format and several flags. New sets the export format to an empty string and
' then runs Initialize. Initialize clears the name and mode, sets the type and category to their
' Unknown members and turns every flag off. Nothing in the class checks values or links one
' property to another.
Namespace ReportScheduling
Friend Class ScheduledTask
    Private mblnIsReportExecuting As Boolean 'is the task executing?
    Private mstrTaskName As String  'The name of this task
    ''' <summary>
    ''' Stored as given; no code here checks that it holds EXEC.
    ''' </summary>
    Private mstrMode As String 'The task mode: expected to be 'EXEC'
    Private mblnIsDirty As Boolean 'TRUE if this task is 'dirty' and needs to be updated.
    ''' <summary>
    ''' Initialize sets this to TaskTypeUnknown, so a task whose type was never assigned shows that
    ''' member.
    ''' </summary>
    Private mTaskType As DomainTreeHelpers.TaskType2 'The task type
    Private mblnExportReportNow As Boolean 'When TaskType is EXPORT then this will be TRUE and indicates that this export task needs to be exported immediately
    Private mblnHasCustomData As Boolean 'True if this task has custom data.
    Private mScheduledReportCategory As PowerExportForm.ReportCategory
    Private mReportRequiringUsersListSelection As Boolean
    Private mReportRequiringSharesListSelection As Boolean
    Private mTaskExportFormat As String
    ''' <summary>
    ''' Can be called again to reset an instance, but it leaves TaskExportFormat alone, so a reused
    ''' task keeps its last export format.
    ''' </summary>
    Public Sub Initialize()
        mblnIsReportExecuting = False
        mstrTaskName = vbNullString
        mstrMode = vbNullString
        mblnIsDirty = False
        mTaskType = DomainTreeHelpers.TaskType2.TaskTypeUnknown
        mblnHasCustomData = False
        mblnExportReportNow = False
        mScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown
        mReportRequiringUsersListSelection = False
        mReportRequiringSharesListSelection = False
    End Sub
    Public Property TaskType() As DomainTreeHelpers.TaskType2
        Get
            TaskType = mTaskType
        End Get
        Set(ByVal Value As DomainTreeHelpers.TaskType2)
            mTaskType = Value
        End Set
    End Property
    Public Property TaskName() As String
        Get
            TaskName = mstrTaskName
        End Get
        Set(ByVal Value As String)
            mstrTaskName = Value
        End Set
    End Property
    Public Property TaskExportFormat() As String
        Get
            TaskExportFormat = mTaskExportFormat
        End Get
        Set(ByVal Value As String)
            mTaskExportFormat = Value
        End Set
    End Property
    Public Property Mode() As String
        Get
            Mode = mstrMode
        End Get
        Set(ByVal Value As String)
            mstrMode = Value
        End Set
    End Property
    Public Property IsDirty() As Boolean
        Get
            IsDirty = mblnIsDirty
        End Get
        Set(ByVal Value As Boolean)
            mblnIsDirty = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by mblnIsReportExecuting, the field commented as the executing state; there is no
    ''' separate error field, so the two meanings share one value.
    ''' </summary>
    Public Property TaskError() As Boolean
        Get
            TaskError = mblnIsReportExecuting
        End Get
        Set(ByVal Value As Boolean)
            mblnIsReportExecuting = Value
        End Set
    End Property
    ''' <summary>
    ''' Initialize sets this False; only the setter turns it on, with no tie to TaskType in this
    ''' class.
    ''' </summary>
    Public Property ExportReportNow() As Boolean
        Get
            ExportReportNow = mblnExportReportNow
        End Get
        Set(ByVal Value As Boolean)
            mblnExportReportNow = Value
        End Set
    End Property
    Public Property HasCustomData() As Boolean
        Get
            HasCustomData = mblnHasCustomData
        End Get
        Set(ByVal Value As Boolean)
            mblnHasCustomData = Value
        End Set
    End Property
    Public Property ScheduledReportCategory() As PowerExportForm.ReportCategory
        Get
            ScheduledReportCategory = mScheduledReportCategory
        End Get
        Set(ByVal Value As PowerExportForm.ReportCategory)
            mScheduledReportCategory = Value
        End Set
    End Property
    Public Property HasReportRequiringUsersListSelection() As Boolean
        Get
            HasReportRequiringUsersListSelection = mReportRequiringUsersListSelection
        End Get
        Set(ByVal Value As Boolean)
            mReportRequiringUsersListSelection = Value
        End Set
    End Property
    Public Property HasReportRequiringSharesListSelection() As Boolean
        Get
            HasReportRequiringSharesListSelection = mReportRequiringSharesListSelection
        End Get
        Set(ByVal Value As Boolean)
            mReportRequiringSharesListSelection = Value
        End Set
    End Property
    Private Sub Class_Initialize_Renamed()
        Initialize()
    End Sub
    Public Sub New()
        ' Set before Initialize because Initialize does not touch this field; without it
        ' TaskExportFormat would read back Nothing on a new task.
        mTaskExportFormat = String.Empty
        Class_Initialize_Renamed()
    End Sub
End Class
End Namespace
