' Account-selection helpers for the revoke-permission wizard form. They save a host list for a
' task to a back-end table, walk permission TreeViews recursively to count or find checked nodes,
' turn the server/profile selection dialog into a keyed dictionary that
' EnumerateSecurityPrincipals consumes, and handle the account text box and saved-profile combo
' box. ADConnectionManager.BackEndDatabase picks the MDB or SQL branch for opening, querying and
' closing, and each close call must match the branch that opened the resource. The tree helpers
' share a ByRef counter or flag down the recursion. The permission collectors append into the
' form's BasicPermissions and AdvancedPermissions lists.
Imports NTFSManagerAnalyser
Imports NTFSManagerAnalyser.NTFSManagerAnalyser
Imports System.Security.Principal
Imports NTFSManagerCommon
Imports NTFSManagerCommon.Methods
Imports DesignerCollection = NTFSManagerCommon.ControlFunctions
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Pelvera.Windows.Application.UI
Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

#Region "Properties"


    ''' <summary>
    ''' Replaces the stored hosts for one task and object type. It deletes every row matching
    ''' FilePath (used as the task name) and strObjectType, then appends one row per entry in
    ''' lstObjects. Rows for other object types under the same task are kept.
    ''' </summary>
    Private Sub SaveHostsToRevokeList(ByVal FilePath As String, ByRef strObjectType As String, ByRef lstObjects As List(Of String), ByVal ProfileName As String)
        '--Intialize the local variables
        Dim Cn As Object = Nothing, Rs As Object = Nothing, Connected As Boolean = False, RSOpened As Boolean = False
        Dim strTaskName As String
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' The MDB path creates a late-bound ADODB connection itself, while the SQL path passes
            ' Cn as Nothing to OpenDBConnectionEx.
            Cn = CreateObject("ADODB.Connection")
            Connected = OpenConnection(Cn, GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Connected = OpenDBConnectionEx(Cn, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
        End If

        ' A failed connection skips the delete and all inserts, so the previously saved rows stay
        ' untouched.
        If Connected Then
            strTaskName = FilePath

            '--For access
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Deleting first makes a repeated save for the same task and type replace the
                ' earlier rows instead of adding duplicates.
                Cn.Execute("Delete from [tblRevokeHostsListForObjectEnum] where [TaskName] = " & _
                                                    Quotes(strTaskName) & " and [Enum Object Type] = " & Quotes(strObjectType), , mGlob.adExecuteNoRecords)

                Rs = CreateObject("ADODB.Recordset")
                ' The condition 1=2 matches no rows, giving an empty but updatable recordset whose
                ' only purpose is AddNew; the optimistic lock type is what allows Update.
                RSOpened = OpenRecordSet(Rs, "Select * from tblRevokeHostsListForObjectEnum where 1=2", Cn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                '--For SQL Data Base
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' On SQL the same table carries the PermissionManager prefix, so any schema change
                ' must be made to both table names.
                Cn.Execute("Delete from [PermissionManagertblRevokeHostsListForObjectEnum]" & _
                                                                      " where [TaskName] = " & Quotes(strTaskName) & " and [Enum Object Type] = " & Quotes(strObjectType), , mGlob.adExecuteNoRecords)
                RSOpened = OpenRecordsetEx(Cn, Rs, "Select * from [PermissionManagertblRevokeHostsListForObjectEnum] where 1=2")

            End If

            If RSOpened Then
                ' An empty lstObjects still runs the delete above, leaving the task with no rows
                ' for this object type.
                For Each Item As String In lstObjects

                    Dim strNonOrphanedHost As String = Item
                    Dim strADAccount As String = Nothing

                    ' Takes the text after the first backslash, e.g. "DOMAIN\host1" gives "host1";
                    ' with no backslash InStr returns 0, so Mid starts at 1 and returns the whole
                    ' string.
                    strADAccount = Mid(strNonOrphanedHost, InStr(strNonOrphanedHost, "\") + 1)
                    '--Add the records one-by-one to the table
                    Rs.AddNew()
                    ' The full entry, including any prefix before the backslash, is what gets
                    ' stored as the host name.
                    Rs("Host Name") = strNonOrphanedHost
                    Rs("TaskName") = strTaskName
                    Rs("Enum Object Type") = strObjectType
                    '--Last saved selection option
                    Rs("HostOption") = 2

                    Rs("ProfileName") = ProfileName
                    ' Update commits each row as it is added, so an exception partway through
                    ' leaves the rows written so far in the table.
                    Rs.Update()

                Next Item
                ' Closes with the helper that belongs to the back end that opened the recordset.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(Rs, True)
                Else
                    CloseRecordsetEx(Rs)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(Cn)
            Else
                CloseDBConnectionEx(Cn)
            End If

        End If

    End Sub
    ''************SaveHostsToRevokeList*************************
    Private Function HasMultipleCheckedNodes(ByVal tv As System.Windows.Forms.TreeView) As Boolean
        ' Returns True as soon as two checked nodes are found anywhere in the tree. One running
        ' Count is shared ByRef with the helpers. Example: root A checked with child B checked
        ' gives 1 for A, then 1 from IsChildChecked, so Count 2 returns True. A single checked
        ' node or an empty tree returns False.
        Dim Count As Integer = 0
        HasMultipleCheckedNodes = False
        For Each subNode As TreeNode In tv.Nodes
            If subNode.Checked Then
                Count = Count + 1
                ' The checked root is already counted, so only its descendants are counted from
                ' here on, which avoids counting it twice.
                IsChildChecked(subNode, Count)
            Else
                ' CountCheckedNodes tests the root itself first, but the root is unchecked here,
                ' so only descendants can raise Count.
                CountCheckedNodes(subNode, Count)
            End If

            'Exit For Loop if if Count > 1
            If Count > 1 Then
                HasMultipleCheckedNodes = True
                Exit For
            End If
        Next
    End Function
    ''************HasMultipleCheckedNodes*******************
    Private Sub IsChildChecked(ByVal tnTree As TreeNode, ByRef Count As Integer)
        ' Counts only descendants of tnTree, because the caller has already counted tnTree itself.
        For Each subNode As TreeNode In tnTree.Nodes
            CountCheckedNodes(subNode, Count)
            'Exit For Loop if if Count > 1
            If Count > 1 Then
                Exit For
            End If
        Next
    End Sub
    ''************IsChildChecked***************************
    Private Sub CountCheckedNodes(ByVal tnTree As TreeNode, ByRef Count As Integer)
        ' Counts this node, then recurses. The early exit below stops only this level, which is
        ' why every caller checks Count again after each call.
        If tnTree.Checked Then
            Count = Count + 1
        End If

        For Each subNode As TreeNode In tnTree.Nodes
            CountCheckedNodes(subNode, Count)
            'Exit For Loop if if Count > 1
            If Count > 1 Then
                Exit For
            End If
        Next
    End Sub
    ''************CountCheckedNodes***************
    Private Function IsAdvancedPermissionChecked(ByVal tv As System.Windows.Forms.TreeView) As Boolean

        ' Looks for a checked node whose text is "Advanced Permissions", ignoring case. At the top
        ' level, the first checked root ends the search whether or not it matches. Unchecked roots
        ' are searched through all their descendants.
        IsAdvancedPermissionChecked = False
        For Each subNode As TreeNode In tv.Nodes
            If subNode.Checked Then
                If String.Equals(subNode.Text, "Advanced Permissions", StringComparison.InvariantCultureIgnoreCase) Then
                    IsAdvancedPermissionChecked = True
                End If
                Exit For
            End If
            ' An unchecked root has its whole subtree searched, and the result is written into the
            ' function's own return value.
            FindAdvancedPermissionNode(subNode, IsAdvancedPermissionChecked)
            If IsAdvancedPermissionChecked Then
                Exit For
            End If
        Next

    End Function
    ''************IsAdvancedPermissionChecked*************
    Private Sub FindAdvancedPermissionNode(ByVal tnTree As TreeNode, ByRef valueState As Boolean)
        ' A checked node with any other text does not stop the search, and its children are still
        ' visited. valueState is only ever set to True, so the caller must start it at False.
        If tnTree.Checked Then
            If String.Equals(tnTree.Text, "Advanced Permissions", StringComparison.InvariantCultureIgnoreCase) Then
                valueState = True
                Exit Sub
            End If
        End If

        For Each subNode As TreeNode In tnTree.Nodes
            FindAdvancedPermissionNode(subNode, valueState)
            If valueState Then
                Exit For
            End If
        Next

    End Sub
    ''************FindAdvancedPermissionNode*************
    Private Function AnyNodeChecked(ByRef tv As TreeView) As Boolean
        ' Returns True once any node at any depth is checked, stopping at the first one found; an
        ' empty tree gives False.
        Dim value As Boolean = False
        For Each subNode As TreeNode In tv.Nodes
            If subNode.Checked Then
                value = True
                Exit For
            Else
                HasCheckedDescendant(subNode, value)
                If value Then
                    Exit For
                End If
            End If
        Next

        AnyNodeChecked = value
    End Function
    ''************AnyNodeChecked**************************************
    Private Sub HasCheckedDescendant(ByVal tn As TreeNode, ByRef value As Boolean)
        ' A checked node ends the descent, so the children of a checked node are never visited.
        If tn.Checked Then
            value = True
        Else
            For Each subNode As TreeNode In tn.Nodes
                HasCheckedDescendant(subNode, value)
                If value Then
                    Exit For
                End If
            Next
        End If
    End Sub
    ''************HasCheckedDescendant**************************************
#End Region
    Private Sub HandleEmptyEventA(sender As System.Object, e As System.EventArgs)

    End Sub


    Private Sub HandleEmptyEventB(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' Processes the dictionary built by GetInputsFromUserListServerSelection. Key 0 holds a domain
    ''' or forest name and leads to a domain-based account filter. Key 1 holds a saved computer
    ''' profile, whose hosts are scanned and then filtered. Both paths pass lvwSelectedAccounts and
    ''' the Enumerator database name for the current back end to BuildAccountTypeFilter.
    ''' </summary>
    Public Sub EnumerateSecurityPrincipals(ByVal strDCQuery As String, ByVal dctSelectedItems As Dictionary(Of Integer, String), ByVal IsUser As Boolean, ByVal IsLocalGroup As Boolean, ByVal isGlobalGroup As Boolean)

        '--Initializing variables.
        Dim strDomainName As String = String.Empty
        Dim lstUserHostComputers As New List(Of String)

        Try
            '--Iterrating every item in the dictionary.
            For Each intKey As Integer In dctSelectedItems.Keys
                '--If selected item is all domains in the selected forest.
                If intKey = 0 Then
                    ' After this line strDomainName keeps its value for the second
                    ' BuildAccountTypeFilter call further down the loop.
                    dctSelectedItems.TryGetValue(intKey, strDomainName)
                    '--If NetBios domain name contains "\", then split the NetBios domain name.
                    If InStr(strDomainName, "\") <> 0 Then
                        ' Keeps only the part after the first backslash, e.g. "FOREST\DOMAIN"
                        ' becomes "DOMAIN".
                        strDomainName = Mid(strDomainName, InStr(strDomainName, "\") + 1)
                    End If
                    If Not String.IsNullOrEmpty(strDomainName) Then
                        '--Collect the users from selected reports.
                        PrepareEnumerator(strDomainName)

                        Dim lstDomainHostComputers As New List(Of String)
                        ' IIf chooses the MDB file name or the SQL database name for the
                        ' Enumerator store, depending on the back end.
                        BuildAccountTypeFilter(strDCQuery, lvwSelectedAccounts, strDomainName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), IsUser, IsLocalGroup, isGlobalGroup)
                    End If

                ElseIf intKey = 1 Then
                    Dim SelectedProfile As String = String.Empty

                    dctSelectedItems.TryGetValue(intKey, SelectedProfile)
                    ' The combo box placeholder text means no profile was chosen, so nothing is
                    ' fetched for key 1.
                    If Not SelectedProfile = "--Select a Profile--" Then
                        ' Fills lstUserHostComputers, which is declared outside the loop and
                        ' reused by the key 1 call to BuildAccountTypeFilter below.
                        GetComputerListView(SelectedProfile, lstUserHostComputers)

                        Dim lstProfiledGrouped As New List(Of String)
                        ScanHostsForReports(lstUserHostComputers, "Reports-Enumeration-UserGroups", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), lstProfiledGrouped, GObj_DataHandler.GetTableResName("Enumerator"))
                        ' Hosts are loaded for enumeration only when the scan returned at least
                        ' one.
                        If lstProfiledGrouped.Count > 0 Then
                            LoadUserGroupHostsForEnumeration(lstProfiledGrouped)
                        End If

                    End If

                End If

                If intKey = 0 Then
                    BuildAccountTypeFilter(strDCQuery, lvwSelectedAccounts, strDomainName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), IsUser, IsLocalGroup, isGlobalGroup)
                ElseIf intKey = 1 Then

                    ' This overload takes the profile's host list instead of a domain name.
                    BuildAccountTypeFilter(lvwSelectedAccounts, lstUserHostComputers, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), IsUser, IsLocalGroup, isGlobalGroup)

                End If
            Next intKey

        Catch ex As Exception
            ' Any exception ends the loop, so keys not yet processed are skipped; the error is
            ' only logged.
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "EnumerateSecurityPrincipals")
        End Try

    End Sub
    ''' <summary>
    ''' Sets the shared GObj_DataHandler resource and tab, then makes sure the Enumerator storage
    ''' exists through CheckDb for MDB or CheckSQLDBTables for SQL. The resource and tab values stay
    ''' set on the shared handler after this method returns.
    ''' </summary>
    Private Sub PrepareEnumerator(ByVal strDomainName As String)

        Dim objEnumerator As Enumerator

        Dim intArrItemsCount As Short = 0
        Dim arrVarGroupByItems() As String = Nothing

        Try
            '--Set the Resource and tab name.
            GObj_DataHandler.GStr_Resource = "Power Search"
            GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"

            '--Initialize the enumerator object.
            objEnumerator = New Enumerator
            objEnumerator.GObj_DataHandler = GObj_DataHandler

            '--initialize the counters.
            intArrItemsCount = 0

            '--ReDimension the array as per the number of items selected. keep one extra element for inputs
            ReDim arrVarGroupByItems(intArrItemsCount + 1)

            '--Add the inputs to the array.
            Dim valueName As String = strDomainName
            If InStr(valueName, "\") <> 0 Then
                valueName = Mid(valueName, InStr(valueName, "\") + 1)
            End If
            ' intArrItemsCount is 0, so the ReDim above gives two slots, and only index 0 is
            ' filled, with the name after any backslash.
            arrVarGroupByItems(intArrItemsCount) = valueName

            '--Check the back end and accordingly call the function to collect data.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

        Catch ex As Exception
            ' Errors here are logged under the name CollectAllPrincipalAccounts, not under this
            ' method's name.
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectAllPrincipalAccounts")
        Finally
            ' The enumerator object and the array are local and are released here on both success
            ' and failure.
            objEnumerator = Nothing
            arrVarGroupByItems = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Returns at most one entry. Key 0 is the text of the first child under the "dc" node when
    ''' ServerOption is checked. Key 1 is the profile name when ComputerProfileOption is checked and
    ''' a real profile is chosen. With neither option checked the dictionary is empty.
    ''' </summary>
    Public Function GetInputsFromUserListServerSelection(ByRef objfrmUserSel As frmUserListServerSelection) As Dictionary(Of Integer, String)

        Dim dctSelectedItems As New Dictionary(Of Integer, String)
        Try
            If objfrmUserSel.ServerOption.Checked Then
                Dim strforestName As String = String.Empty
                ' If there is no "dc" node or it has no children, this line throws; the error is
                ' logged and the empty dictionary is returned.
                strforestName = objfrmUserSel.tvwSelected.Nodes("dc").FirstNode.Text
                dctSelectedItems.Add(0, strforestName)
            ElseIf objfrmUserSel.ComputerProfileOption.Checked Then
                ' The placeholder test uses SelectedItem, but the value stored is the combo box
                ' Text.
                If Not objfrmUserSel.SavedProfilesComboBox.SelectedItem.ToString = "--Select a Profile--" Then
                    dctSelectedItems.Add(1, objfrmUserSel.SavedProfilesComboBox.Text)
                End If
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "GetInputsFromUserListServerSelection")
        End Try
        Return dctSelectedItems
    End Function

    ''' <summary>
    ''' Adds the typed account to lvwSelectedAccounts after trimming and validating it, rejecting
    ''' duplicates with a warning. The text box is cleared only on success, so a rejected entry
    ''' stays there to be corrected. It then selects the first item, refocuses the box and updates
    ''' cmdCancel.
    ''' </summary>
    Private Sub AddAccountFromTextBox2(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim strAccount As String = String.Empty
        Dim bValid As Boolean
        '--remove extra spaces entered by the user if any
        strAccount = Trim(AccountSearchTextBox.Text)

        '--check whether the entered account name is valid or not.
        If Not String.IsNullOrEmpty(strAccount) Then
            ' Blank input skips validation, so bValid keeps its default False and the invalid-name
            ' warning is shown.
            bValid = IsValidAccountName(strAccount)
        End If

        '--If valid, check for the account in the list view.
        If bValid Then
            If Not ListItemPresent(lvwSelectedAccounts, strAccount) Then
                '--if the account is not present in the list, add the item to it
                Call lvwSelectedAccounts.Items.Add(LCase(strAccount), strAccount, "")
                AccountSearchTextBox.Text = String.Empty
            Else
                '--if the account is already present in the list view, show a warning
                MessageBox.Show(Quotes(strAccount) & " " & "already exists in the list.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            '--display a warning to the user
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        '--Make the first item selected
        If lvwSelectedAccounts.Items.Count > 0 Then
            '--make the first item selected
            lvwSelectedAccounts.Items.Item(0).Selected = True
        Else
        End If

        If AccountSearchTextBox.Enabled Then
            AccountSearchTextBox.Focus()
        End If
        ReservedHook()
        ' Cancel is enabled only while at least one account is listed.
        cmdCancel.Enabled = lvwSelectedAccounts.Items.Count > 0
    End Sub
    'to show tooltips for the text box
    Private Sub ShowAccountTooltip(ByVal sender As Object, ByVal e As System.EventArgs)

        '--set the tooltip text
        ShowTooltip("Enter user or group account names for which you" & vbNewLine & "would like to view permissions on files/folders. " & vbNewLine & vbNewLine & "Example. " & vbNewLine & "For Builtin account, BUILTIN\Administrators" _
        & vbNewLine & "For domain account, <Domain Name>\<account Name>" & vbNewLine & "For Local account, <Server Name>\<Account name>", Me.AccountSearchTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub
    'to process the keypress events on the text box
    Private Sub HandleEnterKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        If e.KeyValue = Keys.Enter Then
        End If

    End Sub

    Private Sub CreateProfileClick2(ByVal sender As System.Object, ByVal e As System.EventArgs)

        '--Create an account profile and add it to the list
        CreateAccountProfile(AccountComboBox)
    End Sub

    ''' <summary>
    ''' Edits a profile only when an item is selected and its item data is not -1, reading the
    ''' account name from that same index.
    ''' </summary>
    Private Sub EditProfileClick2(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim strAccountName As String = String.Empty
        Dim strKey As String = String.Empty

        Try
            If AccountComboBox.Items.Count > 0 Then
                If AccountComboBox.SelectedIndex >= 0 Then
                    If GetItemData(AccountComboBox, AccountComboBox.SelectedIndex) <> -1 Then
                        strAccountName = GetItemString(AccountComboBox, AccountComboBox.SelectedIndex)

                        '--Edit the selected user profile
                        EditAccountProfile(strAccountName)
                    End If
                End If
            End If

        Catch Ex As Exception
            ' Errors are logged under the name cmdEditUserProf_Click.
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdEditUserProf_Click")
        End Try
    End Sub


    ''' <summary>
    ''' Hands the "AddItems" process for this form to objStatusUpdater, then refreshes cmdCancel
    ''' from the current list count.
    ''' </summary>
    Private Sub AddAllClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            Call objStatusUpdater.StartProcess(Me, "AddItems", Nothing)

            Call ReservedHook()
            cmdCancel.Enabled = lvwSelectedAccounts.Items.Count > 0
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdAddAll_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Runs on every selection change; the placeholder text or empty text loads nothing. Otherwise
    ''' the saved accounts for the chosen profile are read into a dictionary and added to
    ''' lvwSelectedAccounts.
    ''' </summary>
    Private Sub LoadSavedProfileAccounts(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AccountComboBox.SelectedIndexChanged

        Dim dctSavedAccounts As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))()
        Try
            If AccountComboBox.Items.Count > 0 Then
                If AccountComboBox.Text.ToString <> "--Select a Profile--" And AccountComboBox.Text.ToString <> "" Then
                    GetSavedUserAccounts(AccountComboBox.Text, dctSavedAccounts)
                    AddAccountsFromProfile(lvwSelectedAccounts, dctSavedAccounts)
                End If
            End If

            ' ReservedHook runs even when no profile was loaded.
            ReservedHook()

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cboSavedUserProfiiles")
        End Try
    End Sub

    ''' <summary>
    ''' Visits every node with no early exit and classifies each checked node's text. Text starting
    ''' with "b" goes to BasicPermissions and text starting with "a" to AdvancedPermissions,
    ''' ignoring case. Other checked text adds nothing but still makes the result True. The lists
    ''' are never cleared here, so entries from earlier calls remain.
    ''' </summary>
    Private Function CollectCheckedPermissions(ByRef tv As TreeView) As Boolean
        Dim value As Boolean = False
        For Each subNode As TreeNode In tv.Nodes
            If subNode.Checked Then
                value = True
                Dim strPermission As String = subNode.Text
                If strPermission.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                    ' The Contains check keeps each permission text in the list only once across
                    ' repeated calls.
                    If Not BasicPermissions.Contains(strPermission) Then
                        BasicPermissions.Add(strPermission)
                    End If
                ElseIf strPermission.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not AdvancedPermissions.Contains(strPermission) Then
                        AdvancedPermissions.Add(strPermission)
                    End If
                End If
            End If
            ' Recursion runs for checked and unchecked roots alike, so checked descendants are
            ' collected either way.
            CollectCheckedPermissionNodes(subNode, value)
        Next

        CollectCheckedPermissions = value
    End Function
    ''************CollectCheckedPermissions**************************************
    Private Sub CollectCheckedPermissionNodes(ByVal tn As TreeNode, ByRef value As Boolean)
        ' Classifies this node the same way as the top level, then walks its children. value is
        ' only ever set to True, so once any node is found checked it stays True.
        If tn.Checked Then
            value = True
            Dim strPermission As String = tn.Text
            If strPermission.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                If Not BasicPermissions.Contains(strPermission) Then
                    BasicPermissions.Add(strPermission)
                End If
            ElseIf strPermission.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                If Not AdvancedPermissions.Contains(strPermission) Then
                    AdvancedPermissions.Add(strPermission)
                End If
            End If
        End If

        For Each subNode As TreeNode In tn.Nodes
            CollectCheckedPermissionNodes(subNode, value)
            ' The child was already classified by the recursive call above; the Contains guards
            ' keep this second pass from adding it twice.
            If value AndAlso subNode.Checked Then
                Dim strChildPermission As String = subNode.Text
                If strChildPermission.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not BasicPermissions.Contains(strChildPermission) Then
                        BasicPermissions.Add(strChildPermission)
                    End If
                ElseIf strChildPermission.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not AdvancedPermissions.Contains(strChildPermission) Then
                        AdvancedPermissions.Add(strChildPermission)
                    End If
                End If
            End If
        Next
    End Sub
    ''************CollectCheckedPermissionNodes**************************************

End Class
End Namespace
