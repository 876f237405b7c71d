' Drives the step pages of a six-step copy-permissions wizard. As each tab is entered, its handler
' checks the input from the earlier steps; on a failure it shows a message and sends the user back
' to the earlier tab, and on success it sets the step labels. Targets typed into FilterTextBox
' pass UNC, duplicate, domain and existence checks before they reach TargetPermissionsList, and
' each one also gets a SharedFolderOptions entry in SearchCollection under the same lowercase key.
' The rule options keep one another consistent through chained CheckedChanged handlers, where
' setting Checked in one handler fires another. State shared across the form includes the flags in
' _permissionManagerInfo and mGlob.IsInputAlreadyGiven, and most runtime errors are logged through
' WriteToLog rather than shown.
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSMANAGER

    Partial Public Class FrmCopyPermissionsWizard
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' LoadWizard writes this into _permissionManagerInfo.ReportKey, and MarkInitialInputGiven
        ''' acts only while the key still equals this value.
        ''' </summary>
        Public Const REPORT_ID As String = "Report255"

        'Adds the new Share/Folder or records to listview
        Private Sub AddTargetClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveButton.Click

            ' Runs when RemoveButton is clicked, whatever the handler's name suggests, and adds
            ' the path typed in FilterTextBox to TargetPermissionsList. Each rejected check shows
            ' a message and leaves. Any runtime error, including one from reading a checked source
            ' item that is not there, jumps to ErrorHandler, which only logs it.
            On Error GoTo ErrorHandler

            Dim computerName As String = String.Empty
            Dim memberName As String
            Dim domainName As String = String.Empty
            memberName = String.Empty
            Dim targetPath As String
            Dim errorInfo As Object = Nothing
            Dim errorMessage As String = String.Empty

            targetPath = Trim(FilterTextBox.Text)

            ' _isUpdating is cleared before any validation, so it ends up False even when the path
            ' is rejected.
            _isUpdating = False

            ' Drops one trailing backslash, so \\server\share\ compares equal to \\server\share
            ' both against the source and against list keys. Only a single backslash is removed.
            If Microsoft.VisualBasic.Right(targetPath, 1) = "\" Then
                targetPath = Mid(targetPath, 1, Len(targetPath) - 1)
            End If

            'Checks whether the path is same as the existing scan path.
            'Do not add the record.
            If String.Equals(targetPath, SourcePermissionsList.CheckedItems(0).Text, StringComparison.InvariantCultureIgnoreCase) Then
                ' The comparison ignores case, so \\Server\Share matches \\server\share.
                ' CheckedItems(0) needs a checked source row, which ShowTargetStep requires before
                ' step two is accepted.
                MsgBox("The specified share/folder UNC path is same as the source share/folder UNC path.", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                Exit Sub
            End If

            'Check for Valid share name
            'Do not add the record if the UNC Path is invalid
            If Not ReportScheduling.DomainTreeHelpers.IsValidUNCPath(targetPath) Then
                ' This tests only the form of the text. Whether the path exists is tested after
                ' the domain lookup.
                MsgBox("The share/folder UNC path is incorrect.", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                Exit Sub
            End If

            'Compares the existing items in the list view.
            'Ignores the duplicate addition to the List Item.
            If ReportScheduling.DomainTreeHelpers.ListItemPresent(TargetPermissionsList, targetPath) Then
                ' AddSharePathToList also skips any path whose lowercase key is already in the
                ' list.
                MsgBox("The specified share/folder UNC path already exists in the list.", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                Exit Sub
            End If

            ' When GB_FullVersion is False, the computer's domain is resolved here and the add is
            ' refused if it cannot be. The block below repeats the same lookup for every edition,
            ' so in this case the lookup runs twice.
            If NTFSManagerCommon.mGlob.GB_FullVersion = False Then
                ' If no computer name can be taken from the path, this block is skipped without a
                ' message and the add goes on.
                If mGlob.GetComputerNameFromUncPath(targetPath, computerName) Then
                    If mGlob.GetComputerDomainName(computerName, Nothing, Nothing, True, Me.Handle.ToInt32, domainName, memberName, errorInfo) Then
                        If mGlob.ISEmpty(domainName) Then
                            MsgBox("Unable to determine the domain to which the computer belongs.", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                            Exit Sub
                        End If
                    Else
                        errorMessage = "An unknown error occurred."
                        ' The error info is indexed late-bound, and its element 1 replaces the
                        ' generic fallback as the text shown to the user.
                        If Not IsNothing(errorInfo) Then
                            errorMessage = errorInfo(1)
                            errorInfo = Nothing
                        End If
                        MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(computerName) & ":" & vbNewLine & errorMessage, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                        Exit Sub
                    End If
                End If
            End If

            'Retrieve the computer name, domain name and share name from UNC path
            If mGlob.GetComputerNameFromUncPath(targetPath, computerName) Then
                ' domainName and memberName are filled through the call's output arguments, and
                ' together they decide the image key below.
                If mGlob.GetComputerDomainName(computerName, Nothing, Nothing, True, Me.Handle.ToInt32, domainName, memberName, errorInfo) Then
                    If mGlob.ISEmpty(domainName) Then
                        MsgBox("Unable to determine the domain to which the computer belongs.", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                        Exit Sub
                    End If
                Else
                    errorMessage = "An unknown error occurred."
                    If Not IsNothing(errorInfo) Then
                        errorMessage = errorInfo(1)
                        errorInfo = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(computerName) & ":" & vbNewLine & errorMessage, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                    Exit Sub
                End If
            End If

            ' Both names must be non-empty to build an image key; for example, domain CORP and
            ' member FS01 give the key DCORP\FS01. Otherwise the item is added with an empty image
            ' key. Because And does not short-circuit, both tests are always evaluated.
            If Not mGlob.ISEmpty(domainName) And Not mGlob.ISEmpty(memberName) Then
                Dim strImageKey As String
                strImageKey = String.Empty
                strImageKey = "D" & domainName & "\" & memberName
                ' The path must exist as a directory or a file when it is added. On failure the
                ' code jumps to Exit_Line, which skips the clearing below, so the typed text stays
                ' in FilterTextBox for correction.
                If System.IO.Directory.Exists(targetPath) = False And System.IO.File.Exists(targetPath) = False Then
                    MsgBox("The share/folder UNC path is incorrect.", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                    GoTo Exit_Line
                End If
                ' Adds the list row and, under the same lowercase key, a SharedFolderOptions entry
                ' in SearchCollection.
                AddSharePathToList(TargetPermissionsList, targetPath, SearchCollection, strImageKey)
            Else
                If System.IO.Directory.Exists(targetPath) = False And System.IO.File.Exists(targetPath) = False Then
                    MsgBox("The share/folder UNC path is incorrect.", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                    GoTo Exit_Line
                End If
                AddSharePathToList(TargetPermissionsList, targetPath, SearchCollection, "")
            End If

            ' The text box is cleared only after a successful add; every early exit keeps what was
            ' typed.
            Me.FilterTextBox.Text = Nothing

            'Disables the remove button while adding the new UNC path
            Call UpdateRemoveButton()

' Shared exit for the existence failures; the success path also falls through to it.
Exit_Line:
            If Not IsNothing(errorInfo) Then errorInfo = Nothing
            Exit Sub


' Errors are only logged, so the user sees no message and the list stays as it was at the point of
' failure.
ErrorHandler:

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "btnAddTarget_Click")

        End Sub

        'Remove the target share when clicked the remove button
        Private Sub RemoveSelectedTargets(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectAllButton.Click

            ' Wired to SelectAllButton's Click. i holds the index of the row being removed, so the
            ' selection can move to the row that takes its place.
            Dim i As Integer
            i = 0

            Try

                If TargetPermissionsList.SelectedItems.Count > 0 Then
                    Dim Item As ListViewItem
                    For Each Item In TargetPermissionsList.SelectedItems
                        i = Item.Index
                        TargetPermissionsList.Items.Remove(Item)

                        'selects next index
                        If TargetPermissionsList.Items.Count > 0 Then
                            ' After the row at i is removed, the row below it moves up to i and is
                            ' selected. If the removed row was the last one, the new last row is
                            ' selected instead. Example: with 5 rows, removing index 4 leaves 4
                            ' rows, and since 4 is not below the count, index 3 is selected;
                            ' removing index 1 selects the row that was at index 2.
                            If TargetPermissionsList.Items.Count > i Then
                                TargetPermissionsList.Items(i).Selected = True
                            Else
                                TargetPermissionsList.Items(TargetPermissionsList.Items.Count - 1).Selected = True
                            End If
                        End If
                    Next
                Else
                    ' //select the last item
                    If TargetPermissionsList.Items.Count > 0 Then TargetPermissionsList.Items(TargetPermissionsList.Items.Count - 1).Selected = True
                End If

                ' An emptied target list puts the placeholder text back into TargetDriveComboBox.
                If TargetPermissionsList.Items.Count = 0 Then
                    TargetDriveComboBox.Text = "--Select a Profile--"
                End If

            Catch ex As System.Exception

                ' Logs through the Err object, which the Catch block also fills, then falls back
                ' to selecting the last remaining row.
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "RemoveTargetItem")

                ' // reselect last item If Delete error
                If TargetPermissionsList.Items.Count > 0 Then TargetPermissionsList.Items(TargetPermissionsList.Items.Count - 1).Selected = True

            End Try

        End Sub

        ''' <summary>
        ''' Runs when step three's page is entered. If any target equals the checked source,
        ''' ignoring case, or if the target list is empty, the user is sent back to the tab at index
        ''' 1. The step-three labels are set only after both checks pass.
        ''' </summary>
        Private Sub ValidateTargetList(ByVal sender As Object, ByVal e As System.EventArgs) Handles StepThreePage.Enter
            Try
                For Each item As ListViewItem In TargetPermissionsList.Items
                    If (String.Equals(item.Text, SourcePermissionsList.CheckedItems(0).Text, StringComparison.InvariantCultureIgnoreCase)) Then
                        MsgBox("Source share/folder exists in target share(s)/folder(s) list.", MsgBoxStyle.Information, "NTFS Security Manager")
                        MainTabs.SelectTab(1)
                        Exit Sub
                    End If
                Next

                Dim count As Integer
                count = TargetPermissionsList.Items.Count

                If count = 0 Then
                    MsgBox("Add at least one target share/folder to the list.", CType(MsgBoxStyle.Information + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                    MainTabs.SelectTab(1)
                    Exit Sub
                Else
                    lblStep.Text = "Step 3 of 6: Select Permissions/Access Control Entries"
                    lblDescription.Text = "The following list displays the permissions/access control list of source Share/folder. Select the permissions to copy to the target share(s)/folder(s)."
                End If
            Catch ex As System.Exception
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "permissions/ACL selection")
            End Try
        End Sub

        ''' <summary>
        ''' Entering step four requires at least one checked row in ResultsList, the same list that
        ''' ShowTargetStep requires to be non-empty. Otherwise the user goes back to the tab at
        ''' index 2.
        ''' </summary>
        Private Sub ShowApplyRulesStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles StepFourPage.Enter
            Try
                Dim count As Integer
                count = ResultsList.CheckedItems.Count

                If count = 0 Then
                    MsgBox("Select at least one permission/access control entry from the list to copy.", CType(MsgBoxStyle.Information + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                    MainTabs.SelectTab(2)
                    Exit Sub
                Else
                    lblStep.Text = "Step 4 of 6: Apply Rules "
                    lblDescription.Text = "Select the rules using which you would like to copy permissions to the selected target shared folder(s)\file(s) permission list."

                End If
            Catch ex As System.Exception
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Apply Rules")
            End Try

        End Sub

        ''' <summary>
        ''' The checks run in order, stop at the first failure and each return to the tab at index
        ''' 3. They require an assignment choice among FolderRadio, CopyAllRadio and ShareRadio;
        ''' then, when ReplaceExistingCheckBox is on, one of the four inheritance options; then,
        ''' when LocalGroupRadio is on, GlobalGroupRadio or UserRadio as well.
        ''' </summary>
        Private Sub ShowSaveTemplateStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles StepFivePage.Enter
            Try
                If FolderRadio.Checked = False And CopyAllRadio.Checked = False And ShareRadio.Checked = False Then
                    MsgBox("Select at least one assignment rule.", CType(MsgBoxStyle.Information + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                    MainTabs.SelectTab(3)
                    Exit Sub
                ElseIf ReplaceExistingCheckBox.Checked = True And AllUsersRadio.Checked = False And LocalGroupRadio.Checked = False And GlobalGroupRadio.Checked = False And UserRadio.Checked = False Then
                    MsgBox("Select at least one inheritance rule.", CType(MsgBoxStyle.Information + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                    MainTabs.SelectTab(3)
                    Exit Sub
                ElseIf LocalGroupRadio.Checked = True And GlobalGroupRadio.Checked = False And UserRadio.Checked = False Then
                    MsgBox("Select at least one option to block inheritance.", CType(MsgBoxStyle.Information + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                    MainTabs.SelectTab(3)
                    Exit Sub
                Else
                    lblStep.Text = "Step 5 of 6: Save as Template(Optional)"
                    lblDescription.Text = "Enter a name and description to save the input settings as a template. You may reuse this template later."
                End If
            Catch ex As System.Exception
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Save Template")
            End Try
        End Sub

        ''' <summary>
        ''' Turning ReplaceExistingCheckBox off unchecks the four options before disabling them.
        ''' Unchecking GlobalGroupRadio or UserRadio fires their handlers, which re-enable
        ''' AllUsersRadio, so AllUsersRadio must be disabled after the unchecking. Turning it on
        ''' enables only AllUsersRadio, LocalGroupRadio and SelectAllButton2; GlobalGroupRadio and
        ''' UserRadio wait for LocalGroupRadio.
        ''' </summary>
        Private Sub ToggleInheritanceOptions(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReplaceExistingCheckBox.CheckedChanged
            If ReplaceExistingCheckBox.Checked Then
                AllUsersRadio.Enabled = True
                LocalGroupRadio.Enabled = True
                SelectAllButton2.Enabled = True
            Else
                GlobalGroupRadio.Checked = False
                UserRadio.Checked = False
                AllUsersRadio.Checked = False
                LocalGroupRadio.Checked = False
                AllUsersRadio.Enabled = False
                LocalGroupRadio.Enabled = False
                GlobalGroupRadio.Enabled = False
                UserRadio.Enabled = False
                SelectAllButton2.Enabled = False
                ApplyButton.Enabled = False
                ResetButton.Enabled = False
            End If
        End Sub

        ''' <summary>
        ''' Checking AllUsersRadio disables and clears GlobalGroupRadio and UserRadio and disables
        ''' the Apply and Reset buttons. Unchecking it enables all four again, whatever state
        ''' LocalGroupRadio is in.
        ''' </summary>
        Private Sub ToggleBlockInheritanceOptions(ByVal sender As Object, ByVal e As System.EventArgs) Handles AllUsersRadio.CheckedChanged
            If AllUsersRadio.Checked Then
                GlobalGroupRadio.Enabled = False
                UserRadio.Enabled = False
                GlobalGroupRadio.Checked = False
                UserRadio.Checked = False

                ApplyButton.Enabled = False
                ResetButton.Enabled = False
            Else
                GlobalGroupRadio.Enabled = True
                UserRadio.Enabled = True
                ApplyButton.Enabled = True
                ResetButton.Enabled = True
            End If
        End Sub
        ''' <summary>
        ''' Both branches leave AllUsersRadio enabled. Checking GlobalGroupRadio while AllUsersRadio
        ''' is checked unchecks it, and that change runs ToggleBlockInheritanceOptions, which
        ''' re-enables UserRadio and the Apply and Reset buttons.
        ''' </summary>
        Private Sub SyncOption1Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles GlobalGroupRadio.CheckedChanged
            If GlobalGroupRadio.Checked Then
                AllUsersRadio.Checked = False
                AllUsersRadio.Enabled = True
            Else
                AllUsersRadio.Enabled = True
            End If
        End Sub

        ''' <summary>
        ''' Applies the same rule as SyncOption1Changed, for UserRadio.
        ''' </summary>
        Private Sub SyncOption2Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles UserRadio.CheckedChanged
            If UserRadio.Checked Then
                AllUsersRadio.Checked = False
                AllUsersRadio.Enabled = True
            Else
                AllUsersRadio.Enabled = True
            End If
        End Sub

        ''' <summary>
        ''' LocalGroupRadio controls whether GlobalGroupRadio, UserRadio and the Apply and Reset
        ''' buttons are enabled. Turning it off only disables the two options and leaves their
        ''' checked state as it was.
        ''' </summary>
        Private Sub ToggleInheritanceSubOptions(ByVal sender As Object, ByVal e As System.EventArgs) Handles LocalGroupRadio.CheckedChanged
            If LocalGroupRadio.Checked Then
                GlobalGroupRadio.Enabled = True
                UserRadio.Enabled = True
                ApplyButton.Enabled = True
                ResetButton.Enabled = True
            Else
                GlobalGroupRadio.Enabled = False
                UserRadio.Enabled = False
                ApplyButton.Enabled = False
                ResetButton.Enabled = False
            End If
        End Sub

        ''' <summary>
        ''' Acts only when CopyAllRadio becomes checked: FolderRadio, ShareRadio and AdvancedCheck
        ''' are cleared and the two radios disabled. Re-enabling is left to ToggleAssignmentOptions
        ''' when CopySelectedRadio becomes checked.
        ''' </summary>
        Private Sub ClearAssignmentOptions(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyAllRadio.CheckedChanged
            If CopyAllRadio.Checked Then
                FolderRadio.Checked = False
                ShareRadio.Checked = False
                FolderRadio.Enabled = False
                ShareRadio.Enabled = False
                AdvancedCheck.Checked = False

            End If

        End Sub
        ''' <summary>
        ''' While CopySelectedRadio is checked, the assignment choices are enabled; otherwise
        ''' FolderRadio, ShareRadio and AdvancedCheck are disabled and cleared.
        ''' </summary>
        Private Sub ToggleAssignmentOptions(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopySelectedRadio.CheckedChanged
            If CopySelectedRadio.Checked Then
                FolderRadio.Enabled = True
                ShareRadio.Enabled = True
                AdvancedCheck.Enabled = True
            ElseIf Not CopySelectedRadio.Checked Then
                FolderRadio.Enabled = False
                ShareRadio.Enabled = False
                AdvancedCheck.Enabled = False
                FolderRadio.Checked = False
                ShareRadio.Checked = False
                AdvancedCheck.Checked = False

            End If
        End Sub
        ''' <summary>
        ''' Step two is accepted only when the source list is non-empty, exactly one source row is
        ''' checked and ResultsList holds entries; an empty ResultsList is reported as access
        ''' denied. Each failure returns to the tab at index 0 with HelpButton disabled, and
        ''' HelpButton is enabled only on success. The one-checked rule is what lets AddTargetClick
        ''' and ValidateTargetList read CheckedItems(0).
        ''' </summary>
        Private Sub ShowTargetStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles StepTwoPage.Enter
            Try
                Dim count As Integer
                count = SourcePermissionsList.Items.Count

                If count = 0 Then
                    MsgBox("Add source share/folder to the list.", CType(MsgBoxStyle.Information + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                    MainTabs.SelectTab(0)
                    HelpButton.Enabled = False
                    Exit Sub
                End If
                Dim Count1 As Integer
                Count1 = SourcePermissionsList.CheckedItems.Count

                If Count1 = 0 Then
                    MsgBox("Select a source share/folder from the list.", CType(MsgBoxStyle.Information + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                    MainTabs.SelectTab(0)
                    HelpButton.Enabled = False
                    Exit Sub
                ElseIf Count1 > 1 Then
                    MsgBox("Maximum source share/folder count is 1.", CType(MsgBoxStyle.Information + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                    MainTabs.SelectTab(0)
                    HelpButton.Enabled = False
                    Exit Sub
                Else
                    If ResultsList.Items.Count = 0 Then
                        MsgBox("You do not have permissions to use this selected share/folder. Access is denied.", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "NTFS Security Manager")
                        MainTabs.SelectTab(0)
                        HelpButton.Enabled = False
                        Exit Sub
                    Else
                        HelpButton.Enabled = True
                        lblStep.Text = "Step 2 of 6: Select Target Shared Folder(s)/File(s)"
                        lblDescription.Text = "Enter the full path of target shared folder/file. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file."
                    End If
                End If

            Catch ex As System.Exception
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Target folder selection")
            End Try

        End Sub

        ''' <summary>
        ''' Restores the Next caption, which the summary step changes to Finish, and disables
        ''' HelpButton. The ampersand makes N the keyboard accelerator.
        ''' </summary>
        Private Sub ShowSourceStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles StepOnePage.Enter

            Try
                FinishButton.Text = "&Next"
                HelpButton.Enabled = False
                lblStep.Text = "Step 1 of 6: Select Source Shared Folder/File"
                lblDescription.Text = "Enter the full path of a source shared folder/file. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file."

            Catch ex As System.Exception
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Source folder selection")
            End Try

        End Sub

        ''' <summary>
        ''' Activated fires each time the form regains focus, so these tests repeat on every
        ''' activation. The shared flag is set only for this report key, with no saved search
        ''' loaded, the form visible, the selected tab's text equal to 1 and the source list still
        ''' empty. Once set, it stays set until ResetInputGiven clears it on close.
        ''' </summary>
        Private Sub MarkInitialInputGiven(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
            If _permissionManagerInfo.ReportKey = REPORT_ID And Not IsSearchLoaded Then
                If Not mGlob.IsInputAlreadyGiven Then
                    If Me.Visible = True Then
                        ' From here on, errors in this handler are skipped rather than raised.
                        On Error Resume Next
                        If MainTabs.SelectedTab.Text = "1" Then
                            Dim Obj As New Object()
                            If SourcePermissionsList.Items.Count = 0 Then
                                mGlob.IsInputAlreadyGiven = True
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Clears the shared flag so the next opening of the wizard starts with it False.
        ''' </summary>
        Private Sub ResetInputGiven(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
            mGlob.IsInputAlreadyGiven = False
        End Sub

        ''' <summary>
        ''' A confirmation is asked for only when IsDialogCancelled is set, as CancelWizard does; a
        ''' close started any other way while the flag is False goes through without a prompt.
        ''' Answering No cancels the close and keeps the flag True, so the next attempt asks again.
        ''' </summary>
        Private Sub ConfirmClose(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            If _permissionManagerInfo.IsDialogCancelled Then
                Dim dr As DialogResult = MessageBox.Show("Are you sure you want to close the Copy Permissions wizard?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                If dr = System.Windows.Forms.DialogResult.No Then
                    e.Cancel = True
                    _permissionManagerInfo.IsDialogCancelled = True
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                End If
            End If

        End Sub

        'Closing the copy permission wizard
        Private Sub CancelWizard(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackButton.Click
            ' Wired to BackButton. The flag must be set before Close so that ConfirmClose shows
            ' its prompt.
            _permissionManagerInfo.IsDialogCancelled = True
            Me.Close()
        End Sub

        ''' <summary>
        ''' For a new search, a non-blank template name that IsValidSearchReport rejects is reported
        ''' as an existing template and sends the user back to the tab at index 4. A blank name
        ''' skips the check, and a loaded search skips the name check entirely.
        ''' </summary>
        Private Sub ShowSummaryStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConfirmPage.Enter
            Try
                If IsSearchLoaded = False Then

                    If String.IsNullOrEmpty(CommentTextBox.Text.Trim) = False Then
                        If Not IsValidSearchReport(CommentTextBox.Text.Trim) Then
                            MessageBox.Show("Template already exists.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)

                            MainTabs.SelectTab(4)
                            Exit Sub
                        End If
                    End If

                End If

                ' The summary is rebuilt on every entry, so changes made on earlier tabs show each
                ' time. The Finish caption is set only after the rebuild succeeds.
                BuildSelectionSummary()
                lblStep.Text = "Step 6 of 6: Summary Report"
                lblDescription.Text = "Shows the details of all inputs provided in the wizard"

                FinishButton.Text = "&Finish"

            Catch ex As System.Exception
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Show SummaryReport")
            End Try
        End Sub

        ''' <summary>
        ''' Uses the form field _currentItemIndex as the loop counter, so after either loop it holds
        ''' the row count. Checking the box also clears SubfoldersCheck and InheritCheck before
        ''' every row is checked.
        ''' </summary>
        Private Sub SelectAllPermissions(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectAllCheckBox.Click
            Try
                Dim lst_PermsItemCount As Integer

                lst_PermsItemCount = ResultsList.Items.Count

                If SelectAllCheckBox.Checked = True Then
                    SubfoldersCheck.Checked = False
                    InheritCheck.Checked = False
                    For Me._currentItemIndex = 0 To lst_PermsItemCount - 1
                        ResultsList.Items(_currentItemIndex).Checked = True
                    Next

                ElseIf SelectAllCheckBox.Checked = False Then
                    For Me._currentItemIndex = 0 To lst_PermsItemCount - 1
                        ResultsList.Items(_currentItemIndex).Checked = False
                    Next
                End If

                ' Sets the box again when every row is checked. With an empty list both counts are
                ' zero, so the box ends up checked even after it was cleared.
                If ResultsList.Items.Count = ResultsList.CheckedItems.Count Then
                    SelectAllCheckBox.Checked = True
                End If
            Catch ex As System.Exception
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "SelectAll Permissions")
            End Try
        End Sub

        'add item to servers listview
        Private Sub AddSharePathToList(ByRef listView As ListView, ByRef path As String, ByRef items As Collection, ByVal imageKey As String)

            ' Errors are skipped line by line. Looking up the lowercase path key returns Nothing
            ' when no item has it, so paths that differ only in case count as the same item, and
            ' an existing item is left unchanged.
            On Error Resume Next

            If listView Is Nothing Then Exit Sub
            Err.Clear()

            ' // can either be a domain, server or a list item
            Dim item As ListViewItem
            item = listView.Items(LCase(path))
            If item Is Nothing Then

                ' The key is the lowercase path, while the shown text keeps the original case; for
                ' example, \\Srv\Data is stored under the key \\srv\data.
                item = listView.Items.Add(LCase(path), path, imageKey)
                Err.Clear()

                ' A fresh SharedFolderOptions supplies the default subfolder settings shown in the
                ' new row's columns.
                Dim folderInfo As New ReportScheduling.SharedFolderOptions
                folderInfo.SharedFolderName = path
                Dim includeSubFolders As Boolean
                includeSubFolders = folderInfo.IncludeSubFolders
                Dim subFolderLevel As Short
                subFolderLevel = folderInfo.SubFolderLevel

                ' The collection uses the same key as the list. Adding a key that already exists
                ' raises an error, which Resume Next skips.
                items.Add(folderInfo, LCase(path))
                folderInfo = Nothing

                ' A new item holds one sub item, its own text, so the Else branch normally runs
                ' and inserts the include flag as column 1, shown as True or False.
                If item.SubItems.Count > 1 Then
                    item.SubItems(0).Text = includeSubFolders
                Else
                    item.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, includeSubFolders))

                End If

                ' A level of 0 is shown as All; any other level is shown as its number, for
                ' example 3.
                If subFolderLevel = 0 Then
                    If item.SubItems.Count > 2 Then
                        item.SubItems(1).Text = "All"
                    Else
                        item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If
                Else
                    If item.SubItems.Count > 2 Then
                        item.SubItems(1).Text = subFolderLevel
                    Else
                        item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, subFolderLevel))
                    End If
                End If
            End If

        End Sub

        'Addds records to the listview
        Private Sub AddSharePathToListSecond(ByRef listView As ListView, ByRef path As String, ByRef items As Collection, ByVal imageKey As String)

            ' Follows the same steps as AddSharePathToList: a lowercase key, a default
            ' SharedFolderOptions entry in the collection, then the include-flag and level
            ' columns, with 0 shown as All.
            On Error Resume Next

            If listView Is Nothing Then Exit Sub
            Err.Clear()

            ' // can either be a domain, server or a list item
            Dim item As ListViewItem
            item = listView.Items(LCase(path))
            If item Is Nothing Then

                item = listView.Items.Add(LCase(path), path, imageKey)
                Err.Clear()

                Dim folderInfo As New ReportScheduling.SharedFolderOptions
                folderInfo.SharedFolderName = path
                Dim includeSubFolders As Boolean
                includeSubFolders = folderInfo.IncludeSubFolders
                Dim subFolderLevel As Short
                subFolderLevel = folderInfo.SubFolderLevel

                items.Add(folderInfo, LCase(path))
                folderInfo = Nothing

                If item.SubItems.Count > 1 Then
                    item.SubItems(0).Text = includeSubFolders
                Else
                    item.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, includeSubFolders))
                End If

                If subFolderLevel = 0 Then
                    If item.SubItems.Count > 2 Then
                        item.SubItems(1).Text = "All"
                    Else
                        item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If
                Else
                    If item.SubItems.Count > 2 Then
                        item.SubItems(1).Text = subFolderLevel
                    Else
                        item.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, subFolderLevel))
                    End If
                End If
            End If

        End Sub
        'Enable and disable remove button of target share,if source containers items were not added
        Private Sub UpdateRemoveButton()
            ' SelectAllButton's Click runs RemoveSelectedTargets, so the button is enabled only
            ' while there is a target to remove.
            If TargetPermissionsList.Items.Count <> 0 Then
                SelectAllButton.Enabled = True
            Else
                SelectAllButton.Enabled = False
            End If
        End Sub

        Private Sub UpdateSourceOptionsState()
            ' With one source row or more, the same source-entry controls are disabled and
            ' NextButton is enabled. A single row is also checked automatically, which satisfies
            ' step two's one-checked rule. An empty list changes nothing.
            If SourcePermissionsList.Items.Count > 1 Then
                BrowseButton2.Enabled = False
                TargetPathTextBox.Enabled = False
                PreviousButton.Enabled = False
                CloseButton.Enabled = False
                RefreshButton.Enabled = False
                AddButton.Enabled = False
                SourceDriveComboBox.Enabled = False

                ExportButton.Enabled = False

                NextButton.Enabled = True

            ElseIf SourcePermissionsList.Items.Count = 1 Then
                SourcePermissionsList.Items(0).Checked = True
                BrowseButton2.Enabled = False
                TargetPathTextBox.Enabled = False
                PreviousButton.Enabled = False
                CloseButton.Enabled = False
                RefreshButton.Enabled = False
                AddButton.Enabled = False
                SourceDriveComboBox.Enabled = False
                ExportButton.Enabled = False

                NextButton.Enabled = True

            End If
        End Sub

        Private Sub LoadWizard(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Dim levelOptionFlag As Boolean
            Dim levelOptions As String = String.Empty

            Try
                ' Table checks run only for the backend in use, MDB or SQL; any other setting
                ' skips them. The Enumerator tables are checked before the report key is stored,
                ' and the Permission Manager tables after.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ReportScheduling.StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                End If

                ' Stored here on load so that MarkInitialInputGiven, which runs on activation,
                ' sees the report key.
                _permissionManagerInfo.ReportKey = REPORT_ID

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Permission Manager")
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ReportScheduling.StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Permission Manager")
                End If

                ' IIf evaluates both of its arguments, so both DbName and SingleSQLDbName are
                ' called for Power Search, and one result is kept according to the backend.
                GetFolderPermBuiltinReportLevelOptions(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Power Search"), ReportScheduling.StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search")), levelOptions, levelOptionFlag, ReportScheduling.StartupHelpers.GObj_DataHandler.GetTableResName("Power Search"), "")

                ' Builds a default report name from the current date and the time of day, with the
                ' time's colons replaced by periods.
                TempReportName = Support.Format(Today, "yyyy-mm-dd") & " " & Replace(TimeOfDay, ":", ".")

                ' A saved search is loaded last, after the database tables have been checked.
                If IsSearchLoaded Then
                    LoadExistingSearch(SearchReportName)
                End If
            Catch ex As Exception
                ' Load failures are only logged, and the form still opens.
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Load CopyPermissionWizard")
            End Try

        End Sub
    End Class
End Namespace
