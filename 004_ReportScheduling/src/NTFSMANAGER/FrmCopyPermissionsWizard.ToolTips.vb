' Stores a task's list of host or account entries in whichever back-end database is configured,
' keeps the wizard's navigation buttons in step with the source list, shows explanatory tips when
' certain buttons are clicked, opens a child-permissions report, and writes a formatted summary of
' the wizard's choices. The database write runs in a fixed order: open the connection, delete the
' task's old rows, open an empty recordset, add one row per entry, then close the recordset and
' the connection. All text tips go through the one MessageToolTip control, so each new tip
' replaces the title, icon and text of the last one. The summary reads the checked items of
' SourcePermissionsList and ResultsList, every item of TargetPermissionsList, and the rule radio
' buttons and check boxes, and it stores the last result name in the _currentItemName field.
#Region " Imports "

Imports NTFSManagerCommon
Imports ReportScheduling

#End Region

Namespace NTFSMANAGER
Partial Public Class FrmCopyPermissionsWizard
    Inherits Form

#Region " Declarations "

#End Region

#Region " Functions "

    ''' <summary>
    ''' Replaces the saved entries for one TaskName and ObjectEnumtype pair with UserGroupList, one
    ''' row per list item, each stamped with ProfileName and a HostOption of 2. When the back end is
    ''' neither MDB nor SQL, blnStatus stays False and nothing is read or written.
    ''' </summary>
    Private Sub WriteHostsToDatabase(ByVal TaskName As String, ByRef ObjectEnumtype As String, ByRef UserGroupList As List(Of String), ByVal ProfileName As String)

        Dim blnStatus As Boolean
        Dim oConn As Object = Nothing
        Dim oRs As Object = Nothing

        blnStatus = False
        Dim blnRes As Boolean = False
        Dim strTmp As String
        Dim strActual As String
        Dim strHost As String
        Dim strUserGroup As String

        ' The MDB branch creates a late-bound ADODB connection itself and opens it through
        ' OpenConnection. The SQL branch hands the empty oConn to OpenDBConnectionEx. Each branch
        ' uses a different database name helper.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            oConn = CreateObject("ADODB.Connection")
            blnStatus = mGlob.OpenConnection(oConn, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            blnStatus = mGlob.OpenDBConnectionEx(oConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))

        End If

        ' Every later step, including the closing of the connection, depends on the open having
        ' succeeded.
        If blnStatus Then

            strActual = TaskName

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                'Delete the existing list of hosts for this particular Task
                oConn.Execute("Delete from [tblGrantHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strActual) & " and [Enum Object Type] = " & mGlob.Quotes(ObjectEnumtype), , mGlob.adExecuteNoRecords)

                oRs = CreateObject("ADODB.Recordset")

                ' The condition 1=2 matches no rows, so the recordset holds no data but still
                ' carries the table's columns as the target for AddNew. It is opened with
                ' optimistic locking so that those new rows can be written.
                blnRes = mGlob.OpenRecordSet(oRs, "Select * from tblGrantHostsListForObjectEnum where 1=2", oConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                'Delete the existing list of hosts for this particular Task
                oConn.Execute("Delete from [PermissionManagertblGrantHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strActual) & " and [Enum Object Type] = " & mGlob.Quotes(ObjectEnumtype), , mGlob.adExecuteNoRecords)

                blnRes = mGlob.OpenRecordsetEx(oConn, oRs, "Select * from [PermissionManagertblGrantHostsListForObjectEnum] where 1=2")

            End If

            ' If the recordset failed to open, no rows are added, but the delete above has already
            ' run. The connection is still closed below.
            If blnRes Then

                'Insert each host name into the DB
                For Each strUserGroup In UserGroupList

                    strHost = Nothing

                    strTmp = strUserGroup

                    ' strHost keeps the text after the first backslash, so "DOMAIN\host01" gives
                    ' "host01". With no backslash, InStr returns 0 and Mid starts at 1, giving the
                    ' whole entry. The Host Name column below receives the full entry, strTmp.
                    strHost = Mid(strTmp, InStr(strTmp, "\") + 1)

                    ' Each entry is committed on its own: AddNew starts a row, the fields are set,
                    ' and Update writes it before the next item. An empty list therefore leaves
                    ' the task with no rows once the delete has run.
                    Call oRs.AddNew()

                    oRs("Host Name") = strTmp
                    oRs("TaskName") = strActual
                    oRs("Enum Object Type") = ObjectEnumtype
                    oRs("HostOption") = 2
                    oRs("ProfileName") = ProfileName
                    oRs.Update()

                Next

                ' Each back end closes its recordset with its own helper, matching the helper that
                ' opened it.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(oRs, True)
                Else
                    mGlob.CloseRecordsetEx(oRs)
                End If

            End If

            ' The connection is closed through the helper that matches the back end that opened
            ' it.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(oConn)
            Else
                mGlob.CloseDBConnectionEx(oConn)
            End If

        End If

    End Sub

    ''' <summary>
    ''' A lone source item is checked automatically, so the summary's CheckedItems(0) finds an
    ''' entry. A non-empty list disables BrowseButton2 and enables NextButton. An empty list leaves
    ''' both buttons as they were.
    ''' </summary>
    Private Sub UpdateAddRemoveButtons()

        If SourcePermissionsList.Items.Count = 1 Then
            SourcePermissionsList.Items(0).Checked = True
        End If

        If SourcePermissionsList.Items.Count <> 0 Then
            BrowseButton2.Enabled = False
            NextButton.Enabled = True
        End If

    End Sub

