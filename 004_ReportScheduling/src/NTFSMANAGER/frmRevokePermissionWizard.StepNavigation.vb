' Runs the step-by-step flow of a wizard that collects shares or folders, accounts and permission
' options for revoking NTFS permissions, then either saves the choices as a search template or
' hands them to the caller. OnNextClick checks the current step's input, moves _currentStep
' forward and calls ToggleFrames, which shows that step's panel. Once cmdCancel's caption reads
' "&Finish", the next ToggleFrames call finishes the wizard instead. AddSharedFolder checks a
' typed UNC path and adds it to lvwFolders. SaveSharedFolders stores that list for a report ID,
' and IsReportPending compares enumeration hosts against status rows. _currentStep, _lastStep,
' RevokeMode and cmdCancel's caption are the state these routines share.
Imports NTFSManagerCommon

Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits Form


    ''' <summary>
    ''' Handles cmdCancel, the button whose caption ToggleFrames turns into "&amp;Finish". Each
    ''' step's checks must pass before _currentStep moves. A failed check shows a message and exits,
    ''' so the wizard stays on the same panel.
    ''' </summary>
    Private Sub OnNextClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        On Error GoTo ErrHandler

        ' Clears any tooltips left on folder controls before the panel changes.
        FolderToolTip2.RemoveAll()
        If _currentStep = 1 Then
            ' Step 1 needs one of the two revoke scopes: all accounts or selected accounts.
            If Not (ApplyToFilesRadio.Checked Or ApplyToFolderRadio.Checked) Then
                MessageBox.Show("Select a revoke option", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Exit Sub
            End If
        ElseIf _currentStep = 2 Then
            ' Step 2 cannot move on with an empty folder list, because later steps and
            ' SaveSharedFolders walk lvwFolders.
            If lvwFolders.Items.Count = 0 Then
                MessageBox.Show("Add at least one shared folder/file", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Exit Sub
            End If
        ElseIf _currentStep = 3 Then
            ' The account-option radios are checked only when the selected-accounts scope is
            ' chosen. In RevokeMode 1 with InheritRadio set, at least one entry in
            ' lvwSelectedAccounts is also required.
            If ApplyToFilesRadio.Checked Then
                If ReplaceRadio.Checked Or InheritRadio.Checked Then
                    If RevokeMode = 1 Then
                        If InheritRadio.Checked Then
                            If lvwSelectedAccounts.Items.Count = 0 Then
                                MessageBox.Show("Add at least one account for revoking permissions", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                Exit Sub
                            End If
                        End If
                    End If
                Else
                    MessageBox.Show("Select an account selection option ", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Exit Sub
                End If
            End If
        ElseIf _currentStep = 4 Then
            ' In RevokeMode 1 with ApplyToAllRadio, the user must check at least one node in the
            ' permission tree and at least one access type (InheritCheckBox or DenyCheckBox). If
            ' an advanced permission is among the checked nodes, HasMultipleCheckedNodes must also
            ' be true.
            If ApplyToSubfoldersRadio.Checked Or ApplyToAllRadio.Checked Then
                If RevokeMode = 1 Then
                    If ApplyToAllRadio.Checked Then
                        If AnyNodeChecked(TreeViewPermissions) Then
                            If Not (InheritCheckBox.Checked Or DenyCheckBox.Checked) Then
                                MessageBox.Show("Select at least one access control type", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                Exit Sub
                            End If
                            If IsAdvancedPermissionChecked(TreeViewPermissions) Then
                                If Not HasMultipleCheckedNodes(TreeViewPermissions) Then
                                    MessageBox.Show("Select at least one advanced permission", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                    Exit Sub
                                End If
                            End If
                        Else
                            MessageBox.Show("Select at least one permission", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                            Exit Sub
                        End If
                    End If
                End If
            Else
                MessageBox.Show("Select a permission option", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Exit Sub
            End If
        ElseIf _currentStep = 6 Then
            ' The template name is checked only for a new search (IsSearchLoaded False) with a
            ' non-blank name. A False result from IsValidSearchReport means a template of that
            ' name already exists.
            If Not IsSearchLoaded Then
                If Not String.IsNullOrEmpty(NameTextBox.Text.Trim()) Then
                    If Not IsValidSearchReport(NameTextBox.Text.Trim()) Then
                        MessageBox.Show("Template already exists.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' While focus is in txtFolderPath and it holds text, this click adds the typed path
        ' through AddSharedFolder and stops there, so the step does not advance.
        If Me.ActiveControl IsNot Nothing Then
            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                If Len(Trim(txtFolderPath.Text)) <> 0 Then
                    AddSharedFolder(cmdAddFolder, New EventArgs())
                    Exit Sub
                End If
            End If
        End If

        ' The step counter never goes past _lastStep. 1S is a Short literal, matching the type of
        ' _currentStep.
        If _currentStep < _lastStep Then
            _currentStep = _currentStep + 1S
        End If
        cmdOK.Enabled = True
        ' ToggleFrames also runs when the step did not change. At the last step that is the call
        ' that carries out Finish.
        ToggleFrames()

        Exit Sub
ErrHandler:
        ' Any runtime error is only logged. The wizard stays where it is, with no message shown.
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdCancel_Click")
    End Sub

    ''' <summary>
    ''' Adds the UNC path typed in txtFolderPath to lvwFolders after it passes the checks. A removed
    ''' trailing backslash is the only change made to the text, so "\\srv\share\" is stored as
    ''' "\\srv\share".
    ''' </summary>
    Private Sub AddSharedFolder(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddFolder.Click
        On Error GoTo ErrHandler

        Dim lComputerName As String = ""
        Dim sFolderPath As String
        Dim ErrDescr As String = ""
        Dim Privileges As Object = Nothing
        Dim SerStartName, VserAccountName As String
        SerStartName = ""
        VserAccountName = ""
        sFolderPath = Trim(txtFolderPath.Text)
        ' Resets the flag for the evaluation-limit notice on each add attempt.
        _evaluationLimitShown = False
        If Microsoft.VisualBasic.Right(sFolderPath, 1) = "\" Then sFolderPath = Mid(sFolderPath, 1, sFolderPath.Length - 1)

        ' Checks run in order: UNC syntax, then duplicate entry, then domain lookup, then whether
        ' the path exists. The first failure shows its message and leaves the typed text in place.
        If ReportScheduling.DomainTreeHelpers.IsValidUNCPath(sFolderPath) = False Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If

        If ReportScheduling.DomainTreeHelpers.ListItemPresent(lvwFolders, sFolderPath) = True Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If

        ' When GB_FullVersion is False, the computer's domain must be resolvable. If
        ' GetComputerDomainName fails, the error text comes from element 1 of Privileges when that
        ' array was filled. Otherwise the generic message is used.
        If mGlob.GB_FullVersion = False Then
            If mGlob.GetComputerNameFromUncPath(sFolderPath, lComputerName) Then
                If mGlob.GetComputerDomainName(lComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, SerStartName, VserAccountName, Privileges) Then
                    If mGlob.ISEmpty(SerStartName) = True Then
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        Exit Sub
                    End If
                Else
                    ErrDescr = "An unknown error occurred."
                    If Not IsNothing(Privileges) Then
                        ErrDescr = Privileges(1)
                        Privileges = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(lComputerName) & _
                            ":" & vbNewLine & ErrDescr, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            End If

        End If
        ' This lookup runs in every version, to fill SerStartName and VserAccountName for the list
        ' entry. Its return value is ignored, and empty results just take the Else branch.
        mGlob.GetComputerNameFromUncPath(sFolderPath, lComputerName)
        mGlob.GetComputerDomainName(lComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, SerStartName, VserAccountName, Privileges)

        If Not mGlob.ISEmpty(SerStartName) And Not mGlob.ISEmpty(VserAccountName) Then
            Dim ServiceCapacity As String = String.Empty
            ' Builds the tag passed to AddFolderToList. For example, SerStartName "CORP" and
            ' VserAccountName "svc" give "DCORP\svc". When either value is empty, an empty string
            ' is passed instead.
            ServiceCapacity = String.Concat("D", SerStartName, "\", VserAccountName)
            ' Both branches accept the path if it exists as either a directory or a file, so
            ' single files can be added as well as folders.
            If (System.IO.Directory.Exists(sFolderPath) = False And System.IO.File.Exists(sFolderPath) = False) Then
                MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                GoTo CleanExit
            End If
            AddFolderToList(lvwFolders, sFolderPath, SelectedServers, ServiceCapacity)
        Else
            If (System.IO.Directory.Exists(sFolderPath) = False And System.IO.File.Exists(sFolderPath) = False) Then
                MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                GoTo CleanExit
            End If
            AddFolderToList(lvwFolders, sFolderPath, SelectedServers, "")
        End If

        ' Reached only after a successful add. Button states are refreshed and the text box is
        ' cleared for the next entry. The GoTo CleanExit jumps skip both steps.
        UpdateButtonStates()
        txtFolderPath.Text = vbNullString
CleanExit:
        If Not IsNothing(Privileges) Then Privileges = Nothing

        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdAddFolder_Click")
    End Sub

    ''' <summary>
    ''' Shows the panel for _currentStep and sets the Finish and Help buttons. When cmdCancel
    ''' already reads "&amp;Finish", it first completes the wizard: it sets DialogResult to Yes and
    ''' closes the form. RevokeMode 0 follows a shorter path that shows DetailsPanel at step 4 and
    ''' jumps straight to _lastStep.
    ''' </summary>
    Public Sub ToggleFrames()

        Dim lRptNo As Short
        Dim CurAccount As String = ""
        Dim Domain As String
        Dim lCtr As Short
        Dim SelectedAccountCollection As New List(Of String)

        Dim ExcludedObjectsDictionary As New Dictionary(Of String, List(Of String))

        Domain = ""
        lCtr = 0
        Try
            lRptNo = 255
            Dim TxtToGetReportName As String
            TxtToGetReportName = NameTextBox.Text.Trim()
            If lRptNo > 200 And lRptNo < 300 Then
                ' Finish has three paths. A loaded search is saved under its name. An unnamed new
                ' search goes to PrepareFolderPermissionsReport as "<New search(unsaved)>". A
                ' named new search is saved like a loaded one. Each path closes the form with
                ' DialogResult Yes.
                If Me.cmdCancel.Text = "&Finish" And IsSearchLoaded = True Then
                    cmdCancel.Enabled = False : FinishButton.Visible = False : HelpButton.Visible = False
                    ' Account lists of the selected shares are loaded before saving only in
                    ' RevokeMode 0 or when ReplaceRadio is checked.
                    If (RevokeMode = 0) Or ReplaceRadio.Checked = True Then
                        LoadAccountsOfSelectedShares(Me.lvwFolders)
                    End If

                    SaveSearch(False, TxtToGetReportName)

                    Me._searchInfo.IsSearchReport = True
                    Me.DialogResult = Windows.Forms.DialogResult.Yes
                    Me.Close()


                ElseIf (Me.cmdCancel.Text = "&Finish") Then
                    If (String.IsNullOrEmpty(TxtToGetReportName) = True) Then
                        TxtToGetReportName = "<New search(unsaved)>"
                        cmdCancel.Enabled = False : FinishButton.Visible = False : HelpButton.Visible = False
                        PrepareFolderPermissionsReport(REPORT_ID, Me.lvwFolders, Me.TreeViewPermissions, TxtToGetReportName)
                        Me.DialogResult = Windows.Forms.DialogResult.Yes
                        Me.Close()

                    Else
                        FinishButton.Visible = False : HelpButton.Visible = False
                        cmdCancel.Enabled = False
                        If (RevokeMode = 0) Or ReplaceRadio.Checked = True Then
                            LoadAccountsOfSelectedShares(Me.lvwFolders)
                        End If
                        SaveSearch(False, TxtToGetReportName)

                        Me._searchInfo.IsSearchReport = True
                        Me.DialogResult = Windows.Forms.DialogResult.Yes
                        Me.Close()

                    End If
                    ' Execution continues after Close. _currentStep is set to the final step for
                    ' the mode (5 for RevokeMode 0, otherwise 6), and the rest of the routine
                    ' still runs.
                    If (RevokeMode = 0) Then
                        _currentStep = 5
                    Else
                        _currentStep = 6
                    End If
                End If
            End If
            SetStepBanner()
            ' ReportKey text with "Report" removed is converted implicitly to Short. For example,
            ' "Report12" gives 12. Text that does not convert raises an error, which the Catch
            ' below logs.
            If _managerSelectionInfo.ReportKey <> "" Then lRptNo = Replace(_managerSelectionInfo.ReportKey, "Report", "")
            If _currentStep = 1 Then

                cmdOK.Enabled = False
                OptionsPanel.Visible = True
                OptionsPanel.BringToFront()
                FinishButton.Visible = False
                HelpButton.Visible = False


            ElseIf _currentStep = 2 Then
                pnlFolders.Visible = True
                pnlFolders.BringToFront()
                FinishButton.Visible = False
                HelpButton.Visible = False
            ElseIf _currentStep = 3 Then

                If (RevokeMode = 1) Then

                    ConfirmPanel.Visible = True
                    ConfirmPanel.BringToFront()
                    FinishButton.Visible = False
                    HelpButton.Visible = False

                ElseIf (RevokeMode = 0) Then

                    ' In RevokeMode 0, step 3 is the summary screen. CollectSelectedPermissions
                    ' runs before BuildSummary so the summary reflects the current choices.
                    If Not String.Equals(cmdCancel.Text, "&Finish") Then

                        If Not String.Equals(Me.cmdCancel.Text, "&Finish") Then

                            CollectSelectedPermissions()
                            'Preparing for Apply screen
                            BuildSummary()
                            'Preparing for Apply screen ends here

                            OptionsDetailPanel.Visible = True
                            OptionsDetailPanel.BringToFront()
                            FinishButton.Visible = True
                            HelpButton.Visible = True
                        End If
                    End If

                End If

            ElseIf _currentStep = 4 Then
                If (RevokeMode = 1) Then
                    PermissionsPanel2.Visible = True
                    PermissionsPanel2.BringToFront()
                    TreeViewPermissions.ExpandAll()
                    ' The tree is fully expanded with its first root selected. This assumes
                    ' TreeViewPermissions has at least one node.
                    TreeViewPermissions.SelectedNode = TreeViewPermissions.Nodes(0)
                    FinishButton.Visible = False
                    HelpButton.Visible = False

                ElseIf (RevokeMode = 0) Then
                    If Not String.Equals(cmdCancel.Text, "&Finish") Then
                        FinishButton.Visible = False
                        HelpButton.Visible = False
                        DetailsPanel.Visible = True
                        DetailsPanel.BringToFront()
                        ' In RevokeMode 0, step 4 jumps straight to _lastStep and sets the Finish
                        ' caption. The next click therefore takes the finish branch at the top of
                        ' this routine.
                        _currentStep = _lastStep
                        Me.cmdCancel.Text = "&Finish"
                    End If
                End If
            ElseIf _currentStep = 5 Then
                ' Only RevokeMode 1 has a step-5 screen: the summary, built the same way as step 3
                ' of mode 0.
                If RevokeMode = 1 Then
                    CollectSelectedPermissions()
                    'Preparing for Apply screen
                    BuildSummary()

                    'Preparing for Apply screen ends here
                    FinishButton.Visible = True
                    HelpButton.Visible = True


                    OptionsDetailPanel.Visible = True
                    OptionsDetailPanel.BringToFront()

                End If

            ElseIf _currentStep = 6 Then
                If (Not String.Equals(cmdCancel.Text, "&Finish")) Then

                    FinishButton.Visible = False
                    HelpButton.Visible = False
                    DetailsPanel.Visible = True
                    DetailsPanel.BringToFront()
                End If

            End If

            ' The caption change to "&Finish" is what OnNextClick's next call, through this
            ' routine, uses to switch from navigating to finishing.
            If _currentStep = _lastStep Then
                Me.cmdCancel.Text = "&Finish"
                Me.cmdClose.Text = "&Close"
            End If

        Catch ex As Exception
            ' Reads the error through the Err object, which Visual Basic also fills for exceptions
            ' caught in a Try block.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "ToggleFrames")
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the tblSharedFoldersList rows for ReportID with one row per item in
    ''' pResultsListView. Details come from FolderObjectDictionary, keyed by each item's path text.
    ''' Errors are suppressed, so a failed step does not stop the loop.
    ''' </summary>
    Private Sub SaveSharedFolders(ByRef pResultsListView As ListView, _
                                  ByRef ReportID As String, _
                                  ByRef FolderObjectDictionary As Collection, _
                                  ByRef SQLSRV_ES_Names As String)

        On Error Resume Next
        Dim index As Short
        Dim FolderDetail As ReportScheduling.SharedFolderOptions
        Dim ServerName As String
        Dim DomainName As String
        Dim DbConnection As Object = Nothing
        Dim DBRecordset As Object = Nothing

        ' Existing rows for this report are deleted first, so saving again does not duplicate
        ' them.
        mGlob.Zap("tblSharedFoldersList", SQLSRV_ES_Names, "[ReportID] = " & mGlob.Quotes(ReportID))
        DbConnection = CreateObject("ADODB.Connection")

        If mGlob.OpenConnection(DbConnection, SQLSRV_ES_Names) = True Then

            DBRecordset = CreateObject("ADODB.Recordset")

            ' The condition 1=2 returns no rows. This opens an empty recordset used only to append
            ' new rows.
            If mGlob.OpenRecordSet(DBRecordset, "Select * from [tblSharedFoldersList] where 1=2", DbConnection, ReportScheduling.DomainTreeHelpers.CursorType.adOpenForwardOnly, ReportScheduling.DomainTreeHelpers.LockType.adLockOptimistic) Then

                For index = 0 To pResultsListView.Items.Count - 1
                    ' Err is cleared per item. A path missing from the Collection raises an error
                    ' on the lookup below, and that item is skipped.
                    Err.Clear()

                    FolderDetail = CType(FolderObjectDictionary(pResultsListView.Items.Item(index).Text), ReportScheduling.SharedFolderOptions)

                    If Err.Number = 0 Then
                        DBRecordset.AddNew()
                        ' Takes the server from the UNC path, between the leading "\\" and the
                        ' next backslash. For example, "\\srv01\share\dir" has its next "\" at
                        ' position 8, so Mid(text, 3, 5) gives "srv01".
                        ServerName = Mid(pResultsListView.Items.Item(index).Text, 3, InStr(3, pResultsListView.Items.Item(index).Text, "\") - 3)
                        ' The domain is read from the list item's ImageKey.
                        DomainName = pResultsListView.Items.Item(index).ImageKey
                        DBRecordset("ServerName") = ServerName
                        DBRecordset("Folder Path") = pResultsListView.Items.Item(index).Text
                        DBRecordset("Include subFolders") = FolderDetail.IncludeSubFolders
                        DBRecordset("Folder Level") = FolderDetail.SubFolderLevel
                        DBRecordset("ReportID") = ReportID
                        'added to store the domainname
                        DBRecordset("DomainName") = DomainName
                        DBRecordset.Update()
                    End If

                Next
                mGlob.CloseRecordset(DBRecordset, True)

            End If
            mGlob.CloseConnection(DbConnection)
        End If

    End Sub

    ''' <summary>
    ''' Packs the wizard selections into _managerSelectionInfo for the caller, and sets DialogResult
    ''' to OK. The Finish path in ToggleFrames then changes it to Yes. The ReportName argument is
    ''' not read here.
    ''' </summary>
    Private Sub PrepareFolderPermissionsReport(ByRef ReportName As String, ByRef pResultsListView As ListView, ByRef pTreeView As TreeView, ByVal SearchReportName As String)

        Dim index As Short
        Dim Folders As Integer
        Dim SelectedAccountCollection As New List(Of String)
        Dim AccountCollection As New List(Of String)
        Dim ControlCollection As New List(Of String)
        Dim ReportNameVariable As String = String.Empty

        Dim SelectedAceTypeCollection As List(Of String)

        Try

            Me.Refresh()
            Cursor.Current = Cursors.WaitCursor

            Folders = 0

            ' AccountCollection receives the folder path texts from pResultsListView, and Folders
            ' counts them. Both go into SharedFolderList and SharedFolderCounter.
            For index = 0 To pResultsListView.Items.Count - 1
                AccountCollection.Add(pResultsListView.Items.Item(index).Text)
                Folders = Folders + 1
            Next

            ' Account names are trimmed, blanks are dropped and duplicates are kept once. For
            ' example, " A", "A" and "" give the single entry "A".
            For Each inUserItem As ListViewItem In lvwSelectedAccounts.Items
                If Not String.IsNullOrEmpty(inUserItem.Text.Trim) Then
                    If Not SelectedAccountCollection.Contains(inUserItem.Text.Trim) Then
                        SelectedAccountCollection.Add(inUserItem.Text.Trim)
                    End If

                End If
            Next

            ' SelectedOptions stores the captions of the chosen controls. For example, choosing
            ' ApplyToFolderRadio adds only its caption plus any checked option boxes. The account
            ' and permission radio captions are added only under ApplyToFilesRadio.
            If ApplyToFolderRadio.Checked = True Then
                ControlCollection.Add(ApplyToFolderRadio.Text)
            Else
                ControlCollection.Add(ApplyToFilesRadio.Text)
            End If

            If ApplyToFilesRadio.Checked = True Then
                If ReplaceRadio.Checked = True Then
                    ControlCollection.Add(ReplaceRadio.Text)
                Else
                    ControlCollection.Add(InheritRadio.Text)
                End If

                If ApplyToSubfoldersRadio.Checked = True Then
                    ControlCollection.Add(ApplyToSubfoldersRadio.Text)
                Else
                    ControlCollection.Add(ApplyToAllRadio.Text)
                End If
            End If
            If ReplaceCheckBox.Checked = True Then ControlCollection.Add(ReplaceCheckBox.Text)
            If ApplySubdirsCheckBox.Checked = True Then ControlCollection.Add(ApplySubdirsCheckBox.Text)
            If FilesCheckBox2.Checked = True Then ControlCollection.Add(FilesCheckBox2.Text)

            SelectedAceTypeCollection = GetSelectedAceType()
            ' Refreshes ApplyPermissionList, which is copied into ApplyPermissions on the next
            ' line.
            CollectSelectedPermissions()

            _managerSelectionInfo.ApplyPermissions = ApplyPermissionList
            _managerSelectionInfo.SelectedOptions = ControlCollection
            _managerSelectionInfo.SharedFolderCounter = Folders
            _managerSelectionInfo.GroupsRequired = False
            _managerSelectionInfo.SharedFolderList = AccountCollection
            _managerSelectionInfo.IsDialogCancelled = False
            _managerSelectionInfo.SelectedAceTypeList = SelectedAceTypeCollection
            _managerSelectionInfo.SearchReportName = SearchReportName

            ' Each boolean flag mirrors one radio or checkbox, so the caller can read the same
            ' choices without parsing SelectedOptions captions.
            _managerSelectionInfo.RemoveAllAccount = IIf(ApplyToFolderRadio.Checked = True, True, False)
            _managerSelectionInfo.RemoveSelectedAccount = IIf(ApplyToFilesRadio.Checked = True, True, False)

            _managerSelectionInfo.RemoveoptionAllAccount = IIf(ReplaceRadio.Checked = True, True, False)
            _managerSelectionInfo.RemoveoptionselectedAccount = IIf(InheritRadio.Checked = True, True, False)

            _managerSelectionInfo.RemoveallPermissionsEntry = IIf(ApplyToSubfoldersRadio.Checked = True, True, False)
            _managerSelectionInfo.RemoveselectedPermissionsEntry = IIf(ApplyToAllRadio.Checked = True, True, False)

            _managerSelectionInfo.ExactMatch = IIf(ReplaceCheckBox.CheckState = CheckState.Checked, True, False)
            _managerSelectionInfo.ApplySubDirs = IIf(ApplySubdirsCheckBox.CheckState = CheckState.Checked, True, False)
            _managerSelectionInfo.ApplySubFiles = IIf(FilesCheckBox2.CheckState = CheckState.Checked, True, False)

            ' SelectedAccounts is assigned only when the selected-accounts scope is chosen.
            ' Otherwise it keeps whatever value it already had.
            If ApplyToFilesRadio.Checked = True Then
                _managerSelectionInfo.SelectedAccounts = SelectedAccountCollection
            End If


            ' LockWindowUpdate(0) releases any window-drawing lock before the form hands control
            ' back.
            mGlob.LockWindowUpdate(0)
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Cursor.Current = Cursors.Default
            mGlob.LockWindowUpdate(0)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "PrepareFolderPermissionsReport")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when at least one host listed for TaskName and EnumObjectType has no tblStatus
    ''' row for that share report. It returns False when the connection fails, when no hosts are
    ''' listed, or when every host has a status row.
    ''' </summary>
    Private Function IsReportPending(ByRef TaskName As String, ByRef EnumObjectType As String, ByRef SearchReportName As String) As Boolean
        Dim DbConnection As Object = Nothing
        Dim DbRecordset As Object = Nothing
        Dim NoError As Boolean = False
        Dim Resultflag As Boolean = False
        Dim Found As Boolean = False
        Dim HostName, ShareFileName As String
        Dim ReportResStatusTableName As String = String.Empty

        ' Keeps the text after the first "-". For example, "Share-Report1" gives "Report1". With
        ' no dash, InStr returns 0 and Mid starts at 1, so the whole string is used.
        ShareFileName = Mid(EnumObjectType, InStr(EnumObjectType, "-") + 1)

        ' The Access (MDB) and SQL back ends use different open and close helpers. Only SQL sets a
        ' table-name prefix. For MDB, ReportResStatusTableName stays empty and the plain table
        ' names are used.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            DbConnection = CreateObject("ADODB.Connection")
            NoError = mGlob.OpenConnection(DbConnection, ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            NoError = mGlob.OpenDBConnectionEx(DbConnection, ReportScheduling.StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            ReportResStatusTableName = ReportScheduling.StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
        End If

        If NoError = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                DbRecordset = CreateObject("ADODB.Recordset")
                Resultflag = mGlob.OpenRecordSet(DbRecordset, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(TaskName) & " And [Enum Object Type] = " & mGlob.Quotes(EnumObjectType), DbConnection, ReportScheduling.DomainTreeHelpers.CursorType.adOpenForwardOnly, ReportScheduling.DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Resultflag = mGlob.OpenRecordsetEx(DbConnection, DbRecordset, "Select * from [" & ReportResStatusTableName & "tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(TaskName) & " And [Enum Object Type] = " & mGlob.Quotes(EnumObjectType))
            End If

            If Resultflag = True Then
                Do While Not DbRecordset.EOF
                    HostName = DbRecordset("Host Name").Value
                    ' Removes a "DOMAIN\" prefix, so "CORP\HOST1" becomes "HOST1". The status
                    ' table is then searched by "\\HOST1".
                    If InStr(HostName, "\") <> 0 Then
                        HostName = Mid(HostName, InStr(HostName, "\") + 1)
                    End If
                    ' The first host with no status row is enough to mark the report pending, so
                    ' the loop stops there.
                    If mGlob.HasData("Select * from [" & ReportResStatusTableName & "tblStatus] where [Src] = " & mGlob.Quotes("\\" & HostName) & "  And [ReportName] = " & mGlob.Quotes(ShareFileName), SearchReportName) = False Then
                        Found = True
                        Exit Do
                    End If
                    DbRecordset.MoveNext()
                Loop

                ' The recordset is closed with the helper that matches how it was opened, before
                ' the connection is closed.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(DbRecordset, True)
                Else
                    mGlob.CloseRecordsetEx(DbRecordset)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(DbConnection)
            Else
                mGlob.CloseDBConnectionEx(DbConnection)
            End If

        End If

        Return Found

    End Function

End Class
End Namespace
