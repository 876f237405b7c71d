' Loads the access rules of the folder checked in SourcePermissionsList and shows them in three
' list views for the copy-permissions wizard. DisplayDirectoryPermissions reads the rules and
' passes each one to AddAccountsToListView. That method writes the raw inheritance and propagation
' flags to PrimaryListView, the SID string to SecondaryListView at the same index, and a readable
' row to ResultsList; it normalises the rights through GetRights, which shares the _currentRights
' field with it. ShowPermissions then collapses duplicated default rows in ResultsList, and
' FilterSID merges adjacent flag rows in the two hidden lists. The remaining handlers enable
' buttons, forward Enter key presses and show help balloons.
Imports System.Management
Imports Pelvera.DirectoryServices
Imports System.Security.AccessControl
Imports System.Threading
Imports System.Security.Principal
Imports NTFSManagerCommon.Account
Imports NTFSManagerCommon.File
Imports Analyser
Namespace NTFSMANAGER
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Each member is given an explicit value, so the numbers 0 to 2 stay fixed even if the members
    ''' are reordered.
    ''' </summary>
    Public Enum UserEnumMode
        Server = 0
        ComputerProfile = 1
        UserGroupProfile = 2
    End Enum
    ''' <summary>
    ''' Collapses duplicate rows in ResultsList for four standard accounts. Rows use the column
    ''' layout written by AddAccountsToListView: Text is the account, SubItems(1) the access type,
    ''' (2) the rights text, (3) the inherited flag and (4) the apply-to text. When an account has
    ''' exactly two matching Allow, inherited rows, both are removed and one row is added with the
    ''' apply-to text "This folder, subfolders and files". A count of 1, 3 or more leaves the rows
    ''' untouched.
    ''' </summary>
    Private Sub ShowPermissions()
        Dim AdmnCnt As Integer = 0
        Dim AuthUCnt As Integer = 0
        Dim SystemCnt As Integer = 0
        Dim UserCnt As Integer = 0
        Try
            ' ItemCount is captured once and lowered by each removal below. This keeps every later
            ' scan inside the original rows and away from the rows appended at the end. For
            ' example, with 10 rows and two Administrators matches, ItemCount becomes 8 and the
            ' list holds 9 rows; the appended row sits at index 8, outside the next scan.
            Dim ItemCount As Integer = ResultsList.Items.Count
            ' The first pass only counts matches, so that the removal passes below run only when
            ' exactly two rows match.
            For _copyIndex = 0 To ItemCount - 1
                If String.Equals(ResultsList.Items(_copyIndex).Text, "BUILTIN\Administrators", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(2).Text, "FullControl", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                    AdmnCnt += 1
                End If
                If String.Equals(ResultsList.Items(_copyIndex).Text, "NT AUTHORITY\SYSTEM", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(2).Text, "FullControl", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                    SystemCnt += 1
                End If
                If String.Equals(ResultsList.Items(_copyIndex).Text, "BUILTIN\Users", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(2).Text, "ReadAndExecute", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                    UserCnt += 1
                End If
                If String.Equals(ResultsList.Items(_copyIndex).Text, "NT AUTHORITY\Authenticated Users", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(2).Text, "Modify", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                    AuthUCnt += 1
                End If
            Next
            ' After a removal the indexes shift, so the scan restarts from the top with GoTo until
            ' no matching row is left.
            If AdmnCnt = 2 Then
Repeatdeleteadmn:
                For _copyIndex = 0 To ItemCount - 1
                    If String.Equals(ResultsList.Items(_copyIndex).Text, "BUILTIN\Administrators", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(2).Text, "FullControl", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                        ResultsList.Items(_copyIndex).Remove()
                        ItemCount -= 1
                        GoTo Repeatdeleteadmn
                    End If
                Next

                With ResultsList.Items.Add("BUILTIN\Administrators")
                    .SubItems.Add("Allow")
                    .SubItems.Add("FullControl")
                    .SubItems.Add("True")
                    .SubItems.Add("This folder, subfolders and files")
                End With
            End If
            If SystemCnt = 2 Then
Repeatdeletesystem:
                For _copyIndex = 0 To ItemCount - 1
                    If String.Equals(ResultsList.Items(_copyIndex).Text, "NT AUTHORITY\SYSTEM", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(2).Text, "FullControl", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                        ResultsList.Items(_copyIndex).Remove()
                        ItemCount -= 1
                        GoTo Repeatdeletesystem
                    End If
                Next

                With ResultsList.Items.Add("NT AUTHORITY\SYSTEM")
                    .SubItems.Add("Allow")
                    .SubItems.Add("FullControl")
                    .SubItems.Add("True")
                    .SubItems.Add("This folder, subfolders and files")
                End With
            End If
            If AuthUCnt = 2 Then
Repeatdeleteauthusers:
                For _copyIndex = 0 To ItemCount - 1
                    If String.Equals(ResultsList.Items(_copyIndex).Text, "NT AUTHORITY\Authenticated Users", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(2).Text, "Modify", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                        ResultsList.Items(_copyIndex).Remove()
                        ItemCount -= 1
                        GoTo Repeatdeleteauthusers
                    End If
                Next
                With ResultsList.Items.Add("NT AUTHORITY\Authenticated Users")
                    .SubItems.Add("Allow")
                    .SubItems.Add("Modify")
                    .SubItems.Add("True")
                    .SubItems.Add("This folder, subfolders and files")
                End With
            End If
            If UserCnt = 2 Then
Repeatdeleteusers:
                For _copyIndex = 0 To ItemCount - 1
                    If String.Equals(ResultsList.Items(_copyIndex).Text, "BUILTIN\Users", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(2).Text, "ReadAndExecute", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(ResultsList.Items(_copyIndex).SubItems(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                        ResultsList.Items(_copyIndex).Remove()
                        ItemCount -= 1
                        GoTo Repeatdeleteusers
                    End If
                Next
                With ResultsList.Items.Add("BUILTIN\Users")
                    .SubItems.Add("Allow")
                    .SubItems.Add("ReadAndExecute")
                    .SubItems.Add("True")
                    .SubItems.Add("This folder, subfolders and files")
                End With
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "ShowPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Merges pairs of adjacent rows in the parallel PrimaryListView and SecondaryListView lists. A
    ''' pair qualifies when both rows carry the same SID and the first row's flags are "0"/"0" while
    ''' the second row's are "3"/"2". These are the numeric InheritanceFlags and PropagationFlags
    ''' values that AddAccountsToListView stores. The first row's inheritance text becomes "3", and
    ''' the second row is removed from both lists so that their indexes stay aligned. ResultsList is
    ''' not touched.
    ''' </summary>
    Private Sub FilterSID()
        Try
            Dim InitialCount As Integer
            Dim FinalCount As Integer
            ' FinalCount is the upper bound for every pass and drops by one per merge, so the
            ' index plus one never passes the last row.
            FinalCount = SecondaryListView.Items.Count
            InitialCount = PrimaryListView.Items.Count
' After a merge the rows below shift up, so the pass restarts from index 0 until no qualifying
' pair remains. Each of the four passes below handles one SID string in the same way.
Repeat:
            For _currentItemIndex = 0 To FinalCount - 1
                If String.Equals(SecondaryListView.Items(_currentItemIndex).Text, "S-1-5-32-544", System.StringComparison.InvariantCultureIgnoreCase) Then
                    ' The guard ensures a following row exists before the item at the index plus
                    ' one is read.
                    If FinalCount - 1 >= _currentItemIndex + 1 Then
                        If String.Equals(SecondaryListView.Items(_currentItemIndex + 1).Text, "S-1-5-32-544", System.StringComparison.InvariantCultureIgnoreCase) Then
                            If PrimaryListView.Items(_currentItemIndex).Text = "0" And PrimaryListView.Items(_currentItemIndex).SubItems(1).Text = "0" And PrimaryListView.Items(_currentItemIndex + 1).Text = "3" And PrimaryListView.Items(_currentItemIndex + 1).SubItems(1).Text = "2" Then
                                PrimaryListView.Items(_currentItemIndex).Text = "3"
                                ' The second row's propagation value is not copied; a further "0"
                                ' subitem is appended to the kept row.
                                PrimaryListView.Items(_currentItemIndex).SubItems.Add("0")
                                SecondaryListView.Items(_currentItemIndex + 1).Remove()
                                PrimaryListView.Items(_currentItemIndex + 1).Remove()
                                FinalCount -= 1
                                GoTo Repeat
                            End If
                        End If
                    End If
                End If
            Next
Repeat1:
            For _currentItemIndex = 0 To FinalCount - 1
                If String.Equals(SecondaryListView.Items(_currentItemIndex).Text, "S-1-5-18", System.StringComparison.InvariantCultureIgnoreCase) Then
                    If FinalCount - 1 >= _currentItemIndex + 1 Then
                        If String.Equals(SecondaryListView.Items(_currentItemIndex + 1).Text, "S-1-5-18", System.StringComparison.InvariantCultureIgnoreCase) Then
                            If PrimaryListView.Items(_currentItemIndex).Text = "0" And PrimaryListView.Items(_currentItemIndex).SubItems(1).Text = "0" And PrimaryListView.Items(_currentItemIndex + 1).Text = "3" And PrimaryListView.Items(_currentItemIndex + 1).SubItems(1).Text = "2" Then
                                PrimaryListView.Items(_currentItemIndex).Text = "3"
                                PrimaryListView.Items(_currentItemIndex).SubItems.Add("0")
                                SecondaryListView.Items(_currentItemIndex + 1).Remove()
                                PrimaryListView.Items(_currentItemIndex + 1).Remove()
                                FinalCount -= 1
                                GoTo Repeat1
                            End If
                        End If
                    End If
                End If
            Next
Repeat2:
            For _currentItemIndex = 0 To FinalCount - 1
                If String.Equals(SecondaryListView.Items(_currentItemIndex).Text, "S-1-5-11", System.StringComparison.InvariantCultureIgnoreCase) Then
                    If FinalCount - 1 >= _currentItemIndex + 1 Then
                        If String.Equals(SecondaryListView.Items(_currentItemIndex + 1).Text, "S-1-5-11", System.StringComparison.InvariantCultureIgnoreCase) Then
                            If PrimaryListView.Items(_currentItemIndex).Text = "0" And PrimaryListView.Items(_currentItemIndex).SubItems(1).Text = "0" And PrimaryListView.Items(_currentItemIndex + 1).Text = "3" And PrimaryListView.Items(_currentItemIndex + 1).SubItems(1).Text = "2" Then
                                PrimaryListView.Items(_currentItemIndex).Text = "3"
                                PrimaryListView.Items(_currentItemIndex).SubItems.Add("0")
                                SecondaryListView.Items(_currentItemIndex + 1).Remove()
                                PrimaryListView.Items(_currentItemIndex + 1).Remove()
                                FinalCount -= 1
                                GoTo Repeat2

                            End If
                        End If
                    End If
                End If
            Next
Repeat3:
            For _currentItemIndex = 0 To FinalCount - 1
                If String.Equals(SecondaryListView.Items(_currentItemIndex).Text, "S-1-5-32-545", System.StringComparison.InvariantCultureIgnoreCase) Then
                    If FinalCount - 1 >= _currentItemIndex + 1 Then
                        If String.Equals(SecondaryListView.Items(_currentItemIndex + 1).Text, "S-1-5-32-545", System.StringComparison.InvariantCultureIgnoreCase) Then
                            If PrimaryListView.Items(_currentItemIndex).Text = "0" And PrimaryListView.Items(_currentItemIndex).SubItems(1).Text = "0" And PrimaryListView.Items(_currentItemIndex + 1).Text = "3" And PrimaryListView.Items(_currentItemIndex + 1).SubItems(1).Text = "2" Then
                                PrimaryListView.Items(_currentItemIndex).Text = "3"
                                PrimaryListView.Items(_currentItemIndex).SubItems.Add("0")
                                SecondaryListView.Items(_currentItemIndex + 1).Remove()
                                PrimaryListView.Items(_currentItemIndex + 1).Remove()
                                FinalCount -= 1
                                GoTo Repeat3
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "FilterSID")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the access rules of the first checked entry in SourcePermissionsList and lists them.
    ''' If nothing is checked, CheckedItems(0) throws; the error is caught and logged, and no rows
    ''' are added.
    ''' </summary>
    Private Sub DisplayDirectoryPermissions()
        Try
            Dim objDir As New System.IO.DirectoryInfo(SourcePermissionsList.CheckedItems(0).Text)
            ''Retrieve the access control of the folder 
            Dim dirSec As System.Security.AccessControl.DirectorySecurity = objDir.GetAccessControl()

            Dim objRules As AuthorizationRuleCollection
            ' The two True arguments include both explicit and inherited rules. Asking for
            ' SecurityIdentifier makes every IdentityReference a SID, which AddAccountsToListView
            ' relies on when it assigns it to a SecurityIdentifier variable.
            objRules = dirSec.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))

            Dim objRight As FileSystemAccessRule
            'Retrieve the permissions , propagationflags, inheritflags and displayed them
            For Each objRight In objRules
                AddAccountsToListView(objRight)
            Next
            ' Duplicates can only be collapsed once every rule has been added, so this runs after
            ' the loop.
            ShowPermissions()
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "DisplayDirectoryPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Adds one directory rule to all three lists, one row in each, so a row's index in
    ''' PrimaryListView matches its index in SecondaryListView. Any failure part-way through is only
    ''' logged, and the lists can then end up with different row counts.
    ''' </summary>
    Private Sub AddAccountsToListView(ByVal e As FileSystemAccessRule)
        _rightsText = Nothing
        _currentRights = Nothing
        Dim ObjSid As String = String.Empty
        ' The enum flags are stored as Int16 and written to PrimaryListView as numbers, such as
        ' "3" and "2", which FilterSID compares as text.
        Dim InheritFlags, PropagationFlags As Int16
        Dim AclItem As System.Windows.Forms.ListViewItem
        Try
            InheritFlags = e.InheritanceFlags
            PropagationFlags = e.PropagationFlags
            AclItem = PrimaryListView.Items.Add(InheritFlags)
            AclItem.SubItems.Add(PropagationFlags)
            AclItem = Nothing
            GetRights(e)
            ' GetRights fills the shared _currentRights field, which is read here instead of the
            ' function's return value. Its enum text lists the named flags separated by commas.
            Dim Perm As String = (_currentRights).ToString
            ' Removing ", Synchronize" turns text such as "ReadAndExecute, Synchronize" into
            ' "ReadAndExecute", the form ShowPermissions compares against.
            _rightsText = Replace(Perm, ", Synchronize", "")
            SecondaryListView.Items.Add(e.IdentityReference.ToString)
            Dim Sid As SecurityIdentifier
            Sid = e.IdentityReference
            Dim UncPath As String = SourcePermissionsList.CheckedItems(0).Text
            Dim ComputerName As String = ""
            ' The computer name is taken from the checked source path so that the SID is
            ' translated against that machine.
            mGlob.GetComputerNameFromUncPath(UncPath, ComputerName)
            ReportScheduling.DomainTreeHelpers.TranslateAccountSid(Sid, ComputerName, ObjSid, " ")
            ' The SID is appended so that rules for different unresolved SIDs still show as
            ' distinct rows instead of identical "Unknown Account" entries.
            If ObjSid = "Unknown Account" Then
                ObjSid = "Unknown Account(" + Sid.ToString + ")"
            End If
            Dim ItemGui As ListViewItem = ResultsList.Items.Add(ObjSid)
            ItemGui.SubItems.Add(e.AccessControlType.ToString)
            ItemGui.SubItems.Add(_rightsText)
            ' The Boolean is added as its text form, "True" or "False", which ShowPermissions
            ' matches against "True".
            ItemGui.SubItems.Add(e.IsInherited)
            ItemGui.SubItems.Add(GetApplyToDescription(InheritFlags, PropagationFlags))
            ItemGui = Nothing
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", " AddAccountstolistview")
        End Try
    End Sub
    ''' <summary>
    ''' File variant of AddAccountsToListView. It adds rows only to SecondaryListView and
    ''' ResultsList, writing no flag row to PrimaryListView and no apply-to column. The resolved
    ''' name follows the same unknown-account rule.
    ''' </summary>
    Private Sub AddFileAccountsToListView(ByVal e As FileSystemAccessRule)
        _rightsText = String.Empty
        _currentRights = Nothing
        Dim ObjSid As String = String.Empty
        Dim Perm As String
        Try
            GetRights(e)
            Perm = _currentRights.ToString()
            _rightsText = Replace(Perm, ", Synchronize", "")
            SecondaryListView.Items.Add(e.IdentityReference.ToString)
            Dim Sid As SecurityIdentifier
            Sid = e.IdentityReference
            Dim UncPath As String = SourcePermissionsList.CheckedItems(0).Text
            Dim ComputerName As String = ""
            mGlob.GetComputerNameFromUncPath(UncPath, ComputerName)
            ReportScheduling.DomainTreeHelpers.TranslateAccountSid(Sid, ComputerName, ObjSid, " ")
            If ObjSid = "Unknown Account" Then
                ObjSid = "Unknown Account(" + Sid.ToString + ")"
            End If
            With ResultsList.Items.Add(ObjSid)
                .SubItems.Add(e.AccessControlType.ToString)
                .SubItems.Add(_rightsText)
                .SubItems.Add(e.IsInherited)
            End With
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "AddFileAccountstolistview")
        End Try
    End Sub

    ''' <summary>
    ''' Normalises the rule's rights into _currentRights and also returns them. A few raw values are
    ''' mapped to named combinations; for example, 268435456 or 270467583 becomes FullControl. Any
    ''' other value passes through unchanged. On an exception the error is logged, and the function
    ''' returns the default value of 0.
    ''' </summary>
    Public Function GetRights(ByVal objright As FileSystemAccessRule) As FileSystemRights
        Try
            'File or folder permissions details Rights can give in combination(eg Full control)
            If (objright.FileSystemRights = 268435456) Or (objright.FileSystemRights = 270467583) Then
                _currentRights = FileSystemRights.FullControl
            ElseIf objright.FileSystemRights = -536805376 Then
                ' This combination and the next one still include Synchronize, which the callers
                ' strip from the text afterwards.
                _currentRights = FileSystemRights.Read Or FileSystemRights.Write Or FileSystemRights.ExecuteFile Or FileSystemRights.Delete Or FileSystemRights.Synchronize
            ElseIf objright.FileSystemRights = -1610612736 Then
                _currentRights = FileSystemRights.Read Or FileSystemRights.ExecuteFile Or FileSystemRights.Synchronize
            ElseIf objright.FileSystemRights = -535625281 Then
                _currentRights = FileSystemRights.Modify
            Else
                _currentRights = objright.FileSystemRights
            End If
            Return _currentRights
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "GetPermissionRights")
        End Try
    End Function

    ''' <summary>
    ''' Clicking EditButton shows the explicit-only help balloon, anchored at SubfoldersCheck.
    ''' </summary>
    Private Sub ShowExplicitOnlyTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditButton.Click
        ShowBalloonTip("This option will select only explicit permissions. It will exclude inherited permissions" + ControlChars.NewLine +
            "from the permissions/access control list of source share/folder." + ControlChars.NewLine, SubfoldersCheck, "Select explicit permissions only", ToolTipIcon.Info)
    End Sub
    ''' <summary>
    ''' Clicking ViewButton shows the inherited-only help balloon, anchored at InheritCheck.
    ''' </summary>
    Private Sub ShowInheritedOnlyTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewButton.Click
        ShowBalloonTip("This option will select only inherited permissions. It will exclude explicit permissions" + ControlChars.NewLine +
            "from the permissions/access control list of source share/folder." + ControlChars.NewLine, InheritCheck, "Select inherited permissions only", ToolTipIcon.Info)
    End Sub
    ''' <summary>
    ''' Pressing Enter in FilterTextBox runs AddTargetClick as if RemoveButton had raised it. The
    ''' key character is passed through unchanged, and the press is marked handled only when its
    ''' code is 0.
    ''' </summary>
    Private Sub OnConfirmKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FilterTextBox.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = System.Windows.Forms.Keys.Enter Then AddTargetClick(RemoveButton, New EventArgs)
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' RemoveButton is enabled only while FilterTextBox holds text other than spaces, so an empty
    ''' or blank entry cannot be submitted with the button.
    ''' </summary>
    Private Sub PathTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterTextBox.TextChanged
        RemoveButton.Enabled = Not (Len(Trim(FilterTextBox.Text)) = 0)
    End Sub

    ''' <summary>
    ''' Pressing Enter in TargetPathTextBox runs OnAddClick as if BrowseButton2 had raised it. Other
    ''' keys pass through unchanged.
    ''' </summary>
    Private Sub OnCopyKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TargetPathTextBox.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = System.Windows.Forms.Keys.Enter Then OnAddClick(BrowseButton2, New EventArgs)
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' BrowseButton2 is enabled only while TargetPathTextBox holds text other than spaces.
    ''' </summary>
    Private Sub NameTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TargetPathTextBox.TextChanged
        BrowseButton2.Enabled = Not (Len(Trim(TargetPathTextBox.Text)) = 0)
    End Sub

    ''' <summary>
    ''' Checking AdvancedCheck enables BrowseButton, and clears and locks InheritPermissionsCheckBox
    ''' and CopyAllRadio so those options are not combined. Unchecking it unlocks the inherit box
    ''' and disables BrowseButton again.
    ''' </summary>
    Private Sub CopyOptionsChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvancedCheck.CheckedChanged
        If AdvancedCheck.Checked = True Then
            BrowseButton.Enabled = True
            InheritPermissionsCheckBox.Checked = False
            InheritPermissionsCheckBox.Enabled = False
            CopyAllRadio.Checked = False
        ElseIf AdvancedCheck.Checked = False Then
            InheritPermissionsCheckBox.Enabled = True
            BrowseButton.Enabled = False
        Else
            If InheritPermissionsCheckBox.Checked = False And AdvancedCheck.Checked = False Then
                BrowseButton.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clicking SaveButton shows the assignment-rule help balloon anchored at AdvancedCheck, the
    ''' option it describes.
    ''' </summary>
    Private Sub ShowAssignmentRuleTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        ShowRuleBalloonTip("This option will copy permissions on subfolders and files that do not have inheritance set (non-inherited folders and files) with respect to the above options." + ControlChars.NewLine +
            "Note: If this option is checked, the subfolders and files must have the applicable rights for the owner or the currently logged on user to perform this operation.", AdvancedCheck, "Assignment Rule", ToolTipIcon.Info)
    End Sub
End Class
End Namespace
