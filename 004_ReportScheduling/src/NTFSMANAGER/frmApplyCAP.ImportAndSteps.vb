' Imports newline-delimited UNC paths from a text file into the wizard's path list, then drives
' the later wizard steps that pick a central access policy and show its rules. The form saves the
' chosen paths, policy and template details and hands them to the caller. Prepare runs the import
' behind the processing dialog and reports the outcome, using the _evalLimitWarned flag that the
' import resets. Choosing a type in TypeComboBox lists the central access rules from the domain
' controller of the first listed path. SaveSearch persists folders, policy and report details in
' that order and, unless data collection proceeds, fills _permissionInfo and closes the form with
' OK.
Imports System.IO
Imports DynamicAccessControl
Imports NTFSManagerCommon
Imports NTFSMANAGER.b

Namespace NTFSMANAGER
Partial Public Class frmApplyCAP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cleared by SaveSearch only after every save call has returned without an exception.
    ''' </summary>
    Private _hasUnsavedChanges As Boolean
    ''' <summary>
    ''' Filled in LoadAvailableCars from the first listed path.
    ''' </summary>
    Private _computerName As String
    Private _accessControlService As GetDAC
    ''' <summary>
    ''' Each entry is read as "name#sid" when matching the policy chosen in the combo box.
    ''' </summary>
    Private _applicableCaps As List(Of String)
    ''' <summary>
    ''' Late-bound object whose DACParse turns an SDDL string into a list of ACE description
    ''' strings.
    ''' </summary>
    Private _daclParser As Object



    ''' <summary>
    ''' Returns True once at least one path from the file has been added; a file with no usable
    ''' entries returns False even though no error occurred.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean

        Dim ff As Short
        Dim strPath As String = ""
        Dim blnResult As Boolean

        ' Any runtime error jumps to PROC_ERR, which logs it and returns False through PROC_EXIT
        ' so the file handle is still closed.
        On Error GoTo PROC_ERR

        Dim strDomainName As String
        Dim strPreFixADPath As String
        Dim strErrorText As String
        Dim objErrorCodeArr As Object
        Dim strObjectUnderAD As String
        If ISEmpty(strFilePathName) Then

        Else
            Cursor.Current = Cursors.WaitCursor
            ' FreeFile gives a handle that is not in use, so ff becomes nonzero, which PROC_EXIT
            ' relies on to decide whether to close.
            ff = FreeFile()
            FileOpen(ff, strFilePathName, OpenMode.Input)
            ' Reset per import so Prepare can tell whether a warning was already shown during this
            ' run.
            _evalLimitWarned = False
            Do While Not EOF(ff)
                ' Input reads one delimited field per call, so commas as well as line breaks
                ' separate entries.
                Input(ff, strPath)
                strPath = Trim(strPath)
                'Removing the trailing backslash from the path
                If (Strings.Right(strPath, 1) = "\") Then
                    strPath = Mid(strPath, 1, Len(strPath) - 1)
                End If
                ' Duplicates already in the list are skipped before any network lookup is done.
                If (ListItemPresent(ItemListView, strPath)) Then
                    Continue Do
                End If
                Dim StrTrimmedPath As String = Trim(strPath)
                Dim StrComputerName As String
                If Not (IsValidUNCPath(StrTrimmedPath)) Then
                    Continue Do
                End If
                If (mobjProcessingDialog IsNot Nothing) Then
                    mobjProcessingDialog.SetReportItemDescription(strPath)
                End If

                ' Reset per entry so values from the previous path do not leak into this one.
                StrComputerName = String.Empty
                strDomainName = String.Empty
                strObjectUnderAD = String.Empty
                objErrorCodeArr = Nothing
                strErrorText = String.Empty

                ' In non-full versions the domain lookup also runs here; any failure stops the
                ' whole import the same way as below.
                If Not (mGlob.GB_FullVersion) Then
                    If GetComputerNameFromUncPath(strPath, StrComputerName) Then
                        If (GetComputerDomainName(StrComputerName, vbNullString, vbNullString, True, Me.Handle.ToInt32(), strDomainName, strObjectUnderAD, objErrorCodeArr)) Then
                            If (ISEmpty(strDomainName)) Then
                                MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                ' Exit Do abandons the rest of the file, but paths added earlier
                                ' remain and blnResult keeps its value.
                                Exit Do
                            End If
                        Else
                            strErrorText = "An unknown error occurred."
                            If Not (IsNothing(objErrorCodeArr)) Then
                                ' Element 1 of the error array holds the text shown to the user;
                                ' the default message stays when no array comes back.
                                strErrorText = objErrorCodeArr(1)
                                objErrorCodeArr = Nothing
                            End If
                            MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(StrComputerName) & ":" & vbCrLf & strErrorText, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            Exit Do
                        End If
                    End If
                End If

                If GetComputerNameFromUncPath(strPath, StrComputerName) Then
                    If (GetComputerDomainName(StrComputerName, vbNullString, vbNullString, True, Me.Handle.ToInt32(), strDomainName, strObjectUnderAD, objErrorCodeArr)) Then
                        If (ISEmpty(strDomainName)) Then
                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            Exit Do
                        End If
                    Else
                        strErrorText = "An unknown error occurred."
                        If Not (IsNothing(objErrorCodeArr)) Then
                            strErrorText = objErrorCodeArr(1)
                            objErrorCodeArr = Nothing
                        End If
                        MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(StrComputerName) & ":" & vbCrLf & strErrorText, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        Exit Do
                    End If
                End If


                ' The domain is passed to the list only when both the domain and the AD object
                ' were resolved; otherwise the path is added with an empty domain.
                If Not (ISEmpty(strDomainName)) And ISEmpty(strObjectUnderAD) = False Then
                    strPreFixADPath = String.Empty
                    strPreFixADPath = "D" & strDomainName & "\" & strObjectUnderAD
                    ' Paths that are neither an existing directory nor an existing file are
                    ' skipped silently.
                    If Not (Directory.Exists(strPath)) And Not System.IO.File.Exists(strPath) Then
                        Continue Do
                    End If
                    AddShareToList(ItemListView, strPath, SharedFolders, strDomainName)
                Else
                    If Not (Directory.Exists(strPath)) And Not System.IO.File.Exists(strPath) Then
                        Continue Do
                    End If
                    AddShareToList(ItemListView, strPath, SharedFolders, "")
                End If
                blnResult = True
            Loop
        End If
PROC_EXIT:
        ' Closing is skipped when no handle was obtained, for example when the file name is empty.
        If ff <> 0 Then
            FileClose(ff)
        End If
        Cursor.Current = Cursors.Default
        ' On error this is False, because PROC_ERR clears blnResult before resuming here.
        ImportUNCFolderPathListFromFile = blnResult
        Exit Function

PROC_ERR:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "ImportUNCFolderPathListFromFile")
        blnResult = False
        Resume PROC_EXIT

    End Function

    ''' <summary>
    ''' Without a processing dialog the import does not run, blnReturn stays False and the failure
    ''' message is shown.
    ''' </summary>
    Public Sub Prepare()
        Dim blnReturn As Boolean
        If Not mobjProcessingDialog Is Nothing Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _importFilePath & """. Please wait...")

            blnReturn = ImportUNCFolderPathListFromFile(_importFilePath)

            mobjProcessingDialog.CloseDialog()
        End If
        If blnReturn = True Then
            ' The success message is suppressed when a warning was already shown during the
            ' import.
            If (_evalLimitWarned = False) Then
                MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Manager")
                Exit Sub
            End If
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If

    End Sub
    Private Sub HandleKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PageNameTextBox.KeyPress
        Dim iKey As Short
        iKey = Asc(e.KeyChar)

        ' Enter (character code 13) acts as a click on StepThreeButton, adding the typed share
        ' path.
        If iKey = 13 Then
            AddSharePath(StepThreeButton, New System.EventArgs())
        End If

        e.KeyChar = Chr(iKey)
        ' A character code of 0 is marked handled so the text box ignores it.
        If (iKey = 0) Then e.Handled = True

    End Sub
    Private Sub UpdateButtonState(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PageNameTextBox.TextChanged

        ' The add button stays disabled while the text is empty or only spaces.
        StepThreeButton.Enabled = Not (Len(Trim(PageNameTextBox.Text)) = 0)

    End Sub
    Private Sub LoadAvailableCars(ByVal sender As Object, ByVal e As System.EventArgs) Handles TypeComboBox.SelectedIndexChanged
        Try

            Dim StrFileName As String
            Dim StrComputerName As String
            Cursor.Current = Cursors.WaitCursor

            StrFileName = String.Empty
            StrComputerName = String.Empty
            ' Only the first listed path is used; with an empty list Items(0) throws and the Catch
            ' block logs it, leaving the tree unchanged.
            Call GetComputerNameFromUncPath(ItemListView.Items(0).Text, _computerName)

            Dim objStandardReports As Object
            objStandardReports = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")
            objStandardReports.WndHandle = 0

            ' The second column and the path text of the first item are passed so the report
            ' object can fill AssignedDomainController.
            objStandardReports.GetDCName(ItemListView.Items(0).SubItems(1).Text, ItemListView.Items(0).Text, AssignedDomainController)
            objStandardReports = Nothing

            ' Leading backslashes are stripped, so "\\DC01" becomes "DC01" before the rule lookup.
            AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim
            Dim lst As List(Of String)
            lst = _accessControlService.GetallAvailableCARforCAP(AssignedDomainController, TypeComboBox.SelectedItem.ToString)

            ' The tree is rebuilt on every type change, with all rules under a single "CAR" root
            ' node.
            TreeView.Nodes.Clear()
            TreeView.Nodes.Add("CAR", "Central Access Rules")
            Dim node As TreeNode
            For Each item In lst
                node = TreeView.Nodes.Item("CAR").Nodes.Add("Rules", item)
                node.ImageKey = "Rule"
            Next
            TreeView.ExpandAll()
            ' The first rule is selected only when at least one rule came back.
            If Not TreeView.Nodes(0).Nodes.Count = 0 Then
                TreeView.SelectedNode = TreeView.Nodes(0).Nodes(0)
            End If

            Cursor.Current = Cursors.Default
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "CollectAvailableCAP")
        End Try

    End Sub

    ''' <summary>
    ''' Each entry is read as "sid#name#sddl" and must have at least three fields; only the first
    ''' entry whose SID matches (case-insensitive) fills the ACE list, e.g. "X#Y#Z" with policy "x"
    ''' shows the rules of SDDL "Z".
    ''' </summary>
    Private Sub FindPolicyEntry(ByVal lst As List(Of String), ByVal policy As String)
        Dim arrPolicy As String() = Nothing
        Dim polName As String = String.Empty
        Dim polSID As String = String.Empty

        For Each item In lst
            arrPolicy = Split(item, "#")
            polName = arrPolicy(1)
            polSID = arrPolicy(0)
            If String.Equals(polSID, policy, StringComparison.CurrentCultureIgnoreCase) Then
                PopulateAceList(polName, polSID, arrPolicy(2))
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Each parsed ACE string is split on "&amp;&amp;" into segments, and each segment on "#" into
    ''' type, permissions and trustee fields, adding one list row per segment with at least two
    ''' fields.
    ''' </summary>
    Private Sub PopulateAceList(ByVal polName As String, ByVal polSID As String, ByVal Sddl As String)
        Dim lst As New List(Of String)
        Dim splitValues As String()
        Dim strExact As String = String.Empty
        Dim strType As String = String.Empty
        Dim strPerm As String = String.Empty
        Dim strTrus As String = String.Empty
        ' Rows are appended to ResultListView without clearing it first.
        lst = _daclParser.DACParse(Sddl)
        For Each item In lst
            splitValues = Split(item, "&&")
            For Each itm As String In splitValues

                Dim oValues As String() = Split(itm, "#")
                If oValues.Length > 1 Then
                    ' strType, strPerm and strTrus keep their last values across segments, so a
                    ' segment lacking a label repeats the previous value in that column.
                    If oValues(0).Contains("Type:") Then
                        If (oValues(0).Contains("Allowed")) Then
                            strType = "Allow"
                        ElseIf (oValues(0).Contains("Denied")) Then
                            strType = "Deny"
                        End If
                    End If
                    If (oValues(1).Contains("Permissions:")) Then
                        ' Substring(12) skips the 12-character "Permissions:" label, e.g.
                        ' "Permissions: Full" yields "Full".
                        strPerm = Trim(oValues(1).Substring(12))
                    End If
                    If (oValues(2).Contains("Trustee:")) Then
                        ' Substring(8) skips the 8-character "Trustee:" label.
                        strTrus = Trim(oValues(2).Substring(8))
                    End If

                    ' Row layout is type, then trustee, then permissions, matching the column
                    ' order of ResultListView.
                    With ResultListView.Items.Add(strType)
                        .SubItems.Add(strTrus)
                        .SubItems.Add(strPerm)
                    End With
                End If
            Next
        Next
    End Sub

    Private Sub ShowSummaryStep(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StepFivePage.Enter
        ' The duplicate-name check applies only when the form was not opened from a saved search.
        If Not IsSearchLoaded Then

            'if template name exists display the msg
            If Not String.IsNullOrEmpty(NameTextBox.Text.Trim) Then
                ' A False result is treated as the name being taken, and the user is sent back to
                ' tab index 2 before the summary loads.
                If Not IsValidSearchReport(NameTextBox.Text.Trim) Then
                    MessageBox.Show("Template already exists.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    StepTabs.SelectTab(2)
                    Exit Sub
                End If
            End If
        End If

        lblStep.Text = "Step 4 of 4: Summary Report"
        lblDescrip.Text = "Shows the details of all the inputs provided in the wizard."
        Call LoadSelectionSummary()
        'summary frame
        CloseButton.Visible = True
        CloseButton.Enabled = True
        RefreshButton.Visible = True
        RefreshButton.Enabled = True
        NextButton.Text = "&Finish"
    End Sub

    Private Sub ShowSaveTemplateStep(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StepThreePage.Enter
        CloseButton.Visible = False
        CloseButton.Enabled = False
        RefreshButton.Visible = False
        RefreshButton.Enabled = False
        'if the control is not for search help then check and display the same msg..
        If HelpLinkLabel.Enabled = True And IsSearchLoaded = False Then
            MessageBox.Show("Click Change and select a central access policy which you want to apply to the selected shared folders/files.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
            StepTabs.SelectTab(1)
            BorderRectangle.Enabled = True
            BorderRectangle.Visible = True
            DividerLine.Enabled = True
            DividerLine.Visible = True
        Else
            NextButton.Text = "&Next"
            lblStep.Text = "Step 3 of 4: Save as Template(Optional)"
            lblDescrip.Text = "Enter a name and description to save the input settings as a template. You may reuse this template later."
        End If
    End Sub

    Private Sub PrepareFolderPermissionsReport(ByRef strReportName As String, ByRef lstSelectedPaths As ListView, ByRef drpBPolicy As ComboBox, ByVal strSearchName As String)
        On Error GoTo PROC_ERR

        Dim lIndex As Int16
        Dim lstSharedFolder As New List(Of String)
        Dim lstSelectedOptions As New List(Of String)

        Dim strPolName As String = String.Empty
        Dim strPolSid As String = String.Empty

        Me.Refresh()

        Cursor.Current = Cursors.WaitCursor

        ' There is no Exit For, so if several entries match the combo text the last one's SID
        ' wins; with no match the SID stays empty.
        For Each item As String In _applicableCaps
            Dim arrName As String() = Split(item, "#")
            If String.Equals(arrName(0), drpBPolicy.Text, StringComparison.InvariantCultureIgnoreCase) Then
                strPolSid = arrName(1)
            End If
        Next

        ' The path text of every listed item is copied, in list order.
        For lIndex = 0 To lstSelectedPaths.Items.Count - 1

            lstSharedFolder.Add(lstSelectedPaths.Items(lIndex).Text)
        Next
        If EnableCheckBox.Checked = True Then
            lstSelectedOptions.Add(EnableCheckBox.Text)
        End If
        If OptionCheckBox.Checked = True Then
            lstSelectedOptions.Add(OptionCheckBox.Text)
        End If

        strPolName = drpBPolicy.Text

        _permissionInfo.SharedFolderList = lstSharedFolder
        _permissionInfo.SelectedOptions = lstSelectedOptions
        _permissionInfo.PolicyName = strPolName
        _permissionInfo.PolicySid = strPolSid
        _permissionInfo.IsDialogCancelled = False
        _permissionInfo.SearchReportName = strSearchName
        ' The subfolder and subfile flags come from the same two check boxes whose captions were
        ' added to SelectedOptions.
        _permissionInfo.ApplySubDirs = IIf(EnableCheckBox.CheckState = System.Windows.Forms.CheckState.Checked, True, False)
        _permissionInfo.ApplySubFiles = IIf(OptionCheckBox.CheckState = System.Windows.Forms.CheckState.Checked, True, False)
        LockWindowUpdate(0)

        ' Setting DialogResult on a modally shown form closes it with OK; on error this line is
        ' skipped and the result is left unset.
        DialogResult = System.Windows.Forms.DialogResult.OK
PROC_EXIT:
        ' Errors during cleanup are ignored so the handler cannot loop back into PROC_EXIT.
        On Error Resume Next
        Cursor.Current = Cursors.Default
        LockWindowUpdate(0)
        Exit Sub

PROC_ERR:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "PrepareFolderPermissionsReport")

        Resume PROC_EXIT
    End Sub



    ''' <summary>
    ''' strSearchReportName is written back, so a caller passing no name receives the default
    ''' "&lt;New search(unsaved)&gt;".
    ''' </summary>
    Public Sub SaveSearch(ByVal blnProceedDataCollection As Boolean, Optional ByRef strSearchReportName As String = Nothing)
        Dim strSQL As String = ""
        Dim lstSearchCriterion As New List(Of String)
        Dim hashSearch As New Dictionary(Of String, List(Of String))
        Dim strSearchName As String = String.Empty
        Dim strDescription As String = String.Empty
        Dim strHost As String = String.Empty
        Dim strDriver As String = String.Empty
        Dim strProfileName As String = String.Empty
        Dim strRowCount As Integer = 0

        Try
            LockWindowUpdate(Me.Handle.ToInt32())

            LockWindowUpdate(0)

            strSearchName = strSearchReportName
            If String.IsNullOrEmpty(strSearchName) Then strSearchName = "<New search(unsaved)>"
            strDescription = PathTextBox.Text.Trim

            ' The database name depends on the back end: DbName for MDB, SingleSQLDbName
            ' otherwise, with the same table name in both cases.
            Call SaveSharedFolders(ItemListView, EnableCheckBox.CheckState = System.Windows.Forms.CheckState.Checked, OptionCheckBox.CheckState = System.Windows.Forms.CheckState.Checked, REPORT_ID, _
               strSearchName, SharedFolders, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Permission Manager"), GObj_DataHandler.SingleSQLDbName("Permission Manager")), GObj_DataHandler.GetTableResName("Permission Manager"))

            Call SavePolicyDetails(TypeComboBox, REPORT_ID, strSearchName, TypeComboBox.SelectedItem.ToString, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Permission Manager"), GObj_DataHandler.SingleSQLDbName("Permission Manager")), GObj_DataHandler.GetTableResName("Permission Manager"))

            ' The placeholder entry is not saved as a profile, leaving strProfileName empty.
            If SelectionComboBox.Text <> "--Select a Profile--" Then strProfileName = SelectionComboBox.Text
            ' strHost is always passed empty.
            Call SaveReportDetails(strSearchName, strDescription, strHost, strProfileName)
            strSearchReportName = strSearchName
            ' When data collection is not to proceed, the form fills _permissionInfo and closes
            ' itself with OK.
            If (Not blnProceedDataCollection) Then
                Call PrepareFolderPermissionsReport(REPORT_ID, ItemListView, TypeComboBox, strSearchName)
            End If

            _hasUnsavedChanges = False

        Catch ex As Exception
            ' On any exception the error is logged and _hasUnsavedChanges keeps its previous
            ' value.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "SaveSearch")
        End Try

    End Sub

End Class
End Namespace
