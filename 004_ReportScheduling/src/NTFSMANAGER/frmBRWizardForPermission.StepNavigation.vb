' Drives a report wizard for permission reports. The Next/Finish button handler moves a step
' counter forward, and ToggleFrames shows the frames for the current step. On Finish, ToggleFrames
' writes the chosen accounts, folders and options to the reports database. The report key has the
' form "ReportNNN" and is turned into a number whose range picks the path: 201 to 299 are handled,
' and keys above 220 add account selection before the folder list. State is shared through form
' fields such as _currentStep, _totalSteps, _isInitialLoad and _hideIdenticalPending, and a button
' caption of "&Finish" signals that the last step has been reached.
Option Strict Off
Option Explicit On

Namespace NTFSMANAGER
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

#Region "Private Variables"
#End Region

#Region "Controls"
#End Region

#Region "Form Events"

    ''' <summary>
    ''' Runs after every step change and reads _currentStep and the button caption, so callers must
    ''' update the step first. It either confirms and saves on Finish or lays out step 1, 2 or 3.
    ''' Any exception lands in the Catch block, including one from a report key whose remainder does
    ''' not convert to a number.
    ''' </summary>
    Public Sub ToggleFrames()
        Dim lngObjectType As Short = 0
        Dim lngRetVal As Short
        Dim strDtstorePath As String = ""

        Try
            Me.UpdateBannerForStep()

            ' The numeric part of the key selects the report family, e.g. "Report223" gives 223.
            ' An empty key leaves 0, which fails every range test below.
            If _reportSelection.ReportKey <> ("") Then lngObjectType = CShort(Replace(_reportSelection.ReportKey, "Report", ""))

            ' These five reports hide the membership and SID options, but their check states are
            ' still passed to the save calls on Finish whether hidden or not.
            If _reportSelection.ReportKey = "Report213" Or _reportSelection.ReportKey = "Report214" Or _reportSelection.ReportKey = "Report215" Or _reportSelection.ReportKey = "Report224" Or _reportSelection.ReportKey = "Report225" Then
                chkIncludeMembership.Visible = False
                chkIncludeSID.Visible = False
            Else
                chkIncludeMembership.Visible = True
                chkIncludeSID.Visible = True
            End If

            ' The memory warning is asked only on the Finish click, only for file reports, and
            ' only while the hide-identical default set in step 2 is still pending.
            If lngObjectType > 200 And lngObjectType < 300 Then

                If Me.cmdCancel.Text = "&Finish" Then
                    If _reportObjectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFiles Then

                        If _hideIdenticalPending = True Then

                            If Me.chkHideIdenticalPermissions.CheckState = CheckState.Unchecked Then

                                lngRetVal = CShort(MsgBox("You have chosen to include files that have the same permissions as that of the parent folder " & "for viewing. This may consume significantly high memory resources depending on the number of files processed." & vbNewLine & vbNewLine & "Do you wish to proceed?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "NTFS Security Manager"))

                                ' No returns before the Finish branch below, so nothing is saved
                                ' and the wizard stays on the last step. Yes clears the pending
                                ' flag, so a later Finish click does not ask again.
                                If lngRetVal = MsgBoxResult.No Then
                                    Exit Sub
                                Else
                                    _hideIdenticalPending = False
                                End If
                            End If
                        End If
                    End If
                End If

            End If

            ' The caption is set to "&Finish" further down when the last step is shown, so this
            ' branch runs on the following click and always exits before the step layout below.
            If Me.cmdCancel.Text = "&Finish" Then
                _currentStep = _totalSteps
                lngObjectType = CShort(Replace(_reportSelection.ReportKey, "Report", ""))

                ' Window updates are locked so that disabling the buttons and hiding the frames
                ' repaints once. The buttons stay disabled through the saves, which is the state
                ' the Catch block tests to tell that a save was under way.
                mGlob.LockWindowUpdate(Me.Handle.ToInt32)
                Me.cmdOK.Enabled = False
                Me.cmdClose.Enabled = False
                Me.cmdCancel.Enabled = False
                frFolders.Visible = False
                frSelectAccounts.Visible = False
                mGlob.LockWindowUpdate(0)
                lngObjectType = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
                ' Only permission reports (201 to 299) are saved, and keys above 220 also store
                ' the selected accounts.
                If lngObjectType > 200 And lngObjectType < 300 Then
                    If lngObjectType > 220 Then
                        ' Each save picks its target by back end. For MDB it uses the file name
                        ' the data handler gives for "Reports". For SQL it uses a name built from
                        ' "NTFSSecurityManager-" and the local computer name, e.g.
                        ' "NTFSSecurityManager-PC01".
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            ReportScheduling.DomainTreeHelpers.SaveAccountsListForScanProfile(lvwSelectedAccounts, "", _reportSelection.ReportKey, ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Reports"))
                        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            ReportScheduling.DomainTreeHelpers.SaveAccountsListForScanProfileSQL(lvwSelectedAccounts, "", _reportSelection.ReportKey, "NTFSSecurityManager-" & My.Computer.Name)
                        End If
                    End If

                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        SaveSharedFolders(lvwFolders, _reportSelection.ReportKey, _sharedFolderCollection, ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Reports"))
                    ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        SaveSharedFolders2(lvwFolders, _reportSelection.ReportKey, _sharedFolderCollection, "NTFSSecurityManager-" & My.Computer.Name)
                    End If
                    ' Stores the three report-level flags as booleans read from the check boxes,
                    ' together with the table resource name for "Reports".
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ReportScheduling.DomainTreeHelpers.SaveFolderPermBuiltinReportLevelOptions(ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Reports"), _reportSelection.ReportKey, (chkHideIdenticalPermissions.CheckState = CheckState.Checked), ReportScheduling.StartupHelpers.GObj_DataHandler.GetTableResName("Reports"), (chkIncludeMembership.CheckState = CheckState.Checked), (chkIncludeSID.CheckState = CheckState.Checked))
                    ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        ReportScheduling.DomainTreeHelpers.SaveFolderPermBuiltinReportLevelOptionsSQL("NTFSSecurityManager-" & My.Computer.Name, _reportSelection.ReportKey, (chkHideIdenticalPermissions.CheckState = CheckState.Checked), ReportScheduling.StartupHelpers.GObj_DataHandler.GetTableResName("Reports"), (chkIncludeMembership.CheckState = CheckState.Checked), (chkIncludeSID.CheckState = CheckState.Checked))
                    End If

                    ' Called after the saves; a failure in any earlier save jumps to the Catch
                    ' block and skips this call.
                    CollectSelectedFolders(_reportSelection.ReportKey, lvwFolders)

                End If
                ' The form closes only if at least one folder is checked. Otherwise a message is
                ' shown and the wizard stays open on the folder list with the buttons enabled again.
                cmdOK.Enabled = True
                cmdClose.Enabled = True
                cmdCancel.Enabled = True
                frFolders.Visible = True
                ' Cleared even when nothing was saved, since a key outside 201 to 299 skips the
                ' saves but still reaches here.
                _isBuildingReport = False
                Exit Sub
            End If

            ' As at the top, the empty key is not converted.
            If _reportSelection.ReportKey <> ("") Then lngObjectType = CShort(Replace(_reportSelection.ReportKey, "Report", ""))

            ' GoToNextStep enables cmdOK before every call, so this disable is what keeps cmdOK
            ' off on the first step.
            If _currentStep = 1 Then
                fraReportSelection.Visible = True

                frUserListServerSelection.Visible = False
                frSelectAccounts.Visible = False
                frShareListServerSelection.Visible = False
                frFolders.Visible = False

                Me.cmdOK.Enabled = False
            ElseIf _currentStep = 2 Then

                fraReportSelection.Visible = False

                If lngObjectType > 200 And lngObjectType < 300 Then
                    If lngObjectType > 220 Then
                        frSelectAccounts.Visible = True
                        frSelectAccounts.BringToFront()
                    End If
                    ' Runs while _isInitialLoad is True. In this method the flag is cleared only
                    ' when step 2 is the last step, so with a third step these defaults are
                    ' applied whenever step 2 is laid out.
                    If _isInitialLoad = True Then
                        _reportObjectType = ReportScheduling.DomainTreeHelpers.GetPermReportObjectTypeForID(_reportSelection.ReportKey)
                        ' A checked hide-identical box plus the pending flag is what arms the
                        ' memory warning on Finish if the user later unchecks the box.
                        chkHideIdenticalPermissions.CheckState = CheckState.Checked
                        _hideIdenticalPending = True
                        If _reportObjectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFolders Then
                            chkHideIdenticalPermissions.Text = "&Do not display folders that have the same permissions as the parent folder"
                        ElseIf _reportObjectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFiles Then
                            chkHideIdenticalPermissions.Text = "&Do not display files that have the same permissions as the parent folder"
                        End If

                        ' The folder collection is created once and kept across visits. It is the
                        ' same collection passed to AddFolderItem and to the Finish saves.
                        If _sharedFolderCollection Is Nothing Then
                            _sharedFolderCollection = New Collection
                        End If

                        Call PopulateServerTree(tvwSelected)

                        ' The list view is configured only while it is empty, so the configuration
                        ' is not redone over folders already added.
                        If lvwFolders.Items.Count = 0 Then Call ConfigureFolderListView(lvwFolders)

                        Me.lvwAccountsList.Items.Clear()

                        'Initially check all the items
                        Me.chkUser.CheckState = CheckState.Checked
                        Me.chkLocalGroup.CheckState = CheckState.Checked
                        Me.chkGlobalGroup.CheckState = CheckState.Checked

                        strDtstorePath = ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Enumerator")

                        ' Dir with the ReadOnly, Hidden and System attributes also matches files
                        ' that carry those attributes. An empty result means the enumerator store
                        ' was not found, and the check routine for the current back end is then
                        ' run.
                        If Len(Dir(strDtstorePath, FileAttribute.ReadOnly + FileAttribute.Hidden + FileAttribute.System)) = 0 Then

                            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                ReportScheduling.StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                            End If

                        End If

                    End If
                End If

                If lngObjectType > 200 And lngObjectType < 300 Then
                    If lngObjectType > 220 Then
                        frSelectAccounts.Visible = True
                        frShareListServerSelection.Visible = False
                    Else
                        ' For folder-only reports the Next/Finish button is enabled only when the
                        ' "shares" node has at least one direct child; GetNodeCount(False) does
                        ' not count deeper nodes.
                        Me.cmdCancel.Enabled = (tvwSelected.Nodes.Item("shares").GetNodeCount(False) > 0)
                        frSelectAccounts.Visible = False
                        frFolders.Visible = True
                        frFolders.BringToFront()
                        frShareListServerSelection.Visible = False
                        frUserListServerSelection.Visible = False

                    End If
                End If

                fraReportSelection.Visible = False
                ' With IsInputFromActionPane set, cmdOK stays disabled here, overriding the enable
                ' done in GoToNextStep.
                If IsInputFromActionPane Then

                    Me.cmdOK.Enabled = False
                Else
                    Me.cmdOK.Enabled = True
                End If

                ' Reaching the last step here ends initial loading and relabels the button, so the
                ' next click takes the Finish branch at the top.
                If _currentStep = _totalSteps Then
                    _isInitialLoad = False
                    Me.cmdCancel.Text = "&Finish"

                End If

                If lngObjectType < 220 Then
                    If Me.lvwFolders.Items.Count = 0 Then

                        'User has not selected any folder in the scenario where folders were left out from ADS clipboard

                        IsInputFromProgram = True

                        IsInputFromProgram = False
                    End If

                End If

                ' Called on every layout of step 2, after the frames are arranged.
                ProcessServerShareInput()

            ElseIf _currentStep = 3 Then

                frUserListServerSelection.Visible = False
                frSelectAccounts.Visible = False
                frFolders.Visible = False
                fraReportSelection.Visible = False

                If Not (lngObjectType > 200 And lngObjectType < 300) Then


                Else
                    ' Only keys above 220 lay out anything in step 3. The account frame is sent
                    ' back, the folder frame is shown, and then ProcessSpecicUserShareInput runs.
                    If lngObjectType > 220 Then
                        frUserListServerSelection.Visible = False
                        frShareListServerSelection.Visible = False
                        frSelectAccounts.Visible = False
                        frSelectAccounts.SendToBack()
                        fraReportSelection.Visible = False
                        frFolders.Visible = True

                        If lngObjectType > 200 And lngObjectType < 300 Then
                            If lngObjectType > 220 Then

                                If Me.lvwFolders.Items.Count = 0 Then

                                    'User has not selected any folder in the  scenario where folders were left out from ADS clipboard

                                    IsInputFromProgram = True
                                    IsInputFromProgram = False
                                End If
                                ProcessSpecicUserShareInput()
                            End If

                        End If

                    End If

                End If

            End If
            ' Covers steps 1 and 3, which do not set the caption themselves.
            If _currentStep = _totalSteps Then
                Me.cmdCancel.Text = "&Finish"
            End If
            Exit Sub
        Catch exp As Exception
            ' Errors are logged and not rethrown, so the form stays in whatever state it had
            ' reached; after a failed save on Finish the buttons are enabled again and the user is
            ' told.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "ToggleFrames")
            ' A disabled Finish button means the failure happened during the save sequence. Only
            ' then are the buttons restored and a message shown; otherwise the error is just
            ' logged.
            If Me.cmdCancel.Text = "&Finish" And Not Me.cmdCancel.Enabled Then
                Me.cmdOK.Enabled = True
                Me.cmdClose.Enabled = True
                Me.cmdCancel.Enabled = True
                _isBuildingReport = False
                MsgBox("The report settings could not be saved completely." & vbNewLine & exp.Message, MsgBoxStyle.Exclamation, "NTFS Security Manager")
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Handles cmdAddFolder and is also called from GoToNextStep. Any runtime error jumps to L0 and
    ''' is logged without a message, leaving the list as far as it got.
    ''' </summary>
    Private Sub AddFolder(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click
        Dim strComputerName As String = ""
        Dim domainname As String = ""
        Dim ErrorString As String = ""
        Dim test As Object = Nothing
        Dim strNewPath As String, blnResult As Boolean
        Dim domainDNS As String = ""

        On Error GoTo L0

        strNewPath = Trim(txtFolderPath.Text)
        ' Drops one trailing backslash, so \\srv\share\ becomes \\srv\share before validation and
        ' the duplicate check.
        If Microsoft.VisualBasic.Right(strNewPath, 1) = "\" Then strNewPath = Mid(strNewPath, 1, Len(strNewPath) - 1)
        blnResult = ReportScheduling.DomainTreeHelpers.IsValidUNCPath(strNewPath)
        If blnResult = False Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")

            Exit Sub
        End If
        blnResult = ReportScheduling.DomainTreeHelpers.ListItemPresent(lvwFolders, strNewPath)
        If blnResult = True Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If

        ' Without the full version, the host's domain must resolve before the path is accepted. A
        ' path whose computer name cannot be extracted passes this block without the check.
        If Not NTFSManagerCommon.mGlob.GB_FullVersion Then

            If mGlob.GetComputerNameFromUncPath(strNewPath, strComputerName) = True Then

                If mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, domainname, domainDNS, test) Then
                    If mGlob.ISEmpty(domainname) Then
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")

                        Exit Sub
                    End If
                Else
                    ErrorString = "An unknown error occurred."
                    ' On failure the lookup may return an array in test, whose element 1 becomes
                    ' the error text; otherwise the generic text is shown.
                    If Not IsNothing(test) Then
                        ErrorString = test(1)
                        test = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & ControlChars.CrLf & ControlChars.CrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & ControlChars.CrLf & ErrorString, MsgBoxStyle.Exclamation, "NTFS Security Manager")

                    Exit Sub
                End If
            End If
        End If

        ' The lookup runs again for every version so the domain name can be attached to the item;
        ' its return value is not checked here.
        mGlob.GetComputerNameFromUncPath(strNewPath, strComputerName)

        mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, domainname, domainDNS, test)
        ' The domain is recorded only when both domainname and domainDNS came back non-empty;
        ' otherwise the item is added with an empty domain.
        If Not mGlob.ISEmpty(domainname) And Not mGlob.ISEmpty(domainDNS) Then
            AddFolderItem(lvwFolders, strNewPath, _sharedFolderCollection, domainname)
        Else
            AddFolderItem(lvwFolders, strNewPath, _sharedFolderCollection, "")
        End If
        ' The item is looked up by the lower-cased path, e.g. \\Srv\Share is found under
        ' \\srv\share, which relies on AddFolderItem keying items that way.
        lvwFolders.Items(LCase(strNewPath)).Checked = True

        UpdateFolderButtons()
        txtFolderPath.Text = Nothing

        If Not IsNothing(test) Then
            test = Nothing
        End If
        Exit Sub

L0:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "cmdAddFolder_Click")

    End Sub


    ''' <summary>
    ''' Handles cmdCancel, which acts as Next and, once its caption is "&amp;Finish", as Finish. It
    ''' runs the checks for the current step and may turn the click into an add-folder action. It
    ''' then advances _currentStep and calls ToggleFrames for the layout or the final save.
    ''' </summary>
    Private Sub GoToNextStep(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Dim lngObjectType As Int16 = 0

        On Error GoTo L0

        HelpToolTip.RemoveAll()

        If NTFSManagerCommon.mGlob.GB_FullVersion = False Then

            ' In builds without the full version, hosts picked in the share-list server tree are
            ' checked before leaving the step, and the click is refused with the restriction
            ' message if they fail.
            If frShareListServerSelection.Visible Then
                If Not EnumerateAndValidateHostSelection(tvwSharedFolderListServers, False) Then
                    ReportScheduling.DomainTreeHelpers.ShowAppEvalDomainRestrictionMessage()
                    Exit Sub
                End If
            End If

        End If

        If _currentStep = 2 Then
            lngObjectType = CShort(Replace(Me._reportSelection.ReportKey, "Report", ""))

            ' Account-based reports (above 220) cannot leave step 2 while the selected-accounts
            ' list is empty.
            If lngObjectType > 220 Then
                If Me.lvwSelectedAccounts.Items.Count = 0 Then
                    MsgBox("Select at least one user/group account.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            End If

        End If


        ' If the folder path box has focus and holds text, the click adds that path instead of
        ' advancing, and the step does not change.
        If Not (Me.ActiveControl Is Nothing) Then
            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                If Len(Trim(Me.txtFolderPath.Text)) <> 0 Then
                    Me.AddFolder(Me.cmdAddFolder, New System.EventArgs())
                    Exit Sub
                End If
            End If
        End If
        ' Capped at _totalSteps, so a Finish click leaves the step unchanged and ToggleFrames
        ' takes its Finish branch.
        If _currentStep < _totalSteps Then _currentStep = _currentStep + 1
        ' From the action pane the first step is not counted in the label: with 3 total steps,
        ' step 3 shows as "Step 2 of 2".
        If IsInputFromActionPane Then
            lblInfo.Text = "Step " & _currentStep - 1 & " of " & _totalSteps - 1
        Else
            lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps
        End If


        cmdOK.Enabled = True

        ' Must follow the step change, because ToggleFrames lays out the frames from the new
        ' _currentStep and may disable cmdOK again.
        ToggleFrames()
        Exit Sub
L0:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "cmdCancel_Click")
    End Sub
#End Region
End Class
End Namespace
