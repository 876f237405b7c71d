' Restores a saved revoke-permission report into the wizard: stored accounts, folders, host
' selections and option flags are read from the back-end database and pushed into list views,
' combo boxes, checkboxes and a permission tree. Every database routine branches on the shared
' BackEndDatabase setting. The MDB option uses late-bound ADO objects with
' OpenConnection/OpenRecordSet, and the SQL option uses the Ex helpers; each path closes the
' recordset before its connection. LoadExistingSearch drives the sequence, and folder loading runs
' once per form through the _foldersLoaded flag. SelectPermissions and SelectSubNodePermissions
' walk a TreeView recursively to check nodes that match a saved name and tag prefix.
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon.ADConnectionManager
Imports ReportScheduling
Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form
#Region "Global variables "
#End Region
#Region "Private Procedures"
    ''' <summary>
    ''' Fills the list view with the accounts saved under the task name, reading tblAccountsList for
    ''' MDB or PowerSearchtblAccountsList for SQL. Each item carries the server name in its Tag. If
    ''' the back end is neither option, no connection is opened and the list is left empty.
    ''' </summary>
    Private Sub PopulateAccountList(ByRef FavLView As System.Windows.Forms.ListView,
                                 ByRef strTaskName As String, ByRef strDSN As String)
        Dim blnDSNOpened As Boolean
        Dim objDBConnection As Object = Nothing
        Dim objDBRecordSet As Object = Nothing
        Dim blnRecordOpened As Boolean = Nothing
        blnRecordOpened = False
        ' Clearing first means a failed connection or an empty query leaves an empty list rather
        ' than entries from an earlier call.
        FavLView.Items.Clear()
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objDBConnection = CreateObject("ADODB.Connection")
            blnDSNOpened = OpenConnection(objDBConnection, strDSN)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnDSNOpened = OpenDBConnectionEx(objDBConnection, strDSN)
        End If
        If blnDSNOpened = True Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objDBRecordSet = CreateObject("ADODB.Recordset")
                blnRecordOpened = OpenRecordSet(objDBRecordSet, "Select * from [tblAccountsList] where [TaskName] = " & Quotes(strTaskName), _
                objDBConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnRecordOpened = OpenRecordsetEx(objDBConnection, objDBRecordSet, "Select * from [PowerSearchtblAccountsList] where [TaskName] = " & Quotes(strTaskName))
            End If
            If blnRecordOpened = True Then
                While objDBRecordSet.EOF = False
                    ' The item key is the lower-cased account name, so key lookups ignore case;
                    ' for example "Domain\Alice" is stored under the key "domain\alice" but
                    ' displayed as written.
                    FavLView.Items.Add(LCase(objDBRecordSet("Account Name").Value), objDBRecordSet("Account Name").Value, "").Tag = objDBRecordSet("ServerName").Value
                    objDBRecordSet.MoveNext()
                End While
                ' The close helper must match the one that opened the recordset, because the MDB
                ' and SQL objects are created differently.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objDBRecordSet)
                Else
                    CloseRecordsetEx(objDBRecordSet)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objDBConnection)
            Else
                CloseDBConnectionEx(objDBConnection)
            End If
        End If
        If FavLView.Items.Count > 0 Then
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Checks the first top-level node whose text equals ItemToSelect, ignoring case, and whose Tag
    ''' starts with itemTag; for example, itemTag "A" matches Tag "AB" but not "BA". Top-level nodes
    ''' whose text differs are searched recursively. Once a top-level text match is found, the loop
    ''' stops even when the tag does not match, so later roots are not examined.
    ''' </summary>
    Public Sub SelectPermissions(ByRef trvItems As TreeView, ByVal ItemToSelect As String,
                                        ByVal itemTag As String)
        Try
            Dim ND As TreeNode
            Dim ItemFound As Boolean
            For Each ND In trvItems.Nodes
                ItemFound = String.Equals(ND.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase)
                If ItemFound = True Then
                    ' Tag is an Object converted to String; a node without a Tag gives Nothing,
                    ' StartsWith then throws, and the handler below logs the exception and ends
                    ' the search.
                    Dim strtag As String = ND.Tag
                    ItemFound = strtag.StartsWith(itemTag)
                    If ItemFound = True Then
                        ND.Checked = True
                    End If
                    Exit For
                Else
                    SelectSubNodePermissions(ND, ItemToSelect, itemTag)
                End If
            Next
        Catch ex As System.Exception
            ' The VB Err object mirrors the caught exception, so its number and description are
            ' what gets logged.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SelectPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Depth-first helper for SelectPermissions. The node itself is re-tested only when it is
    ''' already checked, and a match returns at once, so its children are not visited.
    ''' </summary>
    Public Sub SelectSubNodePermissions(ByRef SubNode As TreeNode, ByVal ItemToSelect As String,
                                        ByVal ItemTag As String)
        Try
            Dim ND As TreeNode
            Dim ItemFound As Boolean
            If SubNode.Checked = True Then
                ItemFound = String.Equals(SubNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase)
                If ItemFound = True Then
                    Dim strtag As String = SubNode.Tag
                    ItemFound = strtag.StartsWith(ItemTag)
                    If ItemFound = True Then
                        SubNode.Checked = True
                        Return
                    End If
                End If
            End If
            If SubNode.Nodes.Count > 0 Then
                ' Each child is compared in turn. A full match is checked and ends this level,
                ' while any other child, including one whose text matches but whose tag does not,
                ' is searched recursively.
                For Each ND In SubNode.Nodes
                    ItemFound = String.Equals(ND.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase)
                    If ItemFound = True Then
                        Dim strtag As String = ND.Tag
                        ItemFound = strtag.StartsWith(ItemTag)
                        If ItemFound = True Then
                            ND.Checked = True
                            ' Leaving here skips both the matched child's own subtree and its
                            ' remaining siblings.
                            Exit For
                        End If
                    End If
                    SelectSubNodePermissions(ND, ItemToSelect, ItemTag)
                Next
            End If
        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SelectSubNodePermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the wizard from a stored report. LoadRevokeOptions runs first, then the report
    ''' details, the principal selection, the account list, hosts, folders, button states and
    ''' finally the ACE and permission selections. Any exception is logged, and the steps after the
    ''' failing one are skipped.
    ''' </summary>
    Public Sub LoadExistingSearch(ByVal strReportName As String)
        Try
            LoadRevokeOptions(strReportName)
            Dim strExistingAccounts As String = String.Empty
            Dim ExistingAccountsHyperLink As New Dictionary(Of String, List(Of String))
            Dim ExistingAccounts As New List(Of String)
            Dim blnIncludeASolutionsEnumeration As Boolean = Nothing
            Dim blnSelectAccounts As Boolean = Nothing
            Dim blnSelectUser As Boolean = Nothing
            Dim blnSelectLocalGroups As Boolean = Nothing
            Dim blnSelectGlobalGroups As Boolean = Nothing
            Dim blnSelectDistributionGroups As Boolean = Nothing
            Dim blnSelectFederatedUsers As Boolean = Nothing
            Dim blnSelectOption As Boolean = Nothing
            Dim strExistingAcc As String = String.Empty
            Dim strExistingFolders As String = String.Empty
            Dim strExistingSerNames As String = String.Empty
            Dim blnIncludeSubFolder As Boolean = Nothing
            Dim blnIncludeFiles As Boolean = Nothing
            ' The ByRef arguments are filled by the call; IsUser, IsLocalGroup and IsGlobalGroup
            ' are form members rather than locals.
            GetReportDetailsforRevoke(strReportName, blnIncludeASolutionsEnumeration, strExistingFolders,
                                         strExistingSerNames, strExistingAcc, IsUser, IsLocalGroup,
                                         IsGlobalGroup)
            ' Text is assigned only when the combo box has items; an empty combo box keeps its
            ' current text.
            If AccountComboBox.Items.Count > 0 Then
                AccountComboBox.Text = strExistingFolders
            End If
            If PermissionComboBox.Items.Count > 0 Then
                PermissionComboBox.Text = strExistingSerNames
            End If
            ' Replaces SelectedUserEnumMode with the single saved profile entry; the branch below
            ' for users with global groups may clear it again.
            SelectedUserEnumMode = GetPrincipalSelectionInputs(strReportName)
            GetSelectedRevokeOptions(strReportName, blnSelectAccounts,
                                     blnSelectUser, blnSelectLocalGroups,
                                  blnSelectGlobalGroups,
                                  blnSelectFederatedUsers, blnSelectOption, blnSelectDistributionGroups)
            ' Only the first true branch runs. Saved account selection resets the list and the
            ' profile prompt. Users with global groups reload the explicit saved accounts unless
            ' enumeration was included. Users with local groups reset the list and disable the
            ' scope group.
            If blnSelectAccounts = True Then
                lvwSelectedAccounts.Items.Clear()
                AccountComboBox.Text = "--Select a Profile--"
            ElseIf (blnSelectUser = True) And blnSelectGlobalGroups Then 'TO Avoid displaying the existing account in the Listview
                lvwSelectedAccounts.Items.Clear()
                If blnIncludeASolutionsEnumeration = False Then
                    ExistingAccounts = GetSelectedAccountsForRevoke(strReportName)
                    'Pick the existing Accounts
                    For Each strAccount As String In ExistingAccounts
                        ' Keys are lower-cased to match the convention PopulateAccountList uses
                        ' for account items.
                        lvwSelectedAccounts.Items.Add(LCase(strAccount),
                         strAccount, "")
                    Next
                    ' Clearing the profile entry leaves the explicit accounts as the only
                    ' principal source.
                    SelectedUserEnumMode.Clear()
                End If
            ElseIf blnSelectUser = True And blnSelectLocalGroups Then 'TO Avoid displaying the existing account in the Listview
                lvwSelectedAccounts.Items.Clear()
                AccountComboBox.Text = "--Select a Profile--"
                ScopeGroupBox.Enabled = False
            End If
            lvwFolders.Items.Clear()
            ' Hosts load before folders because LoadRevokeFolders receives SelectedServers as its
            ' lookup collection.
            LoadRevokeHostsFromDatabase(strReportName)
            ' After the first load, later calls on the same form skip reading folders and leave
            ' the two checkboxes unchanged.
            If _foldersLoaded = False Then
                LoadRevokeFolders(lvwFolders, strReportName, SelectedServers, blnIncludeSubFolder, blnIncludeFiles)
                _foldersLoaded = True
                ' These flags hold the values from the last folder row read, because
                ' LoadRevokeFolders overwrites them on every row.
                ApplySubdirsCheckBox.Checked = blnIncludeSubFolder
                FilesCheckBox2.Checked = blnIncludeFiles
            End If
            ' Runs after the lists are filled so the button states reflect the restored
            ' selections.
            UpdateButtonStates()
            ' The ACE type and permission tree are restored only when the report saved that
            ' option.
            If blnSelectOption = True Then
                InitializeSelectedAceType(strReportName)
                InitializePermissionSelection(strReportName)
            End If
            IntializeReportInfo(strReportName, strExistingAcc)
        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "LoadExistingSearch")
        End Try
    End Sub
    ''' <summary>
    ''' Returns a dictionary with exactly one entry whose key and value come from the profile saved
    ''' under "Reports-Enumeration-UserGroups". The key stays 0 if the loader does not change it. If
    ''' the loader throws, the error is logged and an empty dictionary is returned.
    ''' </summary>
    Public Function GetPrincipalSelectionInputs(ByVal strReportName As String) As Dictionary(Of Integer, String)
        Dim InputFields As New Dictionary(Of Integer, String)
        Dim intKey As Integer = 0
        Dim strFieldValue As String = String.Empty
        Try
            LoadSelectedProfileForObjectEnum(intKey, strReportName, "Reports-Enumeration-UserGroups", strFieldValue)
            InputFields.Add(intKey, strFieldValue)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "GetPrincipalSelectionInputs")
        End Try
        Return InputFields
    End Function
    ''' <summary>
    ''' Reads three Y/N report-level flags from the first row for the report ID; "Y" gives True and
    ''' any other value gives False. Only blnHideIdenticalPermissions is reset up front, so the
    ''' other two keep the caller's values when no row exists.
    ''' </summary>
    Public Sub GetSearchPermReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean,
                                               ByRef blnIncludeFiles As Boolean, ByRef blnExactpermissions As Boolean)
        On Error GoTo Err_Handler
        Dim objCommand As SqlClient.SqlCommand
        Dim objDBConnection As Object = Nothing
        Dim objDBRecordSet As Object = Nothing
        blnHideIdenticalPermissions = False
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objDBConnection = CreateObject("ADODB.Connection")
            objDBRecordSet = CreateObject("ADODB.Recordset")
            If OpenConnection(objDBConnection, strDBFullPath) Then
                If OpenRecordSet(objDBRecordSet, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [TaskName] = " & Quotes(strReportID),
                                                 objDBConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                    If objDBRecordSet.EOF = False Then
                        ' IIf evaluates both branches, but both are constants here, so only the
                        ' field comparison decides the result.
                        blnHideIdenticalPermissions = IIf(objDBRecordSet("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = iif(objDBRecordSet("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(objDBRecordSet("Show Exact Permissions").Value = "Y", True, False)
                    End If
                    CloseRecordset(objDBRecordSet)
                End If
                CloseConnection(objDBConnection)
            End If
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If OpenDBConnectionEx(objDBConnection, strDBFullPath) Then
                If OpenRecordsetEx(objDBConnection, objDBRecordSet, "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] WHERE [TaskName] = " & Quotes(strReportID)) Then
                    If objDBRecordSet.EOF = False Then
                        blnHideIdenticalPermissions = IIf(objDBRecordSet("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(objDBRecordSet("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(objDBRecordSet("Show Exact Permissions").Value = "Y", True, False)
                    End If
                    CloseRecordsetEx(objDBRecordSet)
                End If
                CloseDBConnectionEx(objDBConnection)
            End If
        End If
' Normal flow also falls through this label, so the cleanup below runs on success as well as after
' an error. Err.Number is 0 on success, so nothing is logged then.
Err_Handler:
        If Err.Number <> 0 Then
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "GetSearchPermReportLevelOptions")
        End If
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' ADO State is used as a Boolean: nonzero means open, so objects already closed by the
            ' helpers above are not closed twice.
            If objDBRecordSet IsNot Nothing AndAlso objDBRecordSet.State Then
                objDBRecordSet.Close()
            End If
            If objDBConnection IsNot Nothing AndAlso objDBConnection.State Then
                objDBConnection.Close()
            End If
            objDBConnection = Nothing
            objDBRecordSet = Nothing
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            CloseRecordsetEx(objDBRecordSet)
            CloseDBConnectionEx(objDBConnection)
            objCommand = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Adds each saved folder path for the task to the list view, keyed in lower case and skipping
    ''' keys already present. Evaluation mode caps the list at 5 items. With On Error Resume Next, a
    ''' failing statement is skipped and the loop continues.
    ''' </summary>
    Private Sub LoadRevokeFolders(ByRef lvw As System.Windows.Forms.ListView, ByRef strTaskName As String, _
                                                ByRef dirCol As Collection,
                                                  ByRef blnIsSubFolderExists As Boolean,
                                                    ByRef blnIsFilesExists As Boolean)
        On Error Resume Next
        Dim ObjRS As Object = Nothing
        Dim ObjDBConnection As Object = Nothing
        Dim blnDSNOpened As Boolean = Nothing
        Dim blnOpenRecordSet As Boolean = Nothing
        Dim strSQLString As String = String.Empty
        Dim strDBTableResName As String = String.Empty
        blnDSNOpened = False
        ' The wait cursor and LockWindowUpdate suspend repainting during the bulk add. Resume Next
        ' guarantees that the unlock with 0 at the end is still reached after an error.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim lvwHandle As IntPtr = lvw.Handle
        LockWindowUpdate(lvwHandle.ToInt32())
        ' Reset on each call, so the evaluation warning appears at most once per load.
        _evaluationLimitShown = False
        ' gVssEvalType 1 selects evaluation mode; any other value lifts the folder cap.
        If NTFSManagerCommon.mGlob.gVssEvalType = 1 Then
            _isEvaluation = True
        Else
            _isEvaluation = False
        End If
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ObjDBConnection = CreateObject("ADODB.Connection")
            blnDSNOpened = OpenConnection(ObjDBConnection, GObj_DataHandler.DbName("Permission Manager"))
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnDSNOpened = OpenDBConnectionEx(ObjDBConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            strDBTableResName = GObj_DataHandler.GetTableResName("Permission Manager")
        End If

        If blnDSNOpened = True Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ObjRS = CreateObject("ADODB.Recordset")
                strSQLString = "Select * from [tblRevokeSharedFoldersList] where [TaskName] = " & Quotes(strTaskName)
                blnOpenRecordSet = OpenRecordSet(ObjRS, strSQLString, ObjDBConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' On SQL the table name carries the resource prefix, so a prefix "X_" would give
                ' [X_tblRevokeSharedFoldersList].
                strSQLString = "Select * from [" & strDBTableResName & "tblRevokeSharedFoldersList] where [TaskName] = " & Quotes(strTaskName)
                blnOpenRecordSet = OpenRecordsetEx(ObjDBConnection, ObjRS, strSQLString)
            End If
            If blnOpenRecordSet = True Then
                Dim kn As Boolean = ObjRS.EOF
                While Not ObjRS.EOF
                    ' These ByRef flags are overwritten on every row, so the caller receives the
                    ' last row's values.
                    blnIsSubFolderExists = ObjRS("Include subFolders").Value
                    blnIsFilesExists = ObjRS("Include Files").Value
                    Dim strFolderPath As String = ObjRS("Folder Path").Value
                    ' A Collection lookup with a missing key raises an error, and Resume Next
                    ' leaves the item as Nothing. Clearing Err before and after keeps that error
                    ' from carrying into later rows.
                    Err.Clear()
                    Dim objDirectoryListItem As SharedFolderOptions = dirCol(LCase(strFolderPath))
                    If _isEvaluation = False Then
                        If Not lvw.Items.ContainsKey(LCase(strFolderPath)) Then
                            lvw.Items.Add(LCase(strFolderPath), strFolderPath, "")
                        End If
                    Else
                        ' The cap counts the items already in the list. With 5 present, a sixth
                        ' path is not added, and the message box is shown only the first time this
                        ' happens.
                        If lvw.Items.Count < 5 Then
                            If Not lvw.Items.ContainsKey(LCase(strFolderPath)) Then
                                lvw.Items.Add(LCase(strFolderPath), strFolderPath, "")
                            End If
                        Else
                            If _evaluationLimitShown = False Then
                                _evaluationLimitShown = True
                                MsgBox("The Evaluation version only allows to use 5 shared folders", vbOKOnly, "NTFS Security Manager")
                            End If
                        End If
                    End If

                    Err.Clear()
                    ObjRS.MoveNext()
                End While
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(ObjRS)
                Else
                    CloseRecordsetEx(ObjRS)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(ObjDBConnection)
            Else
                CloseDBConnectionEx(ObjDBConnection)
            End If
        End If

        ' Passing 0 releases the redraw lock taken on the list view at the start.
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
#End Region
End Class
End Namespace
