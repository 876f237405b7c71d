' Account selection for the power search wizard form: it builds the list of selected accounts,
' propagates check states in the account tree, and stores accounts and enumeration hosts in the
' database, keyed by task name. GetInputsFromUserListServerSelection turns the server selection
' dialog into a dictionary where key 0 holds a domain controller and key 1 holds a computer
' profile. EnumerateSecurityPrincipals consumes that dictionary to prepare the Enumerator database
' and to filter lvwSelectedAccounts. The key-down and mouse-click handlers of the account tree
' share the _isInitialized flag. Typed and profile accounts both end in lvwSelectedAccounts, and
' each such change calls ResetSearchState.
Imports System.Security.AccessControl
Imports System.ComponentModel
Imports System.Collections.Generic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient
Imports Pelvera.Windows.Application.UI
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports Pelvera.Windows.Application
Imports ReportScheduling
Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region "Show functions"

    ''' <summary>
    ''' Replaces every saved row for strTaskName in tblAccountsList with one row per item of
    ''' objListView, storing the item text as the account, the server taken from its second subitem,
    ''' and strReportID. A failed connection or recordset open skips the inserts silently, but the
    ''' old rows have already been deleted by then.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSearch(ByRef objListView As ListView, ByVal strTaskName As String,
                                                   ByVal strReportID As String, ByVal strDBName As String)
        ' A failing step is logged and stops the save; rows added before it remain saved, and the
        ' error reaches the caller once the connection is released.
        On Error GoTo ErrHandler
        Dim intIndex As Integer
        ' Both ADO objects are declared before any work so that the error handler can close
        ' whichever of them was created.
        Dim g_ADOGenForTree As Object = Nothing
        Dim g_ADOConnForTree As Object = Nothing

        '' Delete the previously saved accounts list
        Call mGlob.Zap("tblAccountsList", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))

        ' Open database 
        g_ADOConnForTree = CreateObject("ADODB.Connection")
        If mGlob.OpenConnection(g_ADOConnForTree, strDBName) = True Then
            g_ADOGenForTree = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no rows, so the recordset only supplies the table's
            ' columns for AddNew.
            If (mGlob.OpenRecordSet(g_ADOGenForTree, "Select * from [tblAccountsList] where 1=2", _
                                 g_ADOConnForTree, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)) Then

                For intIndex = 0 To objListView.Items.Count - 1
                    g_ADOGenForTree.AddNew()
                    ' A blank or whitespace-only task name leaves TaskName unset on the new row.
                    If Not (mGlob.ISEmpty(Trim(strTaskName))) Then
                        g_ADOGenForTree("TaskName").Value = strTaskName
                    End If
                    Dim strAccountName As String = String.Empty
                    ' The server name is the Tag of the second subitem; an item without one is
                    ' saved with an empty server. A leading "\\" is dropped, so "\\FS01" is stored
                    ' as "FS01".
                    If objListView.Items(intIndex).SubItems.Count > 1 Then strAccountName = objListView.Items(intIndex).SubItems(1).Tag
                    If Not String.IsNullOrEmpty(strAccountName) Then
                        If strAccountName.StartsWith("\\") Then
                            strAccountName = strAccountName.Remove(0, 2)
                        End If
                    End If
                    g_ADOGenForTree("ServerName").Value = strAccountName
                    g_ADOGenForTree("Account Name").Value = objListView.Items(intIndex).Text
                    g_ADOGenForTree("ReportID").Value = strReportID
                    g_ADOGenForTree.Update()
                Next intIndex
                Call mGlob.CloseRecordset(g_ADOGenForTree, True)
            End If
            Call mGlob.CloseConnection(g_ADOConnForTree)
        End If
        Exit Sub
ErrHandler:
        ' The exception is captured before the log and close calls, so the failure that entered
        ' the handler is the one rethrown.
        Dim exSave As Exception = Err.GetException()
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveAccountsListForScanProfileSearch")
        Call mGlob.CloseRecordset(g_ADOGenForTree, True)
        Call mGlob.CloseConnection(g_ADOConnForTree)
        Throw exSave
    End Sub

    ''' <summary>
    ''' Replaces the hosts stored for one task and object type with the names in dblColHosts, each
    ''' saved with HostOption 2 and strProfName. An Access (MDB) back end uses
    ''' tblHostsListForObjectEnum; a SQL back end uses PowerSearchtblHostsListForObjectEnum, and
    ''' each has its own open and close helpers. With any other back end setting, or a failed
    ''' connection, nothing is deleted or written.
    ''' </summary>
    Private Sub SaveEnumTypeHosts(ByVal strTaskName As String, ByRef objType As String,
                   ByRef dblColHosts As List(Of String), ByVal strProfName As String)
        Dim bOpen As Boolean = False
        Dim lConn As Object = Nothing
        Dim lrsel As Object = Nothing

        Dim strName As String = String.Empty
        Dim strBeforeSub As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            lConn = CreateObject("ADODB.Connection")
            bOpen = mGlob.OpenConnection(lConn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                bOpen = mGlob.OpenDBConnectionEx(lConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
        End If
        ' Returning here avoids the close calls below, because no connection was opened.
        If bOpen = False Then Exit Sub

        Dim strTask As String = strTaskName

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            'Delete all previous entries with the same TASK and HostType 
            lConn.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTask) &
                          " and [Enum Object Type] = " & mGlob.Quotes(objType), , mGlob.adExecuteNoRecords)
            lrsel = CreateObject("ADODB.Recordset")
            ' An empty result set, used only to add new rows.
            bOpen = mGlob.OpenRecordSet(lrsel, "Select * from tblHostsListForObjectEnum where 1=2",
                                lConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            'Delete all previous entries with the same TASK and HostType 
            lConn.Execute("Delete from [PowerSearchtblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTask) &
                          " and [Enum Object Type] = " & mGlob.Quotes(objType), , mGlob.adExecuteNoRecords)
            bOpen = mGlob.OpenRecordsetEx(lConn, lrsel, "Select * from [PowerSearchtblHostsListForObjectEnum] where 1=2")
        End If

        ' If the recordset failed to open, the delete above still stands and no hosts are written,
        ' but the connection is still closed below.
        If bOpen = True Then
            For Each Item As String In dblColHosts
                strName = Nothing
                strBeforeSub = Item
                strName = Mid(strBeforeSub, InStr(strBeforeSub, "\") + 1)
                lrsel.AddNew()
                ' The full entry, including any "DOMAIN\" prefix, is stored as the host name.
                lrsel("Host Name") = strBeforeSub
                lrsel("TaskName") = strTask
                lrsel("Enum Object Type") = objType
                lrsel("HostOption") = 2
                lrsel("ProfileName") = strProfName
                lrsel.Update()
            Next
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call mGlob.CloseRecordset(lrsel, True)
            Else
                Call mGlob.CloseRecordsetEx(lrsel)
            End If
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Call mGlob.CloseConnection(lConn)
        Else
            Call mGlob.CloseDBConnectionEx(lConn)
        End If
    End Sub
    ''' <summary>
    ''' Returns True as soon as any node at any depth is checked, searching depth-first from the
    ''' roots. An empty tree returns False.
    ''' </summary>
    Private Function IsNodeCheckedUR(ByRef objTreeView As TreeView) As Boolean
        Dim objNode As TreeNode
        For Each objNode In objTreeView.Nodes
            If objNode.Checked = True Then
                IsNodeCheckedUR = True
                Exit For
            Else
                ' The function's own result is passed by reference, so the recursive search can
                ' set it directly.
                Call HasCheckedChildNode(objNode, IsNodeCheckedUR)
                If IsNodeCheckedUR = True Then
                    Exit For
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Sets blnHasChecked to True if this node or any node below it is checked. It never sets the
    ''' flag back to False, so callers must start it at False. The loop stops at the first hit.
    ''' </summary>
    Private Sub HasCheckedChildNode(ByVal objTreeNode As TreeNode, ByRef blnHasChecked As Boolean)
        Dim childNode As TreeNode

        If objTreeNode.Checked = True Then
            blnHasChecked = True
        Else
            For Each childNode In objTreeNode.Nodes
                Call HasCheckedChildNode(childNode, blnHasChecked)

                If blnHasChecked = True Then Exit For
            Next
        End If
    End Sub

    Private Sub TreeView1_AfterCheck(ByVal sender As Object, ByVal Node As System.Windows.Forms.TreeViewEventArgs) Handles _treeAccounts.AfterCheck

    End Sub

    ''' <summary>
    ''' Space/backspace handling for the account tree. The outcome is left in _isInitialized, and
    ''' TreeView1_NodeMouseClick reads it.
    ''' </summary>
    Private Sub TreeView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _treeAccounts.KeyDown

        '*********************************************************
        ' Procedure               : TreeView1_KeyDown
        ' Purpose                   : To support Space bar key to Checks/Unchecks the selected node
        ' Procedure type    : Private Sub
        '*********************************************************

        Dim intKeycode As Short = e.KeyCode
        ' Modifier keys sit in the high word of Keys, so dividing by 65536 gives Shift = 1,
        ' Control = 2 and Alt = 4 (Shift+Control = 3).
        Dim intShiftState As Short = e.KeyData \ 65536
        Dim objTreeNode As TreeNode
        Dim blnChecked As Boolean

        '' Checks if a valid selection
        _isInitialized = False

        If _treeAccounts.SelectedNode Is Nothing = False Then
            ' Nodes with the "Report" image are never toggled from the keyboard.
            If Not _treeAccounts.SelectedNode.ImageKey = "Report" Then
                '' Identify Backspace/Space Bar key and process it only if a valid key is pressed
                _isInitialized = mGlob.IgnoreKeyboardInputForNodeSelection(intKeycode)

                ' False means the key was accepted for node selection, and the flag stays False
                ' for the next mouse click handler.
                If _isInitialized = False Then
                    intKeycode = 0

                    '' Get current selected node
                    objTreeNode = _treeAccounts.SelectedNode

                    '' Toggle check status
                    objTreeNode.Checked = IIf(objTreeNode.Checked = True, False, True)

                    '' Set parent nodes
                    If objTreeNode.GetNodeCount(False) = 0 Then
                        ' A leaf node only updates its ancestors. A node with children first
                        ' pushes its new state down, and then updates its ancestors only if it has
                        ' a parent.
                        Call DomainTreeHelpers.SetParentNode(objTreeNode)
                    Else
                        '' Set child nodes
                        blnChecked = objTreeNode.Checked
                        Call DomainTreeHelpers.SetChildNodes(objTreeNode, blnChecked)

                        '' Set parent node status
                        If objTreeNode.Parent Is Nothing = False Then Call DomainTreeHelpers.SetParentNode(objTreeNode)
                    End If

                    ' The node's own check is restored here, while its parents and children keep
                    ' the states computed from the temporary flip.
                    objTreeNode.Checked = IIf(objTreeNode.Checked = True, False, True)

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Propagates a clicked node's check state to its relatives. When _isInitialized is True the
    ''' click is skipped once and the flag is cleared, so a click that follows an ignored key press
    ''' does no propagation.
    ''' </summary>
    Private Sub TreeView1_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles _treeAccounts.NodeMouseClick

        '*********************************************************
        ' Procedure               : TreeView1_NodeMouseClick
        ' Purpose                   : To propagate user account check status
        ' Procedure type    : Private Sub
        '*********************************************************

        Dim Node As TreeNode
        Dim intState As Short
        Dim bChkd As Boolean

        '' Get current selected node
        Node = e.Node

        If _isInitialized = True Then
            _isInitialized = False
        Else
            ' GetNodeCount(False) counts only direct children, so the leaf test below ignores
            ' deeper levels.
            If Not Node.ImageKey = "Report" Then
                '' Set parent nodes
                If Node.GetNodeCount(False) = 0 Then
                    Call DomainTreeHelpers.SetParentNode(Node)
                Else
                    '' Set child nodes
                    bChkd = Node.Checked
                    ' The returned state is kept but not used afterwards.
                    intState = DomainTreeHelpers.SetChildNodes(Node, bChkd)

                    '' Set parent node status
                    If Node.Parent Is Nothing = False Then Call DomainTreeHelpers.SetParentNode(Node)
                End If
            Else
                ' Clicking a "Report" node does not propagate anything; it only focuses the tree
                ' and selects that node.
                _treeAccounts.Focus()
                _treeAccounts.SelectedNode = Node
            End If
        End If

    End Sub

    Private Sub cmdAddUsers_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub

    Private Sub cmdCancel_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub

#End Region

#Region "User/Group Selections"

    ''' <summary>
    ''' Processes the dictionary from GetInputsFromUserListServerSelection. Key 0 gives a domain
    ''' controller: the name loses any "DOMAIN\" prefix, the Enumerator database is prepared, and
    ''' lvwSelectedAccounts is filtered against that server. Key 1 gives a computer profile: its
    ''' hosts are loaded and, if CollectServersWithoutStatus returns any computers, user/group
    ''' enumeration starts on them before filtering by the profile hosts. Any exception is logged
    ''' and the remaining keys are skipped.
    ''' </summary>
    Public Sub EnumerateSecurityPrincipals(ByVal strDCQuery As String, ByVal dctSelectedItems As Dictionary(Of Integer, String), ByVal IsUser As Boolean, ByVal IsLocalGroup As Boolean, ByVal isGlobalGroup As Boolean)
        Dim objItem As Integer
        Dim strLocalDC As String = String.Empty
        Dim colHosts As New List(Of String)
        Try
            For Each objItem In dctSelectedItems.Keys
                If objItem = 0 Then
                    dctSelectedItems.TryGetValue(objItem, strLocalDC)
                    ' InStr returns 0 when there is no backslash. For "CORP\DC01" it returns 5, so
                    ' Mid from 6 gives "DC01".
                    If Not InStr(strLocalDC, "\") = 0 Then
                        strLocalDC = Mid(strLocalDC, InStr(strLocalDC, "\") + 1)
                    End If
                    ' An empty name after stripping skips the work in this branch, but the filter
                    ' call below still runs with that empty name.
                    If Not String.IsNullOrEmpty(strLocalDC) Then
                        CollectAllPrincipalAccounts(strLocalDC)
                        Dim dblComputers As New List(Of String)
                        BuildAccountTypeFilter(strDCQuery, lvwSelectedAccounts, strLocalDC, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))), IsUser, IsLocalGroup, isGlobalGroup)
                    End If
                ElseIf objItem = 1 Then
                    Dim strSelectedProfile As String = String.Empty
                    dctSelectedItems.TryGetValue(objItem, strSelectedProfile)
                    ' The placeholder entry in the combo box means no profile was chosen.
                    If Not strSelectedProfile = "--Select a Profile--" Then
                        Call DomainTreeHelpers.GetComputerListView(strSelectedProfile, colHosts)
                        Dim colComputers As New List(Of String)
                        Call CollectServersWithoutStatus(colHosts, "Reports-Enumeration-UserGroups", CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))), colComputers, StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator"))
                        ' Enumeration starts only when there is at least one computer to
                        ' enumerate.
                        If colComputers.Count > 0 Then
                            InitializeUserGroupsEnumeration(colComputers)
                        End If
                    End If
                End If
                ' The filter for each key runs after that key's collection step above.
                If objItem = 0 Then
                    BuildAccountTypeFilter(strDCQuery, lvwSelectedAccounts, strLocalDC, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))), IsUser, IsLocalGroup, isGlobalGroup)
                ElseIf objItem = 1 Then
                    BuildAccountTypeFilter(lvwSelectedAccounts, colHosts, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))), IsUser, IsLocalGroup, isGlobalGroup)
                End If
            Next objItem
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "EnumerateSecurityPrincipals")
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the shared data handler to collect principals from one server. It sets the resource
    ''' and tab names and strips any "DOMAIN\" prefix from the server name. It then makes sure the
    ''' Enumerator database (MDB) or its tables (SQL) exist. The Enumerator object and host array
    ''' are released in Finally, whether or not an error is logged.
    ''' </summary>
    Private Sub CollectAllPrincipalAccounts(ByVal strServer As String)

        Dim objenum As Enumerator
        Dim strReqCaption As String
        Dim strHosts() As String = Nothing
        Dim intIndex As Short = 0
        Try
            '' Collecting all the principals from Local DC servers
            StartupHelpers.GObj_DataHandler.GStr_Resource = "Power Search"
            StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            objenum = New Enumerator
            objenum.GObj_DataHandler = StartupHelpers.GObj_DataHandler
            intIndex = 0
            ' ReDim with upper bound intIndex + 1 gives two slots, and only slot 0 is filled.
            ReDim strHosts(intIndex + 1)
            strReqCaption = strServer
            If Not InStr(strReqCaption, "\") = 0 Then
                strReqCaption = Mid(strReqCaption, InStr(strReqCaption, "\") + 1)
            End If
            strHosts(intIndex) = strReqCaption
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectAllPrincipalAccounts")
        Finally
            objenum = Nothing
            strHosts = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads the server selection dialog into a dictionary holding at most one entry. When the
    ''' server option is chosen, key 0 holds the text of the first node under the "dc" node. When
    ''' the computer profile option is chosen, key 1 holds the profile name, unless the placeholder
    ''' is selected. Otherwise the dictionary is returned empty.
    ''' </summary>
    Public Function GetInputsFromUserListServerSelection(ByRef objfrmUserSel As frmUserListServerSelection) As Dictionary(Of Integer, String)
        Dim dctUserInputs As New Dictionary(Of Integer, String)
        Try
            If objfrmUserSel.ServerOption.Checked Then
                Dim strDC As String = String.Empty
                ' If there is no "dc" node or it has no child, the exception is logged and the
                ' empty dictionary is returned.
                strDC = objfrmUserSel.tvwSelected.Nodes("dc").FirstNode.Text
                dctUserInputs.Add(0, strDC)
            ElseIf objfrmUserSel.ComputerProfileOption.Checked Then
                If Not objfrmUserSel.SavedProfilesComboBox.SelectedItem.ToString = "--Select a Profile--" Then
                    dctUserInputs.Add(1, objfrmUserSel.SavedProfilesComboBox.Text)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "GetInputsFromUserListServerSelection")
        End Try
        Return dctUserInputs
    End Function

    ''' <summary>
    ''' Adds the typed account name to lvwSelectedAccounts after trimming, validating and checking
    ''' for duplicates. The item key is the lowercased name and the text keeps the original case, so
    ''' "CORP\Alice" gets the key "corp\alice". An empty entry leaves blnValid False and shows the
    ''' format warning.
    ''' </summary>
    Private Sub cmdAddEnter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Dim blnValid As Boolean
        Dim strAccountName As String = String.Empty
        Dim strErrMsg As String = String.Empty

        ' Trim the account name and check for valid user account name.
        strAccountName = Trim(_txtAccountFilter.Text)
        If Not String.IsNullOrEmpty(strAccountName) Then
            blnValid = mGlob.IsValidAccountName(strAccountName)
        End If

        If blnValid = True Then ' If account name is valid
            ' Accept the account name only if it is NOT present in the list.
            If DomainTreeHelpers.ListItemPresent(Me.lvwSelectedAccounts, strAccountName) = False Then
                ' Insert the account name into the list.
                lvwSelectedAccounts.Items.Add(LCase(strAccountName), strAccountName, "")
                ' The text box is cleared only after a successful add, so a rejected name stays
                ' there for correction.
                _txtAccountFilter.Text = String.Empty
            Else
                MessageBox.Show(mGlob.Quotes(strAccountName) & " already exists in the list.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else
            ' If account name is not valid, display an error message.
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        ' Set the focus on the first item of the list
        If lvwSelectedAccounts.Items.Count > 0 Then
            ' Runs after every attempt, successful or not.
            lvwSelectedAccounts.Items.Item(0).Selected = True
        Else
            ' No need to set the focus
        End If

        ' Set the focus if textbox is enabled
        If _txtAccountFilter.Enabled = True Then
            _txtAccountFilter.Focus()
        End If

        ' Cancel is enabled only while at least one account is listed.
        Call ResetSearchState()
        cmdCancel.Enabled = Me.lvwSelectedAccounts.Items.Count > 0
    End Sub

    Private Sub txtAccountEnter_MouseHover(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' The tooltip lists the accepted name forms: BUILTIN\name, domain\name and server\name.
        ShowTooltip("Enter user or group account names for which you" & vbCrLf &
        "would like to view permissions on files/folders. " & vbCrLf & vbCrLf &
        "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf &
        "For domain account, <Domain Name>\<account Name>" & vbCrLf & "For Local account, <Server Name>\<Account name>", Me._txtAccountFilter, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

    Private Sub txtAccountEnter_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs)
        If eventArgs.KeyValue = Keys.Enter Then 'ENTER
        End If
    End Sub

    Private Sub cmdCreateUserProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Call common form subroutine.
        Call DomainTreeHelpers.CreateAccountProfile(_cboFilter)
    End Sub

    ''' <summary>
    ''' Opens the selected account profile for editing. Nothing happens when the list is empty,
    ''' nothing is selected, or the selected entry's item data is -1.
    ''' </summary>
    Private Sub cmdEditUserProf_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim strProfileName As String = String.Empty
        Dim strProfileType As String = String.Empty
        Try
            If _cboFilter.Items.Count > 0 Then
                If Not _cboFilter.SelectedIndex < 0 Then
                    If Not VB6.Support.GetItemData(_cboFilter, _cboFilter.SelectedIndex) = -1 Then
                        strProfileName = VB6.Support.GetItemString(_cboFilter, _cboFilter.SelectedIndex)
                        Call DomainTreeHelpers.EditAccountProfile(strProfileName)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdEditUserProf_Click")
        End Try
    End Sub

    Private Sub cmdAddSelected_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        '*********************************************************
        ' Procedure          : cmdAddSelected_DblClick
        ' Purpose            : Adds an account or machine name with a 
        '                      specific name from a list of machines when you 
        '                      double-clicks on the concerned item.
        ' Procedure Type     : Sub
        '*********************************************************

        Try
            ' The item adding runs through the status updater under the "AddItems" name. The
            ' search state and the Cancel button are updated afterwards, from the list count at
            ' that time.
            objStatusUpdater.StartProcess(Me, "AddItems", Nothing)

            Call ResetSearchState()
            cmdCancel.Enabled = Me.lvwSelectedAccounts.Items.Count > 0

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdAddAll_Click")
        End Try

    End Sub

    ''' <summary>
    ''' When a real profile is selected (not the placeholder or empty text), its saved accounts are
    ''' loaded into a name-to-list dictionary and added to lvwSelectedAccounts. ResetSearchState
    ''' runs even when nothing was added.
    ''' </summary>
    Private Sub cboSavedUserProfiiles_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cboFilter.SelectedIndexChanged

        Dim strAccountNames As New Dictionary(Of String, List(Of String))

        Try
            If _cboFilter.Items.Count > 0 Then
                If _cboFilter.Text.ToString = "--Select a Profile--" = False And _cboFilter.Text.ToString = "" = False Then
                    ' Get all the member in the selected account profile

                    Call DomainTreeHelpers.GetSavedUserAccounts(_cboFilter.Text, strAccountNames)

                    Call AddAccountsFromProfile(lvwSelectedAccounts, strAccountNames)
                End If
            End If

            Call ResetSearchState()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cboSavedUserProfiiles")
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Returns the captions of the checked search option boxes, always in the order subfolders,
    ''' match case, hidden, whole word. Because callers receive the display text, changing a caption
    ''' changes the values they see.
    ''' </summary>
    Public Function GetSelectedAceType() As List(Of String)
        Dim ColAceType As New List(Of String)
        Try
            If _chkSearchSubfolders.Checked = True Then
                ColAceType.Add(_chkSearchSubfolders.Text)
            End If
            If _chkMatchCase.Checked = True Then
                ColAceType.Add(_chkMatchCase.Text)
            End If
            If _chkIncludeHidden.Checked = True Then
                ColAceType.Add(_chkIncludeHidden.Text)
            End If
            If _chkMatchWholeWord.Checked = True Then
                ColAceType.Add(_chkMatchWholeWord.Text)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "GetSelectedAceType")
        End Try
        Return ColAceType
    End Function

    ''' <summary>
    ''' Returns True if any top-level node is checked. Each checked caption is sorted by its first
    ''' letter, case-insensitive: "b..." goes into BasicPermissions and "a..." into
    ''' AdvancedPermissions, each added once. Other first letters are counted as checked but not
    ''' stored.
    ''' </summary>
    Private Function IsNodeChecked(ByRef objTreeView As TreeView) As Boolean
        Dim objNode As TreeNode
        For Each objNode In objTreeView.Nodes
            If objNode.Checked = True Then
                IsNodeChecked = True
                Dim strChecked As String = objNode.Text
                If strChecked.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not BasicPermissions.Contains(strChecked) Then
                        BasicPermissions.Add(strChecked)
                    End If
                ElseIf strChecked.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not AdvancedPermissions.Contains(strChecked) Then
                        AdvancedPermissions.Add(strChecked)
                    End If
                End If
            End If
            ' Called for every top-level node, checked or not, with the running result passed
            ' along by reference.
            Call CollectCheckedPermissions(objNode, IsNodeChecked)
        Next


    End Function

End Class
End Namespace
