' Turns the schedule controls and the shared _scheduleSettings object into a readable schedule
' sentence, and fills the summary grid for a report export task. UpdateScheduleText writes the
' sentence into lblSelected. RefreshSummary then copies lblSelected into txtSchedule instead of
' rebuilding it, so UpdateScheduleText must run first. RefreshSummary adds grid rows through
' AddReportRows, once for each tree, or through AddSummaryRow for the single selected node.
' FilterKeyPress limits what can be typed into the task name box.
Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

#Region "Private Variable Declaration"
#End Region 'End of Variable Declaration

#Region "Form Event"
   ''' <summary>
   ''' Only the comparison is upper-cased, so lowercase letters are accepted and passed through
   ''' unchanged. A rejected key such as "-" (45) reaches Case Else, becomes 0 and is marked
   ''' Handled, so the box never receives it.
   ''' </summary>
   Private Sub FilterKeyPress(ByVal sender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles TxtTaskName.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Dim strKeyAscii As String = UCase(Chr(KeyAscii))
        ' Select Case True takes the first case that is true, and an empty case means the key is
        ' accepted as it is.
        Select Case True
            ' 8 is backspace, so deleting keeps working even though only letters, digits, space
            ' and underscore are typed.
            Case KeyAscii = 8
            Case KeyAscii = 32
            Case strKeyAscii >= "A" And strKeyAscii <= "Z"
            Case strKeyAscii >= "0" And strKeyAscii <= "9"
            Case strKeyAscii = "_"
            Case Else
                KeyAscii = 0
        End Select
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub


#End Region

#Region "Private Function/Sub Declaration"

    Private Sub UpdateScheduleText()
        ' When no folder is selected, the label keeps whatever text it already had.
        If _isFolderSelected = False Then Exit Sub

        Dim objSchedule As TaskSchedule
        objSchedule = _scheduleSettings
        lblSelected.Text = ""

        ' Only combo items at indices 0 to 3 get a time prefix; every other item starts from an
        ' empty label.
        If cboScheduleTask.SelectedIndex < 4 Then

            If objSchedule.m_blnRepeat Then
                lblSelected.Text = "Every "
                ' The interval is shown in hours only when it is a whole number of hours: 120
                ' gives "2 hour(s)" and 90 gives "90 minute(s)".
                If objSchedule.m_varRepeatCnt Mod 60 = 0 Then
                    lblSelected.Text = lblSelected.Text & objSchedule.m_varRepeatCnt / 60 & " hour(s)"
                Else
                    lblSelected.Text = lblSelected.Text & objSchedule.m_varRepeatCnt & " minute(s)"
                End If
                lblSelected.Text = lblSelected.Text & " from "
                ' The start time comes from the picker, not from the schedule object.
                lblSelected.Text = lblSelected.Text & FormatTime(dtpStartTime.Value) & " for "
                If objSchedule.m_varRepeatDur Mod 60 = 0 Then
                    lblSelected.Text = lblSelected.Text & objSchedule.m_varRepeatDur / 60 & " hour(s)"
                Else
                    lblSelected.Text = lblSelected.Text & objSchedule.m_varRepeatDur & " minute(s)"
                End If
            Else
                lblSelected.Text = "At "
                lblSelected.Text = lblSelected.Text & FormatTime(dtpStartTime.Value)
            End If
        End If

        ' Cases match the combo's displayed text, so renaming an item means this Select must
        ' change as well.
        Select Case cboScheduleTask.Text
            Case "Daily"
                lblSelected.Text = lblSelected.Text + " every "
               
                ' A value of 1 gives "every day" and 3 gives "every 3 days".
                If UDDay.Value = 1 Then
                    lblSelected.Text = lblSelected.Text + "day"
                Else
                    lblSelected.Text = lblSelected.Text & UDDay.Value & " days"
                End If

            Case "Weekly"
                Dim week_day As String
                week_day = ""
                ' Each checked box adds the first three letters of its caption, followed by ", ".
                If chkday0.CheckState = System.Windows.Forms.CheckState.Checked Then week_day = week_day & Strings.Left(chkday0.Text, 3) + ", "
                If chkday1.CheckState = System.Windows.Forms.CheckState.Checked Then week_day = week_day & Strings.Left(chkday1.Text, 3) + ", "
                If chkday2.CheckState = System.Windows.Forms.CheckState.Checked Then week_day = week_day & Strings.Left(chkday2.Text, 3) + ", "
                If chkday3.CheckState = System.Windows.Forms.CheckState.Checked Then week_day = week_day & Strings.Left(chkday3.Text, 3) + ", "
                If chkday4.CheckState = System.Windows.Forms.CheckState.Checked Then week_day = week_day & Strings.Left(chkday4.Text, 3) + ", "
                If chkday5.CheckState = System.Windows.Forms.CheckState.Checked Then week_day = week_day & Strings.Left(chkday5.Text, 3) + ", "
                If chkday6.CheckState = System.Windows.Forms.CheckState.Checked Then week_day = week_day & Strings.Left(chkday6.Text, 3) + ", "
                ' When no day is checked, nothing about days or weeks is added.
                If week_day <> "" Then
                    ' Drops the trailing separator, so "Mon, Wed, " becomes "Mon, Wed".
                    week_day = Strings.Left(week_day, Len(week_day) - 2)
                    lblSelected.Text = lblSelected.Text + " every " + week_day + " of every "
                    If WeeksIntervalUpDown.Value = 1 Then
                        lblSelected.Text = lblSelected.Text + "week"
                    Else
                        lblSelected.Text = lblSelected.Text & WeeksIntervalUpDown.Value & " weeks"
                    End If
                End If

            Case "Monthly"
                lblSelected.Text = lblSelected.Text & " on "
                If OptDay.Checked = True Then
                    lblSelected.Text = lblSelected.Text + "day " & UDMonthDay.Value
                ElseIf OptThe.Checked = True Then
                    ' For example, "Second" and "Tuesday" give "the second Tue".
                    lblSelected.Text = lblSelected.Text + "the " & LCase(WeekComboBox.Text) + " " & Strings.Left(cboday.Text, 3)
                End If
                Dim month_name As String = "every month"
                Dim strMonthsSel() As String
                Dim intCnt As Short
                ' Months are stored separated by "|". Twelve entries give UBound 11, and the text
                ' keeps "every month" instead of listing them.
                strMonthsSel = Split(objSchedule.m_varMonthsSel, "|")
                'If all the month select means ..don't show  all month else show the selected month
                If UBound(strMonthsSel) <> 11 Then
                    month_name = ""
                    For intCnt = 0 To UBound(strMonthsSel)
                        strMonthsSel(intCnt) = Trim(strMonthsSel(intCnt))
                        ' Each name is trimmed and reduced to a capitalised three-letter form, so
                        ' "JANUARY" becomes "Jan".
                        month_name = month_name + UCase(Strings.Left(strMonthsSel(intCnt), 1)) + LCase(Mid(strMonthsSel(intCnt), 2, 2)) + ", "
                    Next intCnt
                    ' The length check keeps Left from getting a negative count when nothing was
                    ' added.
                    If Len(month_name) <> 0 Then month_name = Strings.Left(month_name, Len(month_name) - 2)
                End If
                lblSelected.Text = lblSelected.Text + " of " & month_name

            ' "Once" returns here, so the start and end date text further down is never added for
            ' it.
            Case "Once"
                lblSelected.Text = lblSelected.Text & " on " & DtpOnce.Value.Date
                Exit Sub
            ' These three cases replace the whole label, dropping any time prefix, and then
            ' return.
            Case "At System startup"
                lblSelected.Text = "Run at system startup"
                Exit Sub
            Case "At Logon"
                lblSelected.Text = "Run at user logon"
                Exit Sub
            Case "When idle"
                lblSelected.Text = "Run When idle"
                Exit Sub
        End Select
        If objSchedule.m_strStartDate <> "" Then
            ' The stored start date is shown with the general date format, which follows the
            ' current culture.
            lblSelected.Text = lblSelected.Text + ", starting " & FormatDateTime(objSchedule.m_strStartDate, DateFormat.GeneralDate)

        End If
        ' The end date is shown only when the end-date flag is set and the value is not empty.
        If objSchedule.m_blnEndDate Then
            If Not mGlob.ISEmpty(objSchedule.m_strEndDate) Then
                lblSelected.Text = lblSelected.Text & " and ending " & FormatDateTime(objSchedule.m_strEndDate, DateFormat.GeneralDate)
            End If
        End If
        ' Only the local reference is cleared; _scheduleSettings still holds the object.
        objSchedule = Nothing

    End Sub

    ''' <summary>
    ''' Builds a 12-hour time: 13:05 gives "01:05 PM", 9:30 gives "09:30 AM", and 12:00 stays "12:00
    ''' PM".
    ''' </summary>
    Private Function FormatTime(ByVal objTime As Date) As String
        Dim hrs As Short
        Dim SuffixString As String
        Dim min As Short
        hrs = Hour(objTime)

        min = Minute(objTime)
        SuffixString = IIf(hrs <= 11, " AM", " PM")
        ' Only hours above 12 are reduced, so midnight is shown as "00" with "AM".
        If hrs > 12 Then hrs = hrs - 12
        FormatTime = VB6.Format(hrs, "0#") & ":" & VB6.Format(min, "0#") & " " & SuffixString
    End Function

    ''' <summary>
    ''' Rows are added in a fixed order: domain reports, then server reports, then the selected
    ''' report.
    ''' </summary>
    Private Sub RefreshSummary()
        ConfigureSummaryColumns()
        lblTaskName.Text = Trim(TxtTaskName.Text)
        lblRunAs.Text = Trim(txtRunas.Text)
        lblReportType.Text = IIf(_isStandardReport, "Standard Report", "Built-in Report")
        txtSchedule.Text = lblSelected.Text

        If _domainReportsSelected = True Then
            AddReportRows(grdSummary, tvwDomainReports, _isStandardReport)
        End If

        If _includeServerReports = True Then
            AddReportRows(grdSummary, tvwServerReports, _isStandardReport)
        End If

        If _includeSelectedReport = True Then
            AddSummaryRow(grdSummary, tvwReports.SelectedNode)
        End If

    End Sub

    ''' <summary>
    ''' The export path is built once for each call. A backslash is added only when ExportPath lacks
    ''' one, so "C:\Out" and "Weekly" give "C:\Out\Weekly".
    ''' </summary>
    Private Sub AddReportRows(ByRef tvwDomain As System.Windows.Forms.DataGridView, ByRef tvwSelReportsName As Object, ByRef blnStandardReports As Boolean)
        Dim ReportName, strExportFilePath, strEmailAddress As String
        Dim sngCaptionWidth As Single
        Dim strMailRecieverList As List(Of String)
        If Not Strings.Right(_reportSettings.ExportPath, 1) = "\" Then
            strExportFilePath = _reportSettings.ExportPath & "\" & Trim(TxtTaskName.Text)
        Else
            strExportFilePath = _reportSettings.ExportPath & Trim(TxtTaskName.Text)
        End If
        Dim intCount As Short
        ' The tree parameter is an Object, so Nodes is resolved at run time. One row is added for
        ' each top-level node, and a count of zero adds no rows.
        For intCount = 0 To CShort(tvwSelReportsName.Nodes.Count - 1)
            sngCaptionWidth = 0
            ' The grid grows by one row, and every cell write below addresses that new row through
            ' RowCount - 1.
            tvwDomain.RowCount = tvwDomain.RowCount + 1
            lblCaption.Height = 15
            lblCaption.Width = tvwDomain.Columns(0).Width
            lblCaption.Text = tvwSelReportsName.Nodes(intCount).Text
            ReportName = tvwSelReportsName.Nodes(intCount).Text
            ' The node's internal text is turned into a display name before it goes into column 0.
            ReportName = DomainTreeHelpers.GetDisplayTabNameFromInternalTabName(ReportName)
            tvwDomain.Rows(tvwDomain.RowCount - 1).Cells(0).Value = ReportName

            ' Column 1 is styled as blue underlined text so that it looks like a link.
            tvwDomain.Rows(tvwDomain.RowCount - 1).Cells(1).Value = "Click here to view"
            tvwDomain.Rows(tvwDomain.RowCount - 1).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
            tvwDomain.Rows(tvwDomain.RowCount - 1).Cells(1).Style.Font = New System.Drawing.Font(Control.DefaultFont, FontStyle.Underline)

            If _reportSettings.ExportReport = True Then
                lblCaption.Height = 15
                lblCaption.Width = tvwDomain.Columns(3).Width
                lblCaption.Text = strExportFilePath
                ' The export path goes into column 3 and the format into column 2, and only when
                ' exporting is enabled.
                tvwDomain.Rows(tvwDomain.RowCount - 1).Cells(3).Value = strExportFilePath
                tvwDomain.Rows(tvwDomain.RowCount - 1).Cells(2).Value = _reportSettings.ExportFormat


            End If

            If _reportSettings.PrintReport = True Then
                lblCaption.Height = 15
                lblCaption.Width = tvwDomain.Columns(4).Width
                lblCaption.Text = _reportSettings.PrinterName
                ' When printing is enabled, the printer name fills column 4.
                tvwDomain.Rows(tvwDomain.RowCount - 1).Cells(4).Value = _reportSettings.PrinterName
            End If

            If _reportSettings.EmailReport = True Then
                lblCaption.Height = 15
                lblCaption.Width = tvwDomain.Columns(4).Width
                strEmailAddress = String.Empty
                strMailRecieverList = New List(Of String)
                ' The returned addresses are joined with ";" and the leading separator is then
                ' removed, so ["a","b"] gives ";a;b" and then "a;b". An empty list falls back to
                ' the raw SentAddress.
                strMailRecieverList = GetEmailAddress(_reportSettings.SentAddress)
                If strMailRecieverList.Count > 0 Then
                    For Each strEmal As String In strMailRecieverList
                        strEmailAddress = strEmailAddress + ";" + strEmal
                    Next
                    If strEmailAddress.EndsWith(";") = True Then
                        strEmailAddress = strEmailAddress.Remove(strEmailAddress.Length - 1, 1)
                    End If
                    If strEmailAddress.StartsWith(";") = True Then
                        strEmailAddress = strEmailAddress.Remove(0, 1)
                    End If
                Else
                    strEmailAddress = _reportSettings.SentAddress
                End If

                tvwDomain.Rows(tvwDomain.RowCount - 1).Cells(5).Value = strEmailAddress

            End If


            ' For built-in reports, the row's Tag gets the node Name with every "Report" removed,
            ' so "UsersReport" gives "Users".
            If blnStandardReports = False Then
                tvwDomain.Rows(tvwDomain.RowCount - 1).Tag = Replace(tvwSelReportsName.Nodes(intCount).Name, "Report", "")
            End If
        Next
    End Sub

#End Region
End Class
End Namespace
