' Event handlers for a permission-revoke wizard form: they build a revoke report request, switch
' option controls on and off as radio buttons change, load saved share profiles into the folder
' list, and show hint balloons. The report path copies the folder texts from lvwFolders into a
' PermissionManagerinfo. When ApplyToFilesRadio is checked it also copies the account texts from
' lvwSelectedAccounts. The info object goes to a PermissionAnalyser through Collect, and a new
' frmManagerReport is then opened. Profile loading starts in OnLoad, which fills
' PermissionComboBox; a selection there sends the profile's shares through AddSharesFromProfile,
' which checks each path and its domain before adding it.
Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on HelpButton.Click. Each entry is trimmed before use, so " \\srv\a " is stored as
    ''' "\\srv\a". Collect finishes before the report form is created, and the form gets no data
    ''' passed to it here.
    ''' </summary>
    Private Sub GenerateRevokeReport(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpButton.Click

        Dim intCount As Integer
        Dim TreeFoldersList As List(Of String)
        Dim UserAccountsList As List(Of String)

        Dim objFrmManagerReport As frmManagerReport = Nothing
        Dim Collectinfo As NTFSManagerAnalyser.PermissionAnalyser
        Dim PermissionInfo As NTFSManagerCommon.PermissionManagerinfo

        Collectinfo = Nothing
        PermissionInfo = Nothing
        TreeFoldersList = New List(Of String)
        UserAccountsList = New List(Of String)

        For intCount = 0 To (lvwFolders.Items.Count - 1)
            Call TreeFoldersList.Add(lvwFolders.Items.Item(intCount).Text.Trim)
        Next intCount

        Collectinfo = New NTFSManagerAnalyser.PermissionAnalyser
        PermissionInfo = New NTFSManagerCommon.PermissionManagerinfo

        ' SelectedAccounts is assigned only in this branch; otherwise this method never sets it.
        If ApplyToFilesRadio.Checked = True Then
            For intCount = 0 To (lvwSelectedAccounts.Items.Count - 1)
                Call UserAccountsList.Add(lvwSelectedAccounts.Items.Item(intCount).Text.Trim)
            Next intCount
            PermissionInfo.SelectedAccounts = UserAccountsList
        End If

        PermissionInfo.SharedFolderList = TreeFoldersList
        ' Each flag copies the state of one control, and the names don't follow the control names.
        ' ApplyToFolderRadio feeds RemoveAllAccount and ApplyToFilesRadio feeds
        ' RemoveSelectedAccount. ReplaceRadio feeds RemoveoptionAllAccount and InheritRadio feeds
        ' RemoveoptionselectedAccount.
        PermissionInfo.RemoveAllAccount = IIf(ApplyToFolderRadio.Checked = True, True, False)
        PermissionInfo.RemoveSelectedAccount = IIf(ApplyToFilesRadio.Checked = True, True, False)
        PermissionInfo.RemoveoptionAllAccount = IIf(ReplaceRadio.Checked = True, True, False)
        PermissionInfo.RemoveoptionselectedAccount = IIf(InheritRadio.Checked = True, True, False)
        ' Only CheckState.Checked counts, so an Indeterminate box gives False.
        PermissionInfo.ApplySubDirs = IIf(ApplySubdirsCheckBox.CheckState = CheckState.Checked, True, False)
        PermissionInfo.ApplySubFiles = IIf(FilesCheckBox2.CheckState = CheckState.Checked, True, False)

        ' The request reaches the analyser only through this property, so it must be set before
        ' Collect runs.
        Collectinfo.BRSelectionInfoObject = PermissionInfo
        Call Collectinfo.Collect("RevokeReport")
        Collectinfo = Nothing
        objFrmManagerReport = New frmManagerReport
        objFrmManagerReport.FillDataReportonGrid()
        objFrmManagerReport.Show()
        objFrmManagerReport.BringToFront()

    End Sub

    ''' <summary>
    ''' CheckedChanged fires on both check and uncheck, so the body runs only when this radio
    ''' becomes checked. Unchecking is handled by the ApplyToSubfoldersRadio handler below.
    ''' </summary>
    Private Sub OnSelectiveModeChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ApplyToAllRadio.CheckedChanged

        If ApplyToAllRadio.Checked = True Then

            TreeViewPermissions.Enabled = True
            InheritCheckBox.Enabled = True
            DenyCheckBox.Enabled = True
            ReplaceCheckBox.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' This handler does more than disable the controls. It also unchecks them and clears every
    ''' tree check, so no old choices are still set when ApplyToAllRadio enables them again.
    ''' </summary>
    Private Sub OnSelectiveModeUnchecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ApplyToSubfoldersRadio.CheckedChanged

        If ApplyToSubfoldersRadio.Checked = True Then

            TreeViewPermissions.Enabled = False
            InheritCheckBox.Enabled = False
            DenyCheckBox.Enabled = False
            ReplaceCheckBox.Enabled = False

            InheritCheckBox.Checked = False
            DenyCheckBox.Checked = False
            ReplaceCheckBox.Checked = False

            ClearTreeChecks()

        End If

    End Sub

    ''' <summary>
    ''' Walks only the root nodes and hands each one to ClearChildChecks for its subtree. Checks
    ''' changed in code raise AfterCheck with TreeViewAction.Unknown, and OnTreeNodeAfterCheck
    ''' ignores those.
    ''' </summary>
    Private Sub ClearTreeChecks()

        Dim SubFolder As TreeNode

        For Each SubFolder In TreeViewPermissions.Nodes
            If SubFolder.Checked = True Then
                SubFolder.Checked = False
            End If
            ClearChildChecks(SubFolder)
        Next

    End Sub

    ''' <summary>
    ''' Depth-first recursion, as deep as the tree. For a leaf the Count test just skips the loop.
    ''' </summary>
    Private Sub ClearChildChecks(ByVal objTreeNode As TreeNode)

        Dim SubFolder As TreeNode

        If objTreeNode.Nodes.Count > 0 Then

            For Each SubFolder In objTreeNode.Nodes
                If SubFolder.Checked = True Then
                    SubFolder.Checked = False
                End If
                ClearChildChecks(SubFolder)
            Next

        End If

    End Sub

    ''' <summary>
    ''' The selected accounts are cleared here and not kept anywhere. Checking InheritRadio later
    ''' enables the list again but leaves it empty.
    ''' </summary>
    Private Sub OnAllAccountsOptionChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ReplaceRadio.CheckedChanged

        If ReplaceRadio.Checked = True Then

            ScopeGroupBox.Enabled = False
            lvwSelectedAccounts.Items.Clear()
            lvwSelectedAccounts.Enabled = False
            AccountComboBox.Text = "--Select a Profile--"

        End If

    End Sub

    Private Sub ShowProfileTip(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles DeselectAllButton.Click
        ' AccountComboBox is passed in both control slots.
        Call DomainTreeHelpers.ShowTipForUserProfile(HelpToolTip, AccountComboBox, AccountComboBox)
    End Sub

    ''' <summary>
    ''' Counterpart of the ReplaceRadio handler. It enables the scope box and the account list again
    ''' but does not refill them.
    ''' </summary>
    Private Sub OnSelectedAccountsOptionChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles InheritRadio.CheckedChanged

        If InheritRadio.Checked = True Then

            ScopeGroupBox.Enabled = True
            lvwSelectedAccounts.Enabled = True

        End If

    End Sub

    Private Sub ShowSavedProfileTip(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles ApplyButton.Click
        Call DomainTreeHelpers.ShowTipForUserProfile(HelpToolTip, PermissionComboBox, PermissionComboBox)
    End Sub

    ''' <summary>
    ''' Profiles load before MyBase.OnLoad raises the Load event, so Load handlers already see the
    ''' combo filled.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)

        Call DomainTreeHelpers.LoadSavedShareProfiles(PermissionComboBox)
        MyBase.OnLoad(e)

    End Sub

    ''' <summary>
    ''' The placeholder text and an empty text load nothing. UpdateButtonStates runs in either case.
    ''' </summary>
    Private Sub OnSavedProfileChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PermissionComboBox.SelectedIndexChanged

        Dim colShareFolder As New List(Of NTFSManagerCommon.ShareDomainWrapper)

        Try

            If PermissionComboBox.Items.Count > 0 Then
                If (PermissionComboBox.Text.ToString <> "--Select a Profile--") AndAlso (PermissionComboBox.Text.ToString <> "") Then
                    Call DomainTreeHelpers.GetSavedShareFolders(PermissionComboBox.Text, colShareFolder)
                    Call AddSharesFromProfile(lvwFolders, colShareFolder)
                End If
            End If

            Call UpdateButtonStates()

        Catch exp As Exception
            ' In a Catch block, VB's Err object holds the caught exception's number and
            ' description. The last argument is the log label as written.
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cboSavedUserProfiiles")
        End Try

    End Sub

    ''' <summary>
    ''' The duplicate test checks lvwFolders, but new items go to objListView. From this form's
    ''' handler both are the same list.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByRef objListView As System.Windows.Forms.ListView, ByVal dctUserAccounts As List(Of NTFSManagerCommon.ShareDomainWrapper))
        Dim Computer As String
        Dim strUserName As String
        Dim strDomain As String
        Dim strDomainOrganizationalUnit As String
        Dim objError As Object
        Dim strErrorInfo As String
        Dim shareitem As NTFSManagerCommon.ShareDomainWrapper

        Try

            Computer = String.Empty
            strDomain = String.Empty
            strDomainOrganizationalUnit = String.Empty
            objError = Nothing
            strErrorInfo = String.Empty

            ' An empty profile list adds nothing.
            If dctUserAccounts.Count > 0 Then

                _evaluationLimitShown = False

                For Each shareitem In dctUserAccounts

                    strUserName = shareitem.SharePath
                    _evaluationLimitShown = False

                    ' Removes only one trailing backslash: "\\srv\share\" becomes "\\srv\share",
                    ' but "\\srv\share\\" becomes "\\srv\share\".
                    If Strings.Right(strUserName, 1) = "\" Then
                        strUserName = Strings.Mid(strUserName, 1, Len(strUserName) - 1)
                    End If

                    ' A bad path stops the whole method. Later items are not processed, items
                    ' already added stay in the list, and the combo text is reset to the
                    ' placeholder.
                    If DomainTreeHelpers.IsValidUNCPath(strUserName) = False Then
                        MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        PermissionComboBox.Text = "--Select a Profile--"
                        Exit Sub
                    End If

                    ' A path already in the list is skipped without a message.
                    If DomainTreeHelpers.ListItemPresent(lvwFolders, strUserName) = False Then

                        ' In this mode the domain lookup below runs once here and again at the
                        ' unconditional block, so each new path is looked up twice.
                        If NTFSManagerCommon.mGlob.GB_FullVersion = False Then

                            ' If no computer name can be taken from the path, the domain check is
                            ' skipped and the path goes on to the existence test.
                            If mGlob.GetComputerNameFromUncPath(strUserName, Computer) = True Then
                                If mGlob.GetComputerDomainName(Computer, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomain, strDomainOrganizationalUnit, objError) Then
                                    If mGlob.ISEmpty(strDomain) Then
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                        PermissionComboBox.Text = "--Select a Profile--"
                                        Exit Sub
                                    End If
                                Else
                                    strErrorInfo = "An unknown error occurred."
                                    If Not IsNothing(objError) Then
                                        ' The second element of the late-bound error object is
                                        ' used as the message text. If there is no error object,
                                        ' the generic text stays.
                                        strErrorInfo = objError(1)
                                        objError = Nothing
                                    End If
                                    MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & _
                                            "The following error occurred while connecting to " & _
                                            Trim(Computer) & ":" & vbNewLine & strErrorInfo, _
                                            MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                    PermissionComboBox.Text = "--Select a Profile--"
                                    Exit Sub
                                End If
                            End If

                        End If

                        If mGlob.GetComputerNameFromUncPath(strUserName, Computer) Then
                            If mGlob.GetComputerDomainName(Computer, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomain, strDomainOrganizationalUnit, objError) Then
                                If mGlob.ISEmpty(strDomain) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                    PermissionComboBox.Text = "--Select a Profile--"
                                    Exit Sub
                                End If
                            Else
                                strErrorInfo = "An unknown error occurred."
                                If Not IsNothing(objError) Then
                                    strErrorInfo = objError(1)
                                    objError = Nothing
                                End If
                                MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & _
                                        "The following error occurred while connecting to " & _
                                        Trim(Computer) & ":" & vbNewLine & strErrorInfo, _
                                        MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                PermissionComboBox.Text = "--Select a Profile--"
                                Exit Sub
                            End If
                        End If

                        ' Created once and then shared by every item that AddFolderToList adds.
                        If SelectedServers Is Nothing Then SelectedServers = New Collection

                        ' `And` does not short-circuit, so both existence checks run. A path that
                        ' is neither a directory nor a file is skipped silently, after the domain
                        ' lookup has already happened.
                        If System.IO.Directory.Exists(strUserName) = False And System.IO.File.Exists(strUserName) = False Then
                            Continue For
                        End If

                        ' The trimmed path the checks above used is stored.
                        Call AddFolderToList(objListView, strUserName, SelectedServers, shareitem.DomainName)

                    End If

                Next

            End If

        Catch exp As Exception
            ' Items added before an exception stay in the list. Only the log records the failure.
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddSharesFromProfile")
        End Try

    End Sub

    Private Sub ShowAddPathTip(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles PreviewButton.Click
        ' Runs on PreviewButton.Click. The balloon points at txtFolderPath.
        Call ShowHint("Add shared folder/file UNC path to the list for which you" _
                    & vbCrLf & "would like to grant permissions. The Share UNC path " _
                    & vbCrLf & " should be in the format '\\ComputerName\SharedFolder'" _
                    & vbNewLine & vbNewLine & "Example. " & vbNewLine & "\\server1.example\sample folder" _
                    & vbNewLine & "\\server2.example\test folder" & vbNewLine, txtFolderPath, "Add UNC share path", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Sets up the shared FolderToolTip2 again on every call, so the last caller's title and icon
    ''' apply. The 10000 ms duration keeps each hint visible for 10 seconds.
    ''' </summary>
    Private Sub ShowHint(ByVal strHint As String, ByRef objControl As System.Windows.Forms.IWin32Window, Optional ByVal strTitle As String = "", Optional ByRef objIcon As ToolTipIcon = ToolTipIcon.None)

        With FolderToolTip2
            .ToolTipTitle = strTitle
            .ToolTipIcon = objIcon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(strHint, objControl, 10000)
        End With

    End Sub

    Private Sub ShowImportTip(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles ViewButton.Click
        ' Runs on ViewButton.Click. The hint points at the import button.
        Call ShowHint("The file should contain the UNC sharepath" _
                        & vbCrLf & "in the format '\\ComputerName\SharedFolder' with each entry in a separate line." _
                        & vbNewLine & vbNewLine & "Example. " _
                            & vbNewLine & "\\server2.example\sample folder" _
                            & vbNewLine & "\\server1.example\test folder" & vbNewLine, cmdImportFolderUNCPathFromFile, _
                             "Import UNC sharepaths list", ToolTipIcon.Info)
    End Sub

    Private Sub ShowExportTip(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles FinishButton.Click
        ' Runs on FinishButton.Click. The hint points at HelpButton, the button that runs
        ' GenerateRevokeReport.
        Call ShowHint("This command will show and export the permissions of the selected accounts or" _
                        & vbCrLf & "all explicit accounts on the selected shared folder(s)/file(s).", _
                        HelpButton, "Export selected permissions", ToolTipIcon.Info)
    End Sub

    Private Sub OnTreeNodeAfterCheck(ByVal eventSender As Object, ByVal eventArgs As TreeViewEventArgs) Handles TreeViewPermissions.AfterCheck

        Dim objSelectedNode As System.Windows.Forms.TreeNode
        Dim intLoop As System.Windows.Forms.TreeNode

        ' Unknown marks a check set in code, such as by ClearTreeChecks. Skipping those keeps
        ' programmatic changes from starting this logic again.
        If eventArgs.Action <> TreeViewAction.Unknown Then

            objSelectedNode = eventArgs.Node

            ' Only root nodes are compared, by text without regard to case, so a checked child
            ' node is matched only if a root has the same text. For the matching root,
            ' CheckFolderPermissionsForNode runs when it is checked and
            ' CheckFullPermissionsForNode runs when it is not. Every checked root then gets
            ' CheckFolderPermissionsForNode again, so a checked matching root has it called twice.
            For Each intLoop In TreeViewPermissions.Nodes
                If String.Equals(eventArgs.Node.Text, intLoop.Text, StringComparison.InvariantCultureIgnoreCase) Then
                    If intLoop.Checked Then
                        Call CheckFolderPermissionsForNode(intLoop)
                    Else
                        Call CheckFullPermissionsForNode(intLoop)
                    End If
                End If
                If intLoop.Checked Then
                    Call CheckFolderPermissionsForNode(intLoop)
                End If
            Next

            ' The flag is reset after the loop, so one cancellation affects only this pass.
            If _isCancelled2 = True Then
                _isCancelled2 = False
            Else
            End If

        Else
            Exit Sub
        End If

    End Sub

    Private Sub ShowRevokePermissionsTip(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles RevokeAllButton.Click
        ' Runs on RevokeAllButton.Click. It describes the option behind ApplyToFolderRadio, which
        ' sets RemoveAllAccount in the report request.
        Call ShowTooltip("This option is useful, when you want to delete all explicitly assigned permissions and retain only inherited permissions from the parent." _
        & vbCrLf & "This is a cleanup option to remove explicit permissions that have accumulated over a period of time", _
        ApplyToFolderRadio, "Revoke permissions", ToolTipIcon.Info)
    End Sub

    Private Sub ShowRevokeSelectedTip(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles RevokeSelectedButton.Click
        ' Runs on RevokeSelectedButton.Click. It describes the option behind ApplyToFilesRadio,
        ' which sets RemoveSelectedAccount and sends the listed accounts.
        Call ShowTooltip("This option will remove the selected accounts and their permissions" _
                        & vbCrLf & "In this option, you can selectively revoke a set of permissions granted to accounts", _
                        ApplyToFilesRadio, "Revoke Permissions", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' No values are given, so the members take 0, 1 and 2 in the order shown.
    ''' </summary>
    Public Enum UserEnumMode
        Server
        ComputerProfile
        UserGroupProfile
    End Enum

End Class
End Namespace
