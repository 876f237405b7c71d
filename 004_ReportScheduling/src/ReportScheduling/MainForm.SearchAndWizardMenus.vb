' Handles the main form's search, wizard, profile and archive-export menu commands, plus a
' case-insensitive find over the action tree. Most dialog handlers follow one pattern: build a
' settings or selection object, hand it to a modal dialog, then read back what the dialog wrote
' into that same object to decide whether to open a report window or run a permission analysis.
' FindNodes and ColorNodes walk a node and all its descendants recursively, and RunTreeAction
' applies one of them to each root node of a tree. Matches build up in the form-level _foundNodes
' array. Many handlers catch errors and write them to the log under a handler label instead of
' letting them reach the user.
#Region "Imports"
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports NTFSManagerDomainScanner
Imports NTFSMANAGER

#End Region

Namespace ReportScheduling
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Constants"

#End Region

#Region "Form Variables"

#End Region  ' Form Variables

#Region "Form Functions"

    ''' <summary>
    ''' Resets a node and, depth-first, every node below it to the default window background and
    ''' text colours. Through RunTreeAction with "Color", the whole action tree is restored to its
    ''' normal look.
    ''' </summary>
    Private Sub ColorNodes(ByRef mobjnode As TreeNode)
        Dim tnode As TreeNode

        mobjnode.BackColor = SystemColors.Window
        mobjnode.ForeColor = SystemColors.WindowText

        ' Recursion reaches subtrees of any depth. A leaf has an empty Nodes collection, so the
        ' loop does nothing there and the recursion ends.
        For Each tnode In mobjnode.Nodes
            ColorNodes(tnode)
        Next
    End Sub

    ''' <summary>
    ''' Appends this node and each matching descendant to _foundNodes in pre-order, with a parent
    ''' before its children. Matching is a substring test on the node text. For example, the search
    ''' text "perm" matches a node titled "Permissions Reports".
    ''' </summary>
    Private Sub FindNodes(ByRef mobjnode As TreeNode)
        Dim tnode As TreeNode

        ' Both sides are lowered before the test, so "Perm", "PERM" and "perm" find the same
        ' nodes. An empty search text is contained in every string, so every node visited would
        ' match.
        If mobjnode.Text.ToLower.Contains(txtfind.Text.ToLower) Then

            ' The array grows by exactly one slot per match. The first match creates a one-element
            ' array (upper bound 0). Each later match uses ReDim Preserve to raise the upper bound
            ' by one and keep the earlier entries, so after three matches the array holds indices
            ' 0 to 2.
            If _foundNodes Is Nothing Then
                ReDim _foundNodes(0)
            Else
                ReDim Preserve _foundNodes(UBound(_foundNodes) + 1)
            End If

            ' The match goes into the slot that was just added, which is always the last one.
            _foundNodes(_foundNodes.Length - 1) = mobjnode

        End If

        ' Children are searched after their parent has been tested, so _foundNodes follows the
        ' tree from top to bottom.
        For Each tnode In mobjnode.Nodes
            FindNodes(tnode)
        Next
    End Sub

    ''' <summary>
    ''' Applies FindNodes or ColorNodes to each root node of the given tree, chosen by state. Any
    ''' other value, including the default empty string, visits the roots but changes nothing.
    ''' </summary>
    Private Sub RunTreeAction(ByVal trnActions As TreeView, Optional ByVal state As String = "")
        Dim nodelist As TreeNodeCollection
        Dim actionnode As TreeNode

        nodelist = trnActions.Nodes
        For Each actionnode In nodelist
            If state = "Find" Then
                FindNodes(actionnode)
            ElseIf state = "Color" Then
                ColorNodes(actionnode)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The Enter key (character code 13) in the find box starts a search, with the form itself
    ''' passed as sender. Other keys reach the text box unchanged.
    ''' </summary>
    Private Sub OnEnterKeyPressed(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFind.KeyPress

        If e.KeyChar = ChrW(13) Then
            FindInActionTree(Me, New System.EventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Each edit to the find text sets cmdFind's Tag back to "Find" and restores the default
    ''' colours across TvwActionStandard. Highlighting from an earlier search therefore does not
    ''' stay on screen while new text is typed.
    ''' </summary>
    Private Sub OnFindClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFind.TextChanged
        cmdFind.Tag = "Find"

        RunTreeAction(TvwActionStandard, "Color")
    End Sub

    ''' <summary>
    ''' Shared by four archive menu items, which are told apart only by sender.Tag. The permissions
    ''' tag selects the permissions report category. Any other tag selects the domain, user and
    ''' resource category, and three known tags also preselect a report name on the export form.
    ''' sender is typed Object, so Tag is read late-bound and must match these strings exactly.
    ''' </summary>
    Private Sub OpenBuiltinArchiveExport(ByVal sender As Object, ByVal e As System.EventArgs) Handles ARKHIVEPermissionMenuItem1.Click, ARKHIVEResourcesMenuItem2.Click, ARKHIVEUsergroupsMenuItem3.Click, ARKHIVEDomainsMenuItem4.Click

        ' Repaints the main form at once, before the modal export dialog takes over input.
        Me.Refresh()

        Dim taskSettings As ScheduledTask

        taskSettings = New ScheduledTask
        taskSettings.Mode = "Create"
        taskSettings.TaskType = DomainTreeHelpers.TaskType2.TaskTypeBuiltin

        If sender.Tag = "arkhivebuiltinpermissionreports" Then
            taskSettings.ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS
        Else
            taskSettings.ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS

            ' A tag outside these three leaves SelectedBuiltinReportName as the form instance
            ' already holds it.
            If sender.Tag = "arkhivebuiltinresourcereports" Then
                My.Forms.ArchiveExportForm.SelectedBuiltinReportName = "Shares and Resources"
            ElseIf sender.Tag = "arkhivebuiltinusergroupreports" Then
                My.Forms.ArchiveExportForm.SelectedBuiltinReportName = "Users and Groups"
            ElseIf sender.Tag = "arkhivebuiltindomainreports" Then
                My.Forms.ArchiveExportForm.SelectedBuiltinReportName = "Domains"
            End If
        End If

        ' Runs before the settings object is handed to the dialog. Any values this helper writes
        ' into taskSettings are therefore in place when the dialog reads gTaskSettings.
        DomainTreeHelpers.MoveDataForTaskEx("Temp", taskSettings)

        My.Forms.ArchiveExportForm.gTaskSettings = taskSettings

        ' Uses the My.Forms default instance. ShowDialog blocks here until the user closes the
        ' export form.
        My.Forms.ArchiveExportForm.ShowDialog()

        taskSettings = Nothing
        ' Assigning Nothing to a My.Forms default instance disposes it. The next menu click
        ' therefore gets a fresh form instead of one still holding this run's report name and
        ' settings.
        My.Forms.ArchiveExportForm = Nothing
    End Sub

    ''' <summary>
    ''' Same create-mode flow as the built-in export, but with the standard task type and no report
    ''' category. Any exception is logged instead of shown.
    ''' </summary>
    Private Sub OpenStandardArchiveExport(ByVal sender As Object, ByVal e As System.EventArgs) Handles ARKHiveStandardReportsMenuItem1.Click

        Try

            Dim taskSettings As ScheduledTask
            Dim objSaveTask As ArchiveExportForm

            taskSettings = New ScheduledTask
            taskSettings.Mode = "Create"
            taskSettings.TaskType = DomainTreeHelpers.TaskType2.TaskTypeStandard

            DomainTreeHelpers.MoveDataForTaskEx("Temp", taskSettings)

            objSaveTask = New ArchiveExportForm
            My.Forms.ArchiveExportForm.gTaskSettings = taskSettings
            My.Forms.ArchiveExportForm.ShowDialog()
            taskSettings = Nothing
            My.Forms.ArchiveExportForm = Nothing
        Catch ex As Exception
            ' Inside a Catch block, the Err object reflects the caught exception, so its number
            ' and description describe the failure.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "ARKHiveStandardReportsMenuItem1", "ARKHiveStandardReportsMenuItem1_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Opens the archive comparison wizard modally. A form shown with ShowDialog is not disposed
    ''' when it closes, so it is disposed explicitly afterwards.
    ''' </summary>
    Private Sub OpenArchiveComparisonWizard(ByVal sender As Object, ByVal e As System.EventArgs) Handles CompareToolStripMenuItem.Click
        Dim objfrmArchiveComparisonwizard As frmArchiveComparisonwizard = Nothing
        objfrmArchiveComparisonwizard = New frmArchiveComparisonwizard
        objfrmArchiveComparisonwizard.ShowDialog()
        objfrmArchiveComparisonwizard.Dispose()
        objfrmArchiveComparisonwizard = Nothing
    End Sub

    Private Sub OnPanelPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Picture2.Paint

    End Sub

    ''' <summary>
    ''' Opens a non-modal history window inside this MDI parent. A new instance is created on each
    ''' click, so several history windows can be open at once.
    ''' </summary>
    Private Sub OpenHistoryWindow(ByVal sender As Object, ByVal e As System.EventArgs) Handles HistoryToolStripMenuItem.Click
        Dim objfrmHistory As New frmHistoryWindow
        objfrmHistory.MdiParent = Me
        objfrmHistory.Show()
    End Sub

    Private Sub OnSpareMenuClick1(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub OnSpareMenuClick2(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpMenu.Click

    End Sub

    ''' <summary>
    ''' Shows the default-instance startup wizard and then releases it. Setting it to Nothing
    ''' disposes it, so the next open starts fresh.
    ''' </summary>
    Private Sub OpenConfigurationSettings(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConfigurationSettingsToolStripMenuItem.Click
        My.Forms.frmStartupWizard.ShowDialog()
        My.Forms.frmStartupWizard = Nothing
    End Sub

    ''' <summary>
    ''' The search dialog fills objrepselectionInfo. Only a DialogResult of OK then opens a Power
    ''' Search report window built from that selection.
    ''' </summary>
    Private Sub RunPowerSearchFromSearchMain(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objsearchform As frmSearchMain = Nothing
        Dim objreportresult As frmPowerSearchReports = Nothing
        Dim objrepselectionInfo As New BuiltinReportSelectionInfo
        Dim dlgResult As New DialogResult

        Try
            objsearchform = New frmSearchMain
            ' The dialog gets a reference to the same selection object. Whatever it writes there
            ' can still be read after the dialog form is disposed.
            objsearchform.MObjReportInfo = objrepselectionInfo
            dlgResult = objsearchform.ShowDialog()
            objsearchform.Dispose()
            objsearchform = Nothing

            If dlgResult = Windows.Forms.DialogResult.OK Then
                objreportresult = Nothing
                objrepselectionInfo.ReportCategory = "Power Search"
                objrepselectionInfo.IspermissionReport = True
                objrepselectionInfo.IsSearchReport = True
                ' This global flag is set True on each search path in this file, and nothing here
                ' sets it back to False.
                mGlob.IsSearchReport = True
                objreportresult = New frmPowerSearchReports
                objreportresult.BRSelectionInfoObject = objrepselectionInfo
                objreportresult.MdiParent = Me
                ' The report window is shown, repainted and brought to the front before Collect
                ' runs, so it is already visible while data collection runs.
                objreportresult.Show()
                objreportresult.Refresh()
                objreportresult.BringToFront()
                objreportresult.Collect(False)
                objrepselectionInfo = Nothing
                objreportresult = Nothing
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UserProfilemMangerClick")
        End Try

    End Sub

    Private Sub OnSpareMenuClick3(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Opens the scan profile manager with the spDialogStyleClose style and passes "IsMissing" for
    ''' the last two arguments. The manager's result comes back through dlgResult and blnResult.
    ''' </summary>
    Private Sub OpenScanProfileManager2(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        Dim blnResult As Boolean
        Dim dlgResult As NTFSManagerCommon.ScanProfileDialogResultEnum

        blnResult = DomainTreeHelpers.InvokeScanProfileMgr(NTFSManagerCommon.ScanProfileDialogStyleEnum.spDialogStyleClose, dlgResult, Nothing, "IsMissing", "IsMissing")
    End Sub

    Private Sub OpenScanProfilesMenu(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click
        Dim dlgResult As NTFSManagerCommon.ScanProfileDialogResultEnum

        ' Uses old-style error handling: any runtime error jumps to ErrorHandler. Exit Sub keeps
        ' the success path from falling through into the logging code.
        On Error GoTo ErrorHandler

        DomainTreeHelpers.InvokeScanProfileMgr(NTFSManagerCommon.ScanProfileDialogStyleEnum.spDialogStyleClose, dlgResult, Nothing, "IsMissing", "IsMissing")
        Exit Sub

ErrorHandler:
        Call WriteToLog(Err.Number, Err.Description, "mdiARK", "MnuToolScanProfiles_Click")
    End Sub

    ''' <summary>
    ''' Configures a user profile manager with the application path and the error log path, then
    ''' opens its dialog. AppPath and ErrorLogFileName are set before InvokeUserProfileDialog so the
    ''' dialog has them when it starts.
    ''' </summary>
    Private Sub OpenUserProfiles(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem4.Click
        Try

            Dim objScanProfile As New UserProfile
            objScanProfile.AppPath = CurrentPath("", False)
            objScanProfile.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            objScanProfile.InvokeUserProfileDialog()

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "mdifrm", "UserProfilesManager_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Same user profile dialog as OpenUserProfiles, reached from a different menu item and logged
    ''' under a different label.
    ''' </summary>
    Private Sub OpenUserProfilesMenu(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click

        Try
            Dim objScanProfile As New UserProfile
            objScanProfile.AppPath = CurrentPath("", False)
            objScanProfile.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            objScanProfile.InvokeUserProfileDialog()

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToolStripMenuItem3_Click")
        End Try

    End Sub

    ''' <summary>
    ''' The menu item's Tag "Power Search" sets up the selection as a permission search report and
    ''' creates the wizard. The wizard is told its input did not come from the action pane.
    ''' </summary>
    Private Sub OpenNewSearch(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewSearchToolStripMenuItem.Click

        Dim objsearchform As frmPowerSearchWizard = Nothing
        Dim objreportresult As frmPowerSearchReports = Nothing
        Dim objrepselectionInfo As BuiltinReportSelectionInfo = Nothing

        Try

            objrepselectionInfo = New BuiltinReportSelectionInfo

            Select Case sender.Tag
                Case "Power Search"
                    objrepselectionInfo.ReportCategory = "Power Search"
                    objrepselectionInfo.IspermissionReport = True
                    objrepselectionInfo.IsSearchReport = True
                    mGlob.IsSearchReport = True
                    objsearchform = New frmPowerSearchWizard
                Case Else
                    objrepselectionInfo = Nothing
            End Select

            ' Set to True before the wizard opens. The report window opens only if the wizard sets
            ' this back to False, so closing the wizard any other way produces no report.
            objrepselectionInfo.IsDialogCancelled = True
            objsearchform.BRSelectionInfoObject = objrepselectionInfo
            objsearchform.IsInputFromActionPane = False

            objsearchform.ShowDialog()

            ' ShowDialog does not dispose the form, so the wizard is disposed here. The selection
            ' object stays valid because it lives outside the wizard.
            objsearchform.Dispose()
            objsearchform = Nothing

            ' Once the wizard has confirmed, the same selection object drives the report window.
            ' Collect runs after Show so the window is already on screen.
            If Not objrepselectionInfo.IsDialogCancelled Then

                objreportresult = New frmPowerSearchReports
                objreportresult.BRSelectionInfoObject = objrepselectionInfo
                objreportresult.MdiParent = Me
                objreportresult.Show()
                objreportresult.Refresh()
                objreportresult.BringToFront()
                objreportresult.Collect(False)
                objreportresult = Nothing
            End If

            objrepselectionInfo = Nothing
            objsearchform = Nothing

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "NewSearchToolStripMenuItem")
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as RunPowerSearchFromSearchMain, except that a DialogResult of either OK or Yes
    ''' opens the Power Search report window.
    ''' </summary>
    Private Sub RunSearchAndShowReports(ByVal sender As Object, ByVal e As System.EventArgs) Handles SavedSearchesToolStripMenuItem.Click

        Dim objsearchform As frmSearchMain = Nothing
        Dim objreportresult As frmPowerSearchReports = Nothing
        Dim objrepselectionInfo As New BuiltinReportSelectionInfo
        Dim dlgResult As New DialogResult

        Try
            objsearchform = New frmSearchMain
            objsearchform.MObjReportInfo = objrepselectionInfo
            dlgResult = objsearchform.ShowDialog()
            objsearchform.Dispose()
            objsearchform = Nothing

            If dlgResult = Windows.Forms.DialogResult.OK Or dlgResult = Windows.Forms.DialogResult.Yes Then
                objreportresult = Nothing
                objrepselectionInfo.ReportCategory = "Power Search"
                objrepselectionInfo.IspermissionReport = True
                objrepselectionInfo.IsSearchReport = True
                mGlob.IsSearchReport = True
                objreportresult = New frmPowerSearchReports
                objreportresult.BRSelectionInfoObject = objrepselectionInfo
                objreportresult.MdiParent = Me
                objreportresult.Show()
                objreportresult.Refresh()
                objreportresult.BringToFront()
                objreportresult.Collect(False)
                objrepselectionInfo = Nothing
                objreportresult = Nothing
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UserProfilemMangerClick")
        End Try
    End Sub

    Private Sub OnSpareMenuClick4(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Fills user and group data for one folder and machine. It labels the shared data handler,
    ''' makes sure the enumerator's tables exist for the configured database back end, looks up the
    ''' stored credentials for the machine, and then runs the collection.
    ''' </summary>
    Private Sub CollectUserGroupAccounts(ByVal enumfolder As String, ByVal enumMachine As String)
        Try

            Dim objenumerator As Enumerator

            ' The shared StartupHelpers.GObj_DataHandler is changed before the enumerator receives
            ' it. These Resource and Tab values stay set afterwards for any other code that uses
            ' the same handler.
            StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
            StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"

            objenumerator = New Enumerator
            objenumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
            'Check the DB tables to avoid the Error...
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            Dim strUserName As String = String.Empty
            Dim strDecryptPassword As String = String.Empty
            ' The user name and password locals start empty and are passed to the lookup for the
            ' given machine. They are then passed unchanged to CollectUsersAndGroups.
            Call ADConnectionManager.GetUserNamePasswordForDomain(enumMachine, strUserName, strDecryptPassword)

            objenumerator.CollectUsersAndGroups(enumfolder, enumMachine, strUserName, strDecryptPassword, False)
            objenumerator = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllUserAndGroupAccounts")
        End Try

    End Sub

    Private Sub OnSpareMenuClick5(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub OnSpareMenuClick6(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Opens the domain profile dialog after initialising it with the application path, the error
    ''' log path and an empty third argument. The first CurrentPath call omits its first argument,
    ''' so that argument takes its default.
    ''' </summary>
    Private Sub OpenDomainProfile(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Dim objDomainprofile As New DomainProfile
            objDomainprofile.Initialize(CurrentPath(, True), CurrentPath("NTFSSecurityManagerErrorLog.Log", True), "")
            objDomainprofile.ShowDomainProfileDialog()
            objDomainprofile = Nothing

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "mdifrm", "DomainsToolStripMenuItem")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new startup wizard with the constructor argument True, unlike
    ''' OpenConfigurationSettings, which uses the default instance. The wizard is disposed once its
    ''' modal dialog closes.
    ''' </summary>
    Private Sub OpenConfigurationWizard(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConfigurationWizardToolStripMenuItem.Click
        Try

            Dim objfrmStartupWizard As New frmStartupWizard(True)
            objfrmStartupWizard.ShowDialog()
            objfrmStartupWizard.Dispose()
            objfrmStartupWizard = Nothing

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "mdifrm", "ConfigurationWizardToolStripMenuItem")
        End Try
    End Sub

    Private Sub OnSpareMenuClick7(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub OnSpareMenuClick8(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Loads the revoke details into a settings form before showing it, so the form is filled when
    ''' it appears. The log button is made visible for this use only. The call blocks until the user
    ''' closes the form.
    ''' </summary>
    Private Sub ShowRevokeDetails(ByVal reportName As String, ByVal folderList As List(Of String), ByVal accountList As List(Of String), ByVal permissionList As List(Of String), ByVal aceTypeList As List(Of String), ByVal applyOnto As String, ByVal searchReportName As String)
        Dim objDetailsForm As New SearchSettingsForm

        Try
            objDetailsForm.loadAppliedpermissionDetailforRevoke(reportName, folderList, accountList, permissionList, aceTypeList, applyOnto, searchReportName)
            objDetailsForm.ViewLogButton.Visible = True
            objDetailsForm.ShowDialog()
            objDetailsForm.Dispose()
            objDetailsForm = Nothing
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CmdDetails_Click")
        End Try
    End Sub

    ''' <summary>
    ''' The grant search dialog fills a PermissionManagerinfo object. On OK or Yes, the object is
    ''' marked as a Permission Manager search report and the global search flag is set. No report
    ''' window is opened on this path.
    ''' </summary>
    Private Sub RunGrantSearch(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim objgrantsearchform As frmGrantSearchMain = Nothing
        Dim objreportresult As frmPowerSearchReports = Nothing
        Dim objPermissioninfo As New PermissionManagerinfo
        Dim dlgResult As New Windows.Forms.DialogResult

        Try
            objgrantsearchform = New frmGrantSearchMain
            objgrantsearchform.MObjReportInfo = objPermissioninfo

            dlgResult = objgrantsearchform.ShowDialog()
            objgrantsearchform.Dispose()
            objgrantsearchform = Nothing

            If dlgResult = Windows.Forms.DialogResult.OK Or dlgResult = Windows.Forms.DialogResult.Yes Then
                objreportresult = Nothing
                objPermissioninfo.ReportCategory = "Permission Manager"
                objPermissioninfo.IspermissionReport = True
                objPermissioninfo.IsSearchReport = True
                mGlob.IsSearchReport = True
                objPermissioninfo = Nothing
                objreportresult = Nothing
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SavedGrantPermissionToolStripMenuItem-click")
        End Try
    End Sub

    Private Sub OnSpareMenuClick9(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Same pattern as RunGrantSearch, but the permissions template dialog fills the
    ''' PermissionManagerinfo object.
    ''' </summary>
    Private Sub RunRevokeSearch(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objRevokesearchform As frmPermissionsTemplate = Nothing
        Dim objreportresult As frmPowerSearchReports = Nothing
        Dim objPermissioninfo As New PermissionManagerinfo
        Dim dlgResult As New Windows.Forms.DialogResult

        Try

            objRevokesearchform = New frmPermissionsTemplate
            objRevokesearchform.MObjReportInfo = objPermissioninfo
            dlgResult = objRevokesearchform.ShowDialog()
            objRevokesearchform.Dispose()
            objRevokesearchform = Nothing

            If dlgResult = Windows.Forms.DialogResult.OK Or dlgResult = Windows.Forms.DialogResult.Yes Then
                objreportresult = Nothing
                objPermissioninfo.ReportCategory = "Permission Manager"
                objPermissioninfo.IspermissionReport = True
                objPermissioninfo.IsSearchReport = True
                mGlob.IsSearchReport = True
                objPermissioninfo = Nothing
                objreportresult = Nothing
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SeavedRevokePermissionToolStripMenuItem-click")
        End Try
    End Sub

    Private Sub OnSpareMenuClick10(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub OnSpareMenuClick11(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Opens the share profile manager after giving it the error log path and the application path.
    ''' Both are set before InvokeShareProfileManager runs.
    ''' </summary>
    Private Sub OpenShareProfiles(ByVal sender As Object, ByVal e As System.EventArgs) Handles SharesToolStripMenuItem.Click

        Try

            Dim objScanProfile As New ShareProfile
            objScanProfile.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            objScanProfile.AppPath = CurrentPath("", False)
            objScanProfile.InvokeShareProfileManager()

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SharesToolStripMenuItem_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Same share profile manager as OpenShareProfiles, reached from a second menu item.
    ''' </summary>
    Private Sub OpenShareProfilesMenu(ByVal sender As Object, ByVal e As System.EventArgs) Handles SharesToolStripMenuItem1.Click

        Try

            Dim objScanProfile As New ShareProfile
            objScanProfile.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            objScanProfile.AppPath = CurrentPath("", False)
            objScanProfile.InvokeShareProfileManager()

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SharesToolStripMenuItem_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Runs the grant wizard and, if the user confirms, applies the choice. The order is: analyse
    ''' with the grant rules, log the request, report the task status, record a grant report, then
    ''' show the applied details. The analysis must come first because the later steps read the
    ''' IsErrorFreeStatus and ErrorDescription values it produces.
    ''' </summary>
    Private Sub RunGrantWizard(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrantPermissions.Click

        Dim objsearchform As frmGrantPermissionWizard = Nothing
        Dim objPermissionInfo As PermissionManagerinfo = Nothing
        Dim objPermissionAnalyser As PermissionAnalyser = Nothing

        Try

            objPermissionInfo = New PermissionManagerinfo

            Select Case sender.Tag

                Case "Grant Permissions"
                    objPermissionInfo.ReportCategory = "Grant Permissions"
                    objPermissionInfo.IspermissionReport = True
                    objPermissionInfo.IsSearchReport = True
                    mGlob.IsSearchReport = True
                    objsearchform = New frmGrantPermissionWizard
                Case Else
                    objPermissionInfo = Nothing
            End Select

            ' Set to True before the wizard opens, so the grant is applied only if the wizard sets
            ' it back to False.
            objPermissionInfo.IsDialogCancelled = True
            objsearchform.ManagerSelectionInfoObject = objPermissionInfo
            objsearchform.IsInputFromActionPane = False

            objsearchform.ShowDialog()
            If (Not objPermissionInfo.IsDialogCancelled) Then
                ' Error state is reset just before analysis. A confirmed run therefore starts
                ' error-free with an empty description, and only failures found by Collect change
                ' it.
                objPermissionInfo.IsErrorFreeStatus = True
                objPermissionInfo.ErrorDescription.Clear()
                objPermissionAnalyser = New PermissionAnalyser()
                objPermissionAnalyser.BRSelectionInfoObject = objPermissionInfo
                ' The analyser works on the same info object the wizard filled, using the
                ' "GrantRules" rule set. Its results and errors are written back into that object.
                objPermissionAnalyser.Collect("GrantRules")
                Call Grantpermissionlognew("<Grant permissions>", objPermissionInfo.SharedFolderList, objPermissionInfo.SelectedAccounts, objPermissionInfo.ApplyPermissions, objPermissionInfo.SelectedAceTypes, objPermissionInfo.SelectedApplyonto, objPermissionInfo.SearchReportName, objPermissionInfo.SelectedOptions)

                ' Reports the outcome using the error status the analysis just left on the info
                ' object.
                Call TaskStatusReport(objPermissionInfo.IsErrorFreeStatus, objPermissionInfo.ErrorDescription)
                ' Records the grant, together with its outcome and error descriptions, under the
                ' "<Grant permissions>" label.
                Call DomainTreeHelpers.AddGrantReport("<Grant permissions>", objPermissionInfo.SharedFolderList, objPermissionInfo.SelectedAccounts, objPermissionInfo.ApplyPermissions, objPermissionInfo.SelectedAceTypes, objPermissionInfo.SelectedApplyonto, objPermissionInfo.SearchReportName, objPermissionInfo.SelectedOptions, objPermissionInfo.IsErrorFreeStatus, objPermissionInfo.ErrorDescription)

                ' Shows what was applied, under a report name that differs from the log and report
                ' label above.
                Call DomainTreeHelpers.LoadAppliedGrantpermissionsDetail("<Grant permissions Report>", objPermissionInfo.SharedFolderList, objPermissionInfo.SelectedAccounts, objPermissionInfo.ApplyPermissions, objPermissionInfo.SelectedAceTypes, objPermissionInfo.SelectedApplyonto, objPermissionInfo.SearchReportName)
                objPermissionAnalyser = Nothing
            End If

            objPermissionInfo = Nothing
            ' The wizard is closed instead of disposed after its modal run. Its outcome has
            ' already been read from the info object.
            objsearchform.Close()
            objsearchform = Nothing

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GrantPermissionToolStripMenuItem")
        End Try

    End Sub

    ''' <summary>
    ''' Mirror of RunGrantWizard for revoking. Tag "Revoke Permissions" builds the info object, the
    ''' wizard runs with IsDialogCancelled preset to True, and a confirmed run analyses with
    ''' "RevokeRules" before logging, reporting and recording. This path reads SelectedAceTypeList
    ''' instead of SelectedAceTypes.
    ''' </summary>
    Private Sub RunRevokeWizard(ByVal sender As Object, ByVal e As System.EventArgs) Handles RevokePermissions.Click

        Dim objsearchform As frmRevokePermissionWizard = Nothing
        Dim objPermissioninfo As PermissionManagerinfo = Nothing
        Dim objPermissionAnalyser As PermissionAnalyser = Nothing

        Try

            objPermissioninfo = New PermissionManagerinfo

            Select Case sender.Tag

                Case "Revoke Permissions"
                    objPermissioninfo.ReportCategory = "Revoke Permissions"
                    objPermissioninfo.IspermissionReport = True
                    objPermissioninfo.IsSearchReport = True
                    mGlob.IsSearchReport = True
                    objsearchform = New frmRevokePermissionWizard
                Case Else
                    objPermissioninfo = Nothing
            End Select

            objPermissioninfo.IsDialogCancelled = True
            objsearchform.ManagerSelectionInfoObject = objPermissioninfo
            objsearchform.IsInputFromActionPane = False

            objsearchform.ShowDialog()
            If (Not objPermissioninfo.IsDialogCancelled) Then
                objPermissionAnalyser = New PermissionAnalyser()
                objPermissionAnalyser.BRSelectionInfoObject = objPermissioninfo
                ' The analysis runs before the logging and reporting calls, because they read the
                ' error status and descriptions it leaves on the info object.
                objPermissionAnalyser.Collect("RevokeRules")
                Call Revokepermissionlognew("<Revoke permissions>", objPermissioninfo.SharedFolderList, objPermissioninfo.SelectedAccounts, objPermissioninfo.ApplyPermissions, objPermissioninfo.SelectedAceTypeList, objPermissioninfo.SelectedApplyonto, objPermissioninfo.SearchReportName, objPermissioninfo.SelectedOptions)
                Call TaskStatusReport(objPermissioninfo.IsErrorFreeStatus, objPermissioninfo.ErrorDescription)
                Call DomainTreeHelpers.AddRevokeReport("<Revoke permissions>", objPermissioninfo.SharedFolderList, objPermissioninfo.SelectedAccounts, objPermissioninfo.ApplyPermissions, objPermissioninfo.SelectedAceTypeList, objPermissioninfo.SelectedApplyonto, objPermissioninfo.SearchReportName, objPermissioninfo.SelectedOptions, objPermissioninfo.IsErrorFreeStatus, objPermissioninfo.ErrorDescription)
                ' Uses this form's ShowRevokeDetails, which is modal, so the handler does not
                ' finish until the user closes the details form.
                Call ShowRevokeDetails("<Revoke permissions Report>", objPermissioninfo.SharedFolderList, objPermissioninfo.SelectedAccounts, objPermissioninfo.ApplyPermissions, objPermissioninfo.SelectedAceTypeList, objPermissioninfo.SelectedApplyonto, objPermissioninfo.SearchReportName)
                objPermissionAnalyser = Nothing
            End If

            objPermissioninfo = Nothing
            ' The wizard is closed after the work is done, once its outcome has been read from the
            ' info object.
            objsearchform.Close()
            objsearchform = Nothing

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RevokePermissionToolStripMenuItem")
        End Try
    End Sub

#End Region  ' Form Functions

End Class

End Namespace
