' Drives the account-selection and permission-selection steps of the grant-permission wizard form.
' It reads the user's choice of a server or a saved computer profile, and fills
' lvwSelectedAccounts from typed names, saved profiles or a database table.
' GetInputsFromUserListServerSelection builds a dictionary keyed 0 (server) or 1 (profile), which
' EnumerateSecurityPrincipals uses to prepare the Enumerator tables and build the account list.
' The tree helpers walk TreeView nodes recursively, passing a ByRef flag or counter down so a
' level can stop once the answer is known. The Basic walkers also collect checked node texts into
' the shared BasicPermissions and AdvancedPermissions lists, and errors throughout are caught and
' passed to WriteToLog instead of being raised.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSManagerCommon
Imports Pelvera.Windows.Application.UI
Imports System.Text.RegularExpressions

Imports System.Globalization.CultureInfo

Imports Microsoft.Win32

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when the tree holds a checked node titled "Advanced Permissions" (any case).
    ''' Only the first checked top-level node is examined: if its text differs, the search ends with
    ''' False even if a later top-level node would qualify. Unchecked top-level nodes have their
    ''' subtrees searched by AdvEnumChildNodes, and this loop stops as soon as that reports a match.
    ''' </summary>
    Private Function CheckAdvCheckBoxesChecked( _
            ByVal Advbox As TreeView _
    ) As Boolean

        Dim rslt As Boolean = False
        For Each objChild As TreeNode In Advbox.Nodes

            If objChild.Checked Then
                If String.Equals(objChild.Text, "Advanced Permissions", StringComparison.InvariantCultureIgnoreCase) Then
                    rslt = True
                End If
                Exit For
            Else
                AdvEnumChildNodes(objChild, rslt)
                If rslt Then
                    Exit For
                End If
            End If

        Next
        Return rslt

    End Function
    ''' <summary>
    ''' Reports whether any node anywhere in the tree is checked, stopping at the first one found;
    ''' an empty tree gives False. Unchecked top-level nodes are handed to AdvEnumChildNodesChecked,
    ''' which sets the shared flag.
    ''' </summary>
    Private Function AdvanAdvenumChecked(ByRef Advbox As TreeView) As Boolean

        Dim rslt As Boolean = False
        For Each objChild As TreeNode In Advbox.Nodes
            Dim t As Boolean
            t = objChild.Checked
            If t = True Then
                rslt = True
                Exit For
            Else
                AdvEnumChildNodesChecked(objChild, rslt)
                If rslt Then
                    Exit For
                End If
            End If

        Next
        Return rslt

    End Function

    ''' <summary>
    ''' Depth-first search that sets intChecked once it meets a checked node whose text is "Advanced
    ''' Permissions". Unlike the top-level loop, a checked node with other text does not end the
    ''' search here; its children are still visited. A True value passed in is kept and ends the
    ''' loop after the first child.
    ''' </summary>
    Private Sub AdvEnumChildNodes( _
    ByVal Advbox As TreeNode, ByRef intChecked As Boolean)
        Dim t As Boolean
        t = Advbox.Checked
        If t = True Then
            If String.Equals(Advbox.Text, _
                            "Advanced Permissions", StringComparison.InvariantCultureIgnoreCase) Then
                intChecked = True
                Exit Sub
            End If
        End If

        For Each objNode As TreeNode In Advbox.Nodes
            AdvEnumChildNodes(objNode, intChecked)
            If intChecked Then
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Counts checked nodes among the descendants of BasicBox, not BasicBox itself, adding to
    ''' whatever intChecked holds on entry. Counting stops once the total passes 1, so the caller
    ''' can only tell zero, one or more than one; for example, three checked leaf children leave
    ''' intChecked at 2.
    ''' </summary>
    Private Sub BasicenumChecked(ByVal BasicBox As TreeNode, ByRef intChecked As Integer)
        For Each objNode As TreeNode In BasicBox.Nodes
            BasicenumChildNodesChecked(objNode, intChecked)
            If intChecked > 1 Then
                Exit For
            End If
        Next
    End Sub


    ''' <summary>
    ''' Pre-order count: the node itself is counted before its children, and each child's subtree is
    ''' walked only while the running total is at most 1.
    ''' </summary>
    Private Sub BasicenumChildNodesChecked( _
      ByVal BasicBox As TreeNode, ByRef intChecked As Integer)
        Dim t As Boolean
        t = BasicBox.Checked
        If t = True Then


            intChecked = intChecked + 1

        End If

        For Each objNode As TreeNode In BasicBox.Nodes
            BasicenumChildNodesChecked(objNode, intChecked)
            If intChecked > 1 Then
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Sets intChecked when this node or any descendant is checked; the subtree below a checked
    ''' node is not visited because the answer is already known.
    ''' </summary>
    Private Sub AdvEnumChildNodesChecked( _
      ByVal Advbox As TreeNode, ByRef intChecked As Boolean)
        If Advbox.Checked = True Then
            intChecked = True
        Else
            For Each objNode As TreeNode In Advbox.Nodes
                AdvEnumChildNodesChecked(objNode, intChecked)
                If intChecked Then
                    Exit For
                End If
            Next

        End If
    End Sub
    Private Sub txtAccountSearch_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub txtAccountSearch_Changed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' Acts on the dictionary from GetInputsFromUserListServerSelection, where key 0 carries a
    ''' server path and key 1 a saved computer profile name. For each key the first block prepares
    ''' data and the second turns it into account entries in lvwSelectedAccounts. Any exception
    ''' stops processing of the remaining keys and is only logged.
    ''' </summary>
    Public Sub EnumerateSecurityPrincipals(ByVal strDCQuery As String, _
        ByVal dctSelectedItems As Dictionary(Of Integer, String), _
        ByVal IsUser As Boolean, ByVal IsLocalGroup As Boolean, ByVal isGlobalGroup As Boolean)


        Dim strValue As String = String.Empty
        ' Filled only under key 1 and read by BuildAccountTypeFilter in the second block, so it
        ' lives outside the loop; under key 0 it stays empty.
        Dim lstComputers As New List(Of String)

        Try

            For Each ind As Integer In dctSelectedItems.Keys
                If ind = 0 Then

                    dctSelectedItems.TryGetValue(ind, strValue)
                    ' Keeps only the part after the first backslash, so "CORP\DC01" becomes
                    ' "DC01"; a value with no backslash is used unchanged.
                    If InStr(strValue, "\") <> 0 Then
                        strValue = Mid(strValue, InStr(strValue, "\") + 1)
                    End If

                    If Not String.IsNullOrEmpty(strValue) Then

                        CollectAllPrincipalAccounts(strValue)


                        Dim lstPrinciples As New List(Of String)


                        ' IIf is an ordinary function, so both DbName and SingleSQLDbName are
                        ' called whatever the backend; only the choice of result depends on
                        ' whether the backend is MDB.
                        BuildAccountTypeList(strDCQuery, _
                                              lvwSelectedAccounts, _
                                              strValue, _
                                              IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                                                 ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Enumerator"), _
                                                 ReportScheduling.StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), _
                                              IsUser, _
                                              IsLocalGroup, _
                                              isGlobalGroup)


                    End If

                ElseIf ind = 1 Then

                    Dim strPrifileName As String = String.Empty
                    dctSelectedItems.TryGetValue(ind, strPrifileName)

                    ' The placeholder entry means no profile was chosen, so no computers are
                    ' gathered and lstComputers stays empty.
                    If strPrifileName <> "--Select a Profile--" Then

                        'enumerate all the computers from selected profile
                        ReportScheduling.DomainTreeHelpers.GetComputerListView(strPrifileName, lstComputers)

                        Dim lstPrinciples As New List(Of String)


                        ' lstPrinciples is filled by CollectServersMissingStatus, and the
                        ' enumeration tables are prepared only when it comes back non-empty.
                        CollectServersMissingStatus(lstComputers, _
                                          "Reports-Enumeration-UserGroups", _
                                          IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                                             ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Enumerator"), _
                                             ReportScheduling.StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), _
                                          lstPrinciples, _
                                          ReportScheduling.StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator"))

                        If lstPrinciples.Count > 0 Then
                            PrepareEnumerationTables(lstPrinciples)
                        End If

                    End If

                End If


                ' Runs for every key after the preparation above; for key 0, strValue still holds
                ' the stripped server name, even when that is empty.
                If ind = 0 Then

                    BuildAccountTypeList(strDCQuery, _
                                          lvwSelectedAccounts, _
                                          strValue, _
                                          IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                                             ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Enumerator"), _
                                             ReportScheduling.StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), _
                                          IsUser, _
                                          IsLocalGroup, _
                                          isGlobalGroup)


                ElseIf ind = 1 Then

                    ' Applies the filter over the computers of the profile gathered above; if the
                    ' profile was the placeholder, the list is empty.
                    BuildAccountTypeFilter(lvwSelectedAccounts, _
                                          lstComputers, _
                                          IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                                             ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Enumerator"), _
                                             ReportScheduling.StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), _
                                          IsUser, _
                                          IsLocalGroup, _
                                          isGlobalGroup)

                End If

            Next

        Catch ex As Exception
            ' Inside a Catch, Err is set from the caught exception, so Number and Description
            ' describe ex.
            WriteToLog(Err.Number, _
                        Err.Description, _
                        "NTFSMANAGER-Main-frmGrantPermissionWizard", _
                        "EnumerateSecurityPrincipals")

        End Try

    End Sub
    ''' <summary>
    ''' Sets the shared data handler's resource and tab labels, attaches that handler to a new
    ''' Enumerator, and makes sure the Enumerator tables exist in whichever backend is active.
    ''' Backends other than MDB and SQL get no table check.
    ''' </summary>
    Private Sub CollectAllPrincipalAccounts(ByVal strValue As String)

        Dim CountOfDomainPerRoot As Short = 0
        Dim ObjEnumerator As NTFSManagerAnalyser.Enumerator
        Dim strVals() As String = Nothing
        Dim strDomainName As String
        Try

            ReportScheduling.StartupHelpers.GObj_DataHandler.GStr_Resource = "Power Search"
            ReportScheduling.StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            ObjEnumerator = New NTFSManagerAnalyser.Enumerator( _
            )
            ObjEnumerator.GObj_DataHandler = ReportScheduling.StartupHelpers.GObj_DataHandler
            CountOfDomainPerRoot = 0

            ' With CountOfDomainPerRoot at 0 this gives strVals two slots, indices 0 and 1, and
            ' the domain name goes in slot 0.
            ReDim strVals(CountOfDomainPerRoot + 1)

            strDomainName = strValue
            If InStr(strDomainName, "\") <> 0 Then
                strDomainName = Mid(strDomainName, InStr(strDomainName, "\") + 1)
            End If
            strVals(CountOfDomainPerRoot) = strDomainName


            'Check whether the table is already present or not
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ReportScheduling.StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, _
                        Err.Description, _
                        "NTFSMANAGER-Main-frmGrantPermissionWizard", _
                        "CollectAllPrincipalAccounts")

        Finally
            ' Runs even when an earlier step throws, releasing the references in both cases.
            ObjEnumerator = Nothing
            strVals = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' Returns at most one entry. Key 0 holds the text of the first node under the "dc" node when
    ''' ServerOption is checked, and key 1 holds the profile text when ComputerProfileOption is
    ''' checked and a real profile is chosen. With neither option, the placeholder, or any
    ''' exception, the dictionary comes back empty.
    ''' </summary>
    Public Function GetInputsFromUserListServerSelection(ByRef objfrmUserSel As frmUserListServerSelection) As Dictionary(Of Integer, String)

        Dim dctInputsSelected As New Dictionary(Of Integer, String)
        Dim strSelectedPath As String


        Try

            If objfrmUserSel.ServerOption.Checked Then
                strSelectedPath = String.Empty

                ' If there is no node keyed "dc" or it has no children, this throws a
                ' NullReferenceException, which is logged and leaves the dictionary empty.
                strSelectedPath = objfrmUserSel.tvwSelected.Nodes("dc").FirstNode.Text

                dctInputsSelected.Add(0, strSelectedPath)


            ElseIf objfrmUserSel.ComputerProfileOption.Checked Then


                ' The placeholder test uses SelectedItem while the stored value is the combo's
                ' Text; a null SelectedItem throws here and is logged.
                If objfrmUserSel.SavedProfilesComboBox.SelectedItem.ToString <> "--Select a Profile--" Then
                    dctInputsSelected.Add(1, objfrmUserSel.SavedProfilesComboBox.Text)
                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, _
                        Err.Description, _
                        "NTFSMANAGER-Main-frmGrantPermissionWizard", _
                        "GetInputsFromUserListServerSelection")

        End Try

        Return dctInputsSelected
    End Function
    ''' <summary>
    ''' Adds the typed account name to lvwSelectedAccounts once it passes mGlob.IsValidAccountName
    ''' and is not already listed. blnIsValid starts False, so a blank or whitespace entry falls
    ''' through to the format message. The text box is cleared only on a successful add, so a
    ''' rejected name stays for correction.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim blnIsValid As Boolean
        Dim strValue As String
        Dim strtoAdd As String = String.Empty

        strValue = Trim(_txtAccountSearch.Text)
        If Not String.IsNullOrEmpty(strValue) Then
            blnIsValid = mGlob.IsValidAccountName(strValue)
        End If

        'Avoid Duplicate
        If blnIsValid = True Then

            If ReportScheduling.DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strValue) = False Then
                ' The item key is the lowercased name and the text keeps the typed case, so
                ' "CORP\Bob" is keyed "corp\bob".
                lvwSelectedAccounts.Items.Add(LCase(strValue), strValue, "")


                _txtAccountSearch.Text = String.Empty
            Else

                MessageBox.Show(mGlob.Quotes(strValue) & " already exists in the list.", "NTFS Security Manager", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            End If

        Else

            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", _
             "NTFS Security Manager", _
             MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End If

        ' Whatever the outcome, the first item is selected, focus returns to the text box if it is
        ' enabled, and Cancel is enabled only while the list has items.
        If lvwSelectedAccounts.Items.Count > 0 Then
            lvwSelectedAccounts.Items.Item(0).Selected = True
        End If

        If _txtAccountSearch.Enabled Then
            _txtAccountSearch.Focus()
        End If
        ResetSelection()
        cmdCancel.Enabled = lvwSelectedAccounts.Items.Count > 0
    End Sub
    Private Sub cmdAdd_MouseMove(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The tooltip is anchored to the search text box, not the button, and lists the accepted
        ' name forms.
        ShowToolTip("Enter user or group account names for which you" & vbNewLine & _
         "would like to view permissions on files/folders. " & vbNewLine & vbNewLine & "Example. " & _
         vbNewLine & "For Builtin account, BUILTIN\Administrators" & _
         vbNewLine & "For domain account, <Domain Name>\<account Name>" & vbNewLine _
         & "For Local account, <Server Name>\<Account name>", _
         _txtAccountSearch, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

    Private Sub txtAccountSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = Keys.Enter Then

        End If
    End Sub
    Private Sub cmdNewProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ReportScheduling.DomainTreeHelpers.CreateAccountProfile(_cboAccountType)
    End Sub

    ''' <summary>
    ''' Opens the selected profile for editing only when the combo has a selection whose item data
    ''' is not -1; otherwise nothing happens.
    ''' </summary>
    Private Sub cmdEditUserProf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim strTempVal As String = String.Empty
        Dim strProfileToEdit As String = String.Empty

        Try

            If _cboAccountType.Items.Count > 0 Then
                If _cboAccountType.SelectedIndex >= 0 Then
                    If Support.GetItemData(_cboAccountType, _cboAccountType.SelectedIndex) <> -1 Then

                        strTempVal = Support.GetItemString(_cboAccountType, _cboAccountType.SelectedIndex)
                        ReportScheduling.DomainTreeHelpers.EditAccountProfile(strTempVal)


                    End If
                End If
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, _
                              Err.Description, _
                              "NTFSMANAGER-Main-frmGrantPermissionWizard", _
                              "cmdEditUserProf_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Hands the "AddItems" operation to objStatusUpdater with this form, then resets the selection
    ''' and sets Cancel from the list's item count.
    ''' </summary>
    Private Sub cmdAddAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Try

            objStatusUpdater.StartProcess(Me, "AddItems", Nothing)
            ResetSelection()
            cmdCancel.Enabled = lvwSelectedAccounts.Items.Count > 0

        Catch ex As Exception
            WriteToLog(Err.Number, _
                        Err.Description, _
                        "NTFSMANAGER-Main-frmGrantPermissionWizard", _
                        "cmdAddAll_Click")

        End Try
    End Sub

    ''' <summary>
    ''' When a real profile is chosen, neither the placeholder nor blank, its saved accounts are
    ''' read into a dictionary keyed by string and added to lvwSelectedAccounts. ResetSelection runs
    ''' in every case. Failures are logged under the label cboSavedUserProfiiles rather than the
    ''' handler's name.
    ''' </summary>
    Private Sub cboAccountType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cboAccountType.SelectedIndexChanged


        Dim dctSavedUserAccounts As New Dictionary(Of String, List(Of String))


        Try

            If _cboAccountType.Items.Count > 0 Then
                ' And, unlike AndAlso, evaluates both comparisons; both are plain string tests, so
                ' nothing depends on the order.
                If _cboAccountType.Text.ToString <> "--Select a Profile--" _
                  And _cboAccountType.Text.ToString <> "" Then
                    ReportScheduling.DomainTreeHelpers.GetSavedUserAccounts(_cboAccountType.Text, dctSavedUserAccounts)
                    AddAccountsFromProfile(lvwSelectedAccounts, dctSavedUserAccounts)
                End If
            End If

            ResetSelection()

        Catch ex As Exception

            WriteToLog(Err.Number, _
                        Err.Description, _
                        "NTFSMANAGER-Main-frmGrantPermissionWizard", _
                        "cboSavedUserProfiiles")

        End Try
    End Sub

    ''' <summary>
    ''' Returns True if any node in the tree is checked and also records the text of each checked
    ''' node. Texts starting with "b" or "B" go to BasicPermissions, those starting with "a" or "A"
    ''' go to AdvancedPermissions, and others go to neither. The lists are only appended to, guarded
    ''' by Contains, so entries from earlier calls remain unless cleared elsewhere. Every node is
    ''' visited, with no early exit.
    ''' </summary>
    Private Function CheckBasicCheckBoxesChecked( _
      ByRef Basicbox As TreeView _
    ) As Boolean

        Dim rslt As Boolean = False
        For Each objChild As TreeNode In Basicbox.Nodes

            If objChild.Checked Then
                rslt = True

                Dim treeNodeText As String = objChild.Text
                If treeNodeText.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not BasicPermissions.Contains(treeNodeText) Then
                        BasicPermissions.Add(treeNodeText)
                    End If
                ElseIf treeNodeText.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not AdvancedPermissions.Contains(treeNodeText) Then
                        AdvancedPermissions.Add(treeNodeText)
                    End If
                End If

            End If

            ' Called for every top-level node, checked or not; it re-examines the node itself, but
            ' the Contains guards keep its text from being added twice.
            BasicEnumChildNodes(objChild, rslt)

        Next
        Return rslt

    End Function

    ''' <summary>
    ''' Walks the whole subtree without stopping early, setting intChecked for any checked node and
    ''' recording its text by first letter. Once True, intChecked stays True.
    ''' </summary>
    Private Sub BasicEnumChildNodes( _
    ByVal BaxBox As TreeNode, ByRef intChecked As Boolean)

        If BaxBox.Checked = True Then
            intChecked = True

            Dim treeNodeText As String = BaxBox.Text
            If treeNodeText.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                If Not BasicPermissions.Contains(treeNodeText) Then
                    BasicPermissions.Add(treeNodeText)
                End If
            ElseIf treeNodeText.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                If Not AdvancedPermissions.Contains(treeNodeText) Then
                    AdvancedPermissions.Add(treeNodeText)
                End If
            End If

        End If

        For Each objNode As TreeNode In BaxBox.Nodes
            BasicEnumChildNodes(objNode, intChecked)
            ' Each checked child is recorded again after its own recursion; the Contains tests
            ' make this a no-op, so "Basic Read" still appears once in BasicPermissions.
            If intChecked AndAlso objNode.Checked Then
                Dim treeNodeText As String = objNode.Text
                If treeNodeText.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not BasicPermissions.Contains(treeNodeText) Then
                        BasicPermissions.Add(treeNodeText)
                    End If
                ElseIf treeNodeText.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not AdvancedPermissions.Contains(treeNodeText) Then
                        AdvancedPermissions.Add(treeNodeText)
                    End If
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' Replaces the contents of lvwSelectedAccount with the rows of the accounts table whose
    ''' TaskName matches, reading through late-bound ADO objects held as Object. The list is cleared
    ''' first, so it ends empty if the connection or recordset cannot be opened. The table name
    ''' differs by backend: tblAccountsList for MDB and PowerSearchtblAccountsList for SQL.
    ''' </summary>
    Private Sub LoadListFromTable(ByRef lvwSelectedAccount As ListView, ByRef TaskName As String, ByRef ServerName As String)

        Dim blnOpen As Boolean
        Dim objConn As Object = Nothing
        Dim objRS As Object = Nothing

        blnOpen = False

        Dim objLvwItem As ListViewItem
        Dim blnOpenRecordset As Boolean = False

        lvwSelectedAccount.Items.Clear()

        ' For MDB the ADODB connection is created here; for SQL, OpenDBConnectionEx receives
        ' objConn as Nothing. Any other backend value leaves blnOpen False and the list empty.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConn = CreateObject("ADODB.Connection")
            blnOpen = mGlob.OpenConnection(objConn, ServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnOpen = mGlob.OpenDBConnectionEx(objConn, ServerName)
        End If

        If blnOpen = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                objRS = CreateObject("ADODB.Recordset")
                blnOpenRecordset = mGlob.OpenRecordSet(objRS, "Select * from [tblAccountsList] where [TaskName] = " & _
                                            mGlob.Quotes(TaskName), objConn, _
                                            ReportScheduling.DomainTreeHelpers.CursorType.adOpenForwardOnly, _
                                            ReportScheduling.DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                blnOpenRecordset = mGlob.OpenRecordsetEx(objConn, objRS, "Select * from [PowerSearchtblAccountsList] where [TaskName] = " & _
                                            mGlob.Quotes(TaskName))
            End If

            If blnOpenRecordset = True Then

                Do While Not objRS.EOF

                    ' Each row adds an item keyed by the lowercased Account Name, shows the name
                    ' as stored, and keeps the row's ServerName in Tag.
                    objLvwItem = lvwSelectedAccount.Items.Add(LCase(objRS("Account Name").Value), CStr(objRS("Account Name").Value), "")
                    objLvwItem.Tag = objRS("ServerName").Value
                    objRS.MoveNext()

                Loop

                ' The recordset and connection are closed with the helper matching the backend,
                ' and the connection is closed even when the recordset failed to open.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRS, True)
                Else
                    mGlob.CloseRecordsetEx(objRS)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objConn)
            Else
                mGlob.CloseDBConnectionEx(objConn)
            End If


        End If
    End Sub
    ''' <summary>
    ''' Checks the first top-level node whose text equals ItemToSelect (any case), but only if its
    ''' Tag string starts with itemTag; the search ends at that node either way. Non-matching
    ''' top-level nodes before it have their subtrees passed to SelectSubNodePermissions. A matching
    ''' node with no Tag makes StartsWith throw, and the exception is logged.
    ''' </summary>
    Public Sub SelectPermissions( _
    ByRef trvItems As TreeView, _
    ByVal ItemToSelect As String, _
    ByVal itemTag As String _
    )
        Try
            For Each objChild As TreeNode In trvItems.Nodes
                If String.Equals(objChild.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                    Dim tagString As String = CType(objChild.Tag, String)
                    ' With itemTag "B", for example, a matching node tagged "B1" is checked, while
                    ' one tagged "A1" stays unchecked and later nodes are not searched.
                    If (tagString.StartsWith(itemTag)) Then
                        objChild.Checked = True
                    End If
                    Exit For
                Else
                    SelectSubNodePermissions(objChild, ItemToSelect, itemTag)
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, _
                        Err.Description, _
                        "NTFSMANAGER-Main-frmGrantPermissionWizard", _
                        "SelectPermissions")
        End Try
    End Sub
End Class
End Namespace
