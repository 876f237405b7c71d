' Drives the grant-permission wizard's interactive controls. It removes paths from list views,
' keeps paired options mutually exclusive, shows tooltips, loads saved share profiles into the
' folder list and runs the permission report. Many handlers set Checked or Enabled on other
' controls, and those assignments raise the other controls' CheckedChanged handlers in turn. The
' permission tree handler cascades check changes from broad levels such as Full Control down to
' the finer entries those levels imply. Saved profiles flow from SelectionComboBox through the
' DomainTreeHelpers lookups into AddSharesFromProfile, which checks each path before adding it to
' lvwFolders.
Imports Pelvera.Windows.Application
Imports System.IO

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form

#Region "--Gerneric Functions--"
    ' This function is used to remove the list items
    ' In: Listview from we need to remove the list item
    ' Out: NA
    Public Sub RemoveListItem(ByRef lvFolder As System.Windows.Forms.ListView)
        ' Errors are logged, and the last remaining item is still selected, so the list keeps a
        ' selection after a failure.
        Try
            Dim iSelIndex As Integer = 0
            Dim lvItem As ListViewItem
            ' After an item is removed, the item that moves into its index is selected. For
            ' example, with three items and index 2 removed, the count drops to 2, which is not
            ' greater than 2, so index 1 (the new last item) is selected.
            If lvFolder.SelectedItems.Count > 0 Then
                For Each lvItem In lvFolder.SelectedItems
                    iSelIndex = lvItem.Index
                    lvFolder.Items.Remove(lvItem)
                    If lvFolder.Items.Count > 0 Then
                        If lvFolder.Items.Count > iSelIndex Then
                            lvFolder.Items(iSelIndex).Selected = True
                        Else
                            lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                        End If
                    End If
                Next
            Else
                ' With nothing selected, nothing is removed; the last item is selected so that the
                ' next Remove has a target.
                If lvFolder.Items.Count > 0 Then
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            ' The Add Account button follows lvwFolders specifically, whatever list was passed in.
            ' It is left untouched when the form was opened for modification.
            If Not IsLoadfromModify Then _cmdAddAccount.Enabled = lvwFolders.Items.Count > 0

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "RemoveListItem")
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the Edit Account button. It empties the chosen accounts and puts the profile combo
    ''' back to its placeholder text.
    ''' </summary>
    Private Sub ResetSelection(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdEditAccount.Click
        Try
            If lvwSelectedAccounts.Items.Count > 0 Then lvwSelectedAccounts.Items.Clear()
            ' The placeholder is the same text that OnSavedProfileChanged treats as "no profile
            ' chosen".
            _cboAccountType.Text = "--Select a Profile--"
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "cmdReset_Click")
        End Try
    End Sub

#End Region

