' Picks the source and destination tables for one scheduled task and passes them, with flags
' derived from the task, to helpers that handle the task's stored data. The "Temp" direction reads
' from Schedule into TempScheduleInfo, and any other value reads the other way. MoveDataForTaskEx
' chooses between the MDB and SQL variants of each helper from the active back end. It calls them
' in a fixed order: export info, then task settings, then, for non-standard tasks only, criteria,
' optional custom data and permissions-report settings.
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Friend Module DomainTreeHelpers


    ''' <summary>
    ''' ScheduledTaskInfo is only read here, never reassigned, so passing it ByRef has no effect on
    ''' the caller's variable.
    ''' </summary>
    Friend Sub MoveDataForTaskEx(ByVal strMoveDataTo As String, ByRef ScheduledTaskInfo As ScheduledTask)

        Dim blnLimitToSource As Boolean = False
        Dim blnPermissionsOrSharesTask As Boolean = False
        Dim blnMainPopulateLimitToSource As Boolean = False
        Dim databasename As String
        Dim strScheduleTable As String
        Dim strBackendTable As String
        ' strDatabaseRes and databasename stay empty except on the SQL back end in the "Temp"
        ' direction, so the SQL helpers receive empty strings in every other case.
        Dim strDatabaseRes As String = String.Empty
        Dim strScheduleTaskName As String
        Dim blnHasCustomData As Boolean
        databasename = String.Empty
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            ' The comparison is exact and case-sensitive, so a value such as "temp" or "Schedule"
            ' takes the Else branch and reads from TempScheduleInfo into Schedule.
            If strMoveDataTo = "Temp" Then
                strScheduleTable = StartupHelpers.GObj_DataHandler.DbName("Schedule")
                strBackendTable = StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")
            Else
                strScheduleTable = StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")
                strBackendTable = StartupHelpers.GObj_DataHandler.DbName("Schedule")
            End If
        Else
            If strMoveDataTo = "Temp" Then
                strScheduleTable = StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")
                strDatabaseRes = StartupHelpers.GObj_DataHandler.GetTableResName("Schedule")
                strBackendTable = StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
                databasename = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            Else
                strScheduleTable = StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
                strBackendTable = StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")
            End If
        End If

        ' Name and custom-data flag are copied once here and reused by the later helper calls.
        strScheduleTaskName = ScheduledTaskInfo.TaskName
        blnHasCustomData = ScheduledTaskInfo.HasCustomData

        ' Flags start False and are set in this order. A standard task sets
        ' blnMainPopulateLimitToSource, and the category checks below can still turn the other two
        ' on. For example, a standard task in the domain user resource category ends with
        ' blnMainPopulateLimitToSource and blnLimitToSource both True.
        If ScheduledTaskInfo.TaskType = TaskType2.TaskTypeStandard Then
            blnMainPopulateLimitToSource = True
            blnPermissionsOrSharesTask = False
            blnLimitToSource = False
        End If

        If ScheduledTaskInfo.ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
            blnPermissionsOrSharesTask = True
            blnLimitToSource = False
        End If

        If ScheduledTaskInfo.ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
            blnLimitToSource = True
        End If

        ' Export info is handled before settings, and both steps run for every task regardless of
        ' type.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            MoveExportInfoOfReportsForTask(strMoveDataTo, strScheduleTable, strBackendTable, blnMainPopulateLimitToSource, strScheduleTaskName)
        Else
            MoveExportInfoOfReportsForTaskSQL(strMoveDataTo, strScheduleTable, strBackendTable, blnMainPopulateLimitToSource, strDatabaseRes, databasename, strScheduleTaskName)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ResetTaskSettings(strMoveDataTo, strScheduleTable, strBackendTable, blnMainPopulateLimitToSource, strScheduleTaskName, blnPermissionsOrSharesTask, blnLimitToSource)
        Else
            WriteTaskSettings(strMoveDataTo, strScheduleTable, strBackendTable, blnMainPopulateLimitToSource, strDatabaseRes, databasename, strScheduleTaskName, blnPermissionsOrSharesTask, blnLimitToSource)
        End If
        ' Only tasks that are not of the standard type reach the criteria, custom-data and
        ' permissions-settings steps.
        If blnMainPopulateLimitToSource = False Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                MoveCriteriaForTask(strMoveDataTo, strScheduleTable, strBackendTable, strScheduleTaskName)
            Else
                MoveCriteriaInfoOfReportsForTaskSQL(strMoveDataTo, strScheduleTable, strBackendTable, strScheduleTaskName)
            End If

            ' Custom data is handled only when the task reported HasCustomData when it was read
            ' above.
            If blnHasCustomData = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    MoveCustomDataForTask(strMoveDataTo, strScheduleTable, strBackendTable)
                Else
                    MoveCustomDataForTaskSQL(strMoveDataTo, strScheduleTable, strBackendTable)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' The users-list and shares-list requirement flags come straight from the task
                ' object rather than from the locally derived flags.
                CopyPermissionsReportSettings(strMoveDataTo, strScheduleTable, strBackendTable, strScheduleTaskName, ScheduledTaskInfo.HasReportRequiringUsersListSelection, ScheduledTaskInfo.HasReportRequiringSharesListSelection)
            Else
                MoveSettingsInfoOfPermissionsReportForTaskSQL(strMoveDataTo, strScheduleTable, strBackendTable, strScheduleTaskName, ScheduledTaskInfo.HasReportRequiringUsersListSelection, ScheduledTaskInfo.HasReportRequiringSharesListSelection)
            End If
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub



End Module
End Namespace
