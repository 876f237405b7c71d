' Drives a multi-step wizard that builds a scheduled report task: choosing report categories, then
' domain and server reports, export settings, schedule settings and a summary, and finally saving.
' GoToNextStep shows the panel for _currentStep and loads its data the first time it is entered.
' The tree-loading helpers copy checked nodes from tvwReports into tvwDomainReports and
' tvwServerReports, and their flags (_hasDomainReports, _hasServerReports, _isCategoryChanged)
' decide which steps exist. On Finish, the schedule, the database row and the moved task data are
' written in a fixed order before the form closes.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Pelvera.Win32.SecurityInfo
Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSManager.DynamicAccessControl

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form


#Region "Declaration"

#End Region

#Region "Private Methods"
    ''' ----------------------------------------------------------------
    ''' <summary>
    '''     Displays the next step.
    ''' </summary>
    Private Sub GoToNextStep()
        ' blnValidate collects the overall success of the Finish path, and TvwCrnt and IsDomImgSel
        ' track which report tree the current step works on.
        Dim blnValidate As Boolean
        Dim TvwCrnt As TreeView
        Dim IsDomImgSel As Short
        ' The button caption doubles as the state flag: "&Finish" means the last step was already
        ' shown and this click saves the task.
        If cmdNext.Text = "&Finish" Then
            Cursor.Current = Cursors.WaitCursor
        End If
        _isScheduleStepActive = False
        ' Painting is suspended while panels are swapped, and each branch below releases it with
        ' LockWindowUpdate(0) so the form does not stay frozen.
        LockWindowUpdate(Me.Handle.ToInt32)
        UpdateActionLabel()
        UpdateDescriptionLabel()

        ' Every step panel is hidden first, so exactly the one the step chooses ends up visible.
        Me.fraReportType.Visible = False
        Me.fraReports.Visible = False
        Me.fraDomainReport.Visible = False
        Me.fraServerReport.Visible = False
        Me.fraExportSettings.Visible = False
        Me.fraCriteria.Visible = False
        Me.fraScheduleSettings.Visible = False
        Me.fraSummary.Visible = False
        Me.fraServerSelForUserList.Visible = False
        Me.fraUserListSelection.Visible = False
        Me.fraServerSelForShareList.Visible = False

        If cmdNext.Text = "&Finish" Then
            Me.fraSummary.Visible = True
            gTaskSettings.IsDirty = True
            gTaskSettings.TaskName = Trim(TxtTaskName.Text)
            _scheduleInfo.m_strTaskName = Trim(TxtTaskName.Text)
            gTaskSettings.TaskType = IIf(_isStandardReport, TaskType2.TaskTypeStandard, TaskType2.TaskTypeBuiltin)
            _scheduleInfo.m_strTaskParameters = Trim(TxtTaskName.Text)
            My.Forms.MainForm.MessageLabel.Text = "Saving task details..."
            ' The result of saving the schedule becomes the base validation result, and its
            ' negation seeds TaskError so that SaveTaskToDatabase can only add further failures.
            blnValidate = Me.SaveScheduleTask(gTaskSettings.Mode)
            gTaskSettings.TaskError = Not blnValidate
            If gTaskSettings.Mode = "Create" Then
                Me.SaveTaskToDatabase(Trim(TxtTaskName.Text), _isStandardReport)
                ' In Create mode success also requires that the database insert left TaskError
                ' False. A schedule that saved but a failed insert therefore suppresses the
                ' success message.
                blnValidate = blnValidate And Not gTaskSettings.TaskError
            End If
            ' When editing, the current task name is passed so that schedules belonging to this
            ' task are considered. A new task passes an empty name.
            If gTaskSettings.Mode <> "Create" Then
                Me.DeleteStaleSchedules(cboReports, _isStandardReport, Trim(TxtTaskName.Text), gTaskSettings.HasCustomData)
            Else
                Me.DeleteStaleSchedules(cboReports, _isStandardReport, "", gTaskSettings.HasCustomData)
            End If
            If _hasDomainReports Then
                Me.RenameNodes(tvwDomainReports, _isStandardReport, False)
            End If
            If _hasServerReports Then
                Me.RenameNodes(tvwServerReports, _isStandardReport, False)
            End If
            Dim IsDomainReportMoveData As Boolean = IIf(gTaskSettings.TaskType = TaskType2.TaskTypeStandard, True, False)
            gTaskSettings.HasReportRequiringSharesListSelection = False
            gTaskSettings.HasReportRequiringUsersListSelection = False
            MoveDataForTaskEx("Source", gTaskSettings)

            My.Forms.MainForm.MessageLabel.Text = ""

            ' The message box appears only when validation passed, but the form closes in both
            ' cases.
            If blnValidate = True Then
                If gTaskSettings.Mode = "Create" Then
                    MsgBox("Task created successfully.", MsgBoxStyle.Information, "NTFS Security Manager")
                Else
                    MsgBox(Quotes(Trim(TxtTaskName.Text)) & " has been updated.", MsgBoxStyle.Information, "NTFS Security Manager")
                End If
            End If
            LockWindowUpdate(0)
            ' _isFinishAllowed is set just before Close, letting the closing logic tell a
            ' completed wizard from an abandoned one.
            _isFinishAllowed = True
            Me.Close()
        Else
            ' With both domain and server reports there are six steps (reports, domain, server,
            ' export, schedule, summary). With only one kind the server step is skipped, so each
            ' later step moves down one number.
            Select Case _currentStep
                Case 1
                    ' _allowBack False means the categories were never loaded or the report type
                    ' changed, so the category tree and the previous selection are rebuilt only in
                    ' that case.
                    If _allowBack = False Then
                        LoadReportCategories()
                        Me.LoadScheduledReports("unchecked")
                        RefreshNextButton()
                        _allowBack = True
                    End If

                    cmdBack.Enabled = False
                    fraReports.Visible = True
                    fraReports.BringToFront()
                Case 2
                    ' _clickHandled marks that the report selection may have changed. The report
                    ' lists, the step count and the trees are rebuilt only then, and the flag is
                    ' cleared at the end of the step.
                    If _clickHandled = True Then
                        LoadReportList()
                        _hasDomainReports = HasCheckedNodeWithinDepth(tvwReports.Nodes("Domains").FirstNode, 3)
                        _hasServerReports = HasCheckedNodeWithinDepth(tvwReports.Nodes("Servers Reports"), 3)
                        ' The total number of steps becomes 6 when both kinds are checked and 5
                        ' otherwise. It is later compared with _currentStep to switch the button
                        ' to Finish.
                        _selectedReportIndex = IIf(_hasDomainReports = True And _hasServerReports = True, 6, 5)
                        lblInfo.Text = "Step " & _currentStep & " of " & _selectedReportIndex
                        UpdateActionLabel()
                        UpdateDescriptionLabel()

                        If _hasDomainReports = True Then
                            Me.PopulateDomainReports(True)
                        End If
                        If _hasServerReports = True Then
                            Me.LoadServerReports(True)
                        End If
                    End If

                    If _hasDomainReports = True Then
                        fraDomainReport.Visible = True
                        tvwDomainReports.Focus()
                        TvwCrnt = tvwDomainReports
                        IsDomImgSel = 0
                    Else
                        fraServerReport.Visible = True
                        tvwServerReports.Focus()
                        TvwCrnt = tvwServerReports
                        IsDomImgSel = 1
                    End If

                    ' The grid is filled from the selected node only when IsNodeNameAvailable
                    ' returns False for the current tree.
                    If Me.IsNodeNameAvailable(TvwCrnt, _isStandardReport) = False Then
                        If _hasDomainReports = True Then
                            Me.PopulateDomainGrid(grdDomains, TvwCrnt.SelectedNode.Name, _isStandardReport)
                        Else
                            Me.PopulateServerGrid(grdServers, TvwCrnt.SelectedNode.Name, _isStandardReport)
                        End If
                    End If

                    If _clickHandled = True Then _clickHandled = False

                Case 3

                    If _hasDomainReports = True And _hasServerReports = True Then
                        fraServerReport.Visible = True
                        tvwServerReports.Focus()
                        TvwCrnt = tvwServerReports
                        IsDomImgSel = 1
                        ' The server grid is refreshed only when AddCheckedServerReports has added
                        ' nodes since the last visit, and then the flag is reset.
                        If _isCategoryChanged = True Then
                            If Me.IsNodeNameAvailable(TvwCrnt, _isStandardReport) = False Then
                                Me.PopulateServerGrid(grdServers, TvwCrnt.SelectedNode.Name, _isStandardReport)
                            End If
                            _isCategoryChanged = False
                        End If
                    Else
                        LoadFromSettings(_availableItems)
                        fraExportSettings.Visible = True
                        ChkExport.Focus()
                        _isExportStepActive = True
                    End If
                Case 4
                    If _hasDomainReports = True And _hasServerReports = True Then
                        LoadFromSettings(_availableItems)
                        fraExportSettings.Visible = True
                        ChkExport.Focus()
                        _isExportStepActive = True
                    Else
                        ' A schedule is built only when no existing schedule is picked in
                        ' cboScheduleTask: the defaults for a new task, or the saved schedule
                        ' loaded by task name when editing.
                        If cboScheduleTask.SelectedIndex = -1 Then
                            _scheduleInfo = New TaskSchedule
                            If gTaskSettings.Mode = "Create" Then
                                LoadDefaultSchedule(_scheduleInfo)
                            Else
                                Me.LoadTask(Trim(TxtTaskName.Text), _scheduleInfo)
                            End If
                            Me.BuildScheduleSummary()
                        End If
                        fraScheduleSettings.Visible = True
                        TxtTaskName.Focus()
                        _isScheduleStepActive = True
                    End If
                Case 5
                    If _hasDomainReports = True And _hasServerReports = True Then
                        If cboScheduleTask.SelectedIndex = -1 Then
                            _scheduleInfo = New TaskSchedule
                            If gTaskSettings.Mode = "Create" Then
                                LoadDefaultSchedule(_scheduleInfo)
                            Else
                                Me.LoadTask(Trim(TxtTaskName.Text), _scheduleInfo)
                            End If
                            Me.BuildScheduleSummary()
                        End If
                        fraScheduleSettings.Visible = True
                        TxtTaskName.Focus()
                        _isScheduleStepActive = True
                    Else
                        Me.RefreshSummary()
                        fraSummary.Visible = True
                        txtSchedule.Focus()
                    End If
                Case 6
                    Me.RefreshSummary()
                    fraSummary.Visible = True
                    txtSchedule.Focus()
            End Select

            ' Reaching the last step relabels Next as Finish. _isFinishAllowed is cleared until
            ' the Finish click actually completes.
            If _currentStep = _selectedReportIndex Then
                cmdNext.Text = "&Finish"
                _isFinishAllowed = False
            End If
            Cursor.Current = Cursors.Default
            LockWindowUpdate(0)
        End If

    End Sub

    ''' ----------------------------------------------------------------
    ''' <summary>
    '''     Saves the task in the task database.
    ''' </summary>
    ''' <param name="strTaskName">Task Name</param>
    ''' <param name="IsStandardTask">Whether task is standard task.</param>
    Private Sub SaveTaskToDatabase(ByRef strTaskName As String, ByRef IsStandardTask As Boolean)
        ' Any runtime error jumps to errH, which marks the task as failed, logs it and still
        ' closes the connection through ExitSub.
        On Error GoTo errH
        Dim objConn As Object
        Dim objCmd As Object
        Dim strReportName As String
        objConn = Nothing
        objConn = CreateObject("ADODB.Connection")
        ' The second column of tblScheduleMain records the task kind as "Standard" or "Built-in".
        strReportName = IIf(IsStandardTask, "Standard", "Built-in")

        If OpenConnection(objConn, GObj_DataHandler.DbName("Schedule")) Then
            objCmd = CreateObject("ADODB.Command")
            objCmd.ActiveConnection = objConn
            objCmd.CommandText = "Insert Into tblScheduleMain Values (?, ?)"
            ' The parameters use ADO constants: 202 is adVarWChar, 1 is adParamInput and 255 is
            ' the maximum length. They bind in order to the two ? placeholders.
            objCmd.Parameters.Append(objCmd.CreateParameter("TaskName", 202, 1, 255, strTaskName))
            objCmd.Parameters.Append(objCmd.CreateParameter("ReportName", 202, 1, 255, strReportName))
            ' Option 128 is adExecuteNoRecords, so the insert returns no recordset.
            objCmd.Execute(, , 128)
            CloseConnection(objConn)
        Else
            ' A connection that fails to open counts as a task error without raising one, so the
            ' error handler is not reached.
            gTaskSettings.TaskError = True
        End If
