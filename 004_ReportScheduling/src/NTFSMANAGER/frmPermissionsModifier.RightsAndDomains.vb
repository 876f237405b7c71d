' Turns NTFS rights masks into readable right labels, filters those labels against broader rights
' already held, and handles the form buttons that rebuild the domain and folder tree, open the
' grant-permissions wizard and remove one account from a folder's access list. ExtractRights fills
' the shared _basicRightsList from a FileSystemRights mask. SeparateRights then reads that same
' list to decide whether a fine-grained right goes into _advancedRightsList, so ExtractRights must
' run first for the filtering to have any effect. The grant and remove handlers share the same
' evaluation counter gate and pass a PermissionManagerinfo to PermissionAnalyser.Collect. They
' then log and report the outcome, clear shareEnum and reload the folder's accounts into the
' grids, and most handlers send caught errors to WriteToLog.
#Region " Imports Statement "

Imports NTFSManagerAnalyser
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon


#End Region

Namespace NTFSMANAGER
Partial Public Class frmPermissionsModifier
    Inherits Form

#Region " Members "

#Region "Variable"

#End Region


#End Region

    ''' <summary>
    ''' Eveluating the Rights with the Provided Input.
    ''' </summary>
    ''' <param name="KeyValue"> Allow Rights</param>
    ''' <remarks></remarks>
    Private Sub SeparateRights(ByVal KeyValue As String)

        ''declaring the variable

        Dim lstr_KeyValue As String = String.Empty

        Try

            ' KeyValue must match one of these labels exactly; any other string leaves both lists
            ' unchanged. Each branch adds the right to _advancedRightsList only when no broader
            ' right covering it is already in _basicRightsList.
            Select Case KeyValue

                ' Nothing is broader than Full Control, so it is added without a check.
                Case "Full Control"
                    _advancedRightsList.Add("Full Control")
                    lstr_KeyValue = "Full Control"

                Case "Modify"
                    ' A Full Control mask also contains every Modify bit, so ExtractRights on such
                    ' a mask lists both, and Modify is then not repeated here.
                    If (_basicRightsList.Contains("Full Control")) = False Then
                        _advancedRightsList.Add("Modify")
                        lstr_KeyValue = "Modify"
                    End If

                Case "ReadAndExecute"
                    ' ReadAndExecute is part of both Modify and Full Control, so either one hides
                    ' it.
                    If (_basicRightsList.Contains("Full Control") Or _basicRightsList.Contains("Modify")) = False Then
                        _advancedRightsList.Add("ReadAndExecute")
                        lstr_KeyValue = "ReadAndExecute"
                    End If

                Case "Read"
                    ' Read is also hidden by ReadAndExecute, which contains all of Read's bits.
                    If ((_basicRightsList.Contains("Full Control")) Or (_basicRightsList.Contains("Modify")) Or (_basicRightsList.Contains("ReadAndExecute"))) = False Then
                        _advancedRightsList.Add("Read")
                        lstr_KeyValue = "Read"
                    End If

                Case "Write"
                    ' Write is only covered by Modify and Full Control; the read-side rights do
                    ' not hide it.
                    If ((_basicRightsList.Contains("Full Control")) Or (_basicRightsList.Contains("Modify"))) = False Then
                        _advancedRightsList.Add("Write")
                        lstr_KeyValue = "Write"
                    End If

                Case "Traverse Folder / Execute File"
                    ' Traverse/Execute is covered by ReadAndExecute but not by Read, because Read
                    ' lacks the execute bit.
                    If ((_basicRightsList.Contains("Full Control")) Or (_basicRightsList.Contains("Modify")) Or (_basicRightsList.Contains("ReadAndExecute"))) = False Then
                        _advancedRightsList.Add("Traverse Folder / Execute File")
                        lstr_KeyValue = "Traverse Folder / Execute File"
                    End If

                Case "List Folder / Read Data"
                    ' This covering set, which includes Read, is reused by the other read-side
                    ' rights below (attributes, extended attributes, permissions).
                    If ((_basicRightsList.Contains("Full Control")) Or (_basicRightsList.Contains("Modify")) Or (_basicRightsList.Contains("ReadAndExecute")) Or (_basicRightsList.Contains("Read"))) = False Then
                        _advancedRightsList.Add("List Folder / Read Data")
                        lstr_KeyValue = "List Folder / Read Data"
                    End If

                Case "Read Attributes"
                    If ((_basicRightsList.Contains("Full Control")) Or (_basicRightsList.Contains("Modify")) Or (_basicRightsList.Contains("ReadAndExecute")) Or (_basicRightsList.Contains("Read"))) = False Then
                        _advancedRightsList.Add("Read Attributes")
                        lstr_KeyValue = "Read Attributes"
                    End If

                Case "Read Extended Attributes"
                    If ((_basicRightsList.Contains("Full Control")) Or (_basicRightsList.Contains("Modify")) Or (_basicRightsList.Contains("ReadAndExecute")) Or (_basicRightsList.Contains("Read"))) = False Then
                        _advancedRightsList.Add("Read Extended Attributes")
                        lstr_KeyValue = "Read Extended Attributes"
                    End If

                Case "Create Files / Write Data"
                    ' The write-side fine rights are the bits that make up Write, so Write hides
                    ' them along with Modify and Full Control.
                    If ((_basicRightsList.Contains("Full Control")) Or (_basicRightsList.Contains("Modify")) Or (_basicRightsList.Contains("Write"))) = False Then
                        _advancedRightsList.Add("Create Files / Write Data")
                        lstr_KeyValue = "Create Files / Write Data"
                    End If
                Case "Create Folders / Append Data"
                    If ((_basicRightsList.Contains("Full Control")) Or (_basicRightsList.Contains("Modify")) Or (_basicRightsList.Contains("Write"))) = False Then
                        _advancedRightsList.Add("Create Folders / Append Data")
                        lstr_KeyValue = "Create Folders / Append Data"
                    End If
                Case "Write Attributes"
                    If ((_basicRightsList.Contains("Full Control")) Or (_basicRightsList.Contains("Modify")) Or (_basicRightsList.Contains("Write"))) = False Then
                        _advancedRightsList.Add("Write Attributes")
                        lstr_KeyValue = "Write Attributes"
                    End If
                Case "Write Extended Attributes"
                    If ((_basicRightsList.Contains("Full Control")) Or (_basicRightsList.Contains("Modify")) Or (_basicRightsList.Contains("Write"))) = False Then
                        _advancedRightsList.Add("Write Extended Attributes")
                        lstr_KeyValue = "Write Extended Attributes"
                    End If
                Case "Delete Subfolders and Files"
                    ' Modify does not include the delete-children bit, so only Full Control hides
                    ' it.
                    If (_basicRightsList.Contains("Full Control")) = False Then
                        _advancedRightsList.Add("Delete Subfolders and Files")
                        lstr_KeyValue = "Delete Subfolders and Files"
                    End If
                Case "Delete"
                    ' Delete is part of Modify, unlike Delete Subfolders and Files above.
                    If ((_basicRightsList.Contains("Full Control")) Or (_basicRightsList.Contains("Modify"))) = False Then
                        _advancedRightsList.Add("Delete")
                        lstr_KeyValue = "Delete"
                    End If
                Case "Read Permissions"
                    If ((_basicRightsList.Contains("Full Control")) Or (_basicRightsList.Contains("Modify")) Or (_basicRightsList.Contains("ReadAndExecute")) Or (_basicRightsList.Contains("Read"))) = False Then
                        _advancedRightsList.Add("Read Permissions")
                        lstr_KeyValue = "Read Permissions"
                    End If
                Case "Change Permissions"
                    ' Change Permissions and Take Ownership are not in Modify, so only Full
                    ' Control hides them.
                    If (_basicRightsList.Contains("Full Control")) = False Then
                        _advancedRightsList.Add("Change Permissions")
                        lstr_KeyValue = "Change Permissions"
                    End If
                Case "Take Ownership"
                    If (_basicRightsList.Contains("Full Control")) = False Then
                        _advancedRightsList.Add("Take Ownership")
                        lstr_KeyValue = "Take Ownership"
                    End If
            End Select

        Catch ex As Exception
            ' Failures are logged with the VB Err number and description under a fixed routine
            ' label and are not rethrown, so the caller continues with whatever was added before
            ' the failure.
            WriteToLog(Err.Number, Err.Description, (MODULE_NAME), "SeperateallRights")
        End Try
    End Sub
    ''' <summary>
    ''' Evaluating the Rights with Provided Permission.
    ''' </summary>
    ''' <param name="readpermissions"> Allow Rights</param>
    ''' <returns>Right Description</returns>
    ''' <remarks></remarks>
    Private Function ExtractRights(ByVal readpermissions As System.Security.AccessControl.FileSystemRights) As List(Of String)


        ' Each test masks with a composite flag and requires all of its bits, so a mask holding
        ' only part of Modify does not earn "Modify". Labels are appended to the shared field
        ' without clearing it first. Worked example: a Modify mask yields Modify, Read,
        ' ReadAndExecute, Write, and the ten fine rights from Traverse through Read Permissions,
        ' excluding Delete Subfolders and Files. It does not yield Full Control, Delete Subfolders
        ' and Files, Change Permissions or Take Ownership.
        If (readpermissions And System.Security.AccessControl.FileSystemRights.FullControl) = System.Security.AccessControl.FileSystemRights.FullControl Then
            _basicRightsList.Add("Full Control")
        End If
        If (readpermissions And System.Security.AccessControl.FileSystemRights.Modify) = System.Security.AccessControl.FileSystemRights.Modify Then
            _basicRightsList.Add("Modify")
        End If
        ' List order follows the order of these checks, so "Read" comes before "ReadAndExecute"
        ' even though it is the narrower right.
        If (readpermissions And System.Security.AccessControl.FileSystemRights.Read) = System.Security.AccessControl.FileSystemRights.Read Then
            _basicRightsList.Add("Read")
        End If
        If (readpermissions And System.Security.AccessControl.FileSystemRights.ReadAndExecute) = System.Security.AccessControl.FileSystemRights.ReadAndExecute Then
            _basicRightsList.Add("ReadAndExecute")
        End If

        If (readpermissions And System.Security.AccessControl.FileSystemRights.Write) = System.Security.AccessControl.FileSystemRights.Write Then
            _basicRightsList.Add("Write")
        End If

        ' ExecuteFile and Traverse are the same bit in FileSystemRights, so one label covers both
        ' the folder and the file meaning.
        If (readpermissions And System.Security.AccessControl.FileSystemRights.ExecuteFile) = System.Security.AccessControl.FileSystemRights.ExecuteFile Then
            If (readpermissions And System.Security.AccessControl.FileSystemRights.ExecuteFile) = System.Security.AccessControl.FileSystemRights.ExecuteFile Then
                _basicRightsList.Add("Traverse Folder / Execute File")
            End If
        End If

        ' ReadData shares its bit with ListDirectory, hence the combined label.
        If (readpermissions And System.Security.AccessControl.FileSystemRights.ReadData) = System.Security.AccessControl.FileSystemRights.ReadData Then
            If (readpermissions And System.Security.AccessControl.FileSystemRights.ReadData) = System.Security.AccessControl.FileSystemRights.ReadData Then
                _basicRightsList.Add("List Folder / Read Data")
            End If
        End If

        If (readpermissions And System.Security.AccessControl.FileSystemRights.ReadAttributes) = System.Security.AccessControl.FileSystemRights.ReadAttributes Then
            _basicRightsList.Add("Read Attributes")
        End If
        If (readpermissions And System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes) = System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes Then
            _basicRightsList.Add("Read Extended Attributes")
        End If
        ' WriteData shares its bit with CreateFiles, and AppendData shares its bit with
        ' CreateDirectories, hence the combined labels.
        If (readpermissions And System.Security.AccessControl.FileSystemRights.WriteData) = System.Security.AccessControl.FileSystemRights.WriteData Then
            If (readpermissions And System.Security.AccessControl.FileSystemRights.WriteData) = System.Security.AccessControl.FileSystemRights.WriteData Then
                _basicRightsList.Add("Create Files / Write Data")
            End If
        End If

        If (readpermissions And System.Security.AccessControl.FileSystemRights.AppendData) = System.Security.AccessControl.FileSystemRights.AppendData Then
            If (readpermissions And System.Security.AccessControl.FileSystemRights.AppendData) = System.Security.AccessControl.FileSystemRights.AppendData Then
                _basicRightsList.Add("Create Folders / Append Data")
            End If
        End If
        If (readpermissions And System.Security.AccessControl.FileSystemRights.WriteAttributes) = System.Security.AccessControl.FileSystemRights.WriteAttributes Then
            _basicRightsList.Add("Write Attributes")
        End If
        If (readpermissions And System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes) = System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes Then
            _basicRightsList.Add("Write Extended Attributes")
        End If
        ' The delete-children bit is separate from Delete, so each gets its own label.
        If (readpermissions And System.Security.AccessControl.FileSystemRights.DeleteSubdirectoriesAndFiles) = System.Security.AccessControl.FileSystemRights.DeleteSubdirectoriesAndFiles Then
            _basicRightsList.Add("Delete Subfolders and Files")
        End If

        If (readpermissions And System.Security.AccessControl.FileSystemRights.Delete) = System.Security.AccessControl.FileSystemRights.Delete Then
            _basicRightsList.Add("Delete")
        End If

        If (readpermissions And System.Security.AccessControl.FileSystemRights.ReadPermissions) = System.Security.AccessControl.FileSystemRights.ReadPermissions Then
            _basicRightsList.Add("Read Permissions")
        End If
        If (readpermissions And System.Security.AccessControl.FileSystemRights.ChangePermissions) = System.Security.AccessControl.FileSystemRights.ChangePermissions Then
            _basicRightsList.Add("Change Permissions")
        End If
        If (readpermissions And System.Security.AccessControl.FileSystemRights.TakeOwnership) = System.Security.AccessControl.FileSystemRights.TakeOwnership Then
            _basicRightsList.Add("Take Ownership")
        End If

        ' These compare the whole mask for equality with particular raw values rather than testing
        ' bits, so they match only masks equal to exactly those numbers. No Contains check is made
        ' before adding, here or above.
        If readpermissions = 268435456 Then
            _basicRightsList.Add("Full Control")
        End If
        If readpermissions = -536805376 Then
            _basicRightsList.Add("Modify")
        End If
        If readpermissions = -1610612736 Then
            _basicRightsList.Add("ReadAndExecute")
        End If
        ' Returns the field itself, so the caller and SeparateRights see the same accumulated
        ' list.
        Return _basicRightsList
    End Function

    ''' <summary>
    ''' Mehtod for adding Domains
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnAddDomainClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AuxiliaryButtonThree.Click
        Try
            ' Domain loading only applies in Active Directory enumeration mode; any other mode
            ' just shows an informational message.
            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then

                ' Binding options are fetched before any helper fills the tree.
                Call ADConnectionManager.GetBindingOptions("", False, Nothing)
                ' AllowDomainSelection only changes the node-mode string passed to both helpers
                ' ("unchecked" or "computers"). The two fill calls run in the same order either
                ' way, and this handler does not clear FolderTree itself.
                If gobjReportInfo.AllowDomainSelection = True Then
                    DomainTreeHelpers.FillTreeWithScanProfileComputersWithDomains(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "unchecked", True, True)
                    DomainTreeHelpers.FillTreeWithDomainsEXWithSeperator(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                Else
                    DomainTreeHelpers.FillTreeWithScanProfileComputersWithDomains(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "computers", True, True)
                    DomainTreeHelpers.FillTreeWithDomainsEXWithSeperator(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                End If
            Else
                MessageBox.Show("This option is applicable for enumerating computers in a domain using Active Directory Services.", PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, (MODULE_NAME), "cmdAddDomain_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Method for refreshing the Tree.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnRefreshPopupClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuPopupRefresh.Click
        Try
            ' Clears the tree and disables the eight controls before reloading domains, so none of
            ' them can act while the tree is rebuilt. This handler never re-enables them, and
            ' ResetViewState runs after the domains load.
            FolderTree.Nodes.Clear()
            AuxiliaryButtonFive.Enabled = False
            AuxiliaryButtonFour.Enabled = False
            CancelButton2.Enabled = False
            OkButton.Enabled = False
            BrowseButton.Enabled = False
            RefreshButton.Enabled = False
            SearchButton.Enabled = False
            SubfolderCheckBox.Enabled = False
            LoadAvailableDomains()
            ResetViewState()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, (MODULE_NAME), "MnuPopupRefresh_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Method for Calling the Grant permissions Wizard.
    ''' </summary>
    ''' <param name="sender">Method provided Object</param>
    ''' <param name="e">Method provided Object</param>
    ''' <remarks></remarks>
    Private Sub OnGrantCallClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AuxiliaryButtonFive.Click

        ' Managerinfo is filled by the wizard and then read by the analyser. Control and Analyser
        ' start as Nothing so the Finally block can tell whether a wizard was created.
        Dim Managerinfo As PermissionManagerinfo = Nothing
        Dim control As frmGrantPermissionWizard = Nothing
        Dim Analyser As PermissionAnalyser = Nothing
        Dim strnode As String = String.Empty
        Try
            Managerinfo = New NTFSManagerCommon.PermissionManagerinfo
            ' The folder path is captured up front so the same path goes to the wizard and is
            ' reloaded once it closes.
            strnode = _fallbackFolderPath
            ' Reset on every click, so a blocked click always shows the limit message.
            _evalWarningShown = False
            ' The flag is True only for the evaluation type. The gate then lets the task run when
            ' it is False or when the session counter is below EvalRestrictionvalue. For example,
            ' with a limit of 3 and the counter at 2, the task runs and the counter becomes 3, so
            ' the next click is blocked.
            If gVssEvalType = VSSEvalType.VssEvalTypeEval Then
                _isLicensed = True
            Else
                _isLicensed = False
            End If
            If _isLicensed = False OrElse EvalRestrictioncount < EvalRestrictionvalue Then
                ' Sender is read late-bound as Object. Only a sender tagged "Permission Manager"
                ' sets the report flags and creates the wizard.
                If (sender.Tag) = "Permission Manager" Then
                    ' '' Permssion Manager
                    Managerinfo.ReportCategory = "Permission Manager"
                    Managerinfo.IspermissionReport = True
                    Managerinfo.IsSearchReport = True
                    ' The module-level search-report flag is set as well as the one on
                    ' Managerinfo.
                    mGlob.IsSearchReport = True
                    control = New frmGrantPermissionWizard
                Else
                    Managerinfo = Nothing
                End If

                ' Preset to True, so the grant is applied only if the wizard sets it back to False
                ' through the same object before closing.
                Managerinfo.IsDialogCancelled = True
                control.ManagerSelectionInfoObject = Managerinfo
                control.IsInputFromActionPane = False
                control.IsLoadfromModify = True
                control.Modifysharename = strnode

                ' Modal, so the lines below run only after the wizard closes.
                control.ShowDialog()

                If Managerinfo.IsDialogCancelled = False Then

                    ' Collect runs with the "GrantRules" key on the selections the wizard wrote
                    ' into Managerinfo.
                    Analyser = New NTFSManagerAnalyser.PermissionAnalyser
                    Analyser.BRSelectionInfoObject = Managerinfo
                    Analyser.Collect("GrantRules")

                    ' The evaluation counter increases only for grants that were not cancelled.
                    EvalRestrictioncount = EvalRestrictioncount + 1
                    '' Log the Grant Permission Activites
                    Grantpermissionlog("<Grant permissions>", Managerinfo.SharedFolderList, Managerinfo.SelectedAccounts, Managerinfo.ApplyPermissions, Managerinfo.SelectedAceTypes, Managerinfo.SelectedApplyonto, Managerinfo.SearchReportName)
                    '' Log the Report status of Grant Permissions
                    TaskStatusReport(Managerinfo.IsErrorFreeStatus, Managerinfo.ErrorDescription)

                    ' Both report calls take the same selections as the log call. AddGrantReport
                    ' also receives the chosen options and the error status.
                    DomainTreeHelpers.LoadAppliedGrantpermissionsDetail("<Grant permissions Report>", Managerinfo.SharedFolderList, Managerinfo.SelectedAccounts, Managerinfo.ApplyPermissions, Managerinfo.SelectedAceTypes, Managerinfo.SelectedApplyonto, Managerinfo.SearchReportName)
                    DomainTreeHelpers.AddGrantReport("<Grant permissions>", Managerinfo.SharedFolderList, Managerinfo.SelectedAccounts, Managerinfo.ApplyPermissions, Managerinfo.SelectedAceTypes, Managerinfo.SelectedApplyonto, Managerinfo.SearchReportName, Managerinfo.SelectedOptions, Managerinfo.IsErrorFreeStatus, Managerinfo.ErrorDescription)

                    Analyser = Nothing
                End If

                ' These steps run whether or not the wizard was cancelled. shareEnum is cleared
                ' before HandleDroppedPath reloads the folder, so the grids show that folder's
                ' accounts after any change.
                Managerinfo = Nothing
                control.Close()
                control.Dispose()
                control = Nothing
                shareEnum.Clear()
                HandleDroppedPath(strnode)
                FillAccountGridWithDelegate(SecondaryGrid, ResultsGrid)
            Else
                ' Shows the limit message and leaves without opening the wizard.
                If _evalWarningShown = False Then
                    _evalWarningShown = True
                    MsgBox("The Evaluation version only allows to run 25 task for a session", MsgBoxStyle.Information, "NTFS Security Manager")
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnGrantcall_Click")

        Finally
            ' On the normal path control is already Nothing, so disposal happens here only when an
            ' exception skipped the earlier Dispose.
            If control IsNot Nothing Then control.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Method for Refreshing Domains.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnRefreshDomainClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AuxiliaryButtonSix.Click
        Try
            FolderTree.Nodes.Clear()
            AuxiliaryButtonFive.Enabled = False
            AuxiliaryButtonFour.Enabled = False
            CancelButton2.Enabled = False
            OkButton.Enabled = False
            BrowseButton.Enabled = False
            RefreshButton.Enabled = False
            SearchButton.Enabled = False
            SubfolderCheckBox.Enabled = False

            LoadAvailableDomains()

            ResetViewState()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, (MODULE_NAME), "btnRefreshDomain_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Method for Adding domain.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ReloadDomainTree(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolbarButtonTwo.Click
        Try
            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then

                Call ADConnectionManager.GetBindingOptions("", False, Nothing)
                If gobjReportInfo.AllowDomainSelection = True Then
                    DomainTreeHelpers.FillTreeWithScanProfileComputersWithDomains(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "unchecked", True, True)
                    LoadSavedShareProfiles(FolderTree)
                    DomainTreeHelpers.FillTreeWithDomainsEXWithSeperator(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                    PopulateLocalDrives(FolderTree)
                Else
                    DomainTreeHelpers.FillTreeWithScanProfileComputersWithDomains(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "computers", True, True)
                    DomainTreeHelpers.FillTreeWithDomainsEXWithSeperator(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                End If
                ResetViewState()
            Else
                MessageBox.Show("This option is applicable for enumerating computers in a domain using Active Directory Services.", PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, (MODULE_NAME), "cmdAddDomain_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Method for Refreshing Domain.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnDomainRefreshButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolbarButtonThree.Click
        Try
            FolderTree.Nodes.Clear()
            AuxiliaryButtonFive.Enabled = False
            AuxiliaryButtonFour.Enabled = False
            CancelButton2.Enabled = False
            OkButton.Enabled = False
            BrowseButton.Enabled = False
            RefreshButton.Enabled = False
            SearchButton.Enabled = False
            SubfolderCheckBox.Enabled = False
            LoadAvailableDomains()
            ResetViewState()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, (MODULE_NAME), "btnRefreshDomain_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Method for Removing an Account.
    ''' </summary>
    ''' <param name="sender">Method provided object.</param>
    ''' <param name="e">Method provided object.</param>
    ''' <remarks></remarks>
    Private Sub OnRemoveAccountClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton2.Click

        ' One removal uses the first selected row, its account name and its shareEnum index, and
        ' hands them to the analyser through Managerinfo.
        Dim RemoveaccRows As DataGridViewRow
        Dim SelecteduserName As String = String.Empty
        Dim SharedFolder As String = String.Empty
        Dim strResult As String = String.Empty
        Dim Modifiactionresult As DialogResult
        Dim Managerinfo As New PermissionManagerinfo
        Dim Analyser As PermissionAnalyser

        Try

            ' Both collections are cleared so Managerinfo carries only this removal's entry.
            ' Clearing also keeps the keyed Add below from meeting a key left over from an earlier
            ' click.
            lstindex.Clear()
            SelectedAccount.Clear()
            _evalWarningShown = False

            ' Same evaluation gate as the grant handler: only the evaluation type is limited by
            ' the session counter.
            If gVssEvalType = VSSEvalType.VssEvalTypeEval Then
                _isLicensed = True
            Else
                _isLicensed = False
            End If

            If _isLicensed = False OrElse EvalRestrictioncount < EvalRestrictionvalue Then


                ' Takes the folder path from the first loaded share entry, so shareEnum must hold
                ' at least one entry from the last folder load.
                SharedFolder = shareEnum.Shares(0).sharepath
                ' Only the first selected row is removed, even when several rows are selected.
                If ResultsGrid.SelectedRows.Count >= 1 Then
                    RemoveaccRows = ResultsGrid.SelectedRows(0)
                    ' Cell 0 holds the account name. Cell 3 holds the entry's index into
                    ' shareEnum.Shares, which is used below to read that entry's rights and flags.
                    SelecteduserName = RemoveaccRows.Cells(0).Value
                    Modifiactionresult = MessageBox.Show("Are you sure want to remove the Account '" + SelecteduserName + "' from " + SharedFolder + "'s permissions list?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                    If Modifiactionresult = Windows.Forms.DialogResult.Yes Then
                        lstindex.Add(RemoveaccRows.Cells(3).Value)
                        SelectedAccount.Add(RemoveaccRows.Cells(3).Value, SelecteduserName)
                        ' Requires a selected tree node. Paths under the "Local Drives" root mark
                        ' the target as a local drive for the analyser.
                        _selectedNodePath = FolderTree.SelectedNode.FullPath.ToString
                        If _selectedNodePath.StartsWith("Local Drives") = True Then
                            Managerinfo.IslocalDrive = True
                        Else
                            Managerinfo.IslocalDrive = False
                        End If
                        Managerinfo.SharedFolder = SharedFolder
                        Managerinfo.lstSelectedIndex = lstindex
                        Managerinfo.SelectedAccountIndex = SelectedAccount

                        Analyser = New PermissionAnalyser
                        Analyser.BRSelectionInfoObject = Managerinfo
                        ' Collect runs with the "RemoveAccountforModifier" key and writes
                        ' IsErrorFreeStatus and ErrorDescription back into Managerinfo.
                        Analyser.Collect("RemoveAccountforModifier")

                        EvalRestrictioncount = EvalRestrictioncount + 1

                        ' The result text is built for the log and report; error messages are
                        ' joined with no separator between them.
                        If Managerinfo.IsErrorFreeStatus = True Then
                            strResult = ("Task Completed Successfully")
                        Else
                            strResult = ("Task completed with the following errors.")
                            strResult = strResult + vbCrLf
                            strResult = strResult + "Errors: "
                            For Each strError As String In Managerinfo.ErrorDescription
                                strResult = strResult + strError
                            Next
                        End If

                        ' The removed entry's rights are read before shareEnum.Clear below, which
                        ' would discard them. Removing ", Synchronize" turns a flags string such
                        ' as "Modify, Synchronize" into "Modify".
                        Dim allowdeny As String = shareEnum.Shares(lstindex(0)).Permissions.ToString()
                        allowdeny = Replace(allowdeny, ", Synchronize", "")

                        ' A nonzero AccessType is recorded as "Deny" and zero as "Allow". The
                        ' applies-to text comes from the entry's propagation and inheritance
                        ' flags.
                        RemoveAdvancedAccountModifierLog("Remove Advanced Account", SharedFolder, SelecteduserName, allowdeny, IIf(shareEnum.Shares(lstindex(0)).AccessType <> 0, "Deny", "Allow"), GetAppliesToText(SharedFolder, shareEnum.Shares(lstindex(0)).Propagationflag, shareEnum.Shares(lstindex(0)).inheritanceflag), strResult)
                        DomainTreeHelpers.ModifierReport("Remove Advanced Account", SharedFolder, SelecteduserName, allowdeny, False, IIf(shareEnum.Shares(lstindex(0)).AccessType <> 0, "Deny", "Allow"), strResult, GetAppliesToText(SharedFolder, shareEnum.Shares(lstindex(0)).Propagationflag, shareEnum.Shares(lstindex(0)).inheritanceflag))
                        Managerinfo = Nothing
                        Analyser = Nothing
                        ' The same folder is reloaded so the grid no longer lists the removed
                        ' account. The detail grids are emptied and the filter panel is shown
                        ' disabled, with the applies-to option reset to its full-scope text.
                        shareEnum.Clear()
                        HandleDroppedPath(SharedFolder)
                        FillAccountGridWithDelegate(SecondaryGrid, ResultsGrid)
                        ThirdGrid.Rows.Clear()
                        GrantsGrid.Rows.Clear()
                        FilterPanel.Enabled = False
                        Me.cmboxRightsOption.Text = "This folder, subfolders and files"
                        FilterPanel.Show()
                        FilterPanel.BringToFront()


                    End If
                Else
                    ' With no selected row nothing is sent to the analyser and the counter is
                    ' unchanged.
                    MsgBox("Select at least one account to remove from the Advanced Permissions accounts.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            Else
                ' The flag was reset at the start of this click, so the limit message appears on
                ' every blocked attempt.
                If _evalWarningShown = False Then
                    _evalWarningShown = True
                    MsgBox("The Evaluation version only allows to run 25 task for a session", MsgBoxStyle.Information, "NTFS Security Manager")
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnRemoveAccount_Click")
        End Try

    End Sub

End Class
End Namespace
