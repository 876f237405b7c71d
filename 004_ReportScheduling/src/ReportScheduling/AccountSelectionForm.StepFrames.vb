' Drives a multi-step report wizard on the account selection form. ToggleFrames reads a numeric
' report ID from the selected tvwInput node and shows the frames for the current step. When
' cmdCancel reads "&Finish" it saves the user's choices and generates the report instead. Each
' step branches on ID ranges: below 100 uses criteria, 101-199 uses the groups list, and 201-299
' are folder permission reports, split into share selection (up to 220) and account selection
' (above 220). Shared fields such as _currentStep2, _isLoaded and _isProcessing carry state
' between calls, and the small handlers keep text boxes and button states in step with input.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Friend Class AccountSelectionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' cmdCancel acts as the Next/Finish button, so its caption decides between generating the
    ''' report and showing the frames for step _currentStep2.
    ''' </summary>
    Sub ToggleFrames()

        Dim mSelectedSubReportID As Short
        Dim mReply As Short
        Dim mOptionIndex As Short
        Dim objXMLEnumerator As Object
        Dim mOptionSelected As String = ""
        Dim mDBPath As String
        Dim mDomainName As String = ""

        mDBPath = ""

        ' The info and action labels are shown only while the wizard is still collecting input,
        ' not on the final Finish press.
        lblInfo.Visible = (Not (cmdCancel.Text = "&Finish"))
        lblAction.Visible = (Not (cmdCancel.Text = "&Finish"))


        Dim mCurrentFormState As Boolean

        mCurrentFormState = FraDescription.Visible
        If mCurrentFormState = True Then
            FraDescription.Visible = False
        End If

        UpdateActionLabel()

        ' The report ID comes from the node name with "Report" removed, e.g. "Report215" gives
        ' 215. A name that leaves non-numeric text makes CShort throw.
        mSelectedSubReportID = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))
        ' This is a one-time memory warning for file-type folder permission reports when
        ' identical-permission items are not hidden. _isProcessing is set True when step 2 loads
        ' the report. Answering No leaves the form unchanged. Answering Yes clears the flag, so
        ' the prompt is not repeated on the next Finish.
        If mSelectedSubReportID > 200 And mSelectedSubReportID < 300 Then
            If cmdCancel.Text = "&Finish" Then
                If _reportObjectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFiles Then
                    If _isProcessing = True Then
                        If chkHideIdenticalPermissions.CheckState = CheckState.Unchecked Then
                            mReply = MsgBox("You have chosen to include files that have the same permissions as that " & _
                                            "of the parent folder for viewing. This may consume significantly high memory " & _
                                            "resources depending on the number of files processed." & vbCrLf & vbCrLf & _
                                            "Do you wish to proceed?", vbQuestion + vbYesNo + vbDefaultButton2, "NTFS Security Manager")
                            If mReply = vbNo Then
                                Exit Sub
                            Else
                                _isProcessing = False
                            End If
                        End If
                    End If
                End If
            End If
        End If

        If cmdCancel.Text = "&Finish" Then
            ' This records the final step as the current one, so a later non-Finish call still
            ' knows which frame set was last shown.
            _currentStep2 = _currentStep
            lblStatus.Text = "Generating report '" & tvwInput.SelectedNode.Text & "'." & vbCrLf & "This may take several minutes to complete. Please wait..."
            ' This stacks the status text box 20 pixels below the status label and the folder-name
            ' box 7 pixels below that, leaving room for the two-line status message.
            txtStatus.Top = lblStatus.Top + lblStatus.Height + 20
            txtCurrentlyProcessedFolderName.Top = txtStatus.Top + txtStatus.Height + 7
            txtStatus.Text = ""
            txtCurrentlyProcessedFolderName.Text = ""

            mSelectedSubReportID = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))

            ' Window repainting is locked while many frames and buttons change visibility, to
            ' avoid flicker. Passing 0 at the end releases the lock.
            mGlob.LockWindowUpdate(Me.Handle.ToInt32)

            frStatus.Visible = True
            frGroupsList.Visible = False
            cmdOK.Enabled = False
            cmdClose.Enabled = False
            cmdCancel.Enabled = False
            frCriteria.Visible = False
            frServer.Visible = False
            frSettings.Visible = False
            FraDescription.Visible = False
            frFolders.Visible = False
            frSelectAccounts.Visible = False
            cmdExport.Visible = False
            cmdPreview.Visible = False
            cmdRefresh.Visible = False
            mGlob.LockWindowUpdate(0)

            mSelectedSubReportID = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))
            If mSelectedSubReportID > 200 And mSelectedSubReportID < 300 Then

                ' Only account-based folder reports (IDs above 220) save an account list. The
                ' domain is taken from the first child of the "dc" node with any text up to and
                ' including the first backslash removed, e.g. "ab\cd" becomes "cd".
                If mSelectedSubReportID > 220 Then
                    If Not tvwSelected.Nodes("dc").FirstNode Is Nothing Then
                        mDomainName = tvwSelected.Nodes("dc").FirstNode.Text
                        If InStr(mDomainName, "\") <> 0 Then
                            mDomainName = Mid(mDomainName, InStr(mDomainName, "\") + 1)
                        End If
                        Call DomainTreeHelpers.SaveAccountsList(lvwSelectedAccounts, String.Empty, tvwInput.SelectedNode.Name, mDomainName, StartupHelpers.GObj_DataHandler.DbName("Reports"), "")
                    End If
                End If

                ' All 201-299 reports persist their shared folders, folder options and the
                ' hide-identical setting to the Reports database before
                ' PrepareFolderPermissionsReport builds the report from them.
                Call SaveSharedFolderList(lvwFolders, tvwInput.SelectedNode.Name, _folderOptions, StartupHelpers.GObj_DataHandler.DbName("Reports"))
                Call DomainTreeHelpers.SaveFolderPermBuiltinReportLevelOptions(StartupHelpers.GObj_DataHandler.DbName("Reports"), tvwInput.SelectedNode.Name, CBool(chkHideIdenticalPermissions.CheckState = CheckState.Checked), "", False, False)

                Call PrepareFolderPermissionsReport(tvwInput.SelectedNode.Name, lvwFolders)

            Else
                ' Other reports have no per-folder progress, so both status text boxes are hidden.
                txtStatus.Visible = False
                txtCurrentlyProcessedFolderName.Visible = False

                mOptionSelected = GetOption()

                ' When the user picked the "Selected" option, rows of tblReportConfig whose
                ' TaskName is null are removed first. SaveReportConfig then writes a fresh
                ' configuration, with the second argument telling it whether the ID is below 300.
                If mOptionSelected = "Selected" Then
                    mGlob.Zap("tblReportConfig", StartupHelpers.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")
                    Call SaveReportConfig(tvwInput.SelectedNode.Name, mSelectedSubReportID < 300, Nothing)
                End If

                Call GetTreeElements()
            End If

            ' This places lblText 200 twips below the description frame's top and centres it
            ' across the frame's width. The values are converted through twips and back to pixels.
            lblText.Top = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraDescription.Top) + 200))
            lblText.Left = CInt(VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(FraDescription.Width) - VB6.PixelsToTwipsX(lblText.Width)) / 2))

            frStatus.Visible = False

            ' The outcome depends on the grid: if the report produced at least one row, the
            ' settings frame and the export, preview and refresh buttons become usable; otherwise
            ' only the description frame is shown.
            If Grd1.RowCount >= 1 Then
                frSettings.Visible = True
            Else
                FraDescription.Visible = True
            End If

            cmdExport.Visible = True
            cmdPreview.Visible = True
            cmdRefresh.Visible = True

            cmdExport.Enabled = (Grd1.RowCount >= 1)
            cmdPreview.Enabled = (Grd1.RowCount >= 1)
            cmdRefresh.Enabled = (Grd1.RowCount >= 1)

            cmdOK.Enabled = True
            cmdClose.Enabled = True
            _collectFlag = False

        Else
            cmdExport.Visible = False
            cmdPreview.Visible = False
            cmdRefresh.Visible = False

            ' The ID is re-read only when a node name exists, since an empty name would make
            ' CShort fail.
            If tvwInput.SelectedNode.Name <> "" Then
                mSelectedSubReportID = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))
            End If

            ' Step 1 shows only the report selection frame and disables OK until a later step.
            If _currentStep2 = 1 Then
                frInput.Visible = True
                frServer.Visible = False
                frUserListServerSelection.Visible = False
                frSelectAccounts.Visible = False
                frShareListServerSelection.Visible = False
                frFolders.Visible = False
                frGroupsList.Visible = False
                frCriteria.Visible = False
                frSettings.Visible = False
                frStatus.Visible = False
                cmdOK.Enabled = False
            ElseIf _currentStep2 = 2 Then
                ' A blank title defaults to the selected report's display text.
                If Len(Trim(txtTitle.Text)) = 0 Then
                    txtTitle.Text = tvwInput.SelectedNode.Text
                End If
                ' These three fields act here as sentence fragments for lblReportTip. They are
                ' cleared so a domain-only report leaves them empty.
                _reportName = ""
                _selectedDomain = ""
                _reportPath = ""
                If mSelectedSubReportID > 200 And mSelectedSubReportID < 300 Then
                    If mSelectedSubReportID > 220 Then
                        ' The server trees are refilled when empty or when _isLoaded marks a fresh
                        ' pass; the condition reduces to "empty or _isLoaded".
                        If tvwUserListServers.Nodes.Count = 0 Or (Not (tvwUserListServers.Nodes.Count = 0) And _isLoaded = True) Then
                            Call DomainTreeHelpers.FillTreeWithDomainsEX(tvwUserListServers, False, False, "computers", False)
                        End If
                    End If
                    If tvwSharedFolderListServers.Nodes.Count = 0 Or (Not (tvwSharedFolderListServers.Nodes.Count = 0) And _isLoaded = True) Then
                        Call DomainTreeHelpers.FillTreeWithDomainsEX(tvwSharedFolderListServers, False, False, "computers", False)
                    End If
                    ' On a fresh load this resets folder report state: the object type decides the
                    ' checkbox wording, hiding identical permissions is checked, _isProcessing
                    ' arms the file warning, and the folder and account lists plus the three
                    ' account-type filters are reset.
                    If _isLoaded = True Then
                        _reportObjectType = DomainTreeHelpers.GetPermReportObjectTypeForID(tvwInput.SelectedNode.Name)
                        chkHideIdenticalPermissions.CheckState = CheckState.Checked
                        _isProcessing = True
                        If _reportObjectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFolders Then
                            chkHideIdenticalPermissions.Text = "&Do not display folders that have the same permissions as the parent folder"
                        ElseIf _reportObjectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFiles Then
                            chkHideIdenticalPermissions.Text = "&Do not display files that have the same permissions as the parent folder"
                        End If
                        If _folderOptions Is Nothing Then
                            _folderOptions = New Collection
                        End If
                        AddDomainNodes(tvwSelected)
                        ConfigureFolderListView(lvwFolders)
                        lvwAccountsList.Items.Clear()
                        lvwSelectedAccounts.Items.Clear()
                        chkUser.CheckState = CheckState.Checked
                        chkLocalGroup.CheckState = CheckState.Checked
                        chkGlobalGroup.CheckState = CheckState.Checked
                        mDBPath = StartupHelpers.GObj_DataHandler.DbName("Enumerator")
                        ' Dir$ returns an empty string when the Enumerator database file is not
                        ' found, even when the file is read-only, hidden or system. In that case
                        ' the database is created for whichever back end is configured.
                        If Len(Dir$(mDBPath, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then  'File Create
                            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                            End If
                        End If
                    End If
                Else
                    ' Non-folder reports drop any folder options and listed folders left from an
                    ' earlier folder report.
                    If Not _folderOptions Is Nothing Then
                        ClearCollection(_folderOptions)
                    End If
                    lvwFolders.Items.Clear()
                    If tvwDomServers.Nodes.Count = 0 Or (Not (tvwDomServers.Nodes.Count = 0) And _isLoaded = True) Then
                        ' A late-bound Reports object answers whether the report can only target
                        ' whole domains. This controls whether the tree includes servers, the
                        ' option caption, and the tip text. For a domain-only report the tip ends
                        ' "...for a specific domain by selecting the Select Domain option."
                        objXMLEnumerator = New NTFSManagerAnalyser.Reports
                        _isOnlyDomainReport = CBool(objXMLEnumerator.IsOnlyDomainReport(tvwInput.SelectedNode.Name))
                        Call DomainTreeHelpers.FillTreeWithDomainsEX(tvwDomServers, _isOnlyDomainReport, False, "unchecked", False)
                        If _isOnlyDomainReport = True Then
                            optDomServers1.Text = "&Select Domain"
                        Else
                            optDomServers1.Text = "&Select Domain/Server"
                            _reportName = "/server"
                            _selectedDomain = "/Server"
                            _reportPath = " This report can also be generated specifically for a single server by selecting the Server option."
                        End If
                        lblReportTip.Text = "You can either generate the report across domains by selecting All Domains or for a specific domain" & _reportName & " by selecting the Select Domain" & _selectedDomain & " option." & _reportPath
                        optDomServers0.Checked = True
                        objXMLEnumerator = Nothing
                        ' For domain-only reports the server option button and server name box are
                        ' hidden.
                        SetServerOptionsVisible(_isOnlyDomainReport)
                        ' Since optDomServers0 was just checked, the first test matches and
                        ' UpdateServerOptions runs for option 0, applying that option's control
                        ' states.
                        If optDomServers0.Checked = True Then
                            mOptionIndex = 0
                        ElseIf optDomServers1.Checked = True Then
                            mOptionIndex = 1
                        ElseIf optDomServers2.Checked = True Then
                            mOptionIndex = 2
                        End If
                        If mOptionIndex = 0 Then
                            UpdateServerOptions(optDomServers0, New System.EventArgs())
                        ElseIf mOptionIndex = 1 Then
                            UpdateServerOptions(optDomServers1, New System.EventArgs())
                        ElseIf mOptionIndex = 2 Then
                            UpdateServerOptions(optDomServers2, New System.EventArgs())
                        End If
                        _checkedCount = 0
                    End If
                End If

                frInput.Visible = False

                If mSelectedSubReportID > 200 And mSelectedSubReportID < 300 Then
                    If mSelectedSubReportID > 220 Then
                        ' Next is enabled only when the "dc" or "shares" node already has
                        ' children, meaning at least one domain or server was picked.
                        cmdCancel.Enabled = (tvwSelected.Nodes("dc").GetNodeCount(False) > 0)
                        frUserListServerSelection.Visible = True
                        frShareListServerSelection.Visible = False
                    Else
                        cmdCancel.Enabled = (tvwSelected.Nodes("shares").GetNodeCount(False) > 0)
                        frShareListServerSelection.Visible = True
                        frUserListServerSelection.Visible = False
                    End If
                Else
                    frServer.Visible = True
                End If

                frFolders.Visible = False
                frSelectAccounts.Visible = False
                frGroupsList.Visible = False
                frCriteria.Visible = False
                frSettings.Visible = False
                frStatus.Visible = False

                ' On the last step the button caption switches to Finish. _isLoaded is cleared so
                ' later visits skip the reload.
                If _currentStep2 = _currentStep Then
                    _isLoaded = False
                    cmdCancel.Text = "&Finish"
                End If
            ElseIf _currentStep2 = 3 Then
                If tvwInput.SelectedNode.Name <> "" Then
                    mSelectedSubReportID = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))
                End If

                ' Criteria and account lists are loaded only on the first pass through, so
                ' returning to this step keeps the user's checks.
                If _isLoaded = True Then

                    If mSelectedSubReportID < 200 Then
                        LoadCriteria()
                    End If

                    If mSelectedSubReportID > 100 And mSelectedSubReportID < 200 Then
                        LoadAccounts()
                        cmdRemove.Enabled = False
                    End If

                End If

                If mSelectedSubReportID > 200 And mSelectedSubReportID < 300 Then
                    If mSelectedSubReportID > 220 Then
                        If Not tvwSelected.Nodes("dc").FirstNode Is Nothing Then
                            mDomainName = tvwSelected.Nodes("dc").FirstNode.Text
                            If InStr(mDomainName, "\") <> 0 Then
                                mDomainName = Mid(mDomainName, InStr(mDomainName, "\") + 1)
                            Else
                                ' Without a backslash the first character of the name is dropped
                                ' instead, e.g. "xcd" becomes "cd".
                                mDomainName = Mid(mDomainName, 2)
                            End If
                        End If
                        Cursor.Current = Cursors.WaitCursor

                        ' User and group enumeration runs only when the Enumerator database has no
                        ' status for the selected domains and a domain node exists. The account
                        ' list is then rebuilt from the database whether or not enumeration ran.
                        If IsReportStatusMissing(tvwSelected.Nodes("dc"), "Reports-Enumeration-UserGroups", StartupHelpers.GObj_DataHandler.DbName("Enumerator")) Then
                            If Not tvwSelected.Nodes("dc").FirstNode Is Nothing Then
                                lvwSelectedAccounts.Items.Clear()
                                EnumerateUserGroups()
                            End If
                        End If
                        Call BuildAccountTypeFilter(lvwAccountsList, mDomainName, StartupHelpers.GObj_DataHandler.DbName("Enumerator"))
                        Cursor.Current = Cursors.Default
                        If lvwSelectedAccounts.Items.Count > 0 Then
                            cmdCancel.Enabled = True
                        Else
                            cmdCancel.Enabled = False
                        End If
                    Else
                        Cursor.Current = Cursors.WaitCursor
                        ' Shares are enumerated only when their status is missing. The folder list
                        ' is then loaded from the Enumerator database, and Next is enabled only
                        ' while some folder is selected.
                        If IsReportStatusMissing(tvwSelected.Nodes("shares"), "Reports-Enumeration-Shares", StartupHelpers.GObj_DataHandler.DbName("Enumerator")) Then
                            EnumerateShares()
                        End If
                        Call LoadShareFolders(lvwFolders, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), _folderOptions)
                        UpdateButtonStates2()
                        cmdCancel.Enabled = DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)
                        Cursor.Current = Cursors.Default
                    End If
                End If
                ' Clearing _isLoaded here stops steps 2 and 3 from repopulating their trees and
                ' lists on later visits.
                _isLoaded = False
                frServer.Visible = False
                frUserListServerSelection.Visible = False
                frShareListServerSelection.Visible = False
                frSettings.Visible = False
                frStatus.Visible = False
                ' The visible frame is chosen by ID range. Below 100 shows criteria, 101-199 shows
                ' the groups list, above 220 shows account selection, and any other ID falls
                ' through to the shares folder list.
                If mSelectedSubReportID < 100 Then
                    frCriteria.Visible = True
                    Call CountCheckedCriteria1()
                    CountCheckedNodes(tvwCriteria2)
                    UpdateCancelButton()
                ElseIf mSelectedSubReportID > 100 And mSelectedSubReportID < 200 Then
                    'User report
                    frCriteria.Visible = False
                    frGroupsList.Visible = True
                    CountCheckedNodes(tvwAccounts)
                    ' For user reports, Next is enabled only when at least one top-level account
                    ' node is checked.
                    If _checkedAccountCount > 0 Then
                        cmdCancel.Enabled = True
                    Else
                        cmdCancel.Enabled = False
                    End If
                ElseIf mSelectedSubReportID > 220 Then
                    'Domain user list report
                    frSelectAccounts.Visible = True
                    frFolders.Visible = False
                Else 'Shares report
                    frFolders.Visible = True
                    frSelectAccounts.Visible = False
                End If
            ElseIf _currentStep2 = 4 Then

                frInput.Visible = False
                frServer.Visible = False
                frGroupsList.Visible = False
                frUserListServerSelection.Visible = False
                frSelectAccounts.Visible = False
                frFolders.Visible = False
                frStatus.Visible = False
                frSettings.Visible = False

                ' Step 4 returns non-folder reports to the criteria frame. Account-based folder
                ' reports move on to choosing share servers, with Next gated on the "shares" node
                ' having children.
                If Not (mSelectedSubReportID > 200 And mSelectedSubReportID < 300) Then
                    frCriteria.Visible = True
                    Call CountCheckedCriteria1()
                    UpdateCancelButton()
                Else
                    If mSelectedSubReportID > 220 Then
                        cmdCancel.Enabled = (tvwSelected.Nodes("shares").GetNodeCount(False) > 0)
                        frShareListServerSelection.Visible = True
                    End If
                End If

            ElseIf _currentStep2 = 5 Then
                ' Step 5 exists only for account-based folder reports. It enumerates and loads
                ' shared folders the same way step 3 does for share reports, then shows only the
                ' folder frame.
                If (mSelectedSubReportID > 200 And mSelectedSubReportID < 300) Then

                    If mSelectedSubReportID > 220 Then
                        Cursor.Current = Cursors.WaitCursor
                        If IsReportStatusMissing(tvwSelected.Nodes("shares"), "Reports-Enumeration-Shares", StartupHelpers.GObj_DataHandler.DbName("Enumerator")) Then
                            EnumerateShares()
                        End If
                        Call LoadShareFolders(lvwFolders, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), _folderOptions)
                        UpdateButtonStates2()
                        cmdCancel.Enabled = DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)
                        Cursor.Current = Cursors.Default

                        frInput.Visible = False
                        frServer.Visible = False
                        frUserListServerSelection.Visible = False
                        frShareListServerSelection.Visible = False
                        frSelectAccounts.Visible = False
                        frStatus.Visible = False
                        frSettings.Visible = False
                        frFolders.Visible = True
                    End If

                End If

            End If

            ' Whichever step was shown, reaching the final step turns the button into Finish.
            If _currentStep2 = _currentStep Then
                cmdCancel.Text = "&Finish"
            End If
        End If

    End Sub
    ''' <summary>
    ''' This selects the whole account name on focus so typing replaces it.
    ''' </summary>
    Private Sub OnAccountNameEnter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAcctName.Enter
        With txtAcctName
            .SelectionStart = 0
            .SelectionLength = Len(txtAcctName.Text)
        End With
    End Sub
    Private Sub OnDomainNameEnter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDomName.Enter
        With txtDomName
            .SelectionStart = 0
            .SelectionLength = Len(txtDomName.Text)
        End With
    End Sub
    ''' <summary>
    ''' Each typed character is converted to upper case before it reaches the box. A zero character
    ''' code is swallowed.
    ''' </summary>
    Private Sub OnUpperCaseKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtDomName.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        KeyAscii = CShort(Asc(UCase(Chr(KeyAscii))))
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub OnFolderPathChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFolderPath.TextChanged
        cmdAddFolder.Enabled = Not (Len(Trim(txtFolderPath.Text)) = 0)
    End Sub
    ''' <summary>
    ''' Pressing Enter (code 13) adds the folder as if cmdAddFolder were clicked. The key is still
    ''' passed on to the text box.
    ''' </summary>
    Private Sub OnFolderPathKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If KeyAscii = 13 Then
            AddFolder(cmdAddFolder, New System.EventArgs())
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Next stays disabled until a non-blank server name is typed.
    ''' </summary>
    Private Sub OnServerNameChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtServerName.TextChanged
        cmdCancel.Enabled = Not (Len(Trim(txtServerName.Text)) = 0)
    End Sub

    ''' <summary>
    ''' This hides the server option button and the server name box when the flag is True, as for
    ''' domain-only reports.
    ''' </summary>
    Private Sub SetServerOptionsVisible(ByRef pFlag As Boolean)
        optDomServers2.Visible = Not pFlag
        txtServerName.Visible = Not pFlag
    End Sub

    ''' <summary>
    ''' Only root-level nodes of tvwCriteria1 are counted, and the total replaces
    ''' _checkedCriteria1Count.
    ''' </summary>
    Private Sub CountCheckedCriteria1()
        Dim mIndex As Short
        _checkedCriteria1Count = 0
        For mIndex = 0 To tvwCriteria1.Nodes.Count - 1
            If tvwCriteria1.Nodes(mIndex).Checked = True Then
                _checkedCriteria1Count = _checkedCriteria1Count + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only root-level nodes are counted. The result always goes into _checkedAccountCount, so
    ''' counting tvwCriteria2 also overwrites that field.
    ''' </summary>
    Private Sub CountCheckedNodes(ByRef pTree As System.Windows.Forms.TreeView)
        Dim mIndex As Short
        _checkedAccountCount = 0
        For mIndex = 0 To pTree.Nodes.Count - 1
            If pTree.Nodes(mIndex).Checked = True Then
                _checkedAccountCount = _checkedAccountCount + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' The criteria2 frame and its tree are shown or hidden together.
    ''' </summary>
    Private Sub SetCriteria2Visible(ByVal pFlag As Boolean)
        frCriteria2.Visible = pFlag
        tvwCriteria2.Visible = pFlag
    End Sub
End Class
End Namespace
