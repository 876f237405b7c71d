Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Class AccountSelectionForm
    Inherits System.Windows.Forms.Form

    Public WithEvents Grd1 As System.Windows.Forms.DataGridView

    Friend WithEvents TextColumn As System.Windows.Forms.DataGridViewTextBoxColumn

    Friend WithEvents FolderTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn

    Private WithEvents mobjProcessingDialog As ProgressDialogController

    ''' <summary>
    ''' The report the main window chose. From its action pane (IsInputFromActionPane) the wizard
    ''' opens on that report's second step.
    ''' </summary>
    Public Property BRSelectionInfoObject As NTFSMANAGER.BuiltinReportSelectionInfo
    Public Property IsInputFromActionPane As Boolean

    ''' <summary>
    ''' Backed by _selectedAccount. Setting the report title through this property replaces that
    ''' field too.
    ''' </summary>
    Public Property ReportHeaderName() As String
        Get
            Return _selectedAccount
        End Get
        Set(ByVal value As String)
            _selectedAccount = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _selectedGroup. Preview and export pass this value to ShowReportViewer as the
    ''' query.
    ''' </summary>
    Public Property ReportViewerSQLQuery() As String
        Get
            Return _selectedGroup
        End Get
        Set(ByVal value As String)
            _selectedGroup = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _selectedShare. Preview and export pass this value to ShowReportViewer as the
    ''' database name.
    ''' </summary>
    Public Property ReportDBName() As String
        Get
            Return _selectedShare
        End Get
        Set(ByVal value As String)
            _selectedShare = value
        End Set
    End Property

    Private Sub AddDomainNodes(ByRef tvwInput As TreeView)
        ' This procedure clears all the items in domain/server treeview
        tvwInput.Nodes.Clear()

        ' Add shares node
        tvwInput.Nodes.Add("shares", "shares")
        ' Add domain collection node
        tvwInput.Nodes.Add("dc", "dc")
    End Sub

    Private Sub UpdateButtonStates2()
        ' Enable/Disable cmd buttons
        cmdEditFolderSettings.Enabled = (lvwFolders.Items.Count > 0)
        chkSelectAllFolders.Enabled = (lvwFolders.Items.Count > 0)
        chkHideIdenticalPermissions.Enabled = (lvwFolders.Items.Count > 0)
        ' As long as the user does not select a shared folder, he/she cannot access the current settings
        cmdCancel.Enabled = (lvwFolders.Items.Count > 0) And (IsAnySharedFolderSelectedInListview(lvwFolders))
    End Sub

    ' Triggers when the user checks on or off the check box for selecting all the shared
    ' folders/cleared nodes
    Private Sub ToggleAllFoldersChecked(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSelectAllFolders.CheckStateChanged
        ' This procedure selects or clears nodes
        ModifyListItemCheckState(lvwFolders, chkSelectAllFolders.CheckState = CheckState.Checked)
        ' Cancel button should be enabled depending on selection state
        cmdCancel.Enabled = (IsAnySharedFolderSelectedInListview(lvwFolders))
    End Sub

    ''' <summary>
    ''' The node tag is the first letter of the checked domain option's caption followed by the
    ''' first letter of the checked type option's caption. For example, captions "Xyz" and "Abc"
    ''' give "XA". When no option is checked the tag stays empty.
    ''' </summary>
    Private Sub SaveCustomAccount(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim objConnection As Object, nodAccount As TreeNode, strAccountName As String, strAccountTag As String = ""

        objConnection = Nothing

        ' Make sure that the account details are valid
        If ValidateAccountInput(False, True) Then
            strAccountName = Trim(txtDomName.Text) & "\" & Trim(txtAcctName.Text)

            ' Build the account tag from the selected domain and account type
            If optDom0.Checked Then
                strAccountTag = Strings.Left(optDom0.Text, 1)
            ElseIf optDom1.Checked Then
                strAccountTag = Strings.Left(optDom1.Text, 1)
            End If

            If optAcctType0.Checked Then
                strAccountTag = strAccountTag & Strings.Left(optAcctType0.Text, 1)
            ElseIf optAcctType1.Checked Then
                strAccountTag = strAccountTag & Strings.Left(optAcctType1.Text, 1)
            ElseIf optAcctType2.Checked Then
                strAccountTag = strAccountTag & Strings.Left(optAcctType2.Text, 1)
            End If

            ' Add the account to the tree and select it
            nodAccount = tvwAccounts.Nodes.Add(LCase(strAccountName), strAccountName)
            ' RemoveCustomAccount only removes nodes whose Tag is not empty.
            nodAccount.Tag = strAccountTag
            tvwAccounts.SelectedNode = nodAccount
            nodAccount.Checked = True
            CountCheckedNodes(tvwAccounts, New System.Windows.Forms.TreeViewEventArgs(nodAccount))
            nodAccount.EnsureVisible()
            UpdateRemoveButton(tvwAccounts, New System.Windows.Forms.TreeNodeMouseClickEventArgs(nodAccount, Windows.Forms.MouseButtons.None, 0, 0, 0))

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Save the account for the selected report
            objConnection = CreateObject("ADODB.Connection")
            ' The row is keyed by the selected report node's name. TaskName is not set, which is
            ' what RemoveCustomAccount's delete condition relies on.
            If OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Schedule")) Then
                ' 128 is adExecuteNoRecords in ADO, so no recordset is returned.
                objConnection.Execute("insert into tbltCustomList (ReportID,NodeText,NodeTag) values (" & Quotes(tvwInput.SelectedNode.Name) & "," & Quotes(strAccountName) & "," & Quotes(strAccountTag) & ")", , mGlob.adExecuteNoRecords)
                CloseConnection(objConnection)
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            ' Clear the input for the next account
            txtDomName.Text = ""
            txtAcctName.Text = ""
            ' Resets the input controls so the next account starts from no selection.
            optAcctType0.Enabled = True
            optDom0.Tag = ""
            optDom0.Checked = False
            optDom1.Checked = False
            optAcctType0.Checked = False
            optAcctType1.Checked = False
            optAcctType2.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Only one trailing backslash is removed, so "\\srv\share\" and "\\srv\share" count as the
    ''' same entry in the duplicate check.
    ''' </summary>
    Private Sub AddFolder(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddFolder.Click
        ' This procedure adds a folder path specified by the user to the list and collection

        On Error GoTo errHandler

        ' When the domain lookup fails and SerialNumber is set, its item 1 supplies the error text
        ' shown to the user.
        Dim o_Server As String = "", strErrDescription2 As String, o_Domain As String = "", _
        strErrDescription As String = "", SerialNumber As Object = Nothing, strFolderPath As String = ""

        strFolderPath = Trim(txtFolderPath.Text)

        ' TakeOff the last '\' in the string
        If Strings.Right(strFolderPath, 1) = "\" Then
            strFolderPath = Mid(strFolderPath, 1, Len(strFolderPath) - 1)
        End If

        ' Check if valid UNC is specified
        If Not IsValidUNCPath(strFolderPath) Then
            ' Invalid format specified 
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If

        ' Check whether the specified UNC path already exists
        If ListItemPresent(lvwFolders, strFolderPath) Then
            ' UNC already exists
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If

        ' Extract the computer name from the input path
        If mGlob.GB_FullVersion = False Then
            ' When no computer name can be taken from the path, the domain check does not run and
            ' the folder is added.
            If GetComputerNameFromUncPath(strFolderPath, o_Server) = True Then
                ' Look up the server's domain
                If GetComputerDomainName(o_Server, Nothing, Nothing, True, Me.Handle.ToInt32(), o_Domain, strErrDescription, SerialNumber) = True Then
                    ' An empty domain is refused rather than compared against the evaluation list.
                    If Not ISEmpty(o_Domain) Then
                        ' Make sure that the eval domain falls under the accessible domains list
                        If LookupEvaluationDomainList(o_Domain, NTFSManagerCommon.gvarAppEvaluationDomainList) = False Then
                            ShowAppEvalDomainRestrictionMessage()
                            Exit Sub
                        End If
                    Else
                        ' Cannot figure out the domain name of the server
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        Exit Sub
                    End If
                Else
                    ' Something wrong
                    strErrDescription2 = "An unknown error occurred."
                    If Not IsNothing(SerialNumber) Then
                        strErrDescription2 = SerialNumber(1)
                        SerialNumber = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "The following error occurred while connecting to " + Trim(o_Server) + ":" + Chr(13) + Chr(10) + strErrDescription2, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub

                End If
            End If

        End If

        ' Call the add operation

        Call AddFolderToList(lvwFolders, strFolderPath, _folderOptions)
        ' Check this item after adding it
        lvwFolders.Items.Item(LCase(strFolderPath)).Checked = True

        ' Toggle change
        Call UpdateButtonStates2()

        ' Clear the txt box for further input
        txtFolderPath.Text = Nothing
        ' Free up memory
        If Not IsNothing(SerialNumber) Then
            SerialNumber = Nothing
        End If
        ' Prevents falling through into the error handler on success.
        Exit Sub


errHandler:
        ' Errors are only logged, with no message to the user.
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-BuiltinReportWizard", "cmdAddFolder_Click")
    End Sub

    ''' <summary>
    ''' Column order matters because EditFolderOptions reads SubItems(1) and SubItems(2). Widths are
    ''' 60/20/20 percent of the list width, so a 500-pixel list gives 300, 100 and 100.
    ''' </summary>
    Private Sub ConfigureFolderListView(ByRef FolderListview As ListView)
        ' This function sets up the details view in shared folders section
        With FolderListview
            .Sort()
            .Sorting = SortOrder.Ascending
            .LabelEdit = False
            .FullRowSelect = True
            .CheckBoxes = True
            .HideSelection = False
            .View = View.Details
            .Items.Clear()
            .Columns.Clear()

            ' Setup Column names/widths
            .Columns.Add("Folder Path")
            .Columns.Add("Include sub-folders")
            .Columns.Add("Folder level")
            .Columns(0).Width = Compatibility.VB6.TwipsToPixelsX(Compatibility.VB6.PixelsToTwipsX(.Width) * 0.6)
            .Columns(1).Width = Compatibility.VB6.TwipsToPixelsX(Compatibility.VB6.PixelsToTwipsX(.Width) * 0.2)
            .Columns(2).Width = Compatibility.VB6.TwipsToPixelsX(Compatibility.VB6.PixelsToTwipsX(.Width) * 0.2)
        End With
    End Sub


    ''' <summary>
    ''' On step 1 the wizard closes without asking. From step 2 on it asks for confirmation, with No
    ''' as the default button.
    ''' </summary>
    Private Sub ConfirmClose(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        If _currentStep2 < 2 Then
            Me.Close()
        Else
            If (MsgBox("Are you sure you want to close the Built-in Reports Wizard?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "NTFS Security Manager") = MsgBoxResult.Yes) Then
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing happens unless a folder row is selected. Only the first selected row is edited.
    ''' </summary>
    Private Sub EditFolderOptions(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditFolderSettings.Click
        ' Selected node needs to be present

        If lvwFolders.SelectedItems.Count > 0 Then
            Dim SharedFolderInfo As SharedFolderOptions

            SharedFolderInfo = New SharedFolderOptions()
            SharedFolderInfo.SharedFolderName = lvwFolders.SelectedItems(0).Text
            SharedFolderInfo.IncludeSubFolders = lvwFolders.SelectedItems(0).SubItems(1).Text

            ' If selected item is 'All' or 'Not applicable' then assign a value of '0'
            ' Else assign the level no.
            If lvwFolders.SelectedItems(0).SubItems(2).Text = "All" Or lvwFolders.SelectedItems(0).SubItems(2).Text = "Not Applicable" Then
                ' "All" and "Not Applicable" both map to level 0.
                SharedFolderInfo.SubFolderLevel = 0
            Else
                ' Any other level text must be a number within Short range, since CShort throws
                ' otherwise.
                SharedFolderInfo.SubFolderLevel = CShort(lvwFolders.SelectedItems(0).SubItems(2).Text)
            End If

            ' Assign parent listview and collections
            SharedFolderInfo.SharedFoldersListCollection = _folderOptions
            SharedFolderInfo.SourceSharedFoldersListview = lvwFolders

            ' Edit folder properties 
            FolderOptionsForm.gSharedFolderInfo = SharedFolderInfo
            FolderOptionsForm.ShowDialog()
            SharedFolderInfo = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The title is stored before the viewer is opened, so the export uses the current text box
    ''' value.
    ''' </summary>
    Private Sub ShowReport(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExport.Click
        ' Exports the report data in the selected export format
        ReportHeaderName = Trim(txtTitle.Text)
        ShowReportViewer(Me, ReportViewerSQLQuery, ReportDBName, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowExportDialog, "Nothing", Nothing)
    End Sub

    ''' <summary>
    ''' On the last step the step number drops only when neither the settings frame nor the
    ''' description frame is visible. When one of them is showing, ToggleFrames is called without
    ''' changing the step.
    ''' </summary>
    Private Sub GoBackStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        If _currentStep2 = _currentStep Then
            If Not (Me.frSettings.Visible Or Me.FraDescription.Visible) Then
                _currentStep2 = _currentStep2 - 1
            End If
        Else
            _currentStep2 = _currentStep2 - 1
        End If

        lblInfo.Text = "Step " & _currentStep2 & " of " & _currentStep
        ' cmdCancel acts as the Next button, so going back always restores its caption and enables
        ' it.
        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True
        ToggleFrames()

    End Sub


    ''' <summary>
    ''' In the evaluation edition the host checks run before anything else. Any failure exits
    ''' without advancing the step.
    ''' </summary>
    Private Sub GoNextStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim strErrDescription As String, o_Domain As String, SerialNumber As Object = Nothing, strErrDescription2 As String


        On Error GoTo errHandler
        o_Domain = ""
        strErrDescription = ""
        strErrDescription2 = ""

        If mGlob.GB_FullVersion = False Then
            ' Check if any of the selected hosts are not within the restricted domain
            If frServer.Visible = True Then

                ' Choosing "All" at step 2 is always refused in the evaluation edition.
                If _currentStep2 = 2 And GetOption() = "All" Then
                    ShowAppEvalDomainRestrictionMessage()
                    Exit Sub
                ElseIf _currentStep2 = 2 And GetOption() = "Selected" Then
                    If EnumerateAndValidateHostSelection(tvwDomServers, False) = False Then
                        ShowAppEvalDomainRestrictionMessage()
                        Exit Sub
                    End If
                End If

            End If

            ' Check if any of the selected hosts are not within the restricted domain
            If _currentStep2 = 2 Then
                If frUserListServerSelection.Visible = True Then
                    If IsValidHostSelection(tvwUserListServers.SelectedNode) = False Then
                        ShowAppEvalDomainRestrictionMessage()
                        Exit Sub
                    End If
                End If
            End If

            ' This check runs at any step where the share-list server frame is visible, not only
            ' at step 2.
            If frShareListServerSelection.Visible = True Then
                If EnumerateAndValidateHostSelection(tvwSharedFolderListServers, False) = False Then
                    ShowAppEvalDomainRestrictionMessage()
                    Exit Sub
                End If
            End If
        End If

        ' Check the validity of the server name if the user selects single server option
        If _currentStep2 = 2 And GetOption() = "Single" Then
            ' The "Single" option checks the server name and, in the evaluation edition, its
            ' domain before the step advances.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Make sure the server name is valid
            If IsValidServerName(Trim(txtServerName.Text)) = False Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                MsgBox("Please check the server name.", MsgBoxStyle.Information, "NTFS Security Manager")
                Exit Sub
            End If

            If mGlob.GB_FullVersion = False Then
                ' Look up the target evaluation list
                ' Get the server's domain affiliation
                ' This requires the WMI service running
                If GetComputerDomainName(Trim(txtServerName.Text), Nothing, Nothing, True, Me.Handle.ToInt32(), o_Domain, strErrDescription2, SerialNumber) = True Then
                    If Not ISEmpty(o_Domain) Then
                        ' Make sure that the eval domain falls under the accessible domains list
                        If LookupEvaluationDomainList(o_Domain, NTFSManagerCommon.gvarAppEvaluationDomainList) = False Then
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                            ShowAppEvalDomainRestrictionMessage()
                            Exit Sub
                        End If
                    Else
                        ' Cannot figure out the domain name of the server
                        ' Return a failure status
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        Exit Sub
                    End If
                Else
                    ' Something wrong
                    strErrDescription = "An unknown error occurred."
                    If Not IsNothing(SerialNumber) Then
                        strErrDescription = SerialNumber(1)
                        SerialNumber = Nothing
                    End If
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    MsgBox("Unable to determine domain name to which the computer belongs." + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "The following error occurred while connecting to " + Trim(txtServerName.Text) + ":" + Chr(13) + Chr(10) + strErrDescription, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If

        ' While the folder path box has focus and holds text, Next adds that folder and stays on
        ' the same step.
        If Me.ActiveControl Is Nothing = False Then
            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                ' Len returns a count, so any nonzero length counts as True.
                If Len(Trim(txtFolderPath.Text)) Then
                    ' Execute the share folder options
                    AddFolder(cmdAddFolder, New System.EventArgs)
                    Exit Sub
                End If
            End If
        End If

        ' The step never goes past _currentStep.
        If _currentStep2 < _currentStep Then
            _currentStep2 = _currentStep2 + 1
            lblInfo.Text = "Step " & _currentStep2 & " of " & _currentStep

        End If

        lblInfo.Text = "Step " & _currentStep2 & " of " & _currentStep

        ' Set the next step aspects
        cmdOK.Enabled = True

        ToggleFrames()

        Exit Sub

' Errors are only logged. The step and labels stay where they were before the failure.
errHandler:
        ' Global Error check
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-BuiltinReportWizard", "cmdCancel_Click")
    End Sub

    ''' <summary>
    ''' The report number comes from the selected node's name with "Report" removed, so "Report215"
    ''' gives 215. Numbers 201 to 220 follow the shared-folders flow and 221 to 299 follow the users
    ''' flow. At step 1, or with no node selected, the number stays 0 and the generic labels apply.
    ''' </summary>
    Private Sub UpdateActionLabel()

        Dim eWizReports As Short

        ' Change the action text in the lbl Action control
        If _currentStep2 > 1 Then
            If Not tvwInput.SelectedNode Is Nothing Then
                ' CShort throws unless the name is "Report" followed by a number within Short
                ' range.
                eWizReports = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))

            End If
        End If
        If _currentStep2 = 1 Then
            lblAction.Text = ":  Select Report"
        ElseIf _currentStep2 = 2 Then
            If (eWizReports > 200 And eWizReports < 300) Then

                If eWizReports > 220 Then
                    lblAction.Text = ":  Select a server for Users-list"
                Else
                    lblAction.Text = ":  Select server(s) for Shared Folders-list"
                End If


            Else
                lblAction.Text = ":  Select Domain(s)/Server(s)"
            End If
        ElseIf _currentStep2 = 3 Then
            If eWizReports > 200 And eWizReports < 300 Then
                If eWizReports > 220 Then
                    lblAction.Text = ":  Select User/Group Account(s)"
                Else
                    lblAction.Text = ": Select Shared Folder(s)"
                End If
            Else
                lblAction.Text = ":  Select Report Criteria"
            End If
        ElseIf _currentStep2 = 4 Then
            ' At steps 4 and 5 only reports above 220 set a label. Any other report keeps the
            ' previous text.
            If eWizReports > 200 And eWizReports < 300 Then
                If eWizReports > 220 Then
                    lblAction.Text = ":  Select server(s) for Shared Folders-list"
                End If
            End If
        ElseIf _currentStep2 = 5 Then
            If eWizReports > 200 And eWizReports < 300 Then
                If eWizReports > 220 Then
                    lblAction.Text = ":  Select Shared Folder(s)"
                End If
            End If
        End If
    End Sub

    Private Sub PreviewReport(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        ' Displays the report in the report viewer
        Try
            ReportHeaderName = Trim(txtTitle.Text)

            ShowReportViewer(Me, ReportViewerSQLQuery, ReportDBName, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow, "Nothing", Nothing)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "frmARKBuiltinReport", "cmdPreview_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Focus moves to Close after the frames are refreshed.
    ''' </summary>
    Private Sub RequestClose(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click

        ' Set the option button state to default and give refresh ok to user 
        ' to fill the connection string with latest db setting
        _collectFlag = True
        ToggleFrames()
        cmdClose.Focus()

    End Sub


    ' Handles Remove button events
    Private Sub RemoveCustomAccount(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Dim strNodeText As String, strNodeToSelect As String

        ' Make sure that a server is selected

        If tvwAccounts.SelectedNode Is Nothing = True Then
            ' The checks below need both a selected node and a non-empty Tag. A Tag of Nothing
            ' also equals "" here, so untagged nodes are skipped.
            Exit Sub
        End If

        ' Return if no selection is present
        If tvwAccounts.SelectedNode.Tag = "" Then
            Exit Sub

        End If

        ' Grab the parent node caption
        ' strNodeText is the caption of the parent node
        strNodeText = tvwAccounts.SelectedNode.Name

        ' *strNodeToSelect* contains the node to be selected after removing this node
        If tvwAccounts.Nodes(strNodeText).NextNode Is Nothing Then

            ' Selects the next node, or the previous one when the removed node is last.
            If tvwAccounts.Nodes(strNodeText).PrevNode Is Nothing Then
                strNodeToSelect = ""
            Else
                strNodeToSelect = tvwAccounts.Nodes(strNodeText).PrevNode.Name
            End If

        Else
            strNodeToSelect = tvwAccounts.Nodes(strNodeText).NextNode.Name

        End If

        ' The database row is deleted before the tree node so the key is still available for the
        ' delete.
        Cursor.Current = Cursors.WaitCursor
        ' Delete records for the selected report id from the reports table

        ' Zap the related table entries
        Zap("tbltCustomList", StartupHelpers.GObj_DataHandler.DbName("Schedule"), "[ReportID] = " & Quotes(tvwInput.SelectedNode.Name) & " and [TaskName] is null and lcase([NodeText]) = " & LCase(Quotes(strNodeText)))

        Cursor.Current = Cursors.Default
        tvwAccounts.Nodes.RemoveByKey(strNodeText)
        tvwAccounts.SelectedNode = tvwAccounts.Nodes(strNodeToSelect)

        ' Display/update the properties of the selected item
        UpdateRemoveButton(tvwAccounts, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwAccounts.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
        ' Disable listview if necessary
        CountCheckedNodes(tvwAccounts)
        ' Next button should be enabled if there is at least one account present
        cmdCancel.Enabled = (_checkedAccountCount > 0)


    End Sub

    ''' <summary>
    ''' With On Error Resume Next, when no item has focus both removals fail quietly and the button
    ''' states are still refreshed. The collection is keyed by the item's text, while list items are
    ''' keyed by the lowercased path.
    ''' </summary>
    Private Sub RemoveSelectedFolder()
        ' This procedure removes the share collection item specified in
        ' the currently focused listview item.

        On Error Resume Next

        ' Remove the share folder collection entry
        _folderOptions.Remove(lvwFolders.FocusedItem.Text)
        ' Remove the listview entry
        lvwFolders.Items.RemoveAt(lvwFolders.FocusedItem.Index)
        ' Toggle frame contents
        Call UpdateButtonStates2()


    End Sub

    Private Sub LoadAccountsForDomain(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdShowAccounts.Click
        Dim strComputerName As String

        ' Retrieve account list based on computer name
        ' Scan the whole db for member accounts

        ' Check if any of the account types are specificed
        If chkUser.CheckState = CheckState.Unchecked And chkGlobalGroup.CheckState = CheckState.Unchecked And chkLocalGroup.CheckState = CheckState.Unchecked Then
            ' At least one account type must be checked before accounts are loaded.
            MsgBox("Select an account type", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If

        ' Only the first node under "dc" is used. A "CORP\FS01" entry becomes "FS01".
        If tvwSelected.Nodes("dc").GetNodeCount(False) > 0 Then

            strComputerName = tvwSelected.Nodes("dc").FirstNode.Text

            If InStr(strComputerName, "\") <> 0 Then
                strComputerName = Mid(strComputerName, InStr(strComputerName, "\") + 1)
            End If

            BuildAccountTypeFilter(lvwAccountsList, strComputerName, StartupHelpers.GObj_DataHandler.DbName("Enumerator"))
        End If

    End Sub

    ''' <summary>
    ''' Every load empties the four domain and server tables in NTFSManagerMain.lst.
    ''' </summary>
    Private Sub InitializeWizard(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Clear all db entries and prepare to accept new ones

        Zap("tblDomains", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
        Zap("tblServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
        ' Add ad entires
        Zap("tblADDomains", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
        Zap("tblADServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")

        ' Set the printer state
        _isDirty = False
        HasPrinter()

        _checkedCount = 0

        _columnWidth = 0

        _domainCheckedCount = 0

        ' Set the step count/Step direction/Step identifier
        _currentStep2 = 1

        ' The wizard starts at step 1 of 3.
        _currentStep = 3
        ' Set the option button state to default and give refresh ok
        _collectFlag = False
        tvwInput.Nodes.Clear()
        optDomServers0.Checked = True

        ' Set the datahandler property
        SetDataHandler(Me, "Reports")
        ' SetDataHandler must run before these checks, which use StartupHelpers.GObj_DataHandler.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            ' Check the DB path
            StartupHelpers.GObj_DataHandler.CheckDb("Reports")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' Generate db tables if deleted and recreated
            StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Reports")
        End If
        LoadBRReports()
        ' Nodes.Item(0) requires LoadBRReports to have added at least one node.
        tvwInput.SelectedNode = tvwInput.Nodes.Item(0)

        ' Set the title of the frame
        lblInfo.Text = "Step " & _currentStep2 & " of " & _currentStep
        ' Places the action label 10 twips to the right of the step label.
        lblAction.Left = Compatibility.VB6.TwipsToPixelsX(Compatibility.VB6.PixelsToTwipsX(lblInfo.Left) + Compatibility.VB6.PixelsToTwipsX(lblInfo.Width) + 10)

        ' Change the action info text
        UpdateActionLabel()

        cmdOK.Text = "&Back"
        cmdCancel.Text = "&Next"
        ' Back and Next stay disabled until later handlers enable them.
        cmdOK.Enabled = False
        cmdCancel.Enabled = False
        ' Initialize the Reportdata db
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' Check the DB path
            StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' Generate db tables if deleted and recreated
            StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
        End If
        ' backgroundProcess
        txtStatus.Visible = False
        txtCurrentlyProcessedFolderName.Visible = False
        tvwUserListServers.HideSelection = False

        ' Select everything as default
        chkUser.CheckState = CheckState.Checked
        chkLocalGroup.CheckState = CheckState.Checked
        chkGlobalGroup.CheckState = CheckState.Checked

        ' Setup the shared folders listview for the first time
        ConfigureFolderListView(lvwFolders)
        ' Setup the list views
        ConfigureListViews()


        ' LoadAccountsForDomain looks up the "dc" key created here.
        Call AddDomainNodes(tvwSelected)

        cmdAddFolder.Enabled = False
        ' Initialize starting point
        _lastSelectedName = "."

        ' Initialize frames
        frServer.Visible = False
        frUserListServerSelection.Visible = False

        frSelectAccounts.Visible = False
        frShareListServerSelection.Visible = False

        frFolders.Visible = False
        frCriteria.Visible = False
        frSettings.Visible = False
        FraDescription.Visible = False
        frStatus.Visible = False
        ' Export buttons
        cmdExport.Visible = False
        cmdPreview.Visible = False
        cmdRefresh.Visible = False
        ' On Error Resume Next stays in effect for the rest of this procedure.
        On Error Resume Next
        Me.Grd1.ColumnCount = 1
        If IsInputFromActionPane Then
            HandleInputNodeClick(tvwInput, New TreeNodeMouseClickEventArgs(tvwInput.Nodes.Find(BRSelectionInfoObject.ReportKey, True)(0), MouseButtons.None, 0, 0, 0))
            GoNextStep(cmdCancel, New System.EventArgs())
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Sets _isDirty to True when at least one printer is installed. With no printers the loop body
    ''' never runs, so _isDirty keeps the value it had before the call. InitializeWizard sets it to
    ''' False first for that reason.
    ''' </summary>
    Public Sub HasPrinter()
        On Error Resume Next
        Dim m_PrinterObject As Object

        For Each m_PrinterObject In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            _isDirty = True
        Next
    End Sub


End Class
End Namespace
