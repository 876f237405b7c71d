' Shows the saved grant-permission searches in a list and lets the user delete one, view its
' settings, or edit it in the grant wizard and then run it. Loading, deleting and editing all end
' in ReloadReports, which rebuilds the list from DomainTreeHelpers and then sets the Edit, Delete
' and Details buttons from what the list holds. Running an edited search copies the stored
' settings into the form's info object through ProcessSearchData, starts a PermissionAnalyser in
' GRANT mode, writes a grant log and shows the applied details. Apart from the property accessors
' and the two status-updater members, every method traps its errors and writes them to the log
' instead of rethrowing.
Imports ReportScheduling
Imports Pelvera.Windows.Application.UI

Namespace NTFSMANAGER
Public Class frmGrantSearchMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Module name passed to WriteToLog by most methods here. ProcessSearchData logs under
    ''' different names.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSMANAGER-Main-frmSearchMain"
    ''' <summary>
    ''' Within this form only RemoveSearch writes this flag, clearing it after a delete.
    ''' </summary>
    Private _isSearchLoaded As Boolean = False
    ''' <summary>
    ''' Nothing in this form creates this object. cmdEdit_Click writes to it before the wizard
    ''' opens, so it must be assigned through MObjReportInfo before Edit is used.
    ''' </summary>
    Dim _objReportinfo As NTFSManagerCommon.PermissionManagerinfo
    ''' <summary>
    ''' Text of the placeholder row. Both list methods compare it case-insensitively to tell the
    ''' placeholder from a real saved search.
    ''' </summary>
    Public Const NO_REPORT As String = "No saved search(s) found. "
    ''' <summary>
    ''' Declared WithEvents so the updater's ProcessStart event reaches
    ''' objStatusUpdater_ProcessStart.
    ''' </summary>
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(True)

    Public Property IsSearchLoaded() As Boolean
        Get
            Return _isSearchLoaded
        End Get
        Set(ByVal value As Boolean)
            _isSearchLoaded = value
        End Set
    End Property

    Public Property MObjReportInfo() As NTFSManagerCommon.PermissionManagerinfo
        Get
            Return _objReportinfo
        End Get
        Set(ByVal value As NTFSManagerCommon.PermissionManagerinfo)
            _objReportinfo = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the list and sets the button states once when the form opens.
    ''' </summary>
    Private Sub frmSearchMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            Call ReloadReports()
        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmSearchMain_Load")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch. Each key becomes a row's text and key, and its value goes
    ''' into the second column. An empty dictionary yields a single placeholder row instead.
    ''' </summary>
    Public Sub AddReportsToListView(ByVal DctItems As Dictionary(Of String, String))
        Try
            Me.lstSavedReports.Items.Clear()

            ' A dictionary holding only the unsaved-search entry leaves the list empty with no
            ' placeholder row. EnableManipulationItems then disables the buttons because Count is
            ' 0.
            If DctItems.Count > 0 Then
                For Each str As String In DctItems.Keys
                    Dim strValue As String = String.Empty
                    DctItems.TryGetValue(str, strValue)

                    ' The in-progress unsaved search is never listed, and empty keys are skipped
                    ' too. For example, {"Weekly" -> "desc"} gives one row "Weekly" with "desc" in
                    ' column two.
                    If String.Equals(str, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) = False Then
                        If String.IsNullOrEmpty(str) = False Then
                            Dim objListViewItem As ListViewItem = Me.lstSavedReports.Items.Add(str, str, "report")
                            ' A freshly added item carries only its own text as sub-item 0, so the
                            ' Else branch is the one normally taken and puts the value at index 1.
                            If objListViewItem.SubItems.Count > 1 Then
                                objListViewItem.SubItems.Item(0).Text = strValue
                            Else
                                Dim objListViewSubItem As New ListViewItem.ListViewSubItem
                                objListViewSubItem.Text = strValue
                                objListViewItem.SubItems.Insert(1, objListViewSubItem)
                            End If
                        End If
                    End If
                Next
            Else
                Dim objListViewItem As New ListViewItem
                objListViewItem.Text = NO_REPORT
                Me.lstSavedReports.Items.Add(objListViewItem)
            End If

            ' Preselects the first real search so Edit, Delete and Details act on it without a
            ' click. The placeholder row is left unselected.
            If Me.lstSavedReports.Items.Count > 0 Then
                If String.Equals(Me.lstSavedReports.Items.Item(0).Text, NO_REPORT, StringComparison.InvariantCultureIgnoreCase) = False Then
                    Me.lstSavedReports.Items.Item(0).Selected = True
                End If
            End If

        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddReportsToListView")
        End Try
    End Sub
    ''' <summary>
    ''' Single refresh path: reloads the searches stored under the "Permission Manager" category,
    ''' redraws the list, then updates the buttons. The buttons must be updated after the list
    ''' because they depend on its contents.
    ''' </summary>
    Public Sub ReloadReports()
        Dim objDctSavedReports As New Dictionary(Of String, String)
        Try
            objDctSavedReports = DomainTreeHelpers.LoadSavedReportsforGrant("Permission Manager")
            Call AddReportsToListView(objDctSavedReports)
            Call EnableManipulationItems()
        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ReloadReports")
        End Try
    End Sub
    ''' <summary>
    ''' Enables the three buttons only when the first row is a real search. An empty list or the
    ''' placeholder row disables all three. The IIf tests inside the first branch are always true
    ''' there.
    ''' </summary>
    Public Sub EnableManipulationItems()
        Try
            If Me.lstSavedReports.Items.Count > 0 AndAlso String.Equals(Me.lstSavedReports.Items.Item(0).Text, NO_REPORT, StringComparison.InvariantCultureIgnoreCase) = False Then
                Me.EditButton.Enabled = IIf(Me.lstSavedReports.Items.Count > 0, True, False)
                Me.DeleteButton.Enabled = IIf(Me.lstSavedReports.Items.Count > 0, True, False)
                Me.DetailsButton.Enabled = IIf(Me.lstSavedReports.Items.Count > 0, True, False)
            Else
                Me.EditButton.Enabled = False
                Me.DeleteButton.Enabled = False
                Me.DetailsButton.Enabled = False
            End If

        Catch ex As Exception
            'handles error
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnableManipulationItems")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the run-time settings for one saved search. It reads each stored part of the search
    ''' through the DomainTreeHelpers calls and copies the resulting locals onto the info object. It
    ''' uses On Error, so any failure jumps to ErrHandler, is logged, and still passes through the
    ''' cleanup at ExitFunc.
    ''' </summary>
    Private Sub ProcessSearchData(ByRef SearchReportName As String, ByRef BRSelectionInfoObject As NTFSManagerCommon.PermissionManagerinfo)
        ' function to process the particular search report items
        On Error GoTo ErrHandler
        Dim objSearchItems As Object() = Nothing
        Dim SelectedAcetypes As String = String.Empty
        Dim SelectedShare As New List(Of String)
        Dim SelectedPermission As New List(Of String)
        Dim SelectedAccounts As New List(Of String)
        Dim objstrApplyonto As String = String.Empty
        Dim objApplyonto As Boolean = False

        Dim ResetAllPermissions As Boolean = False
        Dim AddwithExistAccPermissions As Boolean = False
        Dim ResetExistAccPermissions As Boolean = False
        Dim RemoveChildExplicity As Boolean = False
        Dim AllowInheritance As Boolean = False
        Dim CopyInheritance As Boolean = False
        Dim RemoveInheritance As Boolean = False
        Dim IncludeDescendants As Boolean = False

        ' Repaints before the wait cursor is shown, because the helper reads below can take a
        ' while.
        Me.Refresh()
        Cursor.Current = Cursors.WaitCursor
        DomainTreeHelpers.GetSavedShareFolderListforGrant(SearchReportName, SelectedShare)
        DomainTreeHelpers.GetSelectedAceListforGrant(SearchReportName, SelectedAcetypes)
        DomainTreeHelpers.GetSelectedPermissionsforGrant(SearchReportName, SelectedPermission)
        DomainTreeHelpers.GetSelectedApplyontooptionforGrant(SearchReportName, objstrApplyonto, objApplyonto)
        DomainTreeHelpers.GetSelectedApplyRules(SearchReportName, ResetAllPermissions, RemoveChildExplicity, ResetExistAccPermissions, AddwithExistAccPermissions, AllowInheritance, CopyInheritance, RemoveInheritance, IncludeDescendants)
        SelectedAccounts = DomainTreeHelpers.GetSelectedAccountsForGrant(SearchReportName)

        BRSelectionInfoObject.ApplyPermissions = SelectedPermission
        ' Stores the index of the last folder: three folders give 2, and an empty list gives -1.
        BRSelectionInfoObject.SharedFolderCounter = SelectedShare.Count - 1
        BRSelectionInfoObject.GroupsRequired = False
        BRSelectionInfoObject.SharedFolderList = SelectedShare
        BRSelectionInfoObject.IsDialogCancelled = False
        BRSelectionInfoObject.SelectedAceTypes = SelectedAcetypes
        BRSelectionInfoObject.SelectedApplyonto = objstrApplyonto
        ' The key always comes from the global REPORT_ID, not from the saved search. Dialog-cancel
        ' and groups flags are reset to False for a run.
        BRSelectionInfoObject.ReportKey = mGlob.REPORT_ID
        BRSelectionInfoObject.SearchReportName = SearchReportName
        BRSelectionInfoObject.SelectedAccounts = SelectedAccounts
        BRSelectionInfoObject.ResetAllPermissions = ResetAllPermissions
        BRSelectionInfoObject.AddwithExistAccPermissions = AddwithExistAccPermissions
        BRSelectionInfoObject.ResetExistAccPermissions = ResetExistAccPermissions
        BRSelectionInfoObject.RemoveChildExplicity = RemoveChildExplicity
        BRSelectionInfoObject.IncludeDescendants = IncludeDescendants
        BRSelectionInfoObject.ApplyImmediate = objApplyonto
        BRSelectionInfoObject.AllowInheritance = AllowInheritance
        BRSelectionInfoObject.CopyInheritance = CopyInheritance
        BRSelectionInfoObject.RemoveInheritance = RemoveInheritance
        ' Called with 0 here and again in the cleanup, so both the normal and error paths make the
        ' same call.
        mGlob.LockWindowUpdate(0)

ExitFunc:
        ' Resume Next keeps a failure during cleanup from re-entering ErrHandler. The cursor is
        ' restored on both the success and error paths.
        On Error Resume Next
        If Not IsNothing(objSearchItems) Then
            objSearchItems = Nothing
        End If
        Cursor.Current = Cursors.Default
        mGlob.LockWindowUpdate(0)
        Exit Sub
ErrHandler:
        ' Errors here are logged under these module and procedure names, not MODULE_NAME.
        Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmARKBuiltinReport", "PrepareFolderPermissionsReport")
        Resume ExitFunc
    End Sub
    ''' <summary>
    ''' Takes the first selected row and closes the form. With no selection nothing happens.
    ''' </summary>
    Private Sub cmdGenerate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim selectedReport As String = String.Empty
        Try
            If Me.lstSavedReports.SelectedItems.Count > 0 Then
                selectedReport = Me.lstSavedReports.SelectedItems.Item(0).Text
                Me.Close()
            End If

        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdGenerate_Click")
        End Try
    End Sub
    Private Sub CmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DeleteButton.Click
        Dim selectedReportName As String = String.Empty
        Dim Delresult As DialogResult = Nothing
        Try
            If Me.lstSavedReports.SelectedItems.Count > 0 Then
                selectedReportName = Me.lstSavedReports.SelectedItems.Item(0).Text
                ' Deletes only after a Yes answer. The name is quoted in the prompt through
                ' mGlob.Quotes.
                Delresult = MessageBox.Show("Do you want to delete search " & mGlob.Quotes(selectedReportName) & "?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If Delresult = DialogResult.Yes Then
                    Call RemoveSearch(selectedReportName)
                End If
            Else
                MessageBox.Show("Select any one report from the list of report.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CmdDelete_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every row whose TaskName matches the search from each grant table, then refreshes
    ''' the list. It returns True only if all tables were processed. An exception returns False, and
    ''' tables already processed stay deleted.
    ''' </summary>
    Public Function RemoveSearch(ByVal SearchName As String, Optional ByVal ParentWindow As System.Windows.Forms.IWin32Window = Nothing) As Boolean
        RemoveSearch = False
        Try
            Dim TableNames As String() = New String() {"tblGrantSharedFoldersList", "tblGrantAccountsList", "tblGrantReportHostInputSettings", "tblGrantHostsListForObjectEnum", "tblGrantSelectedAceTypes", "tblGrantSelectedApplyRules", "tblGrantSelectedApplyontoOption", "tblGrantAccountEnumerationInfo", "tblGrantSearchReports", "tblGrantSelectedPermissions"}
            For Each strTablename As String In TableNames

                ' The backend setting decides per table whether rows go from the local
                ' PermissionManager.dat file or from a SQL table. SQL tables carry a
                ' "PermissionManager" prefix in a database named after this machine.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.Zap(strTablename, NTFSManagerCommon.mGlob.CurrentPath("PermissionManager.dat", True), "[TaskName]=" & mGlob.Quotes(SearchName))
                Else
                    Call mGlob.ZapSQLTable("PermissionManager" & strTablename, "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & mGlob.Quotes(SearchName))
                End If

            Next
            ' Refreshes so the deleted search disappears and the buttons reflect the remaining
            ' rows.
            Call ReloadReports()
            IsSearchLoaded = False
            RemoveSearch = True

        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveSearch")
        End Try
    End Function
    ''' <summary>
    ''' Opens the grant wizard on the selected search with a fresh info object. If the wizard is
    ''' confirmed, it offers to run the search at once. The list is reloaded afterwards on every
    ''' path inside the Try, so wizard changes show up.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EditButton.Click
        Dim selectedReportName As String = String.Empty
        Dim objReportInfo As New NTFSManagerCommon.PermissionManagerinfo
        Dim Delresult As DialogResult = Nothing
        Dim objAnalyser As NTFSManagerAnalyser.PermissionAnalyser = Nothing
        Try
            If Me.lstSavedReports.SelectedItems.Count > 0 Then
                selectedReportName = Me.lstSavedReports.SelectedItems.Item(0).Text

                Dim objfrmGrantPermission As New frmGrantPermissionWizard
                MObjReportInfo.IsSearchReport = True
                MObjReportInfo.ReportKey = mGlob.REPORT_ID

                objfrmGrantPermission.ManagerSelectionInfoObject = objReportInfo
                objfrmGrantPermission.IsSearchLoaded = True
                objfrmGrantPermission.SearchReportName = selectedReportName
                Delresult = objfrmGrantPermission.ShowDialog()

                ' A run is offered only if the wizard did not return Cancel and did not mark the
                ' info object as cancelled.
                If Delresult <> DialogResult.Cancel AndAlso objReportInfo.IsDialogCancelled = False Then
                    Dim result As DialogResult = MessageBox.Show("Search '" & selectedReportName & "' updated successfully. Do you want to run this Changes now?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If result = Windows.Forms.DialogResult.Yes Then

                        objAnalyser = New NTFSManagerAnalyser.PermissionAnalyser
                        selectedReportName = Me.lstSavedReports.SelectedItems.Item(0).Text
                        ' Re-reads the selected name, then loads the stored settings into
                        ' MObjReportInfo before tagging it as a Permission Manager search report.
                        Call Me.ProcessSearchData(selectedReportName, MObjReportInfo)

                        MObjReportInfo.ReportCategory = "Permission Manager"
                        MObjReportInfo.IspermissionReport = True
                        MObjReportInfo.IsSearchReport = True
                        MObjReportInfo.SearchReportName = selectedReportName

                        objAnalyser = New NTFSManagerAnalyser.PermissionAnalyser
                        ' The analyser, the grant log and the summary dialog all read
                        ' objReportInfo, the object the wizard was given. MObjReportInfo is the
                        ' one ProcessSearchData filled.
                        objAnalyser.BRSelectionInfoObject = objReportInfo
                        objAnalyser.StartProcess("GRANT")

                        ' Logs the grant first, then shows the applied-permission summary modally,
                        ' so the summary appears after StartProcess returns.
                        Call NTFSManagerCommon.mGlob.Grantpermissionlog("<Grant permissions>", objReportInfo.SharedFolderList, objReportInfo.SelectedAccounts, objReportInfo.ApplyPermissions, objReportInfo.SelectedAceTypes, objReportInfo.SelectedApplyonto, objReportInfo.SearchReportName)
                        Call LoadAppliedGrantpermissionsDetail("<Grant permissions Report>", objReportInfo.SharedFolderList, objReportInfo.SelectedAccounts, objReportInfo.ApplyPermissions, objReportInfo.SelectedAceTypes, objReportInfo.SelectedApplyonto, objReportInfo.SearchReportName)
                        objAnalyser = Nothing
                    End If
                    objReportInfo = Nothing
                    objfrmGrantPermission.Close()
                    objfrmGrantPermission = Nothing
                Else
                    ' On cancel the wizard is disposed without a run being offered.
                    objfrmGrantPermission.Dispose()
                End If

            Else
                MessageBox.Show("Select any one report from the list of report.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Call ReloadReports()
        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdEdit_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the stored settings of the selected search in a modal dialog and disposes it
    ''' afterwards.
    ''' </summary>
    Private Sub CmdDetails_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DetailsButton.Click
        Dim objSummaryForm As New SearchSettingsForm
        Dim selectedReportName As String = String.Empty
        Try
            If Me.lstSavedReports.SelectedItems.Count > 0 Then
                selectedReportName = Me.lstSavedReports.SelectedItems.Item(0).Text
                objSummaryForm.LoadSearchSummaryforGrant(selectedReportName)
                objSummaryForm.ShowDialog()
                objSummaryForm.Dispose()
                objSummaryForm = Nothing
            Else
                MessageBox.Show("Select any one report from the list of report.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdShowSummary_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Each ProcessStart from the status updater creates a new analyser and runs GrantRules on it.
    ''' </summary>
    Private Sub objStatusUpdater_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        Dim objAnalyzer As New NTFSManagerAnalyser.PermissionAnalyser
        objAnalyzer.GrantRules()
    End Sub
    ''' <summary>
    ''' Forwards a progress message to the status updater.
    ''' </summary>
    Public Sub showprocessMessage(ByVal ProcessMessage As String)
        objStatusUpdater.OnProcessStatusUpdate(ProcessMessage)
    End Sub
    ''' <summary>
    ''' Shows the applied grant details in a modal summary form. The last argument arrives as
    ''' reportKey, but cmdEdit_Click passes the search name.
    ''' </summary>
    Private Sub LoadAppliedGrantpermissionsDetail(ByVal Module_Type As String, ByVal SharedFolderList As List(Of String), ByVal Selectedaccounts As List(Of String), ByVal AppliedPermissions As List(Of String), ByVal selectedAcetypes As String, ByVal SelectedApplyontooption As String, ByVal reportKey As String)
        Dim objsummary As New SearchSettingsForm

        Try
            objsummary.LoadAppliedpermissionDetailsforGrant(Module_Type, SharedFolderList, Selectedaccounts, AppliedPermissions, selectedAcetypes, SelectedApplyontooption, reportKey)
            objsummary.ShowDialog()
            objsummary = Nothing

        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadAppliedGrantpermissionsDetail")
        End Try
    End Sub

End Class
End Namespace
