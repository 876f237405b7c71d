' Pelvera.Windows.Application.Schedule.ScheduleTaskSettings: asks the product's task scheduler
' component (NTFSSecAudScheduleMgr.JobScheduler, as 004's DomainTreeHelpers.IsTaskExists does)
' about one task. Where the scheduler cannot be reached the task counts as absent / not running.

Namespace Pelvera.Windows.Application.Schedule

    Public NotInheritable Class ScheduleTaskSettings

        Private Shared Function GetJob(ByVal taskName As String) As Object
            Dim scheduler As Object = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
            scheduler.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
            Return scheduler.Job(taskName)
        End Function

        ' The task exists when the scheduler's lookup raises no error; a failed lookup is logged
        ' when logErrors is set.
        Public Shared Function IsTaskExists(ByVal taskName As String, ByVal logErrors As Boolean) As Boolean
            Try
                GetJob(taskName)
                Return True
            Catch ex As Exception
                If logErrors AndAlso ErrorLog.ActiveErrorLogWriter IsNot Nothing Then
                    ErrorLog.ActiveErrorLogWriter.WriteToLog("ScheduleTaskSettings", "IsTaskExists", New Object() {taskName, ex.Message})
                End If
                Return False
            End Try
        End Function

        Public Shared Function IsTaskRunning(ByVal taskName As String) As Boolean
            Try
                Return CStr(GetJob(taskName).Status) = "Running"
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