ExitSub:
        CloseConnection(objConn)
        Exit Sub
errH:
        gTaskSettings.TaskError = True
        mGlob.WriteToLog(Err.Number, Err.Description, "frmArchiveExport", "SaveTaskInDB")
        Resume ExitSub
    End Sub

    ''' ----------------------------------------------------------------
    ''' <summary>
    '''     Fills and expands the tree view items.
    ''' </summary>
    ''' <param name="tvwTemp">TreeView to be expanded.</param>
    Private Sub PopulateReportTree(ByRef tvwTemp As Object)
        Dim i As Short
        Dim trv As System.Windows.Forms.TreeNode
        ' The tree is rebuilt from scratch. Its roots reuse the keys "Domains" and "Servers
        ' Reports" from tvwReports, and each child copies the Name and Text of a top-level node in
        ' tvwDomainReports or tvwServerReports.
        tvwTemp.Nodes.Clear()
        If _hasDomainReports Then
            trv = tvwTemp.Nodes.Add("Domains", "Domain Reports", "computers", "computers")
            For i = 0 To tvwDomainReports.Nodes.Count - 1
                trv.Nodes.Add(tvwDomainReports.Nodes.Item(i).Name, tvwDomainReports.Nodes.Item(i).Text, "report", "report")
            Next
            trv.Expand()
        End If

        If _hasServerReports Then
            trv = tvwTemp.Nodes.Add("Servers Reports", "Server Reports", "computer", "computer")
            For i = 0 To tvwServerReports.Nodes.Count - 1
                trv.Nodes.Add(tvwServerReports.Nodes.Item(i).Name, tvwServerReports.Nodes.Item(i).Text, "report", "report")
            Next
            trv.Expand()
        End If

        EnableTreeviewTooltips(tvwTemp)

        ' Selecting the first report under the first root and raising the click handler directly
        ' loads its criteria without the user clicking. It is skipped when there are no roots or
        ' the first root is empty.
        If tvwTemp.Nodes.Count > 0 Then
            If tvwTemp.Nodes(0).Nodes.Count > 0 Then
                tvwTemp.SelectedNode = tvwTemp.Nodes(0).FirstNode
                OnReportsTreeNodeClick(tvwCriteriaSettings, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwCriteriaSettings.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
        End If
    End Sub

    ''' ----------------------------------------------------------------
    ''' <summary>
    '''     Fit the report settings screen according to the configuration of the client's screen.
    ''' </summary>
    ''' <param name="rptSettings">Report Settings screen to be adjusted.</param>
    Private Sub SetGridColumnWidths(ByRef rptSettings As Object)
        Dim intMaxCol As Short
        Dim h As Short
        ' Every column gets the same width: the grid width split evenly, less 1 and less (15 ×
        ' Cols − 1). For example, Width 3000 with 4 columns gives 750 − 1 − 59 = 690.
        intMaxCol = rptSettings.Cols - 1
        For h = 0 To intMaxCol
            rptSettings.ColWidth(h) = (rptSettings.Width / rptSettings.Cols) - 1 - ((15 * rptSettings.Cols) - 1)                  'Set the Width of the columns
        Next h
    End Sub

    ''' ----------------------------------------------------------------
    ''' <summary>
    '''     Copies the report criteria data from the control to Criteria settings object.
    ''' </summary>
    ''' <param name="objCtrl">Report Settings screen to be adjusted.</param>
    Private Sub AddCheckedReportNodes(ByRef objCtrl As Object, ByRef NodTmp As TreeNode, ByRef IsProcessOnNodByName As Boolean)
        Dim strKey, strDispName As String
        Dim nodTemp As System.Windows.Forms.TreeNode
        ' Walks NodTmp and all of its following siblings. Unchecked nodes are skipped, and every
        ' checked one is added to objCtrl keyed by its Name.
        While (Not NodTmp Is Nothing)
            ' When the flag is set, the display text starts from the node Name instead of its
            ' Text. Either way it is passed through GetDisplayTabNameFromInternalTabName before
            ' display.
            If IsProcessOnNodByName Then
                strDispName = NodTmp.Name
                strKey = NodTmp.Name
            Else
                strDispName = NodTmp.Text
                strKey = NodTmp.Name
            End If
            If NodTmp.Checked Then
                nodTemp = Nothing
                strDispName = GetDisplayTabNameFromInternalTabName(strDispName)
                nodTemp = objCtrl.Nodes.add(strKey, strDispName, "report", "report")
            End If
            NodTmp = NodTmp.NextNode
        End While

    End Sub

    ''' ----------------------------------------------------------------
    ''' <summary>
    '''     Updates the permission report titles.
    ''' </summary>
    Private Sub UpdatePermissionTitles()
        ' The titles and both flags are reset first, so with no selected node all three titles
        ' stay empty and both flags stay False.
        txtPermissionsReportTitle0.Text = ""
        txtPermissionsReportTitle1.Text = ""
        txtPermissionsReportTitle2.Text = ""
        _includeUserGroupColumn = False
        _isPasswordSet = False
        Dim strParentName, strRepName As String, RepValue As Short
        Dim Nod As System.Windows.Forms.TreeNode

        Nod = tvwReports.SelectedNode
        If Not Nod Is Nothing Then
            strRepName = Nod.Text
            strParentName = Nod.Name
            ' The report number comes from the node Name with "Report" removed. For example,
            ' "Report215" gives 215, and CShort raises an error if what remains is not numeric.
            RepValue = CShort(Replace(strParentName, "Report", ""))
            _includeUserGroupColumn = False
            _isPasswordSet = False
            ' Numbers above 220 turn on the user/group column, and 201 through 219 turn on the
            ' password flag. Exactly 200 or 220 sets neither flag.
            If (RepValue > 220) And (RepValue) Then
                _includeUserGroupColumn = True
            ElseIf (RepValue > 200 And RepValue < 220) Then
                _isPasswordSet = True
            End If
            txtPermissionsReportTitle0.Text = Nod.Text
            txtPermissionsReportTitle1.Text = Nod.Text
            txtPermissionsReportTitle2.Text = Nod.Text
        End If
    End Sub

    ''' <summary>
    ''' With IsAllServerNode set, every category under "Servers Reports" is scanned. Otherwise
    ''' scanning starts at the first top-level node of tvwReports, unless _lastErrorMessage is
    ''' "Domains", in which case the list is only cleared.
    ''' </summary>
    Private Sub LoadServerReports(ByRef IsAllServerNode As Boolean)
        Dim mtnd As System.Windows.Forms.TreeNode = Nothing
        tvwServerReports.Nodes.Clear()
        If IsAllServerNode Then
            mtnd = tvwReports.Nodes("Servers Reports").FirstNode
        Else
            If _lastErrorMessage <> "Domains" Then mtnd = tvwReports.Nodes.Item(0)
        End If
        While Not mtnd Is Nothing
            ' Each category's children are scanned in turn. Checked children from all categories
            ' end up as a flat list in tvwServerReports.
            AddCheckedServerReports(tvwServerReports, mtnd.FirstNode, IsAllServerNode)
            mtnd = mtnd.NextNode
        End While


    End Sub
    ''' <summary>
    ''' Adds the checked siblings starting at tnd, using the same Name or Text rule as
    ''' AddCheckedReportNodes.
    ''' </summary>
    Private Sub AddCheckedServerReports(ByRef objCtr As Object, ByRef tnd As System.Windows.Forms.TreeNode, ByRef IsAllServerNode As Boolean)
        Dim strKey, strDispName As String
        Dim nodTemp As System.Windows.Forms.TreeNode
        While Not tnd Is Nothing
            If IsAllServerNode Then
                strDispName = tnd.Name
                strKey = tnd.Name
            Else
                strDispName = tnd.Text
                strKey = tnd.Name
            End If
            If tnd.Checked Then
                strDispName = GetDisplayTabNameFromInternalTabName(strDispName)
                nodTemp = objCtr.Nodes.Add(strKey, strDispName, "report", "report")
                ' Any added server report sets _isCategoryChanged, which step 3 of GoToNextStep
                ' uses to refresh the server grid.
                _isCategoryChanged = True
            End If
            tnd = tnd.NextNode
        End While

        EnableTreeviewTooltips(objCtr)
        ' After each call the first server report is selected and its click handler raised. When
        ' several categories are scanned this repeats once per category, with the first node as
        ' the final selection.
        If objCtr.Nodes.Count > 0 Then
            objCtr.SelectedNode = objCtr.Nodes(0)
            OnServerTreeNodeClick(tvwServerReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwServerReports.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
    End Sub


    Private Sub ResetStateOnClose(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Errors while releasing state are ignored so that every remaining reset line still runs.
        On Error Resume Next
        _scheduleInfo = Nothing
        _currentCriteria = Nothing
        _availableItems = Nothing
        _mailSettingsForm = Nothing
        ' The mail fields are cleared at close so that the next use of this form does not inherit
        ' the previous task's mail settings.
        strfromaddress = String.Empty
        strmailbody = String.Empty
        strmailserver = String.Empty
        strmailsubject = String.Empty

        Me.ClearCollection(_folderCollection)
        Me.ClearCollection(_accountCollection)

    End Sub
    ''' <summary>
    ''' Removes items from position 1 because VB Collection indexes start at 1, repeating until the
    ''' count reaches 0. A Nothing collection is ignored.
    ''' </summary>
    Private Sub ClearCollection(ByRef colCtrls As Collection)
        If colCtrls Is Nothing Then Exit Sub
        Do While colCtrls.Count > 0
            colCtrls.Remove(1)
        Loop
        ' Because the parameter is ByRef, this also sets the caller's field to Nothing.
        colCtrls = Nothing
    End Sub

#End Region

    Private Sub OnMonthlyOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptDay.CheckedChanged
        ' The schedule summary and the month-option controls are updated only while _isCancelled
        ' is True and this option has just become checked.
        If _isCancelled Then
            ' Choosing a fixed day of the month disables and greys out the day and week combo
            ' boxes and enables the day-number control.
            If eventSender.Checked Then
                Me.BuildScheduleSummary()
                cboday.Enabled = False
                cboday.BackColor = System.Drawing.SystemColors.Control
                WeekComboBox.Enabled = False
                WeekComboBox.BackColor = System.Drawing.SystemColors.Control
                UDMonthDay.Enabled = True
            End If
        End If
    End Sub
    Private Sub OnReportTypeChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optReportType1.CheckedChanged, optReportType0.CheckedChanged
        Dim Index As Short
        If eventSender.Checked Then
            ' TabIndex tells the two radio buttons apart: 82 is the standard report type and 84
            ' the other type.
            Index = eventSender.TabIndex
            If Index = 82 Then
                ' optReportType0.Tag remembers the caption of the last chosen type. The trees are
                ' cleared and _allowBack reset only when the choice really changes, which forces
                ' step 1 to reload its categories.
                If optReportType0.Tag <> optReportType0.Text Then
                    optReportType0.Tag = optReportType0.Text
                    _isStandardReport = (Index = 82)
                    tvwDomainReports.Nodes.Clear()
                    tvwServerReports.Nodes.Clear()
                    _allowBack = False
                End If
            ElseIf Index = 84 Then
                If optReportType0.Tag <> optReportType1.Text Then
                    optReportType0.Tag = optReportType1.Text
                    ' In this branch Index is 84, so the comparison sets _isStandardReport to
                    ' False.
                    _isStandardReport = (Index = 82)
                    tvwDomainReports.Nodes.Clear()
                    tvwServerReports.Nodes.Clear()
                    _allowBack = False
                End If
            End If

            cmdNext.Enabled = True
            ' This sets an initial step count of 6 for type 82 and 7 for type 84. GoToNextStep
            ' overwrites it in step 2 once the selected reports are known.
            _selectedReportIndex = IIf(Index = 82, CShort(6), CShort(7))
        End If
    End Sub

    ''' ----------------------------------------------------------------
    ''' <summary>
    '''     Loads the report categories for domains and servers.
    ''' </summary>
    Private Sub LoadReportCategories()
        ' The two roots are keyed "Domains" and "Servers Reports". The wizard's other methods look
        ' nodes up by these exact keys.
        tvwReports.Nodes.Clear()
        Dim nd As System.Windows.Forms.TreeNode = tvwReports.Nodes.Add("Domains", "Domain Reports")
        ' The third argument tells LoadCategoriesEx to load domain categories (True) or server
        ' categories (False) under the given root.
        LoadCategoriesEx(tvwReports, nd, True)
        nd = tvwReports.Nodes.Add("Servers Reports", "Server Reports")
        LoadCategoriesEx(tvwReports, nd, False)

        tvwReports.ExpandAll()  ' expanded Tree as default
        tvwReports.Nodes.Item(0).EnsureVisible()
        ' The first root is selected by default, so SelectedNode is never Nothing right after
        ' loading.
        tvwReports.SelectedNode = tvwReports.Nodes.Item(0)
    End Sub

End Class
End Namespace
