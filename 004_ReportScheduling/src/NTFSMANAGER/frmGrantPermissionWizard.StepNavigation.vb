' Runs a multi-step wizard for granting permissions on shared folders and files, with the forward
' button (cmdCancel) and the close button (cmdClose) as its two exits. Each click on cmdCancel
' goes to OnNextClicked, which checks the current step's inputs, raises CurrentStep up to LastStep
' and calls ToggleFrames. ToggleFrames shows that step's panel and relabels the button "&Finish"
' on the last step; a later click on "&Finish" saves the search. The numeric part of
' PermissionInfo.ReportKey selects which banners and step-1 processing apply. OnAddFolderClicked
' feeds lvwFolders, which LoadSummary and SaveSharedFolders read back.
Imports NTFSManagerCommon
Imports ReportScheduling
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form


#Region "Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Picks banner and subtitle text from CurrentStep and the number in ReportKey. For example,
    ''' "Report225" gives 225, which is above 220, so step 2 reads "Select a server to view users
    ''' and groups"; "Report210" gives the Shared Folders text instead. A key outside 201–299 leaves
    ''' both labels blank on steps 2 to 5.
    ''' </summary>
    Private Sub UpdateBannerForStep()

        '****************************************
        'This function sets the Banner values
        '****************************************
        Dim strScreenID As String
        Dim nScreenID As Short
        ' The key is parsed only after step 1, and step 1's text does not depend on it. From step
        ' 2 on, ReportKey must be "Report" followed by digits that fit in a Short, or CShort
        ' raises an error.
        If CurrentStep > 1 Then
            strScreenID = Me.PermissionInfo.ReportKey
            nScreenID = CShort(Replace(strScreenID, "Report", ""))
        End If

        ' Both labels are cleared first, so a step or key range with no matching branch shows
        ' blank text rather than the previous step's text.
        Me.lblBanner.Text = ""
        Me.SubtitleLabel.Text = ""
        If CurrentStep = 1 Then
            Me.lblBanner.Text = ":  Select Report"
            Me.SubtitleLabel.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf CurrentStep = 2 Then

            If nScreenID > 200 And nScreenID < 300 Then
                If nScreenID > 220 Then
                    Me.lblBanner.Text = ":  Select a server  to view users and groups"
                    Me.SubtitleLabel.Text = "Select a server, to retrieve available users and groups from."
                Else
                    Me.lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    Me.SubtitleLabel.Text = "Select a server, to retrieve available Shared Folders-list from."
                End If
            End If
        ElseIf CurrentStep = 3 Then

            If nScreenID > 200 And nScreenID < 300 Then
                If nScreenID > 220 Then
                    Me.lblBanner.Text = ":  Select User/Group Account(s)"
                    Me.SubtitleLabel.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    Me.lblBanner.Text = ": Select Shared Folder(s)"
                    Me.SubtitleLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf CurrentStep = 4 Then

            ' On step 4 only keys above 220 get text; keys 201–220 leave the banner empty.
            If nScreenID > 200 And nScreenID < 300 Then
                If nScreenID > 220 Then
                    Me.lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    Me.SubtitleLabel.Text = "Select one or more servers to retrieve available shares."
                End If

            End If
        ElseIf CurrentStep = 5 Then

            If nScreenID > 200 And nScreenID < 300 Then
                If nScreenID > 220 Then
                    Me.lblBanner.Text = ":  Select Shared Folder(s)"
                    Me.SubtitleLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Unchecks the replace option and disables SummaryPanel, then hands the remaining reset to
    ''' ResetInheritanceOptions2.
    ''' </summary>
    Private Sub ResetInheritanceOptions()
        '********************************************************
        'inits the access rules
        '********************************************************


        Me.ReplaceCheckBox.CheckState = System.Windows.Forms.CheckState.Unchecked
        Me.SummaryPanel.Enabled = False

        Call ResetInheritanceOptions2()

    End Sub

    ''' <summary>
    ''' These defaults already satisfy two of OnNextClicked's checks: _optSubfoldersOnly covers step
    ''' 3's access-control-type rule and DenyRadioButton2 covers step 4's assignment rule.
    ''' </summary>
    Private Sub SetDefaultCheckedOptions()
        '********************************************************
        'check the basic permissions
        '********************************************************


        Me._optDeny.Checked = True
        Me.DenyRadioButton2.Checked = True
        Me._optSubfoldersOnly.Checked = True


    End Sub
    ''' <summary>
    ''' Sorting is set before the items are cleared, so the ascending order stays in force for
    ''' folders added later.
    ''' </summary>
    Private Sub SetupFoldersListView(ByRef pVal As ListView)
        '********************************************************
        'inits the folders list view
        '********************************************************
        pVal.Refresh()
        pVal.Sorting = SortOrder.Ascending
        pVal.Sort()
        pVal.LabelEdit = False
        pVal.FullRowSelect = True
        pVal.HideSelection = False
        pVal.View = View.Details

        pVal.Items.Clear()

        pVal.Columns.Clear()
        pVal.Columns.Add("Folder Path")
        ' Converting the width to twips and back with a factor of 1 makes the single column as
        ' wide as the control, e.g. 400 pixels gives a 400-pixel column.
        pVal.Columns.Item(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(pVal.Width) * 1)


    End Sub
    ''' <summary>
    ''' Columns are appended, not replaced, and split 60/40 of the control width; a 300-pixel list
    ''' gives 180 and 120 pixels.
    ''' </summary>
    Private Sub SetupSelectedAccountsListView()
        '********************************************************
        'inits the accounts list view
        '********************************************************
        lvwSelectedAccounts.Sorting = SortOrder.Ascending
        lvwSelectedAccounts.Sort()
        lvwSelectedAccounts.HideSelection = False
        lvwSelectedAccounts.LabelEdit = False
        lvwSelectedAccounts.FullRowSelect = True
        lvwSelectedAccounts.View = View.Details
        lvwSelectedAccounts.Columns.Add("Account Name")
        lvwSelectedAccounts.Columns.Add("Account Type")
        lvwSelectedAccounts.Columns.Item(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.6)
        lvwSelectedAccounts.Columns.Item(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.4)
    End Sub
    ''' <summary>
    ''' IsDialogCancelled is set on the shared PermissionInfo before Close, so it can be read once
    ''' the form is gone.
    ''' </summary>
    Private Sub OnCancelDialog(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click

        Me.PermissionInfo.IsDialogCancelled = True

        Me.Close()

    End Sub

    ''' <summary>
    ''' Replaces all nodes with two roots whose key and text are both "shares" and "dc".
    ''' </summary>
    Private Sub PopulateServerTree(ByRef tv As TreeView)
        '********************************************************
        'inits the accounts tree
        '********************************************************
        tv.Nodes.Clear()
        tv.Nodes.Add("shares", "shares")
        tv.Nodes.Add("dc", "dc")


    End Sub

    ''' <summary>
    ''' Each failed check shows a message and exits before CurrentStep changes, so the user stays on
    ''' the same step.
    ''' </summary>
    Private Sub OnNextClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        '*************************************************************************************
        'Go to next page or finish dialog
        '*************************************************************************************
        On Error GoTo err_trap
        Dim oMember As Object

        ' Clears any tooltips left from the step being left.
        Me.HelpToolTip.RemoveAll()

        'make sure something is selected for granting permission
        If CurrentStep = 2 Then
            If lvwSelectedAccounts.Items.Count = 0 Then
                MessageBox.Show("Add at least one account for granting permission", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        ElseIf CurrentStep = 3 Then
            ' Step 3 needs AdvanAdvenumChecked to be true, then one of the two access-type
            ' options. When CheckAdvCheckBoxesChecked is true, HasMultipleCheckedNodes must also
            ' be true.
            If AdvanAdvenumChecked(Me.FolderTreeView) = True Then
                If _optSubfoldersOnly.Checked = False And _optThisFolderOnly.Checked = False Then
                    MessageBox.Show("Select at least one access control type", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If


                If CheckAdvCheckBoxesChecked(Me.FolderTreeView) Then
                    If HasMultipleCheckedNodes(Me.FolderTreeView) = False Then
                        MessageBox.Show("Select at least one advanced permission", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If

            Else
                MessageBox.Show("Select at least one permission for granting permission", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

        ElseIf CurrentStep = 4 Then

            ' Step 4 needs one of three assignment rules. When _optReadWrite is checked it also
            ' needs ThisFolder or Inherit, and when ReplaceCheckBox is checked one of the three
            ' inheritance options.
            If _optReadOnly.Checked = False And DenyRadioButton2.Checked = False And AllowRadioButton.Checked = False Then
                MessageBox.Show("Select at least one assignment rule from the list", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            If _optReadWrite.Checked Then
                If ThisFolderRadioButton.Checked = False And InheritRadioButton.Checked = False Then
                    MessageBox.Show("Select at least one option to block inheritance", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            End If

            If Me.ReplaceCheckBox.CheckState = System.Windows.Forms.CheckState.Checked Then
                If Me._optFullControl.Checked = False And Me.ThisFolderRadioButton.Checked = False And Me.InheritRadioButton.Checked = False Then
                    MessageBox.Show("Select at least one inheritance rule option", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            End If

        ElseIf CurrentStep = 5 Then
            'Request Save Search - CLUE-3328
            If Not Me.IsSearchLoaded Then
                ' Step 5 checks a typed name with IsValidSearchReport only when no saved search is
                ' loaded; an empty or blank name skips the check.
                If Not String.IsNullOrEmpty(Me._txtAccountFilter.Text.Trim()) Then
                    Dim ret As Boolean = IsValidSearchReport(Me._txtAccountFilter.Text.Trim())
                    If Not ret Then
                        MessageBox.Show("Template already exists.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
            End If
        End If

        '*************************************************************************************
        'if folder text box selected
        'click addfolder proc, if user selected addfolder centercommand button
        '*************************************************************************************
        If (Not Me.ActiveControl Is Nothing) Then
            ' With focus in the folder text box and text present, the click adds that folder and
            ' returns without moving to the next step.
            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                If Len(Trim(Me.txtFolderPath.Text)) <> 0 Then
                    Call OnAddFolderClicked(Me.cmdAddFolder, New System.EventArgs())
                    Exit Sub
                End If
            End If
        End If

        '*************************************************************************************
        'next page
        '*************************************************************************************
        If CurrentStep < LastStep Then
            ' On the last step CurrentStep stays put, and ToggleFrames runs again with the button
            ' already reading "&Finish", which is what triggers the save there.
            CurrentStep = CurrentStep + 1
        End If

        cmdOK.Enabled = True
        Call ToggleFrames()
        Exit Sub
' Any runtime error in the handler is logged under the handler's old name and the handler returns
' quietly.
err_trap:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "cmdCancel_Click")
        Exit Sub

    End Sub

    ''' <summary>
    ''' Trims the path and drops a trailing backslash, then checks its UNC form and duplicates and
    ''' resolves the computer's domain. It confirms the path exists before adding it to lvwFolders
    ''' with a domain key.
    ''' </summary>
    Private Sub OnAddFolderClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click

        '*************************************************************************************
        'adds folder path to be processed
        '*************************************************************************************


        On Error GoTo error_trap
        Dim strErrorString As String
        Dim oErrors As Object
        Dim strComputerName As String = String.Empty
        Dim strDomain, strFolderPath, strNTFSDomainName As String
        strDomain = String.Empty
        strNTFSDomainName = String.Empty
        strErrorString = String.Empty

        strFolderPath = Trim(Me.txtFolderPath.Text)

        IsAddingFolder = False

        ' Dropping one trailing backslash lets "\\srv\share\" and "\\srv\share" count as the same
        ' entry in the duplicate check below.
        If Strings.Right(strFolderPath, 1) = "\" Then
            strFolderPath = Mid(strFolderPath, 1, Len(strFolderPath) - 1)
        End If

        'validate folder name
        If DomainTreeHelpers.IsValidUNCPath(strFolderPath) = False Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If

        '*************************************************************************************
        'make sure the folderpath is not already in the list
        '*************************************************************************************
        If DomainTreeHelpers.ListItemPresent(Me.lvwFolders, strFolderPath) Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If


        If mGlob.GB_FullVersion = False Then


            ' When no computer name can be taken from the path, the domain lookup is skipped and
            ' strDomain stays empty.
            If mGlob.GetComputerNameFromUncPath(strFolderPath, strComputerName) Then
                If mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomain, strNTFSDomainName, oErrors) = True Then

                    If mGlob.ISEmpty(strDomain) Then
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")


                        Exit Sub
                    End If
                Else
                    strErrorString = "An unknown error occurred."
                    ' The first entry of oErrors replaces the generic text when the lookup
                    ' returned error details.
                    If IsNothing(oErrors) = False Then
                        strErrorString = oErrors(1)
                        oErrors = Nothing
                    End If

                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrorString, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub

                End If

            End If


        End If

        ' For every version, a failed lookup or an empty domain ends the add with a message; the
        ' path is not added.
        If mGlob.GetComputerNameFromUncPath(strFolderPath, strComputerName) Then
            If mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomain, strNTFSDomainName, oErrors) = True Then

                If mGlob.ISEmpty(strDomain) Then
                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")


                    Exit Sub
                End If
            Else
                strErrorString = "An unknown error occurred."
                If IsNothing(oErrors) = False Then
                    strErrorString = oErrors(1)
                    oErrors = Nothing
                End If

                MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrorString, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                Exit Sub

            End If

        End If


        ' The key joins both names with a "D" prefix, e.g. "DOM" and "NTDOM" give "DDOM\NTDOM".
        ' When either name is empty the item is added with an empty key.
        If mGlob.ISEmpty(strDomain) = False And mGlob.ISEmpty(strNTFSDomainName) = False Then
            Dim strDomainKey As String = String.Empty
            strDomainKey = "D" & strDomain & "\" & strNTFSDomainName

            ' The path must exist as a directory or a file, so single files are accepted too. On
            ' failure the jump to exit_trap skips UpdateButtonStates and keeps the typed text.
            If Not System.IO.Directory.Exists(strFolderPath) And Not System.IO.File.Exists(strFolderPath) Then
                MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                GoTo exit_trap

            Else
                Call Me.AddSharedFolderItem(Me.lvwFolders, strFolderPath, Me._sharedFolders, strDomainKey)
            End If


        Else
            If Not System.IO.Directory.Exists(strFolderPath) And Not System.IO.File.Exists(strFolderPath) Then
                MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                GoTo exit_trap

            Else
                Call Me.AddSharedFolderItem(Me.lvwFolders, strFolderPath, Me._sharedFolders, "")
            End If

        End If

        ' The text box is cleared only after a successful add.
        Call UpdateButtonStates()

        Me.txtFolderPath.Text = Nothing