#Region "Events"

    Private Sub ShowProfileComboTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdRefresh.Click
        ' The same combo is passed as both arguments, so the tip relates to, and is anchored on,
        ' the account-type selector.
        DomainTreeHelpers.ShowTipForUserProfile(ToolTipInfo, _cboAccountType, _cboAccountType)
    End Sub

    Private Sub HandleReplaceChildrenChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _chkInheritPermissions.CheckedChanged
        ' _chkInheritPermissions and InheritCheckBox are kept mutually exclusive, and Apply is
        ' meant to be enabled when either is set.
        If _chkInheritPermissions.Checked Then
            _cmdApply.Enabled = True
            ' Clearing InheritCheckBox raises OnReplaceChildrenToggled only if it was checked.
            ' While it is checked, that handler keeps _chkInheritPermissions disabled, so a user
            ' click normally reaches this line with it already clear.
            InheritCheckBox.Checked = False
        Else
            ' Apply is only disabled when neither option remains checked.
            If InheritCheckBox.Checked = False And _chkInheritPermissions.Checked = False Then
                _cmdApply.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs when a permission level is unchecked and clears every finer permission that the level
    ''' implies. bSetParent is always True, so each test reduces to a plain comparison of the node
    ''' text.
    ''' </summary>
    Private Sub ApplyUncheckedPermissions(ByVal tnParent As TreeNode)
        Dim bSetParent As Boolean
        Dim arrFileMods1 As String()
        bSetParent = True
        'Checks to make sure foeature permission is set
        If bSetParent = (tnParent.Text = "Full Control") Then
            ' Full Control clears all 17 entries below it, both the other levels and every
            ' advanced right. This is wider than the 8 entries ApplyCheckedPermissions sets for
            ' Full Control.
            arrFileMods1 = New String() {"Modify", "Read", "Write", "Read and Execute (List folder contents)", "Delete", "Delete Subfolders and Files", "Change Permissions", "Take Ownership", "Traverse Folder/Execute File", "List Folder/Read Data", "Read Attributes", "Read Extended Attributes", "Read Permissions", "Create Files/Write Data", "Create Folders/Append Data", "Write Attributes", "Write Extended Attributes"}
            SetPermissionNodesChecked(arrFileMods1, False)
        ElseIf bSetParent = (tnParent.Text = "Modify") Then
            arrFileMods1 = New String() {"Read", "Write", "Read and Execute (List folder contents)", "Delete", "Traverse Folder/Execute File", "List Folder/Read Data", "Read Attributes", "Read Extended Attributes", "Read Permissions", "Create Files/Write Data", "Create Folders/Append Data", "Write Attributes", "Write Extended Attributes"}
            SetPermissionNodesChecked(arrFileMods1, False)
        ElseIf bSetParent = (tnParent.Text = "Read and Execute (List folder contents)") Then
            arrFileMods1 = New String() {"Read", "Traverse Folder/Execute File", "List Folder/Read Data", "Read Attributes", "Read Extended Attributes", "Read Permissions"}
            SetPermissionNodesChecked(arrFileMods1, False)
        ElseIf bSetParent = (tnParent.Text = "Read") Then
            ' Read and Write each clear only their own four advanced rights.
            arrFileMods1 = New String() {"List Folder/Read Data", "Read Attributes", "Read Extended Attributes", "Read Permissions"}
            SetPermissionNodesChecked(arrFileMods1, False)
        ElseIf bSetParent = (tnParent.Text = "Write") Then
            arrFileMods1 = New String() {"Create Files/Write Data", "Create Folders/Append Data", "Write Attributes", "Write Extended Attributes"}
            SetPermissionNodesChecked(arrFileMods1, False)
        End If
    End Sub

    ''' <summary>
    ''' Runs when a level is checked. It checks only the entries that the level directly implies;
    ''' further levels are filled in because OnPermissionTreeAfterCheck calls this for every checked
    ''' top-level node it loops over.
    ''' </summary>
    Private Sub ApplyCheckedPermissions(ByVal tnParent As TreeNode)
        Dim bSetParent As Boolean
        Dim arrFileMods As String()
        bSetParent = True
        'Checks to make sure the permission is set
        If bSetParent = (tnParent.Text = "Full Control") Then
            ' Full Control checks the other levels and its own four special rights. If Modify,
            ' Read and so on are top-level nodes that come later in the tree, the same loop then
            ' expands them in turn.
            arrFileMods = New String() {"Modify", "Read", "Write", "Read and Execute (List folder contents)", "Delete", "Delete Subfolders and Files", "Change Permissions", "Take Ownership"}
            SetPermissionNodesChecked(arrFileMods, True)
        ElseIf bSetParent = (tnParent.Text = "Modify") Then
            arrFileMods = New String() {"Read", "Write", "Read and Execute (List folder contents)", "Delete"}
            SetPermissionNodesChecked(arrFileMods, True)
        ElseIf bSetParent = (tnParent.Text = "Read and Execute (List folder contents)") Then
            ' Read and Execute adds Traverse Folder and checks Read, whose four rights follow only
            ' when Read is processed as a checked node.
            arrFileMods = New String() {"Read", "Traverse Folder/Execute File"}
            SetPermissionNodesChecked(arrFileMods, True)
        ElseIf bSetParent = (tnParent.Text = "Read") Then
            arrFileMods = New String() {"List Folder/Read Data", "Read Attributes", "Read Extended Attributes", "Read Permissions"}
            SetPermissionNodesChecked(arrFileMods, True)
        ElseIf bSetParent = (tnParent.Text = "Write") Then
            arrFileMods = New String() {"Create Files/Write Data", "Create Folders/Append Data", "Write Attributes", "Write Extended Attributes"}
            SetPermissionNodesChecked(arrFileMods, True)
        End If
    End Sub

    ''' <summary>
    ''' Walks every top-level node and, for each name, sets the node's check if its text matches,
    ''' ignoring case. It also searches that node's direct children.
    ''' </summary>
    Private Sub SetPermissionNodesChecked(ByVal arrString() As String, ByVal bshowentry As Boolean)
        Dim tnChildNode As TreeNode
        Dim sFound As String
        For Each tnChildNode In FolderTreeView.Nodes
            For Each sFound In arrString
                If String.Equals(tnChildNode.Text, sFound, StringComparison.InvariantCultureIgnoreCase) = True Then
                    ' Setting Checked in code raises AfterCheck with TreeViewAction.Unknown, which
                    ' OnPermissionTreeAfterCheck ignores. That stops these changes from cascading
                    ' again.
                    tnChildNode.Checked = bshowentry
                End If
                ' Called once per name for every top-level node, so a matching child anywhere one
                ' level down is updated too.
                SetChildPermissionChecked(tnChildNode, sFound, bshowentry)
            Next
        Next
    End Sub

    'Function to check sub child nodes
    Private Sub SetChildPermissionChecked(ByVal tnParent As TreeNode, ByVal sPar As String, ByVal bshowentry As Boolean)
        ' Searches only one level below tnParent. Grandchildren with a matching name are not
        ' changed.
        Dim tnChildNode As TreeNode
        If tnParent.Nodes.Count > 0 Then
            For Each tnChildNode In tnParent.Nodes
                If String.Equals(tnChildNode.Text, sPar, StringComparison.InvariantCultureIgnoreCase) = True Then
                    tnChildNode.Checked = bshowentry
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs when the permission scope changes. Apply-to-subfolders only makes sense for a scope
    ''' that reaches below the folder, so "This folder only" or an empty choice disables it.
    ''' </summary>
    Private Sub UpdateApplyButtonState(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cboPermissionLevel.SelectedIndexChanged
        If (_cboPermissionLevel.Text <> "This folder only") And (_cboPermissionLevel.Text <> String.Empty) Then
            _chkApplyToSubfolders.Enabled = True
        Else
            _chkApplyToSubfolders.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Runs on Apply. It gathers every path in lvwFolders, in list order, into a
    ''' PermissionManagerinfo and runs the analyser's "GrantReport" collection before opening a new
    ''' report window.
    ''' </summary>
    Private Sub ShowPermissionReport(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdApply.Click
        Try
            Dim objBRPInfo As frmManagerReport = Nothing
            Dim objPermissionInfo As NTFSManagerCommon.PermissionManagerinfo = Nothing
            Dim objAnalyser As NTFSManagerAnalyser.PermissionAnalyser = Nothing
            Dim objArr As List(Of String) = New List(Of String)()
            Dim i As Integer
            ' Every item in the list is sent, not just the selected ones; an empty list produces
            ' an empty SharedFolderList.
            For i = 0 To lvwFolders.Items.Count - 1
                objArr.Add(lvwFolders.Items(i).Text)
            Next
            objPermissionInfo = New NTFSManagerCommon.PermissionManagerinfo
            objAnalyser = New NTFSManagerAnalyser.PermissionAnalyser
            objPermissionInfo.SharedFolderList = objArr
            objAnalyser.BRSelectionInfoObject = objPermissionInfo
            ' Descendants are included exactly when InheritCheckBox is checked. This is set before
            ' Collect runs.
            objPermissionInfo.IncludeDescendants = IIf(InheritCheckBox.Checked, True, False)
            objAnalyser.Collect("GrantReport")
            'Shows the report
            objAnalyser = Nothing
            ' A fresh report form is created on each click, so repeated clicks open separate
            ' windows. The form fills its grid itself, without receiving the analyser.
            objBRPInfo = New frmManagerReport
            objBRPInfo.FillDataReportonGrid()
            objBRPInfo.Show()
            objBRPInfo.BringToFront()
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "btnShowExitChildPermission_Click")
        End Try
    End Sub

    ''TickBox function
    Private Sub OnAssignmentModeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _optReadOnly.CheckedChanged
        ' _optReadOnly and _optDeny act as a pair, each handler setting the other to the opposite
        ' state. The exchange stops because CheckedChanged is only raised when the value really
        ' changes.
        If _optReadOnly.Checked = True Then
            _optDeny.Checked = False
            ' Choosing this mode re-enables the replace-descendants option, which
            ' OnReplaceChildrenToggled may have disabled.
            _chkInheritPermissions.Enabled = True
        Else
            _optDeny.Checked = True
        End If
    End Sub

    Private Sub OnExplicitRuleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _optDeny.CheckedChanged
        ' The three assignment-rule controls are usable only in this mode. Leaving it disables
        ' them and clears their values, so no stale choice survives while they are disabled.
        If _optDeny.Checked Then
            _optReadOnly.Checked = False
            DenyRadioButton2.Enabled = True
            AllowRadioButton.Enabled = True
            InheritCheckBox.Enabled = True
        Else
            _optReadOnly.Checked = True
            DenyRadioButton2.Enabled = False
            DenyRadioButton2.Checked = False
            AllowRadioButton.Enabled = False
            AllowRadioButton.Checked = False
            InheritCheckBox.Enabled = False
            ' Clearing InheritCheckBox raises OnReplaceChildrenToggled, which re-enables
            ' _chkInheritPermissions and disables Apply.
            InheritCheckBox.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Subscribed to _optFullControl but intentionally does nothing when the option changes.
    ''' </summary>
    Private Sub HandleNoAction(ByVal sender As Object, ByVal e As System.EventArgs) Handles _optFullControl.CheckedChanged
    End Sub

    ''enables the inheritance option
    Private Sub OnInheritanceToggled(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _optReadWrite.CheckedChanged
        ' SearchPanel holds the inheritance choices. When the option is turned off, both radio
        ' buttons are cleared so that no hidden inheritance rule stays selected.
        If _optReadWrite.Checked Then
            SearchPanel.Enabled = True
        Else
            SearchPanel.Enabled = False
            ThisFolderRadioButton.Checked = False
            InheritRadioButton.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Each of the following click handlers shows a fixed help text through ShowToolTip, anchored
    ''' on the control it describes rather than on the button clicked.
    ''' </summary>
    Private Sub ShowReplaceRuleTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cmdBack.Click
        ShowToolTip("This option will remove all existing accounts that have explicitly assigned permissions for the selected shared folder(s)/file(s)" & vbNewLine & _
                         "and replace them with the selected accounts and permissions. Note that this will not remove inherited permissions from parent folder." & vbNewLine & vbNewLine & _
                         "Caution: All existing account permissions will be cleaned up completely and the newly selected permissions will be applied.", _optReadOnly, _
                         "Assignment Rule", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Shows a message at an offset of iX, iY relative to objControl for 1000 milliseconds, using
    ''' the form's shared HelpToolTip.
    ''' </summary>
    Private Sub ShowToolTipAt(ByVal strMessage As String, _
                              ByVal DisplayWindowTitle As String, _
                              ByRef objControl As System.Windows.Forms.IWin32Window, _
                              ByVal iX As Integer, _
                              ByVal iY As Integer, _
                Optional ByRef objToolTipIcon As System.Windows.Forms.ToolTipIcon = ToolTipIcon.None)
        Dim MyToolTip As ToolTip
        MyToolTip = HelpToolTip
        ' Title, icon and colour are written onto the shared HelpToolTip, so later tips shown
        ' through it keep these settings until they are changed.
        MyToolTip.ToolTipTitle = DisplayWindowTitle
        MyToolTip.ToolTipIcon = objToolTipIcon
        MyToolTip.ShowAlways = False
        MyToolTip.IsBalloon = False
        MyToolTip.BackColor = System.Drawing.Color.AliceBlue
        MyToolTip.Show(strMessage, objControl, iX, iY, 1000)
        ' This only drops the local reference; HelpToolTip itself stays alive and keeps its
        ' settings.
        MyToolTip = Nothing
    End Sub

    Private Sub ShowReplaceAccountTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles SecondaryButton.Click
        ShowToolTip("If a selected account already exists in the current list of permissions, this option will replace all" & vbNewLine & _
                         "explicitly assigned account permissions with the newly selected permissions for the account.", AllowRadioButton, _
                         "Assignment Rule", ToolTipIcon.Info)
    End Sub

    Private Sub ShowAddPermissionTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseButton2.Click
        ShowToolTip("If a selected account already exists in the current list of explicitly assigned permissions, " & vbNewLine & _
                        " this option will add the selected permissions to the existing list." & vbNewLine & _
                        "Note:  This option will retain all existing account permissions.", DenyRadioButton2, _
                        "Assignment Rule", ToolTipIcon.Info)
    End Sub

    Private Sub ShowInheritRuleTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cmdHelp.Click
        ShowToolTip("This option will allow the shared folder(s)/file(s) to inherit permissions from its parent object.", _optFullControl, _
                         "Advanced Rule", ToolTipIcon.Info)

    End Sub

    Private Sub ShowCopyInheritedTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveButton2.Click
        ShowToolTip("This option will copy the permission entries that were" & vbNewLine & _
                "previously inherited from the parent to this object.", ThisFolderRadioButton, _
                "Inheritance Rule", ToolTipIcon.Info)
    End Sub

    Private Sub ShowRemoveInheritanceTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddButton.Click
        ShowToolTip("This option will remove the permission entries that were previously " & vbNewLine & _
               "inherited from the parent and keep only those permissions explicitly defined/granted here. " & vbNewLine & vbNewLine & _
               "Caution: Removing permission inheritance from parent may break permissions/policies designed" & vbNewLine & _
               "with the default inheritance option enabled. Use this option after a careful review.", _
               InheritRadioButton, _
                "Inheritance Rule", ToolTipIcon.Info)
    End Sub

    Private Sub ShowReplaceDescendantsTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cmdFinish.Click
        ShowToolTip("This option will remove explicitly defined permissions on all descendants of this object " & vbNewLine & _
                         "and replace them with inheritable permissions from this object.", _chkInheritPermissions, _
                         "Assignment Rule", ToolTipIcon.Info)
    End Sub

    Private Sub ShowExportTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cmdNext.Click
        ShowToolTip("This command will show and Export all explicitly defined permissions " & vbNewLine & _
                         "on all descendants of this object.", _cmdApply, _
                         "Assignment Rule", ToolTipIcon.Info)

    End Sub

    Private Sub ShowAddPathTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cmdPreview.Click
        ' The example paths show the \\ComputerName\SharedFolder form that AddSharesFromProfile
        ' checks with IsValidUNCPath.
        ShowToolTip("Add shared folder/file UNC path to the list for which you" & vbNewLine & _
             "would like to grant permissions. The share UNC path " & vbNewLine & _
             " should be in the format '\\ComputerName\SharedFolder'" & vbNewLine & vbNewLine & _
             "Example. " & vbNewLine & _
            "\\server01.example\sample folder" & vbNewLine & _
            "\\server02.example\test folder" & vbNewLine, txtFolderPath, "Add UNC share path", ToolTipIcon.Info)
    End Sub

    Private Sub ShowImportPathTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cmdReset.Click
        ' Describes the import file format of one UNC path per line. The tip is anchored on the
        ' import button.
        ShowToolTip("The file should contain the UNC sharepath" & vbNewLine & _
            "in the format '\\ComputerName\SharedFolder' with each entry in a separate line." & vbNewLine & vbNewLine & _
                        "Example. " & vbNewLine & _
             "\\server02.example\sample folder" & vbNewLine & _
             "\\server01.example\test folder" & vbNewLine, cmdImportFolderUNCPathFromFile, "Import UNC sharepaths list", ToolTipIcon.Info)
    End Sub

    Private Sub ShowSavedProfileTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cmdSkip.Click
        DomainTreeHelpers.ShowTipForUserProfile(ToolTipInfo, SelectionComboBox, SelectionComboBox)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' The saved profiles are loaded before MyBase.OnLoad raises the Load event, so Load
        ' handlers already see a filled profile list.
        DomainTreeHelpers.LoadSavedShareProfiles(SelectionComboBox)
        MyBase.OnLoad(e)
    End Sub

    Private Sub OnSavedProfileChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectionComboBox.SelectedIndexChanged
        Dim colSharePath As List(Of NTFSManagerCommon.ShareDomainWrapper)
        colSharePath = New List(Of NTFSManagerCommon.ShareDomainWrapper)()
        Try
            ' The placeholder and empty text mean no profile is chosen, so nothing is added.
            ' UpdateButtonStates still runs in every case except an exception.
            If SelectionComboBox.Items.Count > 0 Then
                If SelectionComboBox.Text.ToString = "--Select a Profile--" OrElse SelectionComboBox.Text.ToString = "" Then
                Else
                    ' Fills colSharePath with the share entries saved under the chosen profile
                    ' name, then merges them into lvwFolders.
                    DomainTreeHelpers.GetSavedShareFolders(SelectionComboBox.Text, colSharePath)
                    AddSharesFromProfile(lvwFolders, colSharePath)
                End If
            End If
            UpdateButtonStates()
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "cboSavedUserProfiiles")
        End Try
    End Sub

    ''' <summary>
    ''' Adds each profile share to the list after several checks: a valid UNC form, no duplicate, a
    ''' resolvable domain, and a path that exists on disk. Some failures stop the whole profile and
    ''' others skip one entry.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByRef objListView As ListView, ByVal dctUserAccounts As List(Of NTFSManagerCommon.ShareDomainWrapper))
        Try
            Dim strComputerName As String = String.Empty
            Dim sDomainName As String = String.Empty
            Dim sSid As String = String.Empty
            Dim aErr As Object = Nothing
            Dim sErrDetail As String = String.Empty
            If dctUserAccounts.Count > 0 Then
                Dim strComputerPath As String
                IsAddingFolder = False
                For Each objEnum As NTFSManagerCommon.ShareDomainWrapper In dctUserAccounts
                    strComputerPath = objEnum.SharePath
                    IsAddingFolder = False

                    ' Removes one trailing backslash so that duplicate and existence checks
                    ' compare the same form; for example, \\srv\share\ becomes \\srv\share.
                    If Strings.Right(strComputerPath, 1) = "\" Then
                        strComputerPath = Mid(strComputerPath, 1, Len(strComputerPath) - 1)
                    End If

                    ' An invalid path stops processing of the whole profile and resets the combo.
                    ' Entries already added before it stay in the list.
                    If DomainTreeHelpers.IsValidUNCPath(strComputerPath) = False Then
                        MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        SelectionComboBox.Text = "--Select a Profile--"
                        Exit Sub
                    End If


                    'get the ListItem present
                    If DomainTreeHelpers.ListItemPresent(lvwFolders, strComputerPath) = True Then
                        ' The duplicate check searches lvwFolders itself, whatever list view was
                        ' passed in, and skips the entry silently.
                        Continue For
                    End If

                    ' Outside the full version, the computer's domain must be resolved before the
                    ' share is accepted.
                    If Not NTFSManagerCommon.mGlob.GB_FullVersion Then
                        If mGlob.GetComputerNameFromUncPath(strComputerPath, strComputerName) Then
                            If mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, _
                             sDomainName, sSid, aErr) Then
                                If mGlob.ISEmpty(sDomainName) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", _
                                             MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                    SelectionComboBox.Text = "--Select a Profile--"
                                    Exit Sub
                                End If
                            Else
                                ' aErr, when the lookup fills it, carries the error detail at
                                ' index 1. Otherwise a generic message is shown.
                                sErrDetail = "An unknown error occurred."
                                If Not IsNothing(aErr) Then
                                    sErrDetail = aErr(1)
                                    aErr = Nothing
                                End If
                                MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & _
                                "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & _
                                    sErrDetail, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                SelectionComboBox.Text = "--Select a Profile--"
                                Exit Sub
                            End If
                        End If
                    End If

                    ' The domain is resolved again for every entry. A failure here also ends the
                    ' loop and resets the profile combo.
                    If mGlob.GetComputerNameFromUncPath(strComputerPath, strComputerName) Then
                        If mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, _
                           sDomainName, sSid, aErr) Then
                            If mGlob.ISEmpty(sDomainName) Then
                                MsgBox("Unable to determine the domain to which the computer belongs.", _
                                    MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                SelectionComboBox.Text = "--Select a Profile--"
                                Exit Sub
                            End If
                        Else
                            sErrDetail = "An unknown error occurred."
                            If Not IsNothing(aErr) Then
                                sErrDetail = aErr(1)
                                aErr = Nothing
                            End If
                            MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & _
                                "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & _
                                    sErrDetail, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            SelectionComboBox.Text = "--Select a Profile--"
                            Exit Sub
                        End If
                    End If

                    ' The shared-folder collection is created on first use, so AddSharedFolderItem
                    ' always receives a non-null collection.
                    If _sharedFolders Is Nothing Then
                        _sharedFolders = New Microsoft.VisualBasic.Collection
                    End If
                    ' Paths that exist neither as a directory nor as a file are skipped without a
                    ' message, unlike the invalid-path and domain failures.
                    If Not Directory.Exists(strComputerPath) And Not File.Exists(strComputerPath) Then
                        Continue For
                    End If
                    ' The domain stored in the profile entry is passed on, not the sDomainName
                    ' found by the lookup above.
                    AddSharedFolderItem(objListView, strComputerPath, _sharedFolders, objEnum.DomainName)
                Next
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AddSharesFromProfile")
        End Try
    End Sub

    Private Sub OnPermissionCheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReplaceCheckBox.CheckedChanged
        ' ReplaceCheckBox only decides whether SummaryPanel is usable. In both states the
        ' inheritance options are reset, so turning it on or off never carries over an earlier
        ' inheritance choice.
        If (ReplaceCheckBox.CheckState = CheckState.Checked) Then
            SummaryPanel.Enabled = True
            ''Disble Deep Clean inheritance rule
            ResetInheritanceOptions2()
        Else
            SummaryPanel.Enabled = False
            ResetInheritanceOptions2()
        End If
    End Sub

    ''' <summary>
    ''' Clears both inheritance modes and their sub-options. Clearing _optReadWrite also raises
    ''' OnInheritanceToggled, which disables SearchPanel as well.
    ''' </summary>
    Private Sub ResetInheritanceOptions2()
        _optFullControl.Checked = False
        _optReadWrite.Checked = False
        ThisFolderRadioButton.Checked = False
        InheritRadioButton.Checked = False
        SearchPanel.Enabled = False
    End Sub

    Private Sub OnPermissionTreeAfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FolderTreeView.AfterCheck
        ' Only user actions are handled. Checks set in code arrive with Action Unknown and are
        ' ignored, which keeps the cascades from re-entering this handler.
        If e.Action <> TreeViewAction.Unknown Then
            Dim tnSelected As TreeNode = e.Node
            For Each objEnum As TreeNode In FolderTreeView.Nodes
                ' The top-level node whose text matches the clicked node expands or clears its
                ' implied permissions, depending on its new state.
                If String.Equals(e.Node.Text, objEnum.Text, StringComparison.InvariantCultureIgnoreCase) Then
                    If objEnum.Checked = True Then
                        ApplyCheckedPermissions(objEnum)
                    Else
                        ApplyUncheckedPermissions(objEnum)
                    End If
                End If

                ' Afterwards, every checked top-level node reapplies what it implies. For example,
                ' unchecking Read while Modify is still checked clears Read's four rights, but
                ' Modify's pass checks Read again.
                If objEnum.Checked = True Then
                    ApplyCheckedPermissions(objEnum)
                End If

            Next
            ' Any pending tree-refresh flag is cleared after a user check has been handled.
            If _treeRefreshPending Then
                _treeRefreshPending = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Subscribed to lvwFolders selection changes but intentionally does nothing.
    ''' </summary>
    Private Sub HandleIdleEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwFolders.SelectedIndexChanged

    End Sub

    Private Sub OnReplaceChildrenToggled(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InheritCheckBox.CheckedChanged
        ' Choosing to include descendants enables Apply and disables and clears the other replace
        ' option, keeping the two mutually exclusive.
        If InheritCheckBox.Checked Then
            _cmdApply.Enabled = True
            _chkInheritPermissions.Enabled = False
            ' Clearing _chkInheritPermissions raises HandleReplaceChildrenChanged. That handler
            ' changes nothing here because InheritCheckBox is still checked.
            _chkInheritPermissions.Checked = False
        ElseIf InheritCheckBox.Checked = False Then
            ' When unchecked, the other option becomes available again and Apply is disabled until
            ' one of the two is chosen.
            _chkInheritPermissions.Enabled = True
            _cmdApply.Enabled = False
        Else
            If InheritCheckBox.Checked = False And _chkInheritPermissions.Checked = False Then
                _cmdApply.Enabled = False
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
