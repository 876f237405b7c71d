' Loads a scheduled job's settings into the export form and enables or disables its schedule
' controls. LoadTask drives the load: it applies the default schedule, asks DomainTreeHelpers
' whether the task exists, and calls ReadJobDetails to fill a TaskSchedule from a COM job
' scheduler object. It then copies that TaskSchedule into the form controls. Every routine except
' SetControlsEnabled runs under On Error Resume Next, so a failing step leaves its target
' unchanged and the next step still runs. SetControlsEnabled acts on the controls for whichever
' schedule type the combo currently shows.
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
	Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
#End Region 

	Private Function LoadTask(ByRef taskName As String, ByRef taskInfo As TaskSchedule) As Boolean
		' A failed conversion, such as CDec on an empty interval, leaves that control unchanged
		' instead of aborting the load.
		On Error Resume Next
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		Dim Result As Boolean
        
		' If defaults cannot be applied, the load stops here and the wait cursor is restored
		' before returning False.
		Result = LoadDefaultSchedule(taskInfo)
		If Result = False Then
			LoadTask = Result
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Exit Function
		End If
		
		Err.Clear()

		Dim blnIsTaskExists As Boolean
		' Existence is checked before the details are read, and the answer decides both the
		' re-created flag and whether the controls below are filled.
		blnIsTaskExists = DomainTreeHelpers.IsTaskExists(taskName)

		'Get Details about selected tasks..
		Result = ReadJobDetails(taskName, taskInfo)
		' Each early exit restores the default cursor, because the wait cursor is set at entry.
		If Result = False Then
			LoadTask = Result
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Exit Function
		End If

		
		If Not blnIsTaskExists Then
			taskInfo.m_blnIsReCreated = True
		Else
			taskInfo.m_blnIsReCreated = False
		End If
		
		TxtTaskName.Text = taskInfo.m_strTaskName
		txtRunas.Text = taskInfo.m_strRunAs
		
		
		' When the task does not exist, only the name and run-as boxes are filled from the read
		' details.
		If blnIsTaskExists Then
			' Raw types 0 to 2 map to the same combo index, and higher types shift down by one, so
			' types 2 and 3 both select index 2. For example, type 4 selects index 3 and type 7
			' selects index 6.
			cboScheduleTask.SelectedIndex = VB.IIf(taskInfo.m_lScheduleType < 3, taskInfo.m_lScheduleType, taskInfo.m_lScheduleType - 1)
			
			Select Case cboScheduleTask.Text
				Case "Daily"
					UDDay.Value = CDec(taskInfo.m_varvnInterval)
				Case "Weekly"
					WeekIntervalUpDown.Value = CDec(taskInfo.m_varvnInterval)
					' Each day box is checked when its caption, with the "&" mnemonic removed and
					' upper-cased, occurs in m_varvmsMax. For example, "&Mon" is searched as
					' "MON", and InStr's default binary compare makes the match case-sensitive.
					chkday0.CheckState = VB.IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday0.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday1.CheckState = VB.IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday1.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday2.CheckState = VB.IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday2.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday3.CheckState = VB.IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday3.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday4.CheckState = VB.IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday4.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday5.CheckState = VB.IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday5.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
					chkday6.CheckState = VB.IIf(InStr(taskInfo.m_varvmsMax, UCase(Replace(chkday6.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
				Case "Monthly"
					' Both monthly types share one combo entry, so the raw type picks the option:
					' 2 means a day of the month, anything else means a week-and-weekday pattern.
					If taskInfo.m_lScheduleType = 2 Then
						OptDay.Checked = True
						' The option's change handler is called directly with the option as
						' sender, before the value controls are set.
						Call OnMonthlyOptionChanged(OptDay, New System.EventArgs())
						UDMonthDay.Value = CDec(taskInfo.m_varvnInterval)
					Else
						OptThe.Checked = True
						Call OnDayModeChanged(OptThe, New System.EventArgs())
						WeekComboBox.SelectedIndex = taskInfo.m_lRunWeek
						cboday.SelectedIndex = taskInfo.m_lWeekDays
					End If
				Case "Once"
					DtpOnce.Value = CDate(taskInfo.m_strStartDate)
				Case "At System startup"
				Case "At Logon"
					
				Case "When idle"
					UDMin.Value = CDec(taskInfo.m_varvnInterval)
			End Select
			
			' The start time applies only to combo indexes 0 to 3, matching the raw types 0 to 4
			' that ReadJobDetails fills with start dates and times.
			Select Case cboScheduleTask.SelectedIndex
				Case 0, 1, 2, 3
					dtpStartTime.Value = CDate("#" & taskInfo.m_strStartDate & " " & taskInfo.m_strStartTime & "#")
			End Select
			
		End If
		LoadTask = True
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
	End Function
	
	''' <summary>
	''' Returns False when taskInfo is Nothing or the scheduler object cannot be created. Otherwise
	''' it returns True even if later COM calls fail, since errors are skipped.
	''' </summary>
	Private Function ReadJobDetails(ByRef taskName As String, ByRef taskInfo As TaskSchedule) As Boolean
		On Error Resume Next
		Dim schTaskDetails As Object = Nothing
		Dim Schedule As Object = Nothing
		Dim Result As Boolean
		Dim SchScheduleHandle As Object = Nothing
		Dim varWeekInterval As Object = Nothing
		Dim varvmsMax As Object = Nothing
		Dim varDayInterval As Object = Nothing
		Dim varDOWInterval As Object = Nothing
		Dim varMonthsSel As Object = Nothing
		Dim varRunWeek As Object = Nothing
		Dim varWeekDays As Object = Nothing
		
		Result = True
		If taskInfo Is Nothing Then
			Result = False
			Exit Function
		End If
		
		Err.Clear()
		schTaskDetails = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
		schTaskDetails.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
		' A creation failure is logged and marks the result False, but execution continues, and
		' the calls below then fail silently.
		If Err.Number Then
			NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "ModGlob", "GetTaskDetails")
			Err.Clear()
			Result = False
		End If
		
		taskInfo.m_strTaskName = taskName
		Schedule = schTaskDetails.Job(taskName)
		' Only the schedule at index 1 of the job is read. Its raw ScheduleType is stored
		' unchanged, and LoadTask maps it to a combo index.
		SchScheduleHandle = Schedule.Schedule(1)
		taskInfo.m_strRunAs = Schedule.Account
		
		taskInfo.m_lScheduleType = SchScheduleHandle.ScheduleType
		
		
		
		' Each schedule type returns its details through ByRef arguments into local Object
		' variables, which are then copied onto taskInfo. Types 5 and 6 carry no extra details.
		Select Case SchScheduleHandle.ScheduleType
			Case 0
				SchScheduleHandle.GetDaysInterval(taskInfo.m_varvnInterval)
			Case 1
				SchScheduleHandle.GetWeekInfo(varWeekInterval, varvmsMax)
				taskInfo.m_varvnInterval = varWeekInterval
				taskInfo.m_varvmsMax = varvmsMax
			Case 2
				SchScheduleHandle.GetMonthlyDateInfo(varDayInterval, varMonthsSel)
				taskInfo.m_varvnInterval = varDayInterval
				taskInfo.m_varMonthsSel = varMonthsSel
			Case 3
				SchScheduleHandle.GetMonthlyDOWInfo(varRunWeek, varWeekDays, varMonthsSel)
				taskInfo.m_lRunWeek = CInt(varRunWeek)
				taskInfo.m_lWeekDays = CInt(varWeekDays)
				taskInfo.m_varMonthsSel = varMonthsSel
			Case 4
				taskInfo.m_strStartDate = NormalizeDate(SchScheduleHandle.StartDate)
			Case 5
			Case 6
			Case 7
				' For the idle type, the idle values come from the job rather than from its
				' schedule, and reuse the interval and weekday fields.
				Schedule.GetTaskIdleTime(varDOWInterval, varvmsMax)
				taskInfo.m_varvnInterval = varDOWInterval
				taskInfo.m_varvmsMax = varvmsMax
		End Select

		Select Case SchScheduleHandle.ScheduleType
			Case 0, 1, 2, 3, 4
				'SaveTask stores the dates month first; they are read as such and kept in the regional date format
				taskInfo.m_strStartDate = CStr(Date.ParseExact(SchScheduleHandle.StartDate, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture))
				taskInfo.m_strEndDate = CStr(Date.ParseExact(SchScheduleHandle.EndDate, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture))
				taskInfo.m_strStartTime = SchScheduleHandle.StartTime
				' An end date counts as set whenever the scheduler returns a non-empty EndDate
				' string.
				taskInfo.m_blnEndDate = CBool(SchScheduleHandle.EndDate <> "")
				
				Dim varRepeatCnt As Object = Nothing
				Dim varRepeatDur As Object = Nothing
				Dim varNULL1 As Object = Nothing

				SchScheduleHandle.GetRepeatTask(varRepeatCnt, varRepeatDur, varNULL1)
				taskInfo.m_varRepeatCnt = CInt(varRepeatCnt)
				taskInfo.m_varRepeatDur = CInt(varRepeatDur)
				
				' Repeating is on only when both the count and the duration are nonzero. A count
				' of 3 with a duration of 0 leaves it off.
				taskInfo.m_blnRepeat = CBool(taskInfo.m_varRepeatCnt <> 0 And taskInfo.m_varRepeatDur <> 0)
				
			Case Else
				' Types without dates, such as startup, logon and idle, always clear the end-date
				' and repeat flags.
				taskInfo.m_blnEndDate = False
				taskInfo.m_blnRepeat = False
		End Select
		
		SchScheduleHandle = Nothing
		Schedule = Nothing
		schTaskDetails = Nothing
		ReadJobDetails = Result
	End Function
	
	''' <summary>
	''' Splits month, day and year on "/" or, if that fails, on "-", and rebuilds them as day, full
	''' month name and year. For example, month 3 and day 7 give "7-March-" followed by the year.
	''' </summary>
	Private Function NormalizeDate(ByVal dateText As String) As String
		'error handler
		On Error Resume Next
		
		Err.Clear()
		Dim shtMonth As Short
		Dim shtDay As Short
		Dim shtYear As Short
		shtMonth = VB.Left(dateText, VB.InStr(dateText, "/") - 1)
		
		' An Err here means the first part was not numeric before a "/", so the "-" separator is
		' tried instead.
		If Err.Number = 0 Then
			dateText = VB.Right(dateText, Len(dateText) - InStr(dateText, "/"))
			shtDay = VB.Left(dateText, VB.InStr(dateText, "/") - 1)
			dateText = VB.Right(dateText, Len(dateText) - InStr(dateText, "/"))
			shtYear = CShort(dateText)
		Else
			Err.Clear()
			shtMonth = VB.Left(dateText, VB.InStr(dateText, "-") - 1)
			If Err.Number = 0 Then
				dateText = VB.Right(dateText, Len(dateText) - InStr(dateText, "-"))
				shtDay = VB.Left(dateText, VB.InStr(dateText, "-") - 1)
				dateText = VB.Right(dateText, Len(dateText) - InStr(dateText, "-"))
				shtYear = CShort(dateText)
			End If
		End If
		NormalizeDate = CStr(shtDay) & "-" & MonthName(shtMonth, False) & "-" & CStr(shtYear)
	End Function

    ''' <summary>
    ''' Disabled text boxes and combos take the Control colour and enabled ones take the Window
    ''' colour, which the Enabled property cannot change by itself.
    ''' </summary>
    Private Sub SetControlsEnabled(Optional ByVal blnEnabled As Boolean = True)
        Me.TxtTaskName.Enabled = blnEnabled
        Me.TxtTaskName.BackColor = System.Drawing.ColorTranslator.FromOle(VB.IIf(TxtTaskName.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        Me.cboScheduleTask.Enabled = blnEnabled
        Me.cboScheduleTask.BackColor = System.Drawing.ColorTranslator.FromOle(VB.IIf(cboScheduleTask.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        Me.cmdAdvanced.Enabled = blnEnabled
        Me.dtpStartTime.Enabled = blnEnabled
        Me.FrmScheduleInfo0.Enabled = blnEnabled
        Me.FrmScheduleInfo1.Enabled = blnEnabled
        Me.FrmScheduleInfo2.Enabled = blnEnabled
        Me.FrmScheduleInfo3.Enabled = blnEnabled
        Me.FrmScheduleInfo4.Enabled = blnEnabled

        ' Only the controls for the currently shown schedule type are toggled. Controls of other
        ' types keep their current state.
        Select Case Me.cboScheduleTask.Text
            Case "Daily"
                Me.UDDay.Enabled = blnEnabled
            Case "Weekly"
                With Me
                    .WeekIntervalUpDown.Enabled = blnEnabled
                    .chkday0.Enabled = blnEnabled
                    .chkday1.Enabled = blnEnabled
                    .chkday2.Enabled = blnEnabled
                    .chkday3.Enabled = blnEnabled
                    .chkday4.Enabled = blnEnabled
                    .chkday5.Enabled = blnEnabled
                    .chkday6.Enabled = blnEnabled
                End With
            Case "When idle"
                Me.UDMin.Enabled = blnEnabled
            Case "Monthly"
                With Me
                    .OptDay.Enabled = blnEnabled
                    .OptThe.Enabled = blnEnabled
                    .UDMonthDay.Enabled = blnEnabled
                    .WeekComboBox.Enabled = blnEnabled
                    ' The monthly combos copy the colour already set on cboScheduleTask above, so
                    ' that assignment must run first.
                    .WeekComboBox.BackColor = .cboScheduleTask.BackColor
                    .cboday.Enabled = blnEnabled
                    .cboday.BackColor = .cboScheduleTask.BackColor
                    .cmdMonths.Enabled = blnEnabled
                End With
            Case "Once"
                Me.DtpOnce.Enabled = blnEnabled
        End Select
    End Sub

End Class
End Namespace