' The error list is released on every normal exit, including the jumps from failed existence
' checks.
exit_trap:
        If IsNothing(oErrors) = False Then
            oErrors = Nothing
        End If
        Exit Sub
error_trap:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "cmdAddFolder_Click")
        Exit Sub

    End Sub
    ''' <summary>
    ''' Sets the banner, runs the finish-time save if due and takes n from ReportKey. It then shows
    ''' and raises the panel for CurrentStep and relabels cmdCancel "&amp;Finish" once the last step
    ''' is reached.
    ''' </summary>
    Public Sub ToggleFrames()

        Dim n As Short
        Dim strTempFolderPath As String = ""

        Dim strServerName As String = ""
        Dim intSelectedcount As Short = 0
        Dim FolderItems As New List(Of String)()
        Dim Folders As New Dictionary(Of String, List(Of String))()
        Try
            SetStepBanner()
            ' 255 lies in 201–299, so the save block below is entered on every call. It only acts
            ' when the caption is already "&Finish", i.e. on a click made while on the last step.
            ' Because the caption is set at the end of this method, first reaching the last step
            ' only relabels the button.
            n = 255

            'Request to save SEARCH - CLUE-3328
            If n > 200 And n < 300 Then
                Dim searchName As String = Me._txtAccountFilter.Text.Trim()
                ' A loaded search is saved and marked as a search report. With no name, options
                ' are collected under a placeholder name; with a name, the search is saved under
                ' it. cmdCancel is disabled in each case, so the save cannot run twice.
                If Me.cmdCancel.Text = "&Finish" And Me.IsSearchLoaded Then
                    Me.cmdCancel.Enabled = False
                    Me.SaveSearch(False, searchName)
                    Me.CurrentSearch.IsSearchReport = True
                ElseIf Me.cmdCancel.Text = "&Finish" Then
                    If String.IsNullOrEmpty(searchName) Then
                        searchName = "<New search(unsaved)>"
                        Me.cmdCancel.Enabled = False
                        Me.CollectPermissionOptions(REPORT_ID, Me.lvwFolders, Me.FolderTreeView, searchName)
                    Else
                        Me.cmdCancel.Enabled = False
                        Me.SaveSearch(False, searchName)
                    End If
                End If
            End If


            If Me.PermissionInfo.ReportKey <> "" Then
                ' n now takes the report key's number; an empty key leaves it at 255, which counts
                ' as above 220.
                n = CShort(Replace(Me.PermissionInfo.ReportKey, "Report", ""))
            End If

            If Me.CurrentStep = 1 Then
                Me.pnlFolders.Visible = True
                Me.pnlFolders.BringToFront()
                If n > 200 And n < 300 Then
                    If n > 220 Then
                        If n > 200 And n < 300 Then
                            If n > 220 Then


                                ' Step 1 with a key above 220 always ends in
                                ' ProcessSpecicUserShareInput, whether or not folders are already
                                ' listed.
                                If Me.lvwFolders.Items.Count = 0 Then
                                    Dim oAsyncState = New Object
                                    Me.IsInputFromProgram = True
                                    Me.IsInputFromProgram = False
                                End If
                                Call ProcessSpecicUserShareInput()
                            End If
                        End If
                    End If
                End If
            ElseIf Me.CurrentStep = 2 Then
                Me.pnlAccountsSelection.Visible = True
                Me.pnlAccountsSelection.BringToFront()

            ElseIf Me.CurrentStep = 3 Then
                Me.RadioPanel.Visible = True
                Me.RadioPanel.BringToFront()

                Me.FolderTreeView.ExpandAll()
                ' Nodes.Item(0) needs the tree to hold at least one root node by the time step 3
                ' is shown.
                Me.FolderTreeView.SelectedNode = Me.FolderTreeView.Nodes.Item(0)


            ElseIf Me.CurrentStep = 4 Then

                Me.OptionsPanel.Visible = True
                Me.OptionsPanel.BringToFront()


            ElseIf Me.CurrentStep = 5 Then

                Me.DetailsPanel.Visible = True
                Me.DetailsPanel.BringToFront()


            ElseIf Me.CurrentStep = 6 Then
                ' LoadSummary reads ApplyPermissionList, and CollectSelectedPermissions runs just
                ' before it each time step 6 is shown, so the summary is rebuilt on every arrival.
                CollectSelectedPermissions()
                LoadSummary()

                Me.PermissionPanel.Visible = True
                Me.PermissionPanel.BringToFront()
            End If

            If CurrentStep = LastStep Then
                Me.cmdCancel.Text = "&Finish"
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "ToggleFrames")
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds DescriptionTextBox as bold headings with normal-text lines in this order: folders,
    ''' accounts, permissions (only if any), access control type, apply to, assignment rule, then
    ''' the inheritance rule when ReplaceCheckBox is checked.
    ''' </summary>
    Private Sub LoadSummary()

        'populate the summary of the selected options
        Dim listSelectedPermission As ListViewItem
        Dim folder As String
        Try
            Dim intIndex As Integer = 0
            Me.DescriptionTextBox.Clear()
            DomainTreeHelpers.MakeBold(vbCrLf, Me.DescriptionTextBox)
            DomainTreeHelpers.MakeBold("Shared folder(s)/file(s):" & vbCrLf, Me.DescriptionTextBox)

            ' Entries are numbered only when there is more than one, e.g. "1. \\a\x" and "2.
            ' \\b\y"; a single folder gets a leading space instead. With an empty list
            ' Items.Item(0) raises an error, the Catch logs it and the rest of the summary is not
            ' written.
            If Me.lvwFolders.Items.Count > 1 Then
                For FolderIndex = 0 To lvwFolders.Items.Count - 1 Step 1
                    folder = Me.lvwFolders.Items.Item(FolderIndex).Text

                    DomainTreeHelpers.MakeNormal(FolderIndex + 1 & "." & Space(1) & folder & vbCrLf, Me.DescriptionTextBox)


                Next FolderIndex
            Else
                folder = Me.lvwFolders.Items.Item(0).Text
                DomainTreeHelpers.MakeNormal(Space(1) & folder & vbCrLf, Me.DescriptionTextBox)

            End If

            DomainTreeHelpers.MakeBold(vbCrLf, Me.DescriptionTextBox)
            DomainTreeHelpers.MakeBold("Accounts:" & vbCrLf, Me.DescriptionTextBox)
            intIndex = 1
            For Each listSelectedPermission In Me.lvwSelectedAccounts.Items
                ' AccountName is a member, not a local, so after the loop it holds the last listed
                ' account's name.
                AccountName = listSelectedPermission.Text.Trim

                DomainTreeHelpers.MakeNormal(intIndex & "." & Space(1) & AccountName & vbCrLf, Me.DescriptionTextBox)
                intIndex = intIndex + 1
            Next

            If ApplyPermissionList.Count > 0 Then

                DomainTreeHelpers.MakeBold(vbCrLf, Me.DescriptionTextBox)
                DomainTreeHelpers.MakeBold("Permissions:" & vbCrLf, Me.DescriptionTextBox)
                intIndex = 1
                For Each _perm As String In ApplyPermissionList
                    ' Permissions follow the same rule as folders: numbered only when there are
                    ' two or more.
                    If ApplyPermissionList.Count > 1 Then
                        DomainTreeHelpers.MakeNormal(intIndex & "." & Space(1) & _perm & vbCrLf, Me.DescriptionTextBox)
                        intIndex = intIndex + 1
                    Else
                        DomainTreeHelpers.MakeNormal(Space(1) & _perm & vbCrLf, Me.DescriptionTextBox)
                    End If
                Next

            End If

            DomainTreeHelpers.MakeBold(vbCrLf, Me.DescriptionTextBox)
            DomainTreeHelpers.MakeBold("Access Control Type:" & vbCrLf, Me.DescriptionTextBox)

            ' The summary reports _optSubfoldersOnly as "Allow" and _optThisFolderOnly as "Deny";
            ' this mapping, not the control names, decides the text.
            If _optSubfoldersOnly.Checked Then
                DomainTreeHelpers.MakeNormal("Allow" & vbCrLf, Me.DescriptionTextBox)
            ElseIf _optThisFolderOnly.Checked Then
                DomainTreeHelpers.MakeNormal("Deny" & vbCrLf, Me.DescriptionTextBox)
            End If


            DomainTreeHelpers.MakeBold(vbCrLf, Me.DescriptionTextBox)
            DomainTreeHelpers.MakeBold("Apply to:" & vbCrLf, Me.DescriptionTextBox)
            DomainTreeHelpers.MakeNormal(Space(1) & Me._cboPermissionLevel.Text.ToString() & vbCrLf, Me.DescriptionTextBox)

            If Me._chkApplyToSubfolders.CheckState = CheckState.Checked Then
                DomainTreeHelpers.MakeNormal(Space(1) & "(Apply these Permission to this objects and /or containers within this container only.)" & vbCrLf, Me.DescriptionTextBox)
            End If

            DomainTreeHelpers.MakeBold(vbCrLf, Me.DescriptionTextBox)
            DomainTreeHelpers.MakeBold("Assignment Rule:" & vbCrLf, Me.DescriptionTextBox)

            ' Mapping of the assignment rule: _optReadOnly removes all accounts and replaces them,
            ' AllowRadioButton replaces an existing account's permissions, and DenyRadioButton2
            ' adds to them.
            If _optReadOnly.Checked Then
                DomainTreeHelpers.MakeNormal("1." & Space(1) & "Remove all existing Accounts and Replace with the selected Accounts and Permissions." & vbCrLf, Me.DescriptionTextBox)
            ElseIf AllowRadioButton.Checked Then
                DomainTreeHelpers.MakeNormal("1." & Space(1) & "Replace the Account's existing Permissions with the new permissions, If the selected Account already exist in the permissions list" & vbCrLf, Me.DescriptionTextBox)
            ElseIf DenyRadioButton2.Checked Then
                DomainTreeHelpers.MakeNormal("1." & Space(1) & "Add the new Permissions to the Account's existing permissions, If the selected Account already exist in the permissions list" & vbCrLf, Me.DescriptionTextBox)
            End If

            ' These two checks are independent, so both lines can print, each numbered "2.".
            If Me._chkInheritPermissions.CheckState = CheckState.Checked Then
                DomainTreeHelpers.MakeNormal("2." & Space(1) & "Replace all the child object existing permissions with the inheritable permissions from this object " & vbCrLf, Me.DescriptionTextBox)
            End If

            If Me.InheritCheckBox.Checked Then
                DomainTreeHelpers.MakeNormal("2." & Space(1) & "Also apply the above to subfolders and files that do not have inheritance set (non-inherited folders and files)" & vbCrLf, Me.DescriptionTextBox)
            End If


            If Me.ReplaceCheckBox.CheckState = CheckState.Checked Then

                DomainTreeHelpers.MakeBold(vbCrLf, Me.DescriptionTextBox)
                DomainTreeHelpers.MakeBold("Inheritance Rule:" & vbCrLf, Me.DescriptionTextBox)
                ' Inheritance rule mapping: _optFullControl allows, ThisFolderRadioButton copies
                ' and InheritRadioButton removes the parent's inherited permissions.
                If Me._optFullControl.Checked Then
                    DomainTreeHelpers.MakeNormal("Allow Inherited permissions from the current object's parent" & vbCrLf, Me.DescriptionTextBox)
                ElseIf Me.ThisFolderRadioButton.Checked Then
                    DomainTreeHelpers.MakeNormal("Copy Inherited permissions from the current object's parent" & vbCrLf, Me.DescriptionTextBox)
                ElseIf Me.InheritRadioButton.Checked Then
                    DomainTreeHelpers.MakeNormal("Remove Inherited permissions from the current object's parent" & vbCrLf, Me.DescriptionTextBox)
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "LoadSummary")
        End Try
    End Sub


    ''' <summary>
    ''' Deletes the report's existing rows with Zap, then writes one row per listed folder through
    ''' ADO. Each folder's options are looked up in AccountInfo by its path text. The query "where
    ''' 1=2" returns no rows, only an empty recordset to call AddNew on.
    ''' </summary>
    Private Sub SaveSharedFolders(ByRef pVal As ListView, ByRef strReportId As String, ByRef AccountInfo As Collection, ByRef strDataFile As String)
        'function to update information in SharedFolders table
        On Error Resume Next
        Dim count As Int16
        Dim gcnSharedFolder As Object = Nothing

        Call mGlob.Zap("tblSharedFoldersList", strDataFile, "[ReportID] = " & mGlob.Quotes(strReportId))

        gcnSharedFolder = CreateObject("ADODB.Connection")
        If mGlob.OpenConnection(gcnSharedFolder, strDataFile) = True Then

            Dim grsSharedFolder As Object = Nothing
            grsSharedFolder = CreateObject("ADODB.Recordset")
            If mGlob.OpenRecordSet(grsSharedFolder, "Select * from [tblSharedFoldersList] where 1=2", gcnSharedFolder, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic) = True Then

                For count = 0 To pVal.Items.Count - 1

                    Err.Clear()
                    Dim udtAccountInfo As SharedFolderOptions = AccountInfo.Item(pVal.Items(count).Text)
                    If Err.Number = 0 Then
                        grsSharedFolder.AddNew()
                        ' The text between the leading "\\" and the next backslash goes to
                        ' "ServerName", e.g. "\\srv01\share\dir" gives "srv01". The item's
                        ' ImageKey goes to "DomainName".
                        Dim strDomain As String = Mid(pVal.Items(count).Text, 3, InStr(3, pVal.Items(count).Text, "\") - 3)
                        Dim strServerName As String = pVal.Items(count).ImageKey
                        grsSharedFolder("ServerName") = strDomain
                        grsSharedFolder("Folder Path") = pVal.Items(count).Text

                        grsSharedFolder("Include subFolders") = udtAccountInfo.IncludeSubFolders
                        grsSharedFolder("Folder Level") = udtAccountInfo.SubFolderLevel
                        grsSharedFolder("ReportID") = strReportId
                        grsSharedFolder("DomainName") = strServerName
                        grsSharedFolder.Update()
                    End If

                Next count


                ' The recordset is closed before its connection; if the connection fails to open,
                ' nothing after the delete runs.
                mGlob.CloseRecordset(grsSharedFolder, True)
            End If

            mGlob.CloseConnection(gcnSharedFolder)
        End If

    End Sub
End Class
End Namespace
