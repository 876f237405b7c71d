' Loads a scheduled task's delivery settings, checks that each top-level tree node has a schedule
' row, and keeps the wizard's step caption and description labels in line with the current step.
' The data methods branch on BackEndDatabase: the MDB path creates ADO objects directly, and the
' SQL path uses the Ex helpers and puts a table prefix from GetTableResName inside the bracketed
' table name. The label methods and the Back handler share _currentStep, _domainReportsSelected,
' _includeServerReports and _isStandardReport. The Back handler lowers the step, refreshes the
' step text and the Next button, and then re-navigates according to the report kind.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Fills _reportSettings from the first row found for the task and copies the mail fields into
    ''' mGlob. A blank name, a failed connection, a failed open or an empty result all leave the
    ''' settings in their freshly initialized state.
    ''' </summary>
    Private Sub LoadTaskSettings(ByRef taskName As String)
        Dim connected As Boolean
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        connected = False
        Dim opened As Boolean = False
        Dim tablePrefix As String = String.Empty
        ' Reset runs before any checks, so values from a previously loaded task never carry over
        ' to a task with no row.
        _reportSettings.Initialize()

        ' Trim then Len means a name of only spaces counts as blank, and no database work is done.
        If Len(Trim(taskName)) = 0 Then
        Else
            ' The MDB branch leaves tablePrefix empty, so its query uses the bare table name.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                connection = CreateObject("ADODB.Connection")
                connected = mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                connected = mGlob.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                ' The prefix is concatenated inside the brackets, so the SQL table becomes "[" &
                ' prefix & "tblscheduledreports]".
                tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If

            If connected Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    recordset = CreateObject("ADODB.Recordset")
                    ' Both branches select the same columns and filter on the name passed through
                    ' mGlob.Quotes; only the table name and the open helper differ.
                    opened = mGlob.OpenRecordSet(recordset, "select Distinct [Export], [Export Path], [Export Format], [Print], [Printer], [Email], [Email Format], [To Address], [From Address],[Mail Subject], [Mail Body], [SMTP Server], [Is Zip], [Display Name] from tblscheduledreports Where [TaskName] =  " & mGlob.Quotes(taskName), connection, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    opened = mGlob.OpenRecordsetEx(connection, recordset, "select Distinct [Export], [Export Path], [Export Format], [Print], [Printer], [Email], [Email Format], [To Address], [From Address],[Mail Subject], [Mail Body], [SMTP Server], [Is Zip], [Display Name] from [" & tablePrefix & "tblscheduledreports] Where [TaskName] =  " & mGlob.Quotes(taskName))
                End If

                If opened Then
                    ' Only the current row is read. If Distinct returns several rows because the
                    ' task has differing settings, the later rows are ignored.
                    If Not recordset.EOF Then
                        ' Flag columns become True only when the stored value equals "Y"; any
                        ' other value gives False.
                        _reportSettings.ExportReport = (recordset("Export").Value = "Y")
                        _reportSettings.PrintReport = (recordset("Print").Value = "Y")
                        _reportSettings.ExportPath = recordset("Export Path").Value
                        _reportSettings.ExportFormat = recordset("Export Format").Value
                        ' Only Printer goes through Nvl with an empty-string default; the other
                        ' text columns are assigned as read.
                        _reportSettings.PrinterName = mGlob.Nvl(recordset("Printer").Value, "")
                        _reportSettings.EmailReport = (recordset("Email").Value = "Y")
                        _reportSettings.EmailFormat = recordset("Email Format").value
                        _reportSettings.SentAddress = recordset("To Address").value
                        _reportSettings.FromAddress = recordset("From Address").value
                        _reportSettings.MailSubject = recordset("Mail Subject").value
                        _reportSettings.MailBody = recordset("Mail Body").value
                        _reportSettings.SMTPServer = recordset("SMTP Server").value
                        _reportSettings.ISZIP = (recordset("Is Zip").Value = "Y")
                        _reportSettings.DisplayName = recordset("Display Name").value
                        ' These module-level copies let other code use this task's sender,
                        ' subject, body and mail server after the load.
                        mGlob.strfromaddress = recordset("From Address").value
                        mGlob.strmailsubject = recordset("Mail Subject").value
                        mGlob.strmailbody = recordset("Mail Body").value
                        mGlob.strmailserver = recordset("SMTP Server").value
                    End If

                    ' The recordset is closed with the helper that matches the backend it was
                    ' opened through.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(recordset, True)
                    Else
                        mGlob.CloseRecordsetEx(recordset)
                    End If
                End If
            End If

            ' The connection close runs even when the connect or the open failed, so every
            ' non-blank call ends with a close attempt.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(connection)
            Else
                mGlob.CloseDBConnectionEx(connection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when every top-level node of tree has at least one tblSchedules row whose
    ''' [STab] equals the node's Name. At the first node without a row it selects that node and
    ''' stops. A wait cursor is shown while the queries run.
    ''' </summary>
    Private Function HasNodeWithReports(ByRef tree As Object, ByRef showMessages As Boolean) As Boolean
        Dim allFound, connected As Boolean
        Dim index As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        connected = False
        Dim fieldName As String
        Dim tablePrefix As String = String.Empty

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Starting at True means an empty tree or a failed connection both produce True.
        allFound = True
        fieldName = "[STab]"

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            connected = mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            ' On the MDB path this Recordset object is replaced by the one connection.Execute
            ' returns inside the loop.
            recordset = CreateObject("ADODB.Recordset")
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            connected = mGlob.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If connected Then
            ' Only tree.Nodes is walked, which holds the top-level nodes, so child nodes are never
            ' checked.
            For index = 0 To tree.Nodes.Count - 1
                ' One count query runs per node; for a node named N the filter is [STab] =
                ' Quotes(N), and the result column is FldCount.
                recordset = connection.Execute("Select count(*) as FldCount from [" & tablePrefix & "tblSchedules] where " & fieldName & " = " & mGlob.Quotes(tree.Nodes(index).Name))
                ' A recordset whose state is zero is skipped, so a query that did not open leaves
                ' that node counted as found.
                If recordset.state Then
                    If recordset("FldCount").Value = 0 Then
                        allFound = False
                        ' Selecting the first node without a row lets the caller point the user at
                        ' it; later nodes are not checked.
                        tree.SelectedNode = tree.nodes(index)
                        recordset.Close()
                        Exit For
                    End If
                    recordset.Close()
                End If
            Next

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(connection)
            Else
                mGlob.CloseDBConnectionEx(connection)
            End If
        End If

        HasNodeWithReports = allFound
        ' The cursor is reset after the result is set, on every path including a failed
        ' connection.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Function

    ''' <summary>
    ''' Sets the lblAction caption from the step number and the three flags. Combining domain and
    ''' server reports adds a second Server Selection step at 3, which shifts every later page by
    ''' one. Non-standard reports add a Report Criteria page that standard reports lack. Example:
    ''' domain+server, non-standard, step 4 gives Report Criteria and step 7 gives Summary; a
    ''' standard report without that combination reaches Summary at step 5. Combinations with no
    ''' matching case leave the caption unchanged.
    ''' </summary>
    Private Sub UpdateActionLabel2()
        ' Step 0 is the report-type page: the caption and description are cleared and lblInfo
        ' shows the type hint instead of a step count.
        If _currentStep = 0 Then
            lblAction.Text = vbNullString
            lblDescription.Text = vbNullString
            lblInfo.Text = ReportTypeHint
        ElseIf _currentStep = 1 Then
            lblAction.Text = ReportSelectionTitle
        ElseIf _currentStep = 2 Then
            If _domainReportsSelected = True Then
                lblAction.Text = DomainSelectionSuffix
            Else
                lblAction.Text = ": Server Selection"
            End If
        ElseIf _currentStep = 3 Then
            If (_domainReportsSelected = True And _includeServerReports = True) Then
                lblAction.Text = ": Server Selection"
            ElseIf _isStandardReport = True Then
                lblAction.Text = ": Delivery Options"
            Else
                lblAction.Text = ": Report Criteria (Optional)"
            End If
        ElseIf _currentStep = 4 Then
            If (_domainReportsSelected = True And _includeServerReports = True) Then
                If _isStandardReport = True Then
                    lblAction.Text = ": Delivery Options"
                Else
                    lblAction.Text = ": Report Criteria (Optional)"
                End If
            Else
                If _isStandardReport = True Then
                    lblAction.Text = ": Schedule Settings"
                Else
                    lblAction.Text = ": Delivery Options"
                End If
            End If
        ElseIf _currentStep = 5 Then
            If (_domainReportsSelected = True And _includeServerReports = True) Then
                If _isStandardReport = True Then
                    lblAction.Text = ": Schedule Settings"
                Else
                    lblAction.Text = ": Delivery Options"
                End If
            Else
                If _isStandardReport = True Then
                    lblAction.Text = ": Summary"
                Else
                    lblAction.Text = ": Schedule Settings"
                End If
            End If
        ElseIf _currentStep = 6 Then
            If (_domainReportsSelected = True And _includeServerReports = True) Then
                If _isStandardReport = True Then
                    lblAction.Text = ": Summary"
                Else
                    lblAction.Text = ": Schedule Settings"
                End If
            Else
                If _isStandardReport = False Then
                    lblAction.Text = ": Summary"
                End If
            End If
        ElseIf _currentStep = 7 Then
            If _isStandardReport = False Then
                lblAction.Text = ": Summary"
            End If
        End If
        ' The caption is placed just right of lblInfo: Left plus Width, converted to twips, plus
        ' 10 twips, then converted back to pixels. At 96 DPI a pixel is 15 twips, so the gap is
        ' under one pixel.
        lblAction.Left = Compatibility.VB6.TwipsToPixelsX(Compatibility.VB6.PixelsToTwipsX(lblInfo.Left) + Compatibility.VB6.PixelsToTwipsX(lblInfo.Width) + 10)
    End Sub

    Private Sub OnCloseButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets lblDescription from the same step and flag table that UpdateActionLabel2 uses, so the
    ''' two must be changed together when a page is added or moved.
    ''' </summary>
    Private Sub UpdateDescriptionLabel()
        ' At step 1 only two categories set text, and only the domain-user category appends the
        ' multi-select hint. Other categories keep whatever description was shown before.
        If _currentStep = 1 Then
            Select Case GetSelectedCategory()
                Case ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS
                    lblDescription.Text = "Select the desired report(s) using the checkboxes given below." & Space(1) & MultiSelectHint
                Case ReportCategory.BuiltinReportCategory_Unknown
                    lblDescription.Text = "Select the desired report(s) using the checkboxes given below."
            End Select
        ElseIf _currentStep = 2 Then
            If _domainReportsSelected = True Then
                lblDescription.Text = DomainInstructions
            Else
                lblDescription.Text = ServerInstructions
            End If
        ElseIf _currentStep = 3 Then
            If (_domainReportsSelected = True And _includeServerReports = True) Then
                lblDescription.Text = ServerInstructions
            ElseIf _isStandardReport = True Then
                ' The export text tells the user that the export path receives a task-name
                ' sub-folder holding time-stamped run folders.
                lblDescription.Text = " Select the report delivery options. You can Export, E-mail and Print the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
            Else
                lblDescription.Text = "You may specify a criteria for each of the following reports to filter data. Click Next to keep the current criteria as described under Criteria Description or click Edit Criteria to modify it."
            End If
        ElseIf _currentStep = 4 Then
            If (_domainReportsSelected = True And _includeServerReports = True) Then
                If _isStandardReport = True Then
                    lblDescription.Text = " Select the report delivery options. You can Export, E-mail and Print the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
                Else
                    lblDescription.Text = "You may specify a criteria for each of the following reports to filter data. Click Next to keep the current criteria as described under Criteria Description or click Edit Criteria to modify it."
                End If
            Else
                If _isStandardReport = True Then
                    lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
                Else
                    lblDescription.Text = "Specify export and/or print settings for the following reports (Optional). " & vbCrLf & "Double click on a report or click Edit."
                    lblDescription.Text = " Select the report delivery options. You can Export, E-mail and Print the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
                End If
            End If
        ElseIf _currentStep = 5 Then
            If (_domainReportsSelected = True And _includeServerReports = True) Then
                If _isStandardReport = True Then
                    lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
                Else
                    lblDescription.Text = " Select the report delivery options. You can Export, E-mail and Print the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
                End If
            Else
                If _isStandardReport = True Then
                    ' FinishHint is shown on the summary page, which matches the ": Summary"
                    ' caption for the same flags.
                    lblDescription.Text = FinishHint
                Else
                    lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
                End If
            End If
        ElseIf _currentStep = 6 Then
            If (_domainReportsSelected = True And _includeServerReports = True) Then
                If _isStandardReport = True Then
                    lblDescription.Text = FinishHint
                Else
                    lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
                End If
            Else
                ' With standard reports and no server step, step 6 has no case, so the description
                ' from step 5 stays.
                If (_isStandardReport = False) Then
                    lblDescription.Text = FinishHint
                End If
            End If
        ElseIf _currentStep = 7 Then
            If (_isStandardReport = False) Then
                lblDescription.Text = FinishHint
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves the wizard back one page and refreshes the step text and the Next button before
    ''' navigating.
    ''' </summary>
    Private Sub OnBackButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBack.Click
        Dim category As ReportCategory

        ' The notes tooltip is hidden before the page changes.
        If ToolTip1.Active Then ToolTip1.Hide(NotesTextBox)

        ' The step never drops below 1, so Back on step 1 only refreshes the labels and
        ' navigation.
        If _currentStep > 1 Then _currentStep = _currentStep - 1

        ' Example: Back from step 3 with _highestStep 6 shows "Step 2 of 6".
        lblInfo.Text = "Step " & _currentStep & " of " & _highestStep
        ' The Next caption is reset to Next, with N as its access key, whatever it showed on the
        ' later page.
        cmdNext.Text = "&Next>"

        ' The Next button state is recomputed for the new step before the page is shown.
        UpdateNextButtonState()

        ' Standard reports use NavigateWizard; otherwise the selected category picks the
        ' navigator. Categories other than domain-user and permissions get no navigation call,
        ' only the label and button refresh above.
        If _isStandardReport = True Then
            NavigateWizard()
        Else
            category = GetSelectedCategory()
            If category = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then

                NavigateToStep()

            ElseIf category = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then

                NavigateToServerStep()

            End If
        End If
    End Sub

End Class
End Namespace
