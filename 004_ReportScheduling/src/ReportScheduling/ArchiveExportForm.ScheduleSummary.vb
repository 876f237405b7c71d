' Builds the human-readable schedule sentence and the summary grid for the archive export form,
' and removes stored schedule rows for reports that are no longer listed. BuildScheduleSummary
' reads the schedule controls and the shared _scheduleInfo object into lblSelected, using
' FormatTime for clock times. RefreshSummary then copies lblSelected and the task fields into the
' summary controls, so it shows the current schedule only if BuildScheduleSummary ran first. It
' fills grdSummary from the report trees through FillSummaryGrid. DeleteStaleSchedules works
' separately against the TempScheduleInfo database through an ADODB connection.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

    Private Sub BuildScheduleSummary()
        Dim intIndex As Short
        Dim arrValue() As String
        Dim OLdSchValue As String
        Dim objSch As TaskSchedule
        Dim strSel As String

        ' The summary is built only while _isCancelled is True; otherwise lblSelected keeps its
        ' previous text.
        If _isCancelled = False Then Exit Sub
        objSch = _scheduleInfo
        lblSelected.Text = ""
        ' Only the first four entries of cboScheduleTask get a time prefix; the event-driven
        ' entries handled below replace the whole label text anyway.
        If cboScheduleTask.SelectedIndex < 4 Then
            If objSch.m_blnRepeat = True Then
                lblSelected.Text = "Every "
                ' A repeat interval that divides evenly into hours is shown in hours, so 120 gives
                ' "Every 2 hour(s)" while 90 stays "Every 90 minute(s)".
                If objSch.m_varRepeatCnt Mod 60 = 0 Then
                    lblSelected.Text = lblSelected.Text & objSch.m_varRepeatCnt / 60 & " hour(s)"
                Else
                    lblSelected.Text = lblSelected.Text & objSch.m_varRepeatCnt & " minute(s)"
                End If
                lblSelected.Text = lblSelected.Text & " from "
                lblSelected.Text = lblSelected.Text & FormatTime(dtpStartTime.Value) & " for "
                ' The repeat duration follows the same hours-or-minutes rule as the interval, e.g.
                ' 180 becomes "3 hour(s)".
                If objSch.m_varRepeatDur Mod 60 = 0 Then
                    lblSelected.Text = lblSelected.Text & objSch.m_varRepeatDur / 60 & " hour(s)"
                Else
                    lblSelected.Text = lblSelected.Text & objSch.m_varRepeatDur & " minute(s)"
                End If
            Else
                lblSelected.Text = "At "
                lblSelected.Text = lblSelected.Text & FormatTime(dtpStartTime.Value)
            End If
        End If
        ' The branch is chosen by the combo's display text, so these literals must match the combo
        ' items exactly.
        strSel = cboScheduleTask.Text
        Select Case strSel
            Case "Daily"
                lblSelected.Text = lblSelected.Text & " every "
                ' A one-day interval reads "every day" rather than "every 1 days".
                If UDDay.Value = 1 Then
                    lblSelected.Text = lblSelected.Text & "day"
                Else
                    lblSelected.Text = lblSelected.Text & UDDay.Value & " days"
                End If
            Case "Weekly"
                ' Each checked day contributes the first three characters of its caption plus ",
                ' ", in the order chkday0 through chkday6.
                OLdSchValue = ""

                If chkday0.CheckState = CheckState.Checked Then
                    OLdSchValue = OLdSchValue & Microsoft.VisualBasic.Left(chkday0.Text, 3) & ", "
                End If

                If chkday1.CheckState = CheckState.Checked Then
                    OLdSchValue = OLdSchValue & Microsoft.VisualBasic.Left(chkday1.Text, 3) & ", "
                End If

                If chkday2.CheckState = CheckState.Checked Then
                    OLdSchValue = OLdSchValue & Microsoft.VisualBasic.Left(chkday2.Text, 3) & ", "
                End If

                If chkday3.CheckState = CheckState.Checked Then
                    OLdSchValue = OLdSchValue & Microsoft.VisualBasic.Left(chkday3.Text, 3) & ", "
                End If

                If chkday4.CheckState = CheckState.Checked Then
                    OLdSchValue = OLdSchValue & Microsoft.VisualBasic.Left(chkday4.Text, 3) & ", "
                End If

                If chkday5.CheckState = CheckState.Checked Then
                    OLdSchValue = OLdSchValue & Microsoft.VisualBasic.Left(chkday5.Text, 3) & ", "
                End If

                If chkday6.CheckState = CheckState.Checked Then
                    OLdSchValue = OLdSchValue & Microsoft.VisualBasic.Left(chkday6.Text, 3) & ", "
                End If
                ' The trailing ", " is cut off, so Mon and Wed give "every Mon, Wed of every
                ' week". If no day is checked, no day phrase is added, but the start and end dates
                ' below are still appended.
                If OLdSchValue <> "" Then
                    OLdSchValue = Microsoft.VisualBasic.Left(OLdSchValue, Len(OLdSchValue) - 2)
                    lblSelected.Text = lblSelected.Text & " every " & OLdSchValue & " of every "
                    If WeekIntervalUpDown.Value = 1 Then
                        lblSelected.Text = lblSelected.Text & "week"
                    Else
                        lblSelected.Text = lblSelected.Text & WeekIntervalUpDown.Value & " weeks"
                    End If
                End If

            Case "Monthly"
                lblSelected.Text = lblSelected.Text & " on "
                ' The day-number option wins over the "the <week> <day>" option; if neither is
                ' checked, only " on " is appended.
                If OptDay.Checked = True Then
                    lblSelected.Text = lblSelected.Text & "day " & UDMonthDay.Value
                Else
                    If OptThe.Checked = True Then
                        lblSelected.Text = lblSelected.Text & "the " & LCase(WeekComboBox.Text) & " " & Microsoft.VisualBasic.Left(cboday.Text, 3)
                    End If
                End If

                ' m_varMonthsSel is a "|"-separated month list. Exactly twelve entries (UBound 11)
                ' is shown as "every month".
                OLdSchValue = "every month"
                arrValue = Split(objSch.m_varMonthsSel, "|")
                If Not UBound(arrValue) = 11 Then
                    OLdSchValue = ""
                    ' Each entry is trimmed and cased to three letters, so " MARCH|june" becomes
                    ' "Mar, Jun" once the last ", " is removed.
                    For intIndex = 0 To CShort(UBound(arrValue))
                        arrValue(intIndex) = Trim(arrValue(intIndex))
                        OLdSchValue = OLdSchValue & UCase(Microsoft.VisualBasic.Left(arrValue(intIndex), 1)) & LCase(Mid(arrValue(intIndex), 2, 2)) & ", "
                    Next intIndex
                    If Not Len(OLdSchValue) = 0 Then
                        OLdSchValue = Microsoft.VisualBasic.Left(OLdSchValue, Len(OLdSchValue) - 2)
                    End If
                End If
                lblSelected.Text = lblSelected.Text & " of " & OLdSchValue

            ' Once and the event-driven choices return here, so the start and end dates below are
            ' never appended for them.
            Case "Once"
                lblSelected.Text = lblSelected.Text & " on " & DtpOnce.Value.Date
                Exit Sub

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

        ' The start date is added only when one is stored. The end date also needs m_blnEndDate
        ' set and a non-empty end value.
        If objSch.m_strStartDate <> "" Then
            lblSelected.Text = lblSelected.Text & ", starting " & FormatDateTime(objSch.m_strStartDate, DateFormat.GeneralDate)
        End If
        If objSch.m_blnEndDate = True Then
            If Not mGlob.ISEmpty(objSch.m_strEndDate) Then
                lblSelected.Text = lblSelected.Text & " and ending " & FormatDateTime(objSch.m_strEndDate, DateFormat.GeneralDate)
            End If
        End If
        objSch = Nothing
    End Sub

    ''' <summary>
    ''' Converts a time to a 12-hour "hh:mm" string followed by an AM or PM marker. For example,
    ''' 13:05 gives hour 1 and "01:05" with PM.
    ''' </summary>
    Private Function FormatTime(ByVal dValue As Date) As String
        Dim intHr As Short
        Dim strAP As String
        Dim intMin As Short
        intHr = CShort(DateAndTime.Hour(dValue))
        intMin = CShort(DateAndTime.Minute(dValue))
        strAP = CStr(IIf(intHr <= 11, " AM", " PM"))
        ' Hour 12 is not reduced, so noon stays 12 and is marked PM. Hour 0 is not raised either,
        ' so midnight formats as "00" with AM.
        If intHr > 12 Then
            intHr = intHr - 12
        End If
        FormatTime = VB6.Format(intHr, "0#") & ":" & VB6.Format(intMin, "0#") & " " & strAP
    End Function

    ''' <summary>
    ''' Copies the task name, run-as account, report type and schedule text into the summary
    ''' controls. It then adds grid rows in a fixed order: domain tree nodes, server tree nodes,
    ''' then the selected node of tvwReports.
    ''' </summary>
    Private Sub RefreshSummary()
        PopulateSummaryColumns()
        lblTaskName.Text = Trim(TxtTaskName.Text)
        lblRunAs.Text = Trim(txtRunas.Text)
        lblReportType.Text = CStr(IIf(_isStandardReport, "Standard Report", "Built-in Report"))
        ' The schedule text is read from lblSelected, so it reflects the last BuildScheduleSummary
        ' run.
        txtSchedule.Text = lblSelected.Text
        If _hasDomainReports = True Then
            FillSummaryGrid(grdSummary, tvwDomainReports, _isStandardReport)
        End If
        If _hasServerReports = True Then
            FillSummaryGrid(grdSummary, tvwServerReports, _isStandardReport)
        End If
        If _hasReports Then
            Call AddSummaryRow(grdSummary, tvwReports.SelectedNode)
        End If
    End Sub

    ''' <summary>
    ''' Appends one grid row per top-level node of the given tree. Column 0 holds the display name
    ''' and column 1 a link-styled "Click here to view". Columns 2 and 3 hold the export format and
    ''' path, column 4 the printer and column 5 the email recipients, each filled only when that
    ''' delivery option is on.
    ''' </summary>
    Private Sub FillSummaryGrid(ByRef p_grdSummary As DataGridView, ByRef p_tvwReports As Object, ByRef p_bInc As Boolean)
        Dim intTvwIndex As Short
        Dim sngTvwIndex As Single
        Dim p_dtpPath As String
        Dim varName As String

        ' The export path gets a separator only when it lacks one, so "C:\Exports" and
        ' "C:\Exports\" with task "Weekly" both give "C:\Exports\Weekly".
        If Microsoft.VisualBasic.Right(_availableItems.ExportPath, 1) <> "\" Then
            p_dtpPath = _availableItems.ExportPath & "\" & Trim(TxtTaskName.Text)
        Else
            p_dtpPath = _availableItems.ExportPath & Trim(TxtTaskName.Text)
        End If
        For intTvwIndex = 0 To CShort(p_tvwReports.Nodes.Count - 1)
            sngTvwIndex = 0
            ' The grid grows by one row per node, and every cell write below targets that newest
            ' row through RowCount - 1.
            p_grdSummary.RowCount = p_grdSummary.RowCount + 1
            lblCaption.Height = 15
            lblCaption.Width = p_grdSummary.Columns(0).Width
            lblCaption.Text = p_tvwReports.Nodes(intTvwIndex).Text
            varName = p_tvwReports.Nodes(intTvwIndex).Text
            ' The grid shows the display name mapped from the node text rather than the raw node
            ' text.
            varName = DomainTreeHelpers.GetDisplayTabNameFromInternalTabName(varName)

            p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(0).Value = varName
            p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(1).Value = "Click here to view"
            p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(1).Style.ForeColor = Color.Blue
            p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(1).Style.Font = New Font(Control.DefaultFont, FontStyle.Underline)
            If _availableItems.ExportReport Then
                lblCaption.Height = 15
                lblCaption.Width = p_grdSummary.Columns(3).Width
                lblCaption.Text = p_dtpPath
                p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(3).Value = p_dtpPath
                p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(2).Value = _availableItems.ExportFormat
            End If
            If _availableItems.PrintReport Then
                lblCaption.Height = 15
                lblCaption.Width = p_grdSummary.Columns(4).Width
                lblCaption.Text = _availableItems.PrinterName
                p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(4).Value = _availableItems.PrinterName
            End If
            If _availableItems.EmailReport Then
                lblCaption.Height = 15
                lblCaption.Width = p_grdSummary.Columns(4).Width
                Dim strEmailAddress As String = String.Empty

                Dim lstEmailIDs As New List(Of String)
                ' Addresses parsed by GetEmailAddress are joined with ";" and the leading
                ' separator is stripped, so ["a", "b"] gives "a;b". If nothing is parsed, the raw
                ' SentAddress is shown unchanged.
                lstEmailIDs = GetEmailAddress(_availableItems.SentAddress)
                If lstEmailIDs.Count > 0 Then
                    For Each value As String In lstEmailIDs
                        strEmailAddress = strEmailAddress & ";" & value
                    Next
                    If strEmailAddress.EndsWith(";") Then strEmailAddress = strEmailAddress.Remove(strEmailAddress.Length - 1, 1)
                    If strEmailAddress.StartsWith(";") Then strEmailAddress = strEmailAddress.Remove(0, 1)
                Else
                    strEmailAddress = _availableItems.SentAddress
                End If

                p_grdSummary.Rows(p_grdSummary.RowCount - 1).Cells(5).Value = strEmailAddress
            End If
            ' For non-standard reports the row Tag keeps the node Name with every "Report"
            ' removed, e.g. "SalesReport" becomes "Sales".
            If p_bInc = False Then
                'pointer to the report name
                p_grdSummary.Rows(p_grdSummary.RowCount - 1).Tag = Replace(p_tvwReports.Nodes(intTvwIndex).Name, "Report", "")
            End If
        Next intTvwIndex
    End Sub

    ''' <summary>
    ''' Deletes stored schedule rows whose report identifier is not among p_objC.Items. When strTN
    ''' is given, the deletes are limited to that task name. tblScheduledReports and tblSchedules
    ''' are always pruned. p_bSI then selects the domain scan tables; otherwise the two criteria
    ''' tables are pruned.
    ''' </summary>
    Private Sub DeleteStaleSchedules(ByRef p_objC As Object, ByRef p_bSI As Boolean, Optional ByRef strTN As String = "", Optional ByRef bMod As Boolean = False)
        Dim intTvwIndex As Short
        Dim strCSVreportid As String
        strCSVreportid = ""
        Dim arrRec As Object = Nothing
        ' With no items the method returns before any delete runs, so an empty list never produces
        ' an empty "not in ()" clause.
        If p_objC.Items.Count = 0 Then Exit Sub
        For intTvwIndex = 0 To CShort(p_objC.Items.Count - 1)
            ' Each item is wrapped by mGlob.Quotes and followed by a comma. The final comma is
            ' dropped below, giving "Quotes(A),Quotes(B)" for two items.
            strCSVreportid = strCSVreportid & mGlob.Quotes(p_objC.Items(intTvwIndex)) & ","
        Next intTvwIndex
        strCSVreportid = Microsoft.VisualBasic.Left(strCSVreportid, Len(strCSVreportid) - 1)
        arrRec = CreateObject("ADODB.Connection")
        ' The deletes run only if the connection opens, and the connection is closed only in that
        ' same case.
        If mGlob.OpenConnection(arrRec, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")) = True Then
            If Not mGlob.ISEmpty(strTN) Then
                arrRec.Execute("Delete from tblScheduledReports where [TaskName] = " & mGlob.Quotes(strTN) & " and  [Report Name] not in (" & strCSVreportid & ")", , mGlob.adExecuteNoRecords)
                arrRec.Execute("Delete from tblSchedules where [TaskName] = " & mGlob.Quotes(strTN) & " and [STab] not in (" & strCSVreportid & ")", , mGlob.adExecuteNoRecords)
            Else
                arrRec.Execute("Delete from tblScheduledReports where [Report Name] not in (" & strCSVreportid & ")", , mGlob.adExecuteNoRecords)
                arrRec.Execute("Delete from tblSchedules where [STab] not in (" & strCSVreportid & ")", , mGlob.adExecuteNoRecords)
            End If

            ' The domain tables and the criteria tables are pruned by different columns: [Report
            ' Name] for the domain tables and [ReportID] for the criteria tables. Both are
            ' compared against the same identifier list.
            If p_bSI Then
                If Not mGlob.ISEmpty(strTN) Then
                    arrRec.Execute("Delete from tblDomainScanOption where [TaskName] = " & mGlob.Quotes(strTN) & " and [Report Name] not in (" & strCSVreportid & ")", , mGlob.adExecuteNoRecords)
                    arrRec.Execute("Delete from tblDomainSummaryHostsList where [TaskName] = " & mGlob.Quotes(strTN) & " and [Report Name] not in (" & strCSVreportid & ")", , mGlob.adExecuteNoRecords)
                Else
                    arrRec.Execute("Delete from tblDomainScanOption where [Report Name] not in (" & strCSVreportid & ")", , mGlob.adExecuteNoRecords)
                    arrRec.Execute("Delete from tblDomainSummaryHostsList where [Report Name] not in (" & strCSVreportid & ")", , mGlob.adExecuteNoRecords)
                End If
            Else
                If Not mGlob.ISEmpty(strTN) Then
                    arrRec.Execute("Delete from tblCriteria1 where [TaskName] = " & mGlob.Quotes(strTN) & " and [ReportID] not in (" & strCSVreportid & ")", , mGlob.adExecuteNoRecords)
                    arrRec.Execute("Delete from tblCriteria2 where [TaskName] = " & mGlob.Quotes(strTN) & " and [ReportID] not in (" & strCSVreportid & ")", , mGlob.adExecuteNoRecords)
                Else
                    arrRec.Execute("Delete from tblCriteria1 where [ReportID] not in (" & strCSVreportid & ")", , mGlob.adExecuteNoRecords)
                    arrRec.Execute("Delete from tblCriteria2 where [ReportID] not in (" & strCSVreportid & ")", , mGlob.adExecuteNoRecords)
                End If
            End If
            mGlob.CloseConnection(arrRec)
        End If
        arrRec = Nothing

    End Sub
End Class
End Namespace
