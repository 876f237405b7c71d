' Prepares the archive export wizard when the form loads and keeps its step header and description
' text matched to the current wizard step. On load the form makes sure the schedule tables exist
' in whichever back end is configured and hides every page frame except the report list. It then
' resets its flags, adapts the controls to the task's mode and type, reads any saved delivery
' settings for the task, and advances with a simulated Next click. The two label routines read the
' shared fields _currentStep, _hasDomainReports, _hasServerReports and _isStandardReport, so those
' fields must be set before either routine runs. A separate lookup checks a tree's child node
' names against the schedules table.
Imports NTFSManagerCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on Load, and the order of its steps matters. The tables are checked before any query
    ''' runs. TxtTaskName is filled only outside "Create" mode, and LoadScheduledReportSettings
    ''' reads it later, so a new task loads no saved settings. The Next click comes last so that
    ''' navigation starts with every field prepared.
    ''' </summary>
    Private Sub InitializeForm(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Starts True, so the form counts as cancelled until other code sets this flag to False.
        _isCancelled = True

        _accountCollection = New Collection

        cmdAddFolder.Enabled = False

        ' Only the MDB and SQL options are handled. Any other back end value skips both table
        ' checks.
        If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            Call GObj_DataHandler.CheckDb("TempScheduleInfo")
            Call GObj_DataHandler.CheckDb("Enumerator")
        ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            Call GObj_DataHandler.CheckSQLDBTables("TempScheduleInfo")
            Call GObj_DataHandler.CheckSQLDBTables("Enumerator")
        End If

        ' Only the report list frame starts visible. Every other page frame is hidden so the
        ' wizard opens on report selection.
        Me.fraReports.Visible = True
        Me.fraDomainReport.Visible = False
        Me.fraServerReport.Visible = False
        Me.fraCriteria.Visible = False
        Me.fraExportSettings.Visible = False
        Me.fraScheduleSettings.Visible = False
        Me.fraSummary.Visible = False
        Me.fraServerSelForUserList.Visible = False
        Me.fraUserListSelection.Visible = False
        Me.fraServerSelForShareList.Visible = False
        _isCompressed = False
        _isDirty = False
        _isShuttingDown = False
        _defaultPrinter = ""

        ' Printers are loaded first. The printer label and combo are then enabled only while Print
        ' is checked. The combo's colour goes through OLE values because IIf returns Object:
        ' Window colour when enabled, Control colour when disabled.
        Call LoadPrinters()
        Me.lblPrinter.Enabled = (ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked)
        Me.cboPrinters.Enabled = (ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked)
        Me.cboPrinters.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(Me.cboPrinters.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))

        ' Passes whether _chkHideSystem is checked, so the email controls start in a state that
        ' depends on that checkbox.
        Call EmailControls(_chkHideSystem.CheckState = System.Windows.Forms.CheckState.Checked)
        Call SetInitialEmailSettings()
        Call LoadSavedProfiles(Me._cboAccountType)
        ' -1 means no page has been shown yet.
        _currentPage = -1

        ' This caption is replaced further down once the task type is known.
        Me.Text = "Power Export"
        Call ConfigureGridColumns(Me.grdDomains, True, "")
        Call ConfigureGridColumns(Me.grdServers, False, "")

        ' All three tree views share the main form's 16x16 image list, so MainForm must already be
        ' loaded when this form opens.
        tvwDomainReports.ImageList = My.Forms.MainForm.img16by16
        tvwServerReports.ImageList = My.Forms.MainForm.img16by16
        tvwCriteriaSettings.ImageList = My.Forms.MainForm.img16by16
        _hasRefreshed = False
        _isScheduleStepActive = False
        _isExportStepActive = False
        _isCategoryChanged = False
        ' Step 0 is the report type page. The "Step 0 of N" text, where N is _selectedReportIndex,
        ' is replaced right away by UpdateActionLabel, which puts SelectReportTypeHint into
        ' lblInfo at step 0.
        _currentStep = 0
        lblInfo.Text = "Step " & CStr(CInt(_currentStep)) & " of " & CStr(CInt(_selectedReportIndex))
        ' Places lblAction 10 twips to the right of lblInfo's right edge. At 15 twips per pixel, a
        ' left of 8 px and a width of 100 px give 120+1500+10=1630 twips, which is about 108.7 px,
        ' and CInt makes that 109.
        lblAction.Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10))
        Call UpdateActionLabel()
        Call UpdateDescriptionLabel()
        ' On the first page, Next is captioned OK and disabled, and Back is hidden.
        cmdBack.Text = "<&Back"
        cmdClose.Text = "Cancel"
        cmdNext.Text = "OK"
        cmdNext.Enabled = False
        cmdBack.Visible = False
        cmdBack.Enabled = False
        ' Any mode other than "Create" means an existing task is being edited. Its name is shown
        ' read-only, and the category combo is locked and greyed.
        If gTaskSettings.Mode <> "Create" Then
            TxtTaskName.ReadOnly = True
            TxtTaskName.Text = gTaskSettings.TaskName
            cboReportCategory.Enabled = False
            cboReportCategory.BackColor = System.Drawing.SystemColors.Control
        End If
        ' Only the Standard type selects option 0. Every other type, Builtin included, selects
        ' option 1.
        If (gTaskSettings.TaskType = TaskType2.TaskTypeStandard) Then
            optReportType0.Checked = True
        Else
            optReportType1.Checked = True
        End If
        _isFolderListLoaded = False
        ' For built-in tasks the category combo is hidden, and the tree moves up to the combo's
        ' top. The tree then stretches down to 1350 twips above FraBottomsep. At 15 twips per
        ' pixel, a separator at 400 px and a top of 40 px give 6000-600-1350=4050 twips, which is
        ' 270 px.
        If (gTaskSettings.TaskType = TaskType2.TaskTypeBuiltin) Then
            tvwReports.HideSelection = True

            cboReportCategory.Visible = False
            tvwReports.Top = cboReportCategory.Top
            tvwReports.Height = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraBottomsep.Top) - VB6.PixelsToTwipsY(tvwReports.Top) - 1350))

            Call LoadReportCategories(CShort(gTaskSettings.ScheduledReportCategory))

            ' Checked by default. For an existing permissions task it is overwritten below from
            ' the stored options.
            chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked

            If gTaskSettings.Mode <> "Create" Then
                ' For an existing permissions report task, both the category and the report tree
                ' are locked so the selection cannot change.
                If gTaskSettings.ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                    cboReportCategory.Enabled = False
                    cboReportCategory.BackColor = System.Drawing.SystemColors.Control
                    tvwReports.Enabled = False
                    Dim blnHideDuplicateRows As Boolean

                    ' Reads the stored report options for this task name from the TempScheduleInfo
                    ' database. The checkbox then follows blnHideDuplicateRows, which stays False
                    ' unless the call sets it.
                    Call GetFolderPermBuiltinReportLevelOptions(GObj_DataHandler.DbName("TempScheduleInfo"), Nothing, blnHideDuplicateRows, "", False, False, gTaskSettings.TaskName)
                    chkHideIdenticalPermissions.CheckState = CType(IIf(blnHideDuplicateRows, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked), System.Windows.Forms.CheckState)
                End If
            End If

            ' Resets the account filter state and checks all three account kinds before the
            ' account and folder lists are built.
            _includeUserGroupColumn = False
            _isPasswordSet = False
            _hasReports = False
            _txtAccountFilter.Text = ""

            chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Checked
            chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Checked
            chkUser.CheckState = System.Windows.Forms.CheckState.Checked
            Call InitializeAccountsLists()
            Call InitializeFolderList(Me.lvwFolders)

        Else
            ' Non-built-in tasks get the same tree layout but skip category loading and account
            ' and folder setup.
            tvwReports.HideSelection = True
            cboReportCategory.Visible = False
            tvwReports.Top = cboReportCategory.Top
            tvwReports.Height = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraBottomsep.Top) - VB6.PixelsToTwipsY(tvwReports.Top) - 1350))
        End If

        ' The caption names the task type, and edit mode appends the task name. For example,
        ' editing a built-in task called Nightly gives "Archive Export - Built-in Reports
        ' (Nightly)".
        Me.Text = "Archive Export - " & CStr(IIf(gTaskSettings.TaskType = TaskType2.TaskTypeStandard, "Standard Reports", "Built-in Reports"))
        If gTaskSettings.Mode <> "Create" Then Me.Text = Me.Text & " (" & gTaskSettings.TaskName & ")"

        ' The trimmed name is blank in "Create" mode, so the settings load only resets
        ' _availableItems.
        Call LoadScheduledReportSettings(Trim(Me.TxtTaskName.Text))

        _isFinishAllowed = False
        ' The domain filter combo must hold at least one item, or setting index 0 throws.
        Me._cboDomainFilter.SelectedIndex = 0

        ' Simulates a Next click to move off step 0. It must stay after all other setup, because
        ' the step handlers rely on the state set above.
        Call cmdNext_Click(cmdNext, New System.EventArgs())
        ' Clears any status text left on the main form.
        My.Forms.MainForm.MessageLabel.Text = ""

    End Sub


    ''' <summary>
    ''' Resets _availableItems first, so a blank name or a missing row leaves the defaults in place.
    ''' Otherwise it opens the TempScheduleInfo database and reads the task's delivery settings from
    ''' tblscheduledreports. Only the first returned row is used: "Y" columns become Booleans, and
    ''' the remaining columns are copied as they are.
    ''' </summary>
    Private Sub LoadScheduledReportSettings(ByRef vntTaskName As String)

        Dim objConn As Object
        Dim rsTaskInfo As Object

        Call _availableItems.Initialize()

        ' A blank or whitespace-only name stops here, with nothing read.
        If Len(Trim(vntTaskName)) = 0 Then
            Exit Sub
        Else
            objConn = CreateObject("ADODB.Connection")
            If OpenConnection(objConn, GObj_DataHandler.DbName("TempScheduleInfo")) = True Then
                rsTaskInfo = CreateObject("ADODB.Recordset")
                ' Quotes wraps the task name for the WHERE clause. Distinct collapses identical
                ' rows, but only the first row is read below.
                If OpenRecordSet(rsTaskInfo, "select Distinct [Export], [Export Path], [Export Format], [Print], [Printer], [Email], [Email Format], [To Address], [From Address]," & _
                                             "[Mail Subject], [Mail Body], [SMTP Server], [Is Zip], [Display Name] from tblscheduledreports Where [TaskName] =  " & Quotes(vntTaskName), objConn, CursorType.adOpenDynamic, LockType.adLockPessimistic) = True Then
                    ' When no row exists for the task, _availableItems keeps its initialized
                    ' values.
                    If Not rsTaskInfo.EOF Then

                        With _availableItems
                            .ExportReport = (rsTaskInfo("Export").Value = "Y")
                            .PrintReport = (rsTaskInfo("Print").Value = "Y")
                            .ExportPath = (rsTaskInfo("Export Path").Value)
                            .ExportFormat = (rsTaskInfo("Export Format").Value)
                            ' Printer is the only column passed through Nvl, so a null printer
                            ' becomes an empty string.
                            .PrinterName = Nvl(rsTaskInfo("Printer").Value, "")
                            .EmailReport = rsTaskInfo("Email").Value = "Y"
                            .EmailFormat = rsTaskInfo("Email Format").value
                            .SentAddress = (rsTaskInfo("To Address").value)
                            .FromAddress = (rsTaskInfo("From Address").value)
                            .MailSubject = (rsTaskInfo("Mail Subject").value)
                            .MailBody = (rsTaskInfo("Mail Body").value)
                            .SMTPServer = (rsTaskInfo("SMTP Server").value)
                            .ISZIP = (rsTaskInfo("Is Zip").Value = "Y")
                            .DisplayName = (rsTaskInfo("Display Name").value)

                            ' The sender, subject, body and SMTP server are also kept in separate
                            ' variables outside _availableItems.
                            strfromaddress = rsTaskInfo("From Address").value
                            strmailsubject = rsTaskInfo("Mail Subject").value
                            strmailbody = rsTaskInfo("Mail Body").value
                            strmailserver = rsTaskInfo("SMTP Server").value
                        End With

                    End If
                    ' The recordset is closed whether or not a row was found.
                    Call CloseRecordset(rsTaskInfo, True)
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Sets a wait cursor, then walks each child node of varNode in order. For each one it counts
    ''' the tblSchedules rows whose [STab] column equals the node's Name. At the first child with a
    ''' count of zero it returns False, selects that node and stops. It returns True when every
    ''' child has rows, when there are no children, and when the connection does not open.
    ''' </summary>
    Private Function IsNodeNameAvailable(ByRef varNode As Object, ByRef vntCreate As Boolean) As Boolean
        Dim objConn As Object
        Dim rsTaskInfo As Object
        Dim strTable As String
        Dim i As Short

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        IsNodeNameAvailable = True
        strTable = "[STab]"

        objConn = CreateObject("ADODB.Connection")
        If OpenConnection(objConn, GObj_DataHandler.DbName("TempScheduleInfo")) Then
            rsTaskInfo = CreateObject("ADODB.Recordset")

            For i = 0 To varNode.Nodes.Count - 1

                rsTaskInfo = objConn.Execute("Select count(*) as FldCount from tblSchedules where " & strTable & " = " & Quotes(varNode.Nodes(i).Name))
                ' A nonzero state means the recordset is open. A closed one is skipped without a
                ' check.
                If rsTaskInfo.state Then
                    If rsTaskInfo("FldCount").Value = 0 Then
                        IsNodeNameAvailable = False
                        varNode.SelectedNode = varNode.nodes(i)
                        rsTaskInfo.Close()
                        Exit For
                    End If
                    rsTaskInfo.Close()
                End If

            Next

            ' The connection is closed only when it was opened.
            Call CloseConnection(objConn)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Function

    ''' <summary>
    ''' Step numbers shift with the report mix. Having both domain and server reports adds a Server
    ''' Selection step, and built-in reports add a Report Criteria step. For example, a standard
    ''' task with only domain reports runs 2 Domain Selection, 3 Delivery, 4 Schedule, 5 Summary. A
    ''' built-in task with both runs 3 Server, 4 Criteria, 5 Delivery, 6 Schedule, 7 Summary. Cases
    ''' not covered leave the text unchanged.
    ''' </summary>
    Private Sub UpdateActionLabel()
        If _currentStep = 0 Then
            Me.lblAction.Text = Nothing
            Me.lblDescription.Text = Nothing
            ' Step 0 blanks the action and description labels and shows the report type hint in
            ' lblInfo instead.
            Me.lblInfo.Text = SelectReportTypeHint
        ElseIf _currentStep = 1 Then
            Me.lblAction.Text = ReportSelectionSuffix
        ElseIf _currentStep = 2 Then
            If _hasDomainReports Then
                Me.lblAction.Text = DomainSelectionTitleSuffix
            Else
                Me.lblAction.Text = ": Server Selection"
            End If
        ElseIf _currentStep = 3 Then
            If _hasDomainReports And _hasServerReports Then
                Me.lblAction.Text = ": Server Selection"
            ElseIf _isStandardReport Then
                Me.lblAction.Text = ": Delivery Options"
            Else
                Me.lblAction.Text = ": Report Criteria (Optional)"
            End If

        ElseIf _currentStep = 4 Then
            If _hasDomainReports And _hasServerReports Then
                If _isStandardReport Then
                    Me.lblAction.Text = ": Delivery Options"
                Else
                    Me.lblAction.Text = ": Report Criteria (Optional)"
                End If
            Else
                If _isStandardReport Then
                    Me.lblAction.Text = ": Schedule Settings"
                Else
                    Me.lblAction.Text = ": Delivery Options"
                End If
            End If
        ElseIf _currentStep = 5 Then
            If _hasDomainReports And _hasServerReports Then
                If _isStandardReport Then
                    Me.lblAction.Text = ": Schedule Settings"
                Else
                    Me.lblAction.Text = ": Delivery Options"
                End If
            Else
                If _isStandardReport Then
                    Me.lblAction.Text = ": Summary"
                Else
                    Me.lblAction.Text = ": Schedule Settings"
                End If
            End If

        ElseIf _currentStep = 6 Then
            If _hasDomainReports And _hasServerReports Then
                If _isStandardReport Then
                    Me.lblAction.Text = ": Summary"
                Else
                    Me.lblAction.Text = ": Schedule Settings"
                End If
            ElseIf Not _isStandardReport Then
                Me.lblAction.Text = ": Summary"
            End If
        ElseIf _currentStep = 7 Then
            If Not _isStandardReport Then
                Me.lblAction.Text = ": Summary"
            End If
        End If

        ' lblAction is repositioned after each update because lblInfo's text, and so its width,
        ' can change.
        Me.lblAction.Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.lblInfo.Left) + VB6.PixelsToTwipsX(Me.lblInfo.Width) + 10))

    End Sub

    ''' <summary>
    ''' Closes without further checks. _isCancelled was set True at load.
    ''' </summary>
    Private Sub OnCancelClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()

    End Sub


    ''' <summary>
    ''' Follows the same step mapping as UpdateActionLabel, so the description always matches the
    ''' action caption. At step 1 the domain user resource category adds MultipleReportWarning, an
    ''' unknown category gets the plain instruction, and any other category keeps the previous text.
    ''' </summary>
    Private Sub UpdateDescriptionLabel()
        Dim enumPE As ReportCategory
        If Me._currentStep = 1 Then
            enumPE = GetSelectedCategory()
            If enumPE = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
                Me.lblDescription.Text = "Select the desired report(s) using the checkboxes given below." & Space(1) & MultipleReportWarning
            ElseIf enumPE = ReportCategory.BuiltinReportCategory_Unknown Then
                Me.lblDescription.Text = "Select the desired report(s) using the checkboxes given below."
            End If
        ElseIf Me._currentStep = 2 Then
            ' Step 2 is domain selection when domain reports are present, and server selection
            ' otherwise.
            If _hasDomainReports Then
                Me.lblDescription.Text = DomainSelectionHint
            Else
                Me.lblDescription.Text = ServerSelectionHint
            End If
        ElseIf Me._currentStep = 3 Then
            ' With both domain and server reports, step 3 is the extra server page, and every
            ' later case moves one step on.
            If _hasDomainReports And _hasServerReports Then
                Me.lblDescription.Text = ServerSelectionHint
            ElseIf _isStandardReport Then
                Me.lblDescription.Text = " Select the report delivery options. You can Export the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
            Else
                Me.lblDescription.Text = "You may specify a criteria for each of the following reports to filter data. Click Next to keep the current criteria as described under Criteria Description or click Edit Criteria to modify it."
            End If
        ElseIf Me._currentStep = 4 Then
            If _hasDomainReports And _hasServerReports Then
                If _isStandardReport Then
                    Me.lblDescription.Text = " Select the report delivery options. You can Export the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
                Else
                    Me.lblDescription.Text = "You may specify a criteria for each of the following reports to filter data. Click Next to keep the current criteria as described under Criteria Description or click Edit Criteria to modify it."
                End If

            ElseIf _isStandardReport Then
                Me.lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
            Else
                Me.lblDescription.Text = "Specify export and/or print settings for the following reports (Optional). " & vbNewLine & "Double click on a report or click Edit."
                Me.lblDescription.Text = " Select the report delivery options. You can Export the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
            End If
        ElseIf Me._currentStep = 5 Then
            If _hasDomainReports And _hasServerReports Then
                If _isStandardReport Then
                    Me.lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
                Else
                    Me.lblDescription.Text = " Select the report delivery options. You can Export the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
                End If
            Else
                If _isStandardReport Then
                    Me.lblDescription.Text = FinishHint
                Else
                    Me.lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
                End If
            End If
        ElseIf Me._currentStep = 6 Then
            If _hasDomainReports And _hasServerReports Then
                If _isStandardReport Then
                    Me.lblDescription.Text = FinishHint
                Else
                    Me.lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
                End If
            ElseIf Not _isStandardReport Then
                Me.lblDescription.Text = FinishHint
            End If
        ElseIf Me._currentStep = 7 Then
            If Not _isStandardReport Then
                Me.lblDescription.Text = FinishHint
            End If
        End If

    End Sub
End Class
End Namespace
