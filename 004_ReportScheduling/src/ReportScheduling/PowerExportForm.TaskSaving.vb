' Persists the form's report scheduling choices and runs the small text-box handlers around them.
' SaveTreeNodes walks the child nodes of a tree folder and passes each node's Name to
' SaveReportSchedule, which writes one row per report into tblScheduledReports on either the MDB
' or the SQL back end. A new schedule inserts default settings only for reports that have no row
' yet, while an edited schedule replaces each row with the values held in _reportSettings.
' LoadSchedule resets the schedule controls to their defaults, ValidateTask checks them, and
' SaveTaskSchedule copies them into _scheduleSettings before handing that object to SaveTask.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Value written to the Printer column of the default rows that SaveReportSchedule inserts for
    ''' a new schedule.
    ''' </summary>
    Private dot As String

    ''' <summary>
    ''' Saves one schedule row per direct child node of ofolder, using each node's Name as the
    ''' report name. For a category the folder name and report title stay empty; otherwise both take
    ''' the node's Text.
    ''' </summary>
    Private Sub SaveTreeNodes(ByRef ofolder As Object, ByRef bIsCategoryPST As Boolean, ByRef bIsNewSchedule As Boolean)

        Dim Indx As Short
        Dim strfoldername As String = ""
        Dim strParentName As String = ""
        Dim lSubnodeCnt As Integer = 0
        Dim listSubNodeCount As Int16
        ' Upper bound of the loop is Count - 1, so three child nodes give the indexes 0, 1 and 2,
        ' and a folder with no children gives -1, so the loop body never runs.
        listSubNodeCount = ofolder.Nodes.Count() - 1
        Indx = lSubnodeCnt
        Do While Not (Indx > listSubNodeCount)
            If Not bIsCategoryPST Then
                strfoldername = ofolder.Nodes(Indx).Text
                strParentName = strfoldername
            End If
            ' Arguments are passed ByRef, so SaveReportSchedule works on these same locals rather
            ' than on copies.
            SaveReportSchedule(ofolder.Nodes(Indx).Name, bIsCategoryPST, bIsNewSchedule, strfoldername, strParentName)
            Indx = Indx + 1
        Loop
    End Sub

    ''' <summary>
    ''' Writes the scheduled-report row for one task. When bIsNewSchedule is set, it inserts a row
    ''' of fixed defaults only if none exists. Otherwise it deletes any existing row and inserts one
    ''' built from _reportSettings, which amounts to an overwrite.
    ''' </summary>
    Private Sub SaveReportSchedule(ByRef strTaskName As String, ByRef bIsCategoryPST As Boolean, ByRef bIsNewSchedule As Boolean, _
                                   Optional ByRef strFolderName As String = "", Optional ByRef strReportTitle As Object = Nothing)

        Dim m_objAddConnection As Object = Nothing 'Connection Object
        Dim m_objAddRs As Object = Nothing ' Recordset Object 
        Dim bConnActive As Boolean
        Dim bRSActive As Boolean
        Dim strSQLTableResName As String = String.Empty
        Dim bCloseRecordset As Boolean

        bConnActive = False
        bRSActive = False
        ' Only the MDB and SQL back ends are handled. For any other value bConnActive stays False
        ' and the method does nothing.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            m_objAddConnection = CreateObject("ADODB.Connection")
            bConnActive = OpenConnection(m_objAddConnection, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bConnActive = OpenDBConnectionEx(m_objAddConnection, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            ' Only the SQL path sets a table prefix. On MDB it stays empty, so every bracketed
            ' name below resolves to plain [tblScheduledReports].
            strSQLTableResName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If bConnActive Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                m_objAddRs = CreateObject("ADODB.Recordset")
                ' The condition 1=2 matches no rows, so the recordset opens empty and exists only
                ' so AddNew and Update can insert through it.
                bRSActive = OpenRecordSet(m_objAddRs, "Select * from tblScheduledReports where 1=2", m_objAddConnection, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                bRSActive = OpenRecordsetEx(m_objAddConnection, m_objAddRs, "Select * from [" & strSQLTableResName & "tblScheduledReports] where 1=2")
            End If
            If bRSActive Then
                If bIsNewSchedule Then
                    Dim strcheck As String
                    strcheck = "Select [Report Name] from [" & strSQLTableResName & "tblScheduledReports] where [Report Name] = " & Quotes(strTaskName)
                    ' Looks in the same database the connection uses, chosen by back end. If a row
                    ' with this report name already exists, nothing is written and the existing
                    ' settings are left untouched.
                    If Not HasData(strcheck, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))) Then
                        m_objAddRs.AddNew()
                        m_objAddRs("Report Name") = strTaskName
                        m_objAddRs("Export") = "Y"
                        m_objAddRs("Export Path") = NTFSManagerCommon.mGlob.CurrentPath("Export", True)
                        m_objAddRs("Export Format") = "HTML"
                        m_objAddRs("Print") = "N"
                        m_objAddRs("Printer") = dot
                        m_objAddRs("Email") = "N"
                        m_objAddRs("Email Format") = "HTML"
                        m_objAddRs("Mail Subject") = "Reports generated by NTFS Security Auditor"
                        m_objAddRs("Mail Body") = "Please find the attached report generated by NTFS Security Auditor"
                        m_objAddRs("Is Zip") = "Y"
                        ' For a category these columns are left unset. SaveTreeNodes passes empty
                        ' strings in that case anyway.
                        If Not bIsCategoryPST Then
                            m_objAddRs("File Name") = strFolderName
                            m_objAddRs("Report Title") = strReportTitle
                        End If
                        m_objAddRs.Update()
                    End If
                Else
                    Dim objEmailAddress As List(Of String) = New List(Of String)()
                    Dim strEmailAddressCollectionList As String = String.Empty
                    ' Splits the stored address text into a list of addresses. The list is joined
                    ' again below with ';' as the separator.
                    objEmailAddress = GetEmailAddress(_reportSettings.SentAddress)
                    'Below code is added to overwrite the existing scedule report info with the current schedule repost info.
                    m_objAddConnection.Execute("Delete from [" & strSQLTableResName & "tblScheduledReports] where [Report Name] = " & Quotes(strTaskName))
                    m_objAddRs.AddNew()
                    m_objAddRs("Report Name") = strTaskName
                    m_objAddRs("Export") = IIf(_reportSettings.ExportReport, "Y", "N")
                    m_objAddRs("Print") = IIf(_reportSettings.PrintReport, "Y", "N")
                    m_objAddRs("Export Path") = _reportSettings.ExportPath
                    m_objAddRs("Export Format") = _reportSettings.ExportFormat
                    m_objAddRs("Printer") = _reportSettings.PrinterName
                    m_objAddRs("Email") = IIf(_reportSettings.EmailReport, "Y", "N")
                    m_objAddRs("Email Format") = _reportSettings.EmailFormat
                    m_objAddRs("Display Name") = _reportSettings.DisplayName
                    If objEmailAddress.Count > 0 Then
                        ' Each address gets a leading ';', so ["a", "b"] builds ";a;b", and
                        ' stripping the first character gives "a;b". The trailing check only
                        ' matters when the last entry is empty: ["a", ""] gives ";a;", which
                        ' becomes ";a" and then "a".
                        For Each Email As String In objEmailAddress
                            strEmailAddressCollectionList += ";" & Email
                        Next
                        If strEmailAddressCollectionList.EndsWith(";") Then
                            strEmailAddressCollectionList = strEmailAddressCollectionList.Remove(strEmailAddressCollectionList.Length - 1, 1)
                        End If
                        If strEmailAddressCollectionList.StartsWith(";") Then
                            strEmailAddressCollectionList = strEmailAddressCollectionList.Remove(0, 1)
                        End If
                    Else
                        ' When the split yields nothing, the raw SentAddress text is stored
                        ' unchanged.
                        strEmailAddressCollectionList = _reportSettings.SentAddress
                    End If
                    m_objAddRs("To Address") = strEmailAddressCollectionList
                    m_objAddRs("From Address") = strfromaddress
                    m_objAddRs("Mail Subject") = strmailsubject
                    m_objAddRs("Mail Body") = strmailbody
                    m_objAddRs("SMTP Server") = strmailserver
                    If _reportSettings.ISZIP Then
                        m_objAddRs("Is Zip") = "Y"
                    Else
                        m_objAddRs("Is Zip") = "N"
                    End If
                    If Not bIsCategoryPST Then
                        m_objAddRs("File Name") = strFolderName
                        m_objAddRs("Report Title") = strReportTitle
                    End If
                    m_objAddRs.Update()
                    ' Only this edit path clears the dirty flag. The new-schedule path leaves it
                    ' as it was.
                    _reportSettings.IsDirty = False
                End If
                ' The recordset is closed only if it opened, and it is always closed before its
                ' connection. MDB and SQL each use their own close helper.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    bCloseRecordset = True
                    CloseRecordset(m_objAddRs, bCloseRecordset)
                Else
                    CloseRecordsetEx(m_objAddRs)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(m_objAddConnection)
            Else
                CloseDBConnectionEx(m_objAddConnection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills objOption with the default schedule and resets every schedule control to a starting
    ''' state. It returns GetDefaultSchedule's result, but the controls are reset whether or not
    ''' that call succeeds.
    ''' </summary>
    Private Function LoadSchedule(ByRef objOption As TaskSchedule) As Boolean
        Dim retVal As Boolean ' The function returns a Boolean value
        retVal = GetDefaultSchedule(objOption)

        txtRunas.Text = objOption.m_strRunAs

        dtpStartTime.Value = objOption.m_strStartTime
        cboScheduleTask.SelectedIndex = 0

        UDDay.Value = 1
        WeeksIntervalUpDown.Value = 1

        ' Clears all weekday boxes first, so only Sunday is checked once the next line runs.
        ClearDaySelections()

        chkday0.CheckState = System.Windows.Forms.CheckState.Checked 'Sunday'
        OptDay.Checked = True
        ' Calling the handler directly applies the same control updates a user click on the
        ' day-of-month option would.
        OnMonthlyOptionChanged(OptDay, New System.EventArgs())

        UDMonthDay.Value = 1
        WeekComboBox.SelectedIndex = 0
        cboday.SelectedIndex = 0
        DtpOnce.Value = Now
        UDMin.Value = 10
        Return retVal
    End Function

    ''' <summary>
    ''' Copies the control values for the selected schedule type into _scheduleSettings and saves
    ''' them through SaveTask. Because of On Error Resume Next, a failing step is skipped. If
    ''' SaveTask itself raises, the result stays False.
    ''' </summary>
    Private Function SaveTaskSchedule(ByRef taskName As String) As Boolean
        On Error Resume Next
        Err.Clear()
        Dim Weeldays As String
        SaveTaskSchedule = False
        ' An empty run-as box keeps the account already held in _scheduleSettings.
        If txtRunas.Text <> "" Then
            _scheduleSettings.m_strRunAs = Trim(txtRunas.Text)
        End If
        Select Case cboScheduleTask.Text
            Case "Daily"
                _scheduleSettings.m_lScheduleType = CScheduleType.CScheduleType_Daily
                _scheduleSettings.m_varvnInterval = UDDay.Value
            Case "Weekly"
                Weeldays = ""
                Dim objWeekdays As Object
                objWeekdays = GetWeekDayNames()
                If Not IsNothing(objWeekdays) Then
                    If chkday0.CheckState = System.Windows.Forms.CheckState.Checked Then
                        Weeldays = Weeldays & objWeekdays(0) & " | "
                    End If
                    If chkday1.CheckState = System.Windows.Forms.CheckState.Checked Then
                        Weeldays = Weeldays & objWeekdays(1) & " | "
                    End If
                    If chkday2.CheckState = System.Windows.Forms.CheckState.Checked Then
                        Weeldays = Weeldays & objWeekdays(2) & " | "
                    End If
                    If chkday3.CheckState = System.Windows.Forms.CheckState.Checked Then
                        Weeldays = Weeldays & objWeekdays(3) & " | "
                    End If
                    If chkday4.CheckState = System.Windows.Forms.CheckState.Checked Then
                        Weeldays = Weeldays & objWeekdays(4) & " | "
                    End If
                    If chkday5.CheckState = System.Windows.Forms.CheckState.Checked Then
                        Weeldays = Weeldays & objWeekdays(5) & " | "
                    End If
                    If chkday6.CheckState = System.Windows.Forms.CheckState.Checked Then
                        Weeldays = Weeldays & objWeekdays(6) & " | "
                    End If
                    objWeekdays = Nothing
                End If
                Weeldays = UCase(Microsoft.VisualBasic.Left(Weeldays, Len(Weeldays) - 3))
                _scheduleSettings.m_lScheduleType = CScheduleType.CScheduleType_Weekly
                _scheduleSettings.m_varvnInterval = WeeksIntervalUpDown.Value
                _scheduleSettings.m_varvmsMax = Weeldays
            Case "Monthly"
                ' The day-of-month option stores a day number. The other option stores two list
                ' indexes: the cboday index goes into m_lRunWeek and the WeekComboBox index goes
                ' into m_lWeekDays.
                If OptDay.Checked Then
                    _scheduleSettings.m_lScheduleType = CScheduleType.CScheduleType_Monthly
                    _scheduleSettings.m_varvnInterval = UDMonthDay.Value
                Else
                    _scheduleSettings.m_lScheduleType = CScheduleType.CScheduleType_MonthlyDOW
                    _scheduleSettings.m_lRunWeek = cboday.SelectedIndex()
                    _scheduleSettings.m_lWeekDays = WeekComboBox.SelectedIndex()
                End If
            Case "Once"
                _scheduleSettings.m_lScheduleType = CScheduleType.CScheduleType_Once
                _scheduleSettings.m_strStartDate = DtpOnce.Value
            Case "At System startup"
                _scheduleSettings.m_lScheduleType = CScheduleType.CScheduleType_OnStartUp
            Case "At Logon"
                _scheduleSettings.m_lScheduleType = CScheduleType.CScheduleType_OnLogon
            Case "When idle"
                _scheduleSettings.m_lScheduleType = CScheduleType.CScheduleType_OnIdle
                _scheduleSettings.m_varvnInterval = UDMin.Value
        End Select

        ' This checks the list position, not the text. The start time is stored only for the first
        ' four entries; for the other entries the previously held start time is kept.
        Select Case cboScheduleTask.SelectedIndex
            Case 0, 1, 2, 3
                _scheduleSettings.m_strStartTime = VB6.Format(dtpStartTime.Value, "hh:mm")
        End Select
        SaveTaskSchedule = SaveTask(taskName, _scheduleSettings)
    End Function


    ''' <summary>
    ''' Returns True only if every check that applies to the chosen schedule type passes. A failing
    ''' check exits early with the preset False, and Weekly also shows a message. Types other than
    ''' Monthly and Weekly need no extra checks.
    ''' </summary>
    Private Function ValidateTask(ByVal taskname As String, ByVal userAction As String) As Boolean
        Dim retVal As Boolean
        ValidateTask = False

        ' The task name is checked only when creating a task, so other actions skip the name
        ' check.
        If userAction = "Create" Then
            retVal = IsTaskNameValid(taskname, userAction)
            If Not retVal Then
                ' Focus moves to the name box only when it can take focus, meaning it is both
                ' enabled and visible.
                If TxtTaskName.Enabled And TxtTaskName.Visible Then TxtTaskName.Focus()
                Exit Function
            End If
        End If

        Select Case cboScheduleTask.Text
            Case "Monthly"
                If OptDay.Checked Then
                    ' Only the day-of-month variant is checked, against the months held in
                    ' _scheduleSettings. The day-of-week variant passes without a check.
                    If Not ValidDayofMonth(CStr(_scheduleSettings.m_varMonthsSel), UDMonthDay.Value) Then
                        Exit Function
                    End If
                End If
            Case "Weekly"
                Dim DaysSel As String
                DaysSel = ""
                ' Each checked day appends the first three characters of its caption, but only
                ' whether the result is empty is used.
                If chkday0.CheckState = System.Windows.Forms.CheckState.Checked Then
                    DaysSel = DaysSel & Microsoft.VisualBasic.Left(chkday0.Text, 3) & ", "
                End If
                If chkday1.CheckState = System.Windows.Forms.CheckState.Checked Then
                    DaysSel = DaysSel & Microsoft.VisualBasic.Left(chkday1.Text, 3) & ", "
                End If
                If chkday2.CheckState = System.Windows.Forms.CheckState.Checked Then
                    DaysSel = DaysSel & Microsoft.VisualBasic.Left(chkday2.Text, 3) & ", "
                End If
                If chkday3.CheckState = System.Windows.Forms.CheckState.Checked Then
                    DaysSel = DaysSel & Microsoft.VisualBasic.Left(chkday3.Text, 3) & ", "
                End If
                If chkday4.CheckState = System.Windows.Forms.CheckState.Checked Then
                    DaysSel = DaysSel & Microsoft.VisualBasic.Left(chkday4.Text, 3) & ", "
                End If
                If chkday5.CheckState = System.Windows.Forms.CheckState.Checked Then
                    DaysSel = DaysSel & Microsoft.VisualBasic.Left(chkday5.Text, 3) & ", "
                End If
                If chkday6.CheckState = System.Windows.Forms.CheckState.Checked Then
                    DaysSel = DaysSel & Microsoft.VisualBasic.Left(chkday6.Text, 3) & ", "
                End If
                If DaysSel = "" Then
                    MsgBox("Invalid weekly task. Ensure one or more days are checked", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Function
                End If
        End Select

        retVal = True
        ValidateTask = retVal
    End Function

    Private Sub ApplyNodeState(ByRef lvl As Short, ByVal obj As System.Windows.Forms.TreeNode)

        If _hasUnsavedChanges Then
        Else
            If lvl = 0 Then
            ElseIf lvl = 1 Then
            End If
        End If

    End Sub

    Private Sub ApplyRootNodeState(ByRef lvl As Short, ByVal obj As System.Windows.Forms.TreeNode)

        If _hasUnsavedChanges Then
        ElseIf lvl = 0 Then
        End If

    End Sub


    ''' <summary>
    ''' The add button is enabled only when the path has visible characters, so a path of only
    ''' spaces leaves it disabled.
    ''' </summary>
    Private Sub UpdateAddButtonState(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFolderPath.TextChanged
        cmdAddFolder.Enabled = Not (Len(Trim(txtFolderPath.Text)) = 0)
    End Sub

    ''' <summary>
    ''' Pressing Enter in the path box runs the same handler as clicking the add button.
    ''' </summary>
    Private Sub OnFolderKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 13 Then
            OnAddFolderClick(cmdAddFolder, New System.EventArgs())
        End If
        e.KeyChar = Chr(KeyAscii)
        ' A NUL character is marked as handled, so the text box does not process it.
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Any edit to the run-as account sets the stored password to the fixed value ".", so a
    ''' password held for the earlier account is not kept with the changed name.
    ''' </summary>
    Private Sub ResetPassword(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRunas.TextChanged
        If (Not _scheduleSettings Is Nothing) Then
            _scheduleSettings.m_strPassword = "."
        End If
    End Sub
End Class
End Namespace
