' Lets the user edit the date range and repetition settings of a TaskSchedule passed in through
' TaskInfo, which must be set before the form loads because Load calls Restore to copy its fields
' into the controls. Restore and the Activated handler both run ChkRepeatTask_CheckStateChanged so
' the repetition controls are enabled to match the checkbox. The OK handler checks the repetition
' values and writes them back to the same TaskSchedule object, so the caller sees the changes
' through its own reference. Repetition interval and duration are both held as minute counts.
Namespace ReportScheduling
Friend Class AdvancedScheduleForm

    Public m_AdvTaskInfo As TaskSchedule
    Public WriteOnly Property TaskInfo() As TaskSchedule
        Set(value As TaskSchedule)
            m_AdvTaskInfo = value
        End Set
    End Property
   
    ''' <summary>
    ''' The end date picker is editable only while its checkbox is ticked.
    ''' </summary>
    Private Sub ChkEndDate_CheckStateChanged(sender As Object, ByVal e As System.EventArgs) Handles ChkEndDate.CheckStateChanged
        dtpEndDate.Enabled = (ChkEndDate.CheckState = System.Windows.Forms.CheckState.Checked)
    End Sub

    ''' <summary>
    ''' Enables or disables every repetition control together, with LblEvery.Enabled as the single
    ''' source of the state. The backgrounds switch between Window and Control colours. If the unit
    ''' combo has no selection when enabled, index 0 (the non-hour unit) is chosen.
    ''' </summary>
    Private Sub ChkRepeatTask_CheckStateChanged(sender As Object, ByVal e As System.EventArgs) Handles ChkRepeatTask.CheckStateChanged
        LblEvery.Enabled = (ChkRepeatTask.CheckState = System.Windows.Forms.CheckState.Checked)
        LblEvery.Refresh()
        UpDownEvery.Enabled = LblEvery.Enabled
        cboEvery.Enabled = LblEvery.Enabled
        cboEvery.BackColor = ColorTranslator.FromOle(CInt(IIf(LblEvery.Enabled, ColorTranslator.ToOle(SystemColors.Window), ColorTranslator.ToOle(SystemColors.Control))))
        If LblEvery.Enabled And cboEvery.SelectedIndex = -1 Then
            cboEvery.SelectedIndex = 0
        End If
        LblUntil.Enabled = LblEvery.Enabled
        OptDuration.Enabled = LblEvery.Enabled
        UpDownHour.Enabled = LblEvery.Enabled
        LblHours.Enabled = LblEvery.Enabled
        UpDownMinute.Enabled = LblEvery.Enabled
        LblMinutes.Enabled = LblEvery.Enabled
        chkTask.Enabled = LblEvery.Enabled
        UpDownEvery.BackColor = IIf(UpDownEvery.Enabled, SystemColors.Window, SystemColors.Control)
        cboEvery.BackColor = UpDownEvery.BackColor
        UpDownHour.BackColor = UpDownEvery.BackColor
        UpDownMinute.BackColor = UpDownEvery.BackColor

    End Sub
    
    Private Sub cmdCancel_Click(sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdOk_Click(sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        On Error Resume Next
        ' Interval and duration are compared in minutes, with index 1 of cboEvery scaling by 60.
        ' Example: every 30 minutes with a duration of 0 h 30 min gives 30 <= 30, so the settings
        ' are rejected.
        If ChkRepeatTask.CheckState = CheckState.Checked AndAlso ((UpDownHour.Value * 60) + UpDownMinute.Value) <= (UpDownEvery.Value * IIf(cboEvery.SelectedIndex = 1, 60, 1)) Then

            MsgBox("The duration must be greater than the repetition interval.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
            Exit Sub
        End If

        Me.Enabled = False
        With m_AdvTaskInfo
            ' Only the date part of the start is kept, while the end date keeps the picker's full
            ' value.
            .m_strStartDate = DtpStartDate.Value.Date
            If ChkEndDate.CheckState = CheckState.Checked Then
                .m_blnEndDate = True
                .m_strEndDate = dtpEndDate.Value
            Else
                .m_blnEndDate = False
            End If

            .m_blnRepeat = (ChkRepeatTask.CheckState = CheckState.Checked)
            ' When repetition is off, the old count and duration are left in the object untouched.
            If ChkRepeatTask.CheckState = CheckState.Checked Then
                ' Example: 2 with index 1 stores 120; 2 with index 0 stores 2.
                .m_varRepeatCnt = UpDownEvery.Value * IIf(cboEvery.SelectedIndex = 1, 60, 1)
                .m_varRepeatDur = (CDbl(UpDownHour.Text) * 60) + CDbl(UpDownMinute.Text)
            End If
        End With
        Me.Enabled = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every activation so the enabled states follow the current checkbox values.
    ''' </summary>
    Private Sub frmAdvanced_Activated(sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        dtpEndDate.Enabled = (ChkEndDate.CheckState = System.Windows.Forms.CheckState.Checked)
        ChkRepeatTask_CheckStateChanged(ChkRepeatTask, New System.EventArgs())
    End Sub

    Private Sub frmAdvanced_Load(sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Restore()
    End Sub

    ''' <summary>
    ''' Lets through only backspace (8) and the digits 0–9 (48–57). Any other key is turned into
    ''' Chr(0) and marked handled so it is dropped.
    ''' </summary>
    Private Sub UpDownEvery_KeyPress(sender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
        If (KeyAscii = 8 Or (KeyAscii >= 48 And KeyAscii <= 57)) Then
        Else
            KeyAscii = 0
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If (KeyAscii = 0) Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the control while the interval is zero.
    ''' </summary>
    Private Sub UpDownEvery_Validating(sender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs)
        Dim Cancel As Boolean = eventArgs.Cancel
        If UpDownEvery.Value = 0 Then
            MsgBox("Enter the time interval", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, My.Application.Info.Title)
            Cancel = True
        End If
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub UpDownHour_KeyPress(sender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
        If (KeyAscii = 8 Or (KeyAscii >= 48 And KeyAscii <= 57)) Then
        Else
            KeyAscii = 0
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If (KeyAscii = 0) Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub UpDownMinute_KeyPress(sender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
        If (KeyAscii = 8 Or (KeyAscii >= 48 And KeyAscii <= 57)) Then
        Else
            KeyAscii = 0
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If (KeyAscii = 0) Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Caps the minute part at 59 so it stays below one hour.
    ''' </summary>
    Private Sub UpDownMinute_ValueChanged(sender As Object, ByVal e As System.EventArgs)
        If UpDownMinute.Value > 59 Then
            UpDownMinute.Value = 59
        End If
    End Sub

    ''' <summary>
    ''' Copies the TaskSchedule fields into the controls. The form is disabled while the values
    ''' load.
    ''' </summary>
    Sub Restore()
        On Error Resume Next
        With m_AdvTaskInfo
            Me.Enabled = False
            DtpStartDate.Value = .m_strStartDate
            ' The end picker starts at the start date so it has a sensible value even when no end
            ' date is stored.
            dtpEndDate.Value = .m_strStartDate
            If .m_blnEndDate Then
                dtpEndDate.Value = .m_strEndDate
                ChkEndDate.CheckState = CheckState.Checked
            Else
                ChkEndDate.CheckState = CheckState.Unchecked
            End If

            ChkRepeatTask.CheckState = IIf(.m_blnRepeat, CheckState.Checked, CheckState.Unchecked)

            If ChkRepeatTask.CheckState = CheckState.Checked Then
                ' An interval that is a whole number of hours is shown in hours. Example: 120
                ' becomes 2 with index 1, while 90 stays 90 with index 0.
                If .m_varRepeatCnt Mod 60 = 0 Then
                    UpDownEvery.Value = .m_varRepeatCnt / 60
                    cboEvery.SelectedIndex = 1
                Else
                    UpDownEvery.Value = .m_varRepeatCnt
                    cboEvery.SelectedIndex = 0
                End If
                ' Splits the duration into hours and minutes. Example: 135 gives 2 hours and 15
                ' minutes.
                UpDownHour.Value = .m_varRepeatDur \ 60
                UpDownMinute.Value = .m_varRepeatDur Mod 60
                
            Else
                ' Defaults used when repetition is off: every 10 with index 0, for a duration of 1
                ' hour.
                UpDownEvery.Value = "10"
                cboEvery.SelectedIndex = 0
                UpDownHour.Value = "1"
                UpDownMinute.Value = "0"
            End If
            ' Called directly so the enabled states and colours match the restored checkbox.
            ChkRepeatTask_CheckStateChanged(ChkRepeatTask, New System.EventArgs())
            Me.Enabled = True
        End With
    End Sub

End Class
End Namespace
