' Handles part of the scheduled archive/export form: it rebuilds the domain report tree from the
' main report tree, imports UNC folder paths from a text file under a progress dialog, sends
' clicks in the summary grid to the host-selection dialog, rebuilds the schedule summary when
' schedule controls change, and collects mail settings and recipient addresses. For an import,
' OnImportFolderListClick stores the chosen file in _currentFolderPath and opens a
' ProgressDialogController with this form as its data collector. Prepare reads both of those
' fields, runs ImportUNCFolderPathListFromFile and closes the dialog. Mail settings are kept in
' the strmail* fields, which SetInitialEmailSettings seeds and _mailSettingsForm edits, and the
' recipient list is the text of _rtbDescription.
Imports NTFSManagerCommon
Imports NTFSMANAGER

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form
#Region "Global Variables"

#End Region
#Region "Build Tree from Selected Report"
    ''' <summary>
    ''' Fills tvwDomainReports from the "Domains" branch of tvwReports by passing one start node per
    ''' step to AddCheckedReportNodes. In child mode it walks every child of "Domains" and passes
    ''' each child's first node. Otherwise it passes the first child of the "Domains" root itself,
    ''' and only when _lastErrorMessage equals "Domains". If no node is found, the target tree stays
    ''' empty.
    ''' </summary>
    Private Sub PopulateDomainReports(ByRef BlnIsForChildEnumeration As Boolean)
        Dim objview As System.Windows.Forms.TreeNode

        ' Cleared first so repeated calls rebuild the tree instead of appending duplicate nodes.
        tvwDomainReports.Nodes.Clear()
        objview = Nothing
        If BlnIsForChildEnumeration = True Then

            objview = tvwReports.Nodes("Domains").FirstNode
        Else
            If _lastErrorMessage = "Domains" Then
                objview = tvwReports.Nodes("Domains")
            End If
        End If
        If BlnIsForChildEnumeration Then
            ' Moves across the siblings under "Domains", so a domain with no children passes
            ' Nothing as its first node.
            Do Until objview Is Nothing
                AddCheckedReportNodes(tvwDomainReports, objview.FirstNode, BlnIsForChildEnumeration)
                objview = objview.NextNode
            Loop
        Else
            ' Stops at the first sibling whose name is not "Domains", so normally only the
            ' "Domains" root is processed.
            Do While (Not (objview Is Nothing) AndAlso objview.Name = "Domains")
                AddCheckedReportNodes(tvwDomainReports, objview.FirstNode, BlnIsForChildEnumeration)
                objview = objview.NextNode
                If objview Is Nothing Then Exit Do
            Loop
        End If
        EnableTreeviewTooltips(Me.tvwDomainReports)
        If tvwDomainReports.Nodes.Count > 0 Then
            tvwDomainReports.SelectedNode = tvwDomainReports.Nodes(0)
            ' Selects the first node and calls the click handler with dummy mouse arguments, so
            ' anything tied to the selection is filled without a real click.
            OnDomainTreeNodeClick(tvwDomainReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwDomainReports.SelectedNode, MouseButtons.None, 0, 0, 0))
        End If
    End Sub


#End Region
#Region "Import Folder List"
    ''' <summary>
    ''' Asks for a text file with one UNC folder path per entry and runs the import inside a modal
    ''' progress dialog.
    ''' </summary>
    Private Sub OnImportFolderListClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click

        On Error GoTo EventErrHandler

        My.Forms.MainForm.dlgOpen.FileName = ""
        My.Forms.MainForm.dlgOpen.Filter = "Text Documents (*.txt)|*.txt"
        _currentFolderPath = Nothing

        If My.Forms.MainForm.dlgOpen.ShowDialog = Windows.Forms.DialogResult.OK Then
            _currentFolderPath = My.Forms.MainForm.dlgOpen.FileName
        End If

        ' The field holds the file chosen this time and stays Nothing when the dialog is cancelled.
        If Not IsNothing(_currentFolderPath) Then
            ' This form is set as the dialog's data collector, and Prepare uses the same
            ' mobjProcessingDialog instance to report progress and close it.
            mobjProcessingDialog = New ProgressDialogController
            mobjProcessingDialog.DialogCaption = "Importing..."
            mobjProcessingDialog.DataCollectorObject = Me
            mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialogForm
            mobjProcessingDialog.ShowDialog()
        End If
        Exit Sub
' Errors are only logged, so a failure here closes the handler silently.
EventErrHandler:
        WriteToLog(Err.Number, Err.Description, "frmArchiveExport", "cmdImportFolderUNCPathFromFile_Click")
    End Sub
    ''' <summary>
    ''' Runs the import for the file saved in _currentFolderPath and then reports the result. The
    ''' cancel button is hidden, so the import runs to the end. If no progress dialog exists,
    ''' blnData stays False and the failure message is shown.
    ''' </summary>
    Public Sub Prepare()

        Dim blnData As Boolean

        If Not (mobjProcessingDialog Is Nothing) Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _currentFolderPath & """. Please wait...")
            blnData = ImportUNCFolderPathListFromFile(_currentFolderPath)
            mobjProcessingDialog.CloseDialog()
        End If

        ' Control states are refreshed whether or not any path was added.
        UpdateControlStates()

        If blnData Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Manager")
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
        End If
    End Sub
    ''' <summary>
    ''' Reads entries with legacy VB file I/O, where Input splits on commas as well as line breaks,
    ''' so a line holding commas gives several entries. Each entry is trimmed and loses one trailing
    ''' backslash, for example "\\srv\share\" becomes "\\srv\share". Entries that pass
    ''' IsValidUNCPath are added to lvwFolders and checked. Returns True when at least one entry was
    ''' added. An error logs, returns False and jumps to the cleanup, but items already added stay
    ''' in the list.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        Dim blnImported As Boolean
        Dim sFileNumber As Short
        On Error GoTo EventErrHandler

        Dim sTempFolderName As String = ""

        If Not ISEmpty(strFilePathName) Then
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' FreeFile gives an unused file number, and its nonzero value later tells the cleanup
            ' to close the file.
            sFileNumber = FreeFile
            FileOpen((sFileNumber), (strFilePathName), OpenMode.Input)

            Do While Not EOF(sFileNumber)
                Input(sFileNumber, sTempFolderName)
                sTempFolderName = Trim(sTempFolderName)
                ' Only one trailing backslash is removed, so "\\srv\share\\" keeps one.
                If Microsoft.VisualBasic.Right(sTempFolderName, 1) = "\" Then
                    sTempFolderName = Mid(sTempFolderName, 1, Len(sTempFolderName) - 1)
                End If
                If IsValidUNCPath(sTempFolderName) Then
                    If Not (mobjProcessingDialog Is Nothing) Then
                        mobjProcessingDialog.SetReportItemDescription(sTempFolderName)
                    End If
                    Dim ComputerName As String = String.Empty
                    Dim sTempDomainName As String = String.Empty
                    Dim sDomainName As String = String.Empty
                    GetComputerNameFromUncPath(sTempFolderName, ComputerName)
                    ' Resolves the host's domain names, with this form's window handle passed for
                    ' any UI the lookup shows.
                    GetComputerDomainName(ComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, sTempDomainName, sDomainName, Nothing)
                    ' Both names must be non-empty to build a tag. For example, "X" and "Y" give
                    ' "DX\Y". Otherwise the folder is added with an empty tag.
                    If Not ISEmpty(sTempDomainName) And Not ISEmpty(sDomainName) Then
                        Dim sTempPath As String = String.Empty
                        sTempPath = "D" & sTempDomainName & "\" & sDomainName
                        AddFolderItem(lvwFolders, sTempFolderName, _folderCollection, sTempPath)
                    Else
                        AddFolderItem(lvwFolders, sTempFolderName, _folderCollection, "")
                    End If
                    ' The list item is looked up by the lower-cased path, so this depends on
                    ' AddFolderItem keying items that way.
                    lvwFolders.Items(LCase(sTempFolderName)).Checked = True
                    blnImported = True
                End If
            Loop
        End If
CleanUp:
        ' A zero file number means FreeFile was never reached, for example when the path was
        ' empty, so there is nothing to close.
        If sFileNumber Then
            FileClose(sFileNumber)
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
        ImportUNCFolderPathListFromFile = blnImported
        Exit Function
EventErrHandler:
        WriteToLog(Err.Number, Err.Description, "frmArchiveExport", "ImportUNCFolderPathListFromFile")
        blnImported = False
        ' Resume goes back through the cleanup so the file is closed and the cursor is reset on
        ' the error path as well.
        Resume CleanUp
    End Function
#End Region
#Region "Clear Selected Days in Scheduled Task UI"
    ''' <summary>
    ''' Unchecks all seven day checkboxes, numbered 0 to 6.
    ''' </summary>
    Private Sub ClearDayCheckboxes()
        chkday0.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday1.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday2.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday3.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday4.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday5.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday6.CheckState = System.Windows.Forms.CheckState.Unchecked
    End Sub
#End Region
#Region "Grid Event"

    ''' <summary>
    ''' Acts only when the grid cursor is a hand, which OnSummaryCellMouseMove sets over column 1 of
    ''' data rows and over column 2 when _hasReports and _includeUserGroupColumn are both set. It
    ''' fills the host-selection form's public fields and shows it modally.
    ''' </summary>
    Private Sub OnSummaryCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdSummary.CellContentClick

        Dim strReportName As String
        If grdSummary.Cursor = Cursors.Hand Then
            If _isStandardReport = False Then
                ' Non-standard reports build the ID from the row tag, for example tag 12 gives
                ' "Report12". Standard reports map the display name in column 0 to its internal
                ' tab name.
                strReportName = "Report" & grdSummary.CurrentRow.Tag
            Else
                strReportName = CType(grdSummary.CurrentRow.Cells(0).Value, String)
                strReportName = GetInternalTabNameFromDisplayTabName(strReportName)
            End If
            My.Forms.ReportHostsForm.gstrReportID = strReportName
            My.Forms.ReportHostsForm.gblnIsForSchdule = True
            My.Forms.ReportHostsForm.gTaskType = IIf(_isStandardReport = True, TaskType2.TaskTypeStandard, TaskType2.TaskTypeBuiltin)
            My.Forms.ReportHostsForm.gstrReportTitle = grdSummary.CurrentRow.Cells(0).Value
            My.Forms.ReportHostsForm.gstrTaskName = Trim(TxtTaskName.Text)

            ' With no reports the default host selection is used. With the user/group column,
            ' column 1 selects users and groups and column 2 selects shared folders. Otherwise a
            ' set password selects shared folders, and if none of these apply the action is left
            ' unchanged.
            If _hasReports = False Then
                My.Forms.ReportHostsForm.gCurrentAction = SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection
            Else
                If _includeUserGroupColumn Then
                    If e.ColumnIndex = 1 Then
                        My.Forms.ReportHostsForm.gCurrentAction = SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection
                    ElseIf e.ColumnIndex = 2 Then
                        My.Forms.ReportHostsForm.gCurrentAction = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
                    End If
                ElseIf _isPasswordSet Then
                    My.Forms.ReportHostsForm.gCurrentAction = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
                End If
            End If
            My.Forms.ReportHostsForm.ShowDialog()
            ' Assigning Nothing to the My.Forms default instance disposes it, so the next access
            ' starts a new form with empty fields.
            My.Forms.ReportHostsForm = Nothing
        End If
    End Sub

    Private Sub OnSummaryCellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdSummary.CellMouseMove
        On Error Resume Next
        Dim objGraphics As System.Drawing.Graphics
        objGraphics = grdSummary.CreateGraphics()
        With grdSummary
            ' Row index -1 is the header row, which never shows the hand cursor.
            If e.ColumnIndex = 1 And e.RowIndex <> (-1) Then
                ' ONLY IN HOST COLUMN
                .Cursor = Cursors.Hand
            ElseIf e.ColumnIndex = 2 And e.RowIndex <> (-1) Then
                .Cursor = Cursors.Default
                If _hasReports = True Then
                    If _includeUserGroupColumn Then
                        .Cursor = Cursors.Hand
                    End If
                End If
            Else
                .Cursor = Cursors.Default
            End If
        End With
        objGraphics.Dispose()
    End Sub
    ''' <summary>
    ''' Opens the TempScheduleInfo database through ADO and reads tblScheduledReports forward-only
    ''' and read-only. Only the first row's "Report Name" is checked, because the loop exits after
    ''' one pass. For example, "Report16" returns "Shares and Resources". It returns an empty string
    ''' for an unlisted name, for no rows or for a failed connection, and On Error Resume Next lets
    ''' any error continue to the end.
    ''' </summary>
    Private Function DetermineReportCategory() As String
        On Error Resume Next
        Dim objConnection
        DetermineReportCategory = ""
        objConnection = Nothing
        objConnection = CreateObject("ADODB.Connection")
        If OpenConnection(objConnection, GObj_DataHandler.DbName("TempScheduleInfo")) = True Then
            Dim objRecordset = Nothing
            objRecordset = CreateObject("ADODB.Recordset")
            If OpenRecordSet(objRecordset, "Select * from tblScheduledReports", objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) = True Then
                Do Until objRecordset.EOF
                    Select Case objRecordset("Report Name").Value
                        Case "Report222", "Report211", "Report223", "Report212", "Report213", "Report214", "Report215", "Report224", "Report225"
                            DetermineReportCategory = "Permissions"
                        Case "Report16", "Report17", "Report302", "Report303", "Report304", "Report305"
                            DetermineReportCategory = "Shares and Resources"
                        Case "Report8", "Report9", "Report10", "Report11", "Report12", "Report13", "Report114", "Report15", "Report301", "Report308", "Report318"
                            DetermineReportCategory = "Users and Groups"
                        Case "Report1", "Report2", "Report3", "Report4", "Report5", "Report6", "Report7"
                            DetermineReportCategory = "Domains"
                        Case Else
                            DetermineReportCategory = ""
                    End Select
                    Exit Do
                Loop
                CloseRecordset(objRecordset, True)
            End If
            CloseConnection(objConnection)
        End If
    End Function

#End Region
    ''' <summary>
    ''' Each of these value-change handlers rebuilds the schedule summary, so its text follows the
    ''' current control values.
    ''' </summary>
    Private Sub OnSchedulePeriodChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpStartTime.ValueChanged
        BuildScheduleSummary()
    End Sub
    Private Sub OnScheduleTimeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WeekIntervalUpDown.ValueChanged
        BuildScheduleSummary()
    End Sub
    Private Sub OnScheduleDayChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UDMonthDay.ValueChanged
        BuildScheduleSummary()
    End Sub
    Private Sub OnScheduleNameChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UDDay.ValueChanged
        BuildScheduleSummary()
    End Sub
    Private Sub OnScheduleModeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UDMin.ValueChanged
        BuildScheduleSummary()
    End Sub
    Private Sub OnSummaryPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles fraScheduleSettings.Paint

    End Sub
    Private Sub tvwDomainReports_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwDomainReports.AfterSelect

    End Sub

    ''' <summary>
    ''' Creates a directory helper with the error log path from CurrentPath and passes the recipient
    ''' box to GetDisplayNames. Failures are logged and not shown.
    ''' </summary>
    Private Sub LookupDisplayNames(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdRunAudit.Click
        Dim objactivedl As Pelvera.DirectoryServices.ActiveDirectory
        Try
            objactivedl = New Pelvera.DirectoryServices.ActiveDirectory("NTFS Security Manager", "NTFSSecurityManager", CurrentPath("NTFSSecurityManagerErrorLog.Log", True))

            objactivedl.GetDisplayNames(_rtbDescription)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "cmdCheckName_Click()")
        Finally
            objactivedl = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Splits the semicolon-separated names and resolves each one to an e-mail address. For
    ''' example, "A;;B;A" looks up A, B and A and skips the empty part. Entries are not trimmed, so
    ''' " B" is looked up as written. Empty results are dropped, and an address already in the list
    ''' is not added again. On an exception, the addresses collected so far are returned.
    ''' </summary>
    Public Function GetEmailAddress(ByVal displayname As String) As List(Of String)
        Dim emaildls As New List(Of String)
        Dim splitCharacterSemicolon As String = ";"
        'Item 1;item 2;...;item n

        Try

            Dim activedl As New Pelvera.DirectoryServices.ActiveDirectory("NTFS Security Manager", "NTFSSecurityManager", CurrentPath("NTFSSecurityManagerErrorLog.Log", True))
            Dim list() As String = displayname.Split(CType(splitCharacterSemicolon, Char))
            For Each item As String In list
                If String.IsNullOrEmpty(item) = False Then
                    Dim strEmailID As String = String.Empty
                    activedl.GetEMailAddressForADObjects(item, strEmailID)
                    If String.IsNullOrEmpty(strEmailID) = False Then
                        If emaildls.Contains(strEmailID) = False Then
                            emaildls.Add(strEmailID)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "GetEmailAddress")
        End Try
        Return emaildls
    End Function

    Private Sub OnAdditionalSettingsClick(ByVal sender As System.Object, ByVal e As EventArgs) Handles _cmdClearSelection.Click
        Try
            Dim dCurrentMode As DialogResult
            ' When editing an existing task, the dialog is always loaded from the stored strmail*
            ' fields.
            If gTaskSettings.Mode <> "Create" Then
                _mailSettingsForm.SmtpServerTextBox.Text = strmailserver
                _mailSettingsForm.FromTextBox.Text = strfromaddress
                _mailSettingsForm.SubjectTextBox.Text = strmailsubject
                _mailSettingsForm.MailBodyBox.Text = strmailbody
                _mailSettingsForm.ToTextBox.Text = _rtbDescription.Text.Trim
                dCurrentMode = _mailSettingsForm.ShowDialog
                If dCurrentMode = Windows.Forms.DialogResult.OK Then
                    strmailbody = _mailSettingsForm.MailBodyBox.Text
                    strmailsubject = _mailSettingsForm.SubjectTextBox.Text
                    strfromaddress = _mailSettingsForm.FromTextBox.Text
                    strmailserver = _mailSettingsForm.SmtpServerTextBox.Text
                    _rtbDescription.Text = _mailSettingsForm.ToTextBox.Text.Trim
                End If
            Else
                ' In Create mode the dialog keeps its current text unless the server or sender is
                ' empty. In that case GetPreviousSettings fills them, and if either is still empty
                ' all four fields are reset from the stored values.
                If _mailSettingsForm.SmtpServerTextBox.Text = "" Or _mailSettingsForm.FromTextBox.Text = "" Then
                    GetPreviousSettings(_mailSettingsForm.SmtpServerTextBox.Text, _mailSettingsForm.FromTextBox.Text)
                End If
                If _mailSettingsForm.SmtpServerTextBox.Text = "" Or _mailSettingsForm.FromTextBox.Text = "" Then
                    _mailSettingsForm.MailBodyBox.Text = strmailbody
                    _mailSettingsForm.SubjectTextBox.Text = strmailsubject
                    _mailSettingsForm.FromTextBox.Text = strfromaddress
                    _mailSettingsForm.SmtpServerTextBox.Text = strmailserver
                End If
                _mailSettingsForm.ToTextBox.Text = _rtbDescription.Text.Trim
                dCurrentMode = _mailSettingsForm.ShowDialog
                ' Only OK copies the dialog values back to the fields and the recipient box, so
                ' Cancel leaves the stored settings as they were.
                If dCurrentMode = Windows.Forms.DialogResult.OK Then
                    strmailbody = _mailSettingsForm.MailBodyBox.Text
                    strmailsubject = _mailSettingsForm.SubjectTextBox.Text
                    strfromaddress = _mailSettingsForm.FromTextBox.Text
                    strmailserver = _mailSettingsForm.SmtpServerTextBox.Text
                    _rtbDescription.Text = _mailSettingsForm.ToTextBox.Text.Trim
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "cmdAdditionalSettings_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the seven e-mail controls to match the checkbox. It uses the same set as
    ''' EmailControls.
    ''' </summary>
    Private Sub OnEmailCheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _chkHideSystem.CheckStateChanged
        Try
            Dim flag As Boolean
            If _chkHideSystem.Checked = True Then
                flag = True
            Else
                flag = False
            End If
            _lblServerFilter.Enabled = flag
            _rtbDescription.Enabled = flag
            _cboDomainFilter.Enabled = flag
            _lblDomainFilter.Enabled = flag
            _cmdClearSelection.Enabled = flag
            _cmdRunAudit.Enabled = flag
            _chkIncludeInherited.Enabled = flag

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "chkemail_CheckStateChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Enables or disables the same e-mail controls as the checkbox handler, for use by other code.
    ''' </summary>
    Public Sub EmailControls(ByVal blnenable As Boolean)
        Try
            _lblServerFilter.Enabled = blnenable
            _rtbDescription.Enabled = blnenable
            _cboDomainFilter.Enabled = blnenable
            _lblDomainFilter.Enabled = blnenable
            _cmdClearSelection.Enabled = blnenable
            _cmdRunAudit.Enabled = blnenable
            _chkIncludeInherited.Enabled = blnenable
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "EmailControls")
        End Try
    End Sub
    ''' <summary>
    ''' Loads the server and sender from GetPreviousSettings and sets the default subject and body
    ''' used when the settings dialog is first filled.
    ''' </summary>
    Public Sub SetInitialEmailSettings()
        Try
            GetPreviousSettings(strmailserver, strfromaddress)
            strmailsubject = "Reports generated by NTFS Security Auditor"
            strmailbody = "Please find the attached report generated by NTFS Security Auditor"

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "SetInitialEmailSettings")
        End Try
    End Sub

    ''' <summary>
    ''' Hides the recipient box's tooltip when the box gets focus, so the tooltip does not cover the
    ''' text being typed.
    ''' </summary>
    Private Sub HideEmailTooltip(ByVal sender As Object, ByVal e As EventArgs) Handles _rtbDescription.GotFocus
        If ToolTip1.Active Then
            ToolTip1.Hide(_rtbDescription)
        End If
    End Sub
End Class
End Namespace