#Region " ToolTip "

    ''' <summary>
    ''' The AddButton click shows the tip at TargetPathTextBox, not at the button. Most tip handlers
    ''' here anchor to a control other than the one that raised the event.
    ''' </summary>
    Private Sub ShowAddSourcePathTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddButton.Click

        Call ShowBalloonTip("Add  source shared folder/file UNC path to the list" & vbNewLine & _
                             "The share UNC path " & vbNewLine & _
                             " should be in the format '\\ComputerName\SharedFolder'" & vbNewLine & vbNewLine & _
                             "Example. " & vbNewLine & _
                             "\\host01.example\sample folder" & vbNewLine & _
                             "\\host02.example\test folder" & vbNewLine, TargetPathTextBox, "Add UNC share path", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' IsBalloon is set to False, so the tip is drawn as a plain rectangle despite the method name.
    ''' It stays up for 10000 ms (10 seconds). Every call resets the shared MessageToolTip's title,
    ''' icon and colour before showing.
    ''' </summary>
    Private Sub ShowBalloonTip(ByVal text As String, ByRef window As IWin32Window, Optional ByVal title As String = "", Optional ByRef icon As ToolTipIcon = ToolTipIcon.None)

        With MessageToolTip
            .ToolTipTitle = title
            .ToolTipIcon = icon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(text, window, 10000)
        End With

    End Sub

    ''' <summary>
    ''' Passes InfoToolTip and SourceDriveComboBox, given for both control arguments, to the shared
    ''' helper. The tip's content comes from DomainTreeHelpers.
    ''' </summary>
    Private Sub ShowProfileComboTip(ByVal sender As Object, ByVal e As EventArgs) Handles ExportButton.Click

        Call DomainTreeHelpers.ShowTipForUserProfile(InfoToolTip, SourceDriveComboBox, SourceDriveComboBox)

    End Sub

    ''' <summary>
    ''' Uses the same text as ShowImportTargetTip; only the anchor differs, here the source list.
    ''' </summary>
    Private Sub ShowImportSourceTip(ByVal sender As Object, ByVal e As EventArgs) Handles RefreshButton.Click

        Call ShowBalloonTip("The file should contain the UNC sharepath" & vbNewLine & _
                             "in the format '\\ComputerName\SharedFolder' with each entry in a separate line." & vbNewLine & vbNewLine & _
                             "Example. " & vbNewLine & _
                             "\\host02.example\sample folder" & vbNewLine & _
                             "\\host01.example\test folder" & vbNewLine, SourcePermissionsList, "Import UNC sharepaths list", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Uses the same text as the source import tip, anchored to the target list instead.
    ''' </summary>
    Private Sub ShowImportTargetTip(ByVal sender As Object, ByVal e As EventArgs) Handles ResetButton2.Click

        Call ShowBalloonTip("The file should contain the UNC sharepath" & vbNewLine & _
                             "in the format '\\ComputerName\SharedFolder' with each entry in a separate line." & vbNewLine & vbNewLine & _
                             "Example. " & vbNewLine & _
                             "\\host02.example\sample folder" & vbNewLine & _
                             "\\host01.example\test folder" & vbNewLine, TargetPermissionsList, "Import UNC sharepaths list", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' The target counterpart of ShowProfileComboTip, passing TargetDriveComboBox for both control
    ''' arguments.
    ''' </summary>
    Private Sub ShowTargetProfileTip(ByVal sender As Object, ByVal e As EventArgs) Handles ImportButton.Click

        Call DomainTreeHelpers.ShowTipForUserProfile(InfoToolTip, TargetDriveComboBox, TargetDriveComboBox)

    End Sub

    ''' <summary>
    ''' The target counterpart of ShowAddSourcePathTip, shown at FilterTextBox for the DeleteButton
    ''' click.
    ''' </summary>
    Private Sub ShowAddTargetPathTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteButton.Click

        Call ShowBalloonTip("Add target shared folder/file UNC path to the list" & vbNewLine & _
                             "The share UNC path " & vbNewLine & _
                             " should be in the format '\\ComputerName\SharedFolder'" & vbNewLine & vbNewLine & _
                             "Example. " & vbNewLine & _
                             "\\host01.example\sample folder" & vbNewLine & _
                             "\\host02.example\test folder" & vbNewLine, FilterTextBox, "Add UNC share path", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Describes the rule tied to FolderRadio, which the summary prints as adding the new
    ''' permissions to an account's existing ones.
    ''' </summary>
    Private Sub ShowAddAssignmentTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveButton2.Click

        Call ShowRuleBalloonTip("If a selected account already exists in the current list of explicitly assigned permissions, " & vbNewLine & _
                                 " this option will add the selected permissions to the existing list." & vbNewLine & _
                                 "Note:  This option will retain all existing account permissions.", _
                                 FolderRadio, "Assignment Rule", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Works like ShowBalloonTip but keeps the tip up for 15000 ms (15 seconds), giving time to
    ''' read the longer rule texts.
    ''' </summary>
    Private Sub ShowRuleBalloonTip(ByVal text As String, ByRef window As IWin32Window, Optional ByVal title As String = "", Optional ByRef icon As ToolTipIcon = ToolTipIcon.None)

        With MessageToolTip
            .ToolTipTitle = title
            .ToolTipIcon = icon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(text, window, 15000)
        End With

    End Sub

    ''' <summary>
    ''' Describes the rule tied to ShareRadio, which the summary prints as replacing an existing
    ''' account's permissions.
    ''' </summary>
    Private Sub ShowReplaceAssignmentTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearButton.Click

        Call ShowRuleBalloonTip("If a selected account already exists in the current list of permissions, this option will replace all" & vbNewLine & _
                                 "explicitly assigned account permissions with the newly selected permissions for the account.", _
                                 ShareRadio, "Assignment Rule", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Describes the rule tied to CopyAllRadio, which the summary prints as removing all existing
    ''' accounts before applying the selection.
    ''' </summary>
    Private Sub ShowRemoveAllAssignmentTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackButton2.Click

        Call ShowRuleBalloonTip("This option will remove all existing accounts that have explicitly assigned permissions for the selected target shared folder(s)/file(s)" & vbNewLine & _
                                 "and replace them with the selected accounts and permissions. Note that this will not remove inherited permissions from parent folder." & vbNewLine & vbNewLine & _
                                 "Caution: All existing account permissions will be cleaned up completely and the newly selected permissions will be applied.", _
                                 CopyAllRadio, "Assignment Rule", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Anchored to InheritPermissionsCheckBox, the option that the summary prints as replacing
    ''' child permissions with inheritable ones.
    ''' </summary>
    Private Sub ShowInheritDescendantsTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click

        Call ShowRuleBalloonTip("This option will remove explicitly defined permissions on all descendants of the target object " & vbNewLine & _
                                   "and replace them with inheritable permissions from this object.", _
                                    InheritPermissionsCheckBox, "Assignment Rule", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' AllUsersRadio is the option the summary prints as allowing inherited permissions from the
    ''' parent.
    ''' </summary>
    Private Sub ShowAllowInheritanceTip(ByVal sender As Object, ByVal e As EventArgs) Handles SelectAllButton2.Click

        Call ShowRuleBalloonTip("This option will allow the target shared folder(s)/file(s) to inherit permissions from its parent object.", _
                                 AllUsersRadio, "Advanced Rule", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' GlobalGroupRadio is the option the summary prints as copying the inherited permissions from
    ''' the parent.
    ''' </summary>
    Private Sub ShowCopyInheritanceTip(ByVal sender As Object, ByVal e As EventArgs) Handles ApplyButton.Click

        Call ShowRuleBalloonTip("This option will copy the permission entries that were" & vbNewLine & _
                                 "previously inherited from the parent to this object.", GlobalGroupRadio, "Inheritance Rule", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' UserRadio is the option the summary prints as removing the inherited permissions from the
    ''' parent.
    ''' </summary>
    Private Sub ShowRemoveInheritanceTip(ByVal sender As Object, ByVal e As EventArgs) Handles ResetButton.Click

        Call ShowRuleBalloonTip("This option will remove the permission entries that were previously " & vbNewLine & _
                                 "inherited from the parent and keep only those permissions explicitly selected here. " & vbNewLine & vbNewLine & _
                                 "Caution: Removing permission inheritance from parent may break permissions/policies designed" & vbNewLine & _
                                 "with the default inheritance option enabled. Use this option after a careful review.", UserRadio, _
                                 "Inheritance Rule", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Anchored to BrowseButton, whose click runs OnShowChildPermissionsClick to build the report.
    ''' </summary>
    Private Sub ShowExportTip(ByVal sender As Object, ByVal e As EventArgs) Handles HelpButton2.Click

        Call ShowRuleBalloonTip("This command will show and Export all explicitly defined permissions " & vbNewLine & _
                               "on all descendants of the target object.", BrowseButton, "Assignment Rule", ToolTipIcon.Info)

    End Sub

#End Region

    ''' <summary>
    ''' Gathers the text of every target item, checked or not, into SharedFolderList. It runs the
    ''' analyser's "GrantReport" collection, then opens frmManagerReport, which fills its grid after
    ''' the collection has finished. Any exception is only written to the log through Err.Number and
    ''' Err.Description; the user sees nothing.
    ''' </summary>
    Private Sub OnShowChildPermissionsClick(ByVal sender As Object, ByVal e As EventArgs) Handles BrowseButton.Click

        Dim Index As Integer
        Dim ShareList As List(Of String)
        Dim objPermMngrInfoObject As PermissionManagerInfo = Nothing
        Dim obj As NTFSManagerAnalyser.PermissionAnalyser = Nothing
        Dim objFrmManagerReport As frmManagerReport = Nothing

        Try
            ShareList = New List(Of String)()

            For Index = 0 To TargetPermissionsList.Items.Count - 1
                ShareList.Add(TargetPermissionsList.Items.Item(Index).Text)
            Next

            objPermMngrInfoObject = New PermissionManagerInfo()
            obj = New NTFSManagerAnalyser.PermissionAnalyser()

            objPermMngrInfoObject.SharedFolderList = ShareList
            obj.BRSelectionInfoObject = objPermMngrInfoObject
            ' Descendants are included exactly when AdvancedCheck is ticked.
            objPermMngrInfoObject.IncludeDescendants = IIf(AdvancedCheck.Checked, True, False)

            obj.Collect("GrantReport")

            obj = Nothing

            objFrmManagerReport = New frmManagerReport()
            objFrmManagerReport.FillDataReportonGrid()
            objFrmManagerReport.Show()
            objFrmManagerReport.BringToFront()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "btnShowExitChildPermission_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Ticking InheritPermissionsCheckBox enables BrowseButton and clears AdvancedCheck, so this
    ''' handler never leaves both checked. BrowseButton is disabled only when both boxes are clear.
    ''' Clearing this box while AdvancedCheck is on leaves the button enabled.
    ''' </summary>
    Private Sub OnInheritDescendantsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles InheritPermissionsCheckBox.CheckedChanged

        If InheritPermissionsCheckBox.Checked Then
            BrowseButton.Enabled = True
            AdvancedCheck.Checked = False
        ElseIf InheritPermissionsCheckBox.Checked = False And AdvancedCheck.Checked = False Then
            BrowseButton.Enabled = False
        End If

    End Sub

#Region " Summary Page Functions "

    ''' <summary>
    ''' Rebuilds DescriptionBox from scratch, appending bold headings and normal lines in call
    ''' order. The sections are source, targets, selected entries, assignment rule and, optionally,
    ''' inheritance rule. Any exception stops the text where it reached and is logged under the name
    ''' "LoadSelectionSummary".
    ''' </summary>
    Private Sub BuildSelectionSummary()

        Dim strAccName As String
        Dim strPerName As String
        Dim strSource As String
        Dim strTarget As String
        Dim iStartIndex As Integer
        Dim totPerCount As Integer
        Dim Items As ListViewItem
        Dim strAccs As String

        Try

            iStartIndex = 0
            strSource = Nothing
            strTarget = Nothing
            strPerName = Nothing
            strAccName = Nothing

            DescriptionBox.Clear()

            Call DomainTreeHelpers.MakeBold(vbCrLf, DescriptionBox)

            Call DomainTreeHelpers.MakeBold("Source shared folder/file:" & vbNewLine, DescriptionBox)

            ' Only the first checked source is shown. With nothing checked, CheckedItems(0) throws
            ' and the summary ends after the source heading.
            strSource = SourcePermissionsList.CheckedItems(0).Text

            Call DomainTreeHelpers.MakeNormal(Space(1) & strSource & vbNewLine, DescriptionBox)

            Call DomainTreeHelpers.MakeBold(vbCrLf, DescriptionBox)

            Call DomainTreeHelpers.MakeBold("Target shared folder(s)/file(s):" & vbNewLine, DescriptionBox)

            ' Two or more targets are numbered from 1, for example "1. \\host01.example\sample
            ' folder". A single target is indented by one space. An empty target list makes
            ' Items(0) throw, which goes to the Catch.
            If TargetPermissionsList.Items.Count > 1 Then

                For _checkedCount = 0 To TargetPermissionsList.Items.Count - 1
                    ' strSource is reused here to hold each target's text.
                    strSource = TargetPermissionsList.Items(_checkedCount).Text
                    Call DomainTreeHelpers.MakeNormal(_checkedCount + 1 & "." & Space(1) & strSource & vbNewLine, DescriptionBox)
                Next

            Else

                strTarget = TargetPermissionsList.Items(0).Text
                Call DomainTreeHelpers.MakeNormal(Space(1) & strTarget & vbNewLine, DescriptionBox)

            End If


            Call DomainTreeHelpers.MakeBold(vbCrLf, DescriptionBox)

            Call DomainTreeHelpers.MakeBold("Selected Permissions/Access control entries:" & vbNewLine, DescriptionBox)

            iStartIndex = 1

            ' Each checked row prints as "n. name-->column1-->column2", numbered from 1. When the
            ' row has exactly 5 subitems, including the item text as subitem 0, the fifth column
            ' is added. For example, 5 subitems give "1. name-->col1-->col2-->col4". A row with
            ' fewer than 3 subitems throws and ends the summary.
            For Each Items In ResultsList.CheckedItems

                totPerCount = Items.SubItems.Count

                ' Stores the name in the form's field rather than a local, so after the loop the
                ' field holds the last checked row's name.
                _currentItemName = Items.Text.Trim

                strTarget = Items.SubItems(1).Text

                strPerName = Items.SubItems(2).Text

                If totPerCount = 5 Then

                    strAccs = Items.SubItems(4).Text
                    Call DomainTreeHelpers.MakeNormal(iStartIndex & "." & Space(1) & _currentItemName & "-->" & strTarget & "-->" & strPerName & "-->" & strAccs & vbNewLine, DescriptionBox)
                    iStartIndex = iStartIndex + 1
                Else

                    Call DomainTreeHelpers.MakeNormal(iStartIndex & "." & Space(1) & _currentItemName & "-->" & strTarget & "-->" & strPerName & vbNewLine, DescriptionBox)
                    iStartIndex = iStartIndex + 1

                End If

            Next

            ' Three blank bold lines separate the entries from the rule section.
            Call DomainTreeHelpers.MakeBold(vbCrLf, DescriptionBox)

            Call DomainTreeHelpers.MakeBold(vbCrLf, DescriptionBox)

            Call DomainTreeHelpers.MakeBold(vbCrLf, DescriptionBox)

            Call DomainTreeHelpers.MakeBold("Assignment Rule:" & vbNewLine, DescriptionBox)

            ' At most one assignment line is printed, always numbered "1.". If no radio is
            ' checked, the heading appears with nothing under it.
            If CopyAllRadio.Checked = True Then

                Call DomainTreeHelpers.MakeNormal("1." & Space(1) & "Remove all existing Accounts in target share(s)/folder(s) and Replace with the selected Accounts and permissions" & vbNewLine, DescriptionBox)

            ElseIf ShareRadio.Checked = True Then

                Call DomainTreeHelpers.MakeNormal("1." & Space(1) & "Replace the target Account's existing Permissions with the new permissions, If the selected Account already exists in the permissions list" & vbNewLine, DescriptionBox)

            ElseIf FolderRadio.Checked = True Then

                Call DomainTreeHelpers.MakeNormal("1." & Space(1) & "Add the new Permissions to the target Account's existing permissions, If the selected Account already exists in the permissions list" & vbNewLine, DescriptionBox)

            End If

            ' When both boxes are ticked, the inherit line wins over the AdvancedCheck line;
            ' either is numbered "2.".
            If InheritPermissionsCheckBox.CheckState = CheckState.Checked Then

                Call DomainTreeHelpers.MakeNormal("2." & Space(1) & "Replace all the child object existing permissions with the inheritable permissions from this object " & vbNewLine, DescriptionBox)

            ElseIf AdvancedCheck.Checked Then

                Call DomainTreeHelpers.MakeNormal("2." & Space(1) & "Also apply the above to subfolders and files that do not have inheritance set (non-inherited folders and files)" & vbNewLine, DescriptionBox)

            End If

            ' The whole Inheritance Rule section, heading included, appears only when
            ' ReplaceExistingCheckBox is checked. It then prints the line for whichever of the
            ' three radios is set.
            If ReplaceExistingCheckBox.CheckState = CheckState.Checked Then

                Call DomainTreeHelpers.MakeBold(vbCrLf, DescriptionBox)

                Call DomainTreeHelpers.MakeBold("Inheritance Rule:" & vbNewLine, DescriptionBox)

                If AllUsersRadio.Checked = True Then
                    Call DomainTreeHelpers.MakeNormal("Allow inherited permissions from the target object's parent" & vbNewLine, DescriptionBox)
                ElseIf GlobalGroupRadio.Checked = True Then
                    Call DomainTreeHelpers.MakeNormal("Copy inherited permissions from the target object's parent" & vbNewLine, DescriptionBox)
                ElseIf UserRadio.Checked = True Then
                    Call DomainTreeHelpers.MakeNormal("Remove inherited permissions from the target object's parent" & vbNewLine, DescriptionBox)
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "LoadSelectionSummary")
        End Try

    End Sub

#End Region

#End Region

End Class
End Namespace
