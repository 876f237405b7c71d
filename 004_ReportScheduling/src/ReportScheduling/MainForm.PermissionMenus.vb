' Handles the main window's permission menu commands. Modifier and history windows open as
' non-modal MDI children, while template, copy and central access policy dialogs open modally. The
' copy, apply-policy and revoke-policy handlers share one flow: build a PermissionManagerinfo and
' mark it cancelled, then pass it to the dialog. Only if the dialog leaves it uncancelled do they
' reset its error state, run PermissionAnalyser.Collect with an operation key, and write the log,
' task status and report entries from that same object. Every handler catches exceptions and
' writes them to the log with a handler label instead of showing them.
Imports System.ComponentModel

Imports System.Management

Imports System.Security.AccessControl
Imports System.Security

Imports NTFSManagerCommon.mGlob

Imports NTFSMANAGER

Imports NTFSManagerCommon
Imports NTFSManagerAnalyser

Namespace ReportScheduling

Partial Friend Class MainForm
    Inherits Form

#Region "Declarations"

    '---------Flag for Checking License-----------
#End Region

    ''' <summary>
    ''' Opens the permissions modifier as a non-modal MDI child of this form. The local reference
    ''' can be dropped right after Show because the open child form is kept by the MDI parent, not
    ''' by this variable.
    ''' </summary>
    Private Sub OnPermissionModifierClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ModifyPermissions.Click
        Dim myPermissionsModifier As frmPermissionsModifier = Nothing
        Dim objDialogSelection As DialogResult = New DialogResult

        Try

            myPermissionsModifier = New frmPermissionsModifier
            myPermissionsModifier.MdiParent = Me
            myPermissionsModifier.Show()

            myPermissionsModifier = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "PermissionModifierToolStripMenuItem-click")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the saved templates dialog modally, sharing a fresh PermissionManagerinfo with it
    ''' through MObjReportInfo. If the dialog returns OK or Yes, the same object is marked as a
    ''' permission search report.
    ''' </summary>
    Private Sub OnSavedRevokePermissionClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SavedTemplates.Click

        Dim objDialogSelection As DialogResult = New DialogResult
        Dim myPermissionsTemplate As frmPermissionsTemplate = Nothing
        Dim infoobject As New PermissionManagerinfo

        Try
            myPermissionsTemplate = New frmPermissionsTemplate
            myPermissionsTemplate.MObjReportInfo = infoobject
            objDialogSelection = myPermissionsTemplate.ShowDialog()
            myPermissionsTemplate = Nothing
            ' Or evaluates both sides, but both are plain comparisons, so the result is the same
            ' as OrElse: either OK or Yes counts as acceptance.
            If objDialogSelection = Windows.Forms.DialogResult.OK Or objDialogSelection = Windows.Forms.DialogResult.Yes Then

                Dim PowerSearchobject As frmPowerSearchReports = Nothing

                infoobject.ReportCategory = "Permission Manager"
                infoobject.IspermissionReport = True
                infoobject.IsSearchReport = True

                ' The global search-report flag in mGlob is set alongside the per-object flag, so
                ' other code that reads mGlob sees the same state.
                mGlob.IsSearchReport = True
                infoobject = Nothing
                PowerSearchobject = Nothing
            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SeavedRevokePermissionToolStripMenuItem-click")
        End Try

    End Sub

    ''' <summary>
    ''' Runs the copy-permissions wizard. In evaluation mode it first checks how many copy tasks
    ''' have already been recorded.
    ''' </summary>
    Private Sub OnCopyPermissionsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyPermissions.Click
        'For Evaluation Period.....
        Dim Infoobject As PermissionManagerinfo = Nothing
        Dim myCopypermissions As FrmCopyPermissionsWizard = Nothing
        Dim myPermissionAnalyser As PermissionAnalyser = Nothing
        Try
            'For Evaluation Period.....
            Select Case ADConnectionManager.BackEndDatabase
                Case mGlob.DatabaseOption.MDB
                    StartupHelpers.GObj_DataHandler.CheckDb("ViewReport")
                Case mGlob.DatabaseOption.SQL
                    StartupHelpers.GObj_DataHandler.CheckSQLDBTables("ViewReport")
            End Select
            ' The _isAutoHidden field is reused here as the evaluation switch. It is True only
            ' when the global evaluation type is the evaluation value, and only then is the quota
            ' enforced.
            If gVssEvalType = VSSEvalType.VssEvalTypeEval Then
                _isAutoHidden = True
            Else
                _isAutoHidden = False
            End If
            If _isAutoHidden Then
                ' HasCopyQuotaRemaining returns False both when 10 or more copy tasks are recorded
                ' and when the store cannot be opened or queried. Either case stops the handler
                ' here with the message.
                If Not HasCopyQuotaRemaining() Then
                    MsgBox("This Evaluation version allows you to perform up to a maximum of 10 copy operations during the Evaluation period.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            End If
            'For Evaluation Period.....

            'Wizards.....
            Infoobject = New PermissionManagerinfo

            ' sender is typed Object, so Tag is read late-bound. Only a sender tagged "Copy
            ' Permissions" gets a category and a wizard instance.
            If sender.Tag = "Copy Permissions" Then
                Infoobject.ReportCategory = "Copy Permissions"
                Infoobject.IspermissionReport = True
                Infoobject.IsSearchReport = True
                mGlob.IsSearchReport = True
                myCopypermissions = New FrmCopyPermissionsWizard
            Else
                Infoobject = Nothing
            End If
            ' The flag is preset to True, so the check below treats the run as confirmed only if
            ' the wizard has set it to False on the shared info object while it was open.
            Infoobject.IsDialogCancelled = True
            myCopypermissions.ManagerSelectionInfoObject = Infoobject
            myCopypermissions.IsInputFromActionPane = False
            myCopypermissions.ShowDialog()

            If Not Infoobject.IsDialogCancelled Then

                ' Status and error list are reset just before Collect, so TaskStatusReport and the
                ' report entries reflect only what this run recorded.
                Infoobject.IsErrorFreeStatus = True
                Infoobject.ErrorDescription.Clear()

                myPermissionAnalyser = New PermissionAnalyser

                myPermissionAnalyser.BRSelectionInfoObject = Infoobject
                ' The analyser reads all its inputs from the info object assigned just above.
                ' "CopyRules" selects the copy operation.
                myPermissionAnalyser.Collect("CopyRules")

                ' The log, the status report and both DomainTreeHelpers calls read the same
                ' source, target and option fields after Collect. They must stay after it to see
                ' its error status.
                Copypermissionlognew("<Copy permissions>", Infoobject.SourceFolderList, Infoobject.TargetFolderList, Infoobject.CopyPermission, Infoobject.SearchReportName, Infoobject.SelectedOptions)
                TaskStatusReport(Infoobject.IsErrorFreeStatus, Infoobject.ErrorDescription)

                DomainTreeHelpers.AddCopyPermisssionReport("<Copy Permissions>", Infoobject.SourceFolderList, Infoobject.TargetFolderList, Infoobject.CopyPermission, Infoobject.SearchReportName, Infoobject.SelectedOptions, Infoobject.IsErrorFreeStatus, Infoobject.ErrorDescription)
                DomainTreeHelpers.LoadAppliedCopypermissionsDetail("<Copy permissions Report>", Infoobject.SourceFolderList, Infoobject.TargetFolderList, Infoobject.CopyPermission, Infoobject.SearchReportName)
                myPermissionAnalyser = Nothing

            End If
            Infoobject = Nothing
            ' The wizard is closed only after its results have been read from the info object.
            myCopypermissions.Close()
            myCopypermissions = Nothing

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CopyPermissionToolStripMenuItem-click")
        End Try

    End Sub

    Private Sub OnNoOpClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Counts rows in tblViewReport whose TaskName starts with '&lt;Copy Permissions&gt;' and
    ''' returns True only when fewer than 10 exist. Because of On Error Resume Next, a failing ADO
    ''' call does not throw; a failed connection or query leaves the initial False as the result.
    ''' </summary>
    Private Function HasCopyQuotaRemaining() As Boolean
        On Error Resume Next

        Dim dbViewrpt As Object
        Dim rst As Object
        Dim ViewReportCount As Integer
        Dim strSql As String
        Dim bIsDbConnected As Boolean
        Dim blnIsRecordResult As Boolean
        Dim strTableResName As String
        HasCopyQuotaRemaining = False

        bIsDbConnected = False
        dbViewrpt = Nothing
        rst = Nothing
        strTableResName = String.Empty
        ViewReportCount = 0

        ' The MDB back end creates a late-bound ADO connection to the ViewReport file. The SQL
        ' back end gets its connection from OpenDBConnectionEx and also fetches the table-name
        ' prefix used in the query below.
        Select Case ADConnectionManager.BackEndDatabase
            Case mGlob.DatabaseOption.MDB
                dbViewrpt = CreateObject("ADODB.Connection")
                bIsDbConnected = mGlob.OpenConnection(dbViewrpt, StartupHelpers.GObj_DataHandler.DbName("ViewReport"))
            Case mGlob.DatabaseOption.SQL
                bIsDbConnected = mGlob.OpenDBConnectionEx(dbViewrpt, StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"))
                strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("ViewReport")
        End Select

        If bIsDbConnected Then
            Select Case ADConnectionManager.BackEndDatabase
                Case mGlob.DatabaseOption.MDB
                    rst = CreateObject("ADODB.Recordset")
                    strSql = "Select * from [tblViewReport] Where TaskName like '<Copy Permissions>%' ORDER BY Date"
                    blnIsRecordResult = mGlob.OpenRecordSet(rst, strSql, dbViewrpt, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                Case mGlob.DatabaseOption.SQL
                    ' On SQL the table name is the prefix from GetTableResName placed directly
                    ' before tblViewReport inside the brackets.
                    strSql = "Select * from [" & strTableResName & "tblViewReport] Where TaskName like '<Copy Permissions>%' ORDER BY Date"
                    blnIsRecordResult = mGlob.OpenRecordsetEx(dbViewrpt, rst, strSql)
            End Select

            If blnIsRecordResult Then

                ' Trace: with 0 matching rows the loop is skipped and the result is True. With 9
                ' rows the counter reaches 9, every value stays below 10, and EOF ends the loop
                ' with True. With 10 or more rows the counter hits 10 on the tenth row and False
                ' is returned.
                While Not rst.EOF
                    ViewReportCount = ViewReportCount + 1
                    If ViewReportCount < 10 Then
                        rst.MoveNext()
                    Else
                        Return False
                    End If
                End While

                Return True
            Else
                ' When the query did not open, the recordset is closed with the helper that
                ' matches the back end before the connection is closed below.
                Select Case ADConnectionManager.BackEndDatabase
                    Case mGlob.DatabaseOption.MDB
                        Call mGlob.CloseRecordset(rst, True)
                    Case Else
                        Call mGlob.CloseRecordsetEx(rst)
                End Select
            End If
        End If
        ' Connection cleanup also depends on the back end, mirroring how the connection was opened
        ' above.
        Select Case ADConnectionManager.BackEndDatabase
            Case mGlob.DatabaseOption.MDB
                Call mGlob.CloseConnection(dbViewrpt)
            Case Else
                Call mGlob.CloseDBConnectionEx(dbViewrpt)
        End Select
        Exit Function

    End Function

    ''' <summary>
    ''' Runs the apply-central-access-policy dialog, but only when the OS reports version 6.2 with
    ''' build 9200 or 8400.
    ''' </summary>
    Private Sub OnApplyCapClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyCAPToolStripMenuItem.Click
        Dim Infoobject As PermissionManagerinfo = Nothing
        Dim myApplyCap As frmApplyCAP = Nothing
        Dim myPermissionAnalyser As PermissionAnalyser = Nothing
        Dim osVerMajor As Integer
        Dim osVerMinor As Integer
        Try
            Infoobject = New PermissionManagerinfo
            osVerMajor = Environment.OSVersion.Version.Major
            osVerMinor = Environment.OSVersion.Version.Minor

            If sender.Tag = "Apply CAP" Then
                ' Trace: version 6.1 fails this outer check, and version 6.2 with build 9300 fails
                ' the inner one. Both show the message and exit before the info object gets a
                ' category.
                If osVerMajor = 6 AndAlso osVerMinor = 2 Then
                    If (Environment.OSVersion.Version.Build = 9200 Or Environment.OSVersion.Version.Build = 8400) Then
                        Infoobject.ReportCategory = "Apply CAP"
                        Infoobject.IspermissionReport = True
                        Infoobject.IsSearchReport = True
                        mGlob.IsSearchReport = True
                        myApplyCap = New frmApplyCAP
                    Else
                        MsgBox("The DAC feature can run on either Windows 8 or Windows Sever 2012 computer only.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        Exit Sub
                    End If
                Else
                    MsgBox("The DAC feature can run on either Windows 8 or Windows Sever 2012 computer only.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            Else
                Infoobject = Nothing
            End If
            ' As in the copy handler, the preset True means the analysis below runs only if the
            ' dialog cleared IsDialogCancelled on the shared object.
            Infoobject.IsDialogCancelled = True
            myApplyCap.ManagerSelectionInfoObject = Infoobject
            myApplyCap.IsInputFromActionPane = False
            myApplyCap.ShowDialog()

            If Not Infoobject.IsDialogCancelled Then

                Infoobject.IsErrorFreeStatus = True
                Infoobject.ErrorDescription.Clear()

                myPermissionAnalyser = New PermissionAnalyser

                myPermissionAnalyser.BRSelectionInfoObject = Infoobject
                ' "ApplyCAP" selects the apply operation. The shared folder list and policy name
                ' set by the dialog are the inputs read afterwards by the log and report calls.
                myPermissionAnalyser.Collect("ApplyCAP")

                ApplyCAPlognew("<Apply Central Access Policy>", Infoobject.SharedFolderList, Infoobject.PolicyName, Infoobject.SelectedOptions, Infoobject.SearchReportName)
                TaskStatusReport(Infoobject.IsErrorFreeStatus, Infoobject.ErrorDescription)

                ' The summary report entry also receives the final error status and description
                ' left by Collect, so it must follow TaskStatusReport's inputs unchanged.
                DomainTreeHelpers.AddApplyCAPReport("<Apply Central Access Policy>", Infoobject.SharedFolderList, Infoobject.PolicyName, Infoobject.SearchReportName, Infoobject.SelectedOptions, Infoobject.IsErrorFreeStatus, Infoobject.ErrorDescription)
                DomainTreeHelpers.LoadAppliedApplyCAPDetail("<Apply Central Access Policy Report>", Infoobject.SharedFolderList, Infoobject.PolicyName, Infoobject.SelectedOptions, Infoobject.SearchReportName)
                myPermissionAnalyser = Nothing

            End If
            Infoobject = Nothing
            myApplyCap.Close()
            myApplyCap = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ApplyCAPToolStripMenuItem")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the apply-policy handler, with the same OS version and build gate. It uses the
    ''' "RevokeCAPRules" operation key and carries the revoke options through to the log and report
    ''' detail.
    ''' </summary>
    Private Sub OnRevokeCapClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RevokeCAPToolStripMenuItem.Click
        Dim Infoobject As PermissionManagerinfo = Nothing
        Dim myRevokeCap As frmRevokeCAP = Nothing
        Dim myPermissionAnalyser As PermissionAnalyser = Nothing
        Dim osVerMajor As Integer
        Dim osVerMinor As Integer
        Try
            Infoobject = New PermissionManagerinfo
            osVerMajor = Environment.OSVersion.Version.Major
            osVerMinor = Environment.OSVersion.Version.Minor

            If sender.Tag = "Revoke CAP" Then
                If osVerMajor = 6 AndAlso osVerMinor = 2 Then
                    If (Environment.OSVersion.Version.Build = 9200 Or Environment.OSVersion.Version.Build = 8400) Then
                        Infoobject.ReportCategory = "Revoke CAP"
                        Infoobject.IspermissionReport = True
                        Infoobject.IsSearchReport = True
                        mGlob.IsSearchReport = True
                        myRevokeCap = New frmRevokeCAP
                    Else
                        MsgBox("The DAC feature can run on either Windows 8 or Windows Sever 2012 computer only.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        Exit Sub
                    End If
                Else
                    MsgBox("The DAC feature can run on either Windows 8 or Windows Sever 2012 computer only.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            Else
                Infoobject = Nothing
            End If
            ' The preset cancelled flag again makes the analysis depend on the dialog clearing it.
            Infoobject.IsDialogCancelled = True
            myRevokeCap.ManagerSelectionInfoObject = Infoobject
            myRevokeCap.IsInputFromActionPane = False
            myRevokeCap.ShowDialog()

            If Not Infoobject.IsDialogCancelled Then

                Infoobject.IsErrorFreeStatus = True
                Infoobject.ErrorDescription.Clear()

                myPermissionAnalyser = New PermissionAnalyser

                myPermissionAnalyser.BRSelectionInfoObject = Infoobject
                myPermissionAnalyser.Collect("RevokeCAPRules")

                ' Unlike the apply log, the revoke log and detail record the RevokeCAP,
                ' RevokeSpecifiedCAP, ApplySubDirs and ApplySubFiles flags. The summary entry
                ' records SelectedOptions instead.
                RevokeCAPlognew("<Revoke Central Access Policy>", Infoobject.SharedFolderList, Infoobject.PolicyName, Infoobject.RevokeCAP, Infoobject.RevokeSpecifiedCAP, Infoobject.ApplySubDirs, Infoobject.ApplySubFiles, Infoobject.SearchReportName)
                TaskStatusReport(Infoobject.IsErrorFreeStatus, Infoobject.ErrorDescription)

                DomainTreeHelpers.AddRevokeCAPReport("<Revoke Central Access Policy>", Infoobject.SharedFolderList, Infoobject.PolicyName, Infoobject.SearchReportName, Infoobject.SelectedOptions, Infoobject.IsErrorFreeStatus, Infoobject.ErrorDescription)
                DomainTreeHelpers.LoadAppliedRevokeCAPDetail("<Revoke Central Access Policy Report>", Infoobject.SharedFolderList, Infoobject.PolicyName, Infoobject.RevokeCAP, Infoobject.RevokeSpecifiedCAP, Infoobject.ApplySubDirs, Infoobject.ApplySubFiles, Infoobject.SearchReportName)
                myPermissionAnalyser = Nothing

            End If
            Infoobject = Nothing
            myRevokeCap.Close()
            myRevokeCap = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RevokeCAPToolStripMenuItem")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the permission change history as an MDI child. The form is shown before Collect fills
    ''' it, so the window appears first while the wait cursor covers the synchronous load.
    ''' </summary>
    Private Sub OnPermissionHistoryClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PermissionsToolStripMenuItem.Click
        Dim Pchr As frmPermissionsChangeHistory = Nothing
        Try
            Pchr = New frmPermissionsChangeHistory
            Pchr.MdiParent = Me
            Cursor.Current = Cursors.WaitCursor
            Pchr.Show()
            Pchr.Collect(False)

            Pchr = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "PermissionChangeReportClick")
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the permission history handler, applied to the central access policy
    ''' history form.
    ''' </summary>
    Private Sub OnCapHistoryClick(sender As Object, e As System.EventArgs) Handles CentralPolicyToolStripMenuItem.Click
        Dim CPchr As frmCAPHistory = Nothing
        Try
            CPchr = New frmCAPHistory
            CPchr.MdiParent = Me
            Cursor.Current = Cursors.WaitCursor
            CPchr.Show()
            CPchr.Collect(False)

            CPchr = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CentralPolicyHistory_Click")
        End Try
    End Sub

End Class


End Namespace
