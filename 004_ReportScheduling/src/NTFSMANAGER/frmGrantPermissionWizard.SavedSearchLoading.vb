' Restores a saved grant-permission task into the wizard so it can be reviewed or edited.
' LoadExistingSearch is the entry point: it reads the report header, selected accounts, hosts and
' shared folders, and then the ACE type, permissions, apply-onto choice, rules and report info, in
' that order. The readers pick the MDB path (ADODB objects made with CreateObject) or the SQL path
' (the *Ex helpers) from ADConnectionManager.BackEndDatabase. Each reader opens its own
' connection, queries by task name, walks the recordset and closes both. Most failures are written
' to the log through WriteToLog rather than passed to the caller.
Imports System.Windows.Forms.ListViewItem
Imports NTFSManagerCommon
Imports NTFSManagerCommon.mGlob
Imports ReportScheduling
Imports ReportScheduling.DomainTreeHelpers
Imports ReportScheduling.StartupHelpers

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form

#Region "Member Variables"

#End Region

#Region "Initialize Selected Permissions"

    ''' <summary>
    ''' Walks a permission tree depth-first and checks the first node whose text matches
    ''' ItemToSelect (case-insensitive) and whose Tag starts with ItemTag. The text match ignores
    ''' case, but StartsWith uses the current culture and is case-sensitive. A node whose Tag is
    ''' Nothing makes StartsWith throw, which ends this call through the Catch.
    ''' </summary>
    Public Sub SelectSubNodePermissions(ByRef SubNode As TreeNode, ByVal ItemToSelect As String, ByVal ItemTag As String)
        Try
            ' The node itself is tested only when it is already checked. A match then returns at
            ' once, so its children are never searched.
            If (SubNode.Checked = True) Then
                If (String.Equals(SubNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) = True) Then
                    Dim sItemTag As String
                    sItemTag = SubNode.Tag
                    If (sItemTag.StartsWith(ItemTag) = True) Then
                        SubNode.Checked = True
                        Exit Sub
                    End If
                End If
            End If
            If (SubNode.Nodes.Count > 0) Then
                Dim objNode As TreeNode
                For Each objNode In SubNode.Nodes
                    ' A child whose text matches but whose tag prefix differs is not checked, but
                    ' it is still searched at the recursive call below.
                    If (String.Equals(objNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) = True) Then
                        Dim sItemTag As String
                        sItemTag = objNode.Tag
                        If (sItemTag.StartsWith(ItemTag) = True) Then
                            objNode.Checked = True
                            ' Stops at the first matching child, so later siblings and their
                            ' subtrees are not visited at this level.
                            Exit For
                        End If
                    End If
                    ' Recurses for every child that was not itself a match, so a match anywhere
                    ' below is found. Example: "Read" nested under "Basic" under the root is
                    ' reached through two calls.
                    SelectSubNodePermissions(objNode, ItemToSelect, ItemTag)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SelectSubNodePermissions")
        End Try
    End Sub

#End Region

#Region "Initialize Controls"

    ''' <summary>
    ''' Load Existing search to Initialize the Controls
    ''' </summary>
    Public Sub LoadExistingSearch(ByVal strReportName As String)
        Dim strSelectedProfile As String = String.Empty
        Dim dSelectedProfile As New Dictionary(Of String, List(Of String))
        Dim lSelectedAccounts As New List(Of String)
        Dim blnADAllObjectsSearch As Boolean = False
        Try
            Dim strHostName As String = String.Empty
            Dim strProfileName As String = String.Empty
            Dim strDomainName As String = String.Empty
            ' Fills the host, profile and domain names and the all-objects flag through ByRef
            ' arguments. It also sets the IsUser, IsLocalGroup and IsGlobalGroup members used by
            ' the rest of the wizard.
            GetReportDetailsforGrant(strReportName, blnADAllObjectsSearch, strProfileName, strDomainName, strHostName, IsUser, IsLocalGroup, IsGlobalGroup)
            ' Text is assigned only when the combo has items. An empty combo has nothing the saved
            ' name could match.
            If (_cboAccountType.Items.Count > 0) Then _cboAccountType.Text = strProfileName
            If (SelectionComboBox.Items.Count > 0) Then SelectionComboBox.Text = strDomainName
            lvwSelectedAccounts.Items.Clear()
            ' An all-objects AD search has no explicit account list, so the accounts list is left
            ' empty after the Clear above.
            If blnADAllObjectsSearch = False Then
                lSelectedAccounts = GetSelectedAccountsForGrant(strReportName)
                For Each strAccount As String In lSelectedAccounts
                    ' Each item is keyed by its lower-cased name and shows the original text, so
                    ' later key lookups ignore case. Example: "DOMAIN\Bob" gets the key
                    ' "domain\bob".
                    lvwSelectedAccounts.Items.Add(LCase(strAccount), strAccount, "")
                Next strAccount
                ' Any enum mode left from an earlier selection is dropped once the saved accounts
                ' have been listed.
                SelectedUserEnumMode.Clear()
            End If
            lvwFolders.Items.Clear()
            LoadGrantHostsForTask(strReportName)
            ' The flag limits the shared-folder read to the first call on this form instance;
            ' later calls skip it.
            If _foldersLoaded = False Then
                LoadSharedFolders(lvwFolders, strReportName, _sharedFolders)
                _foldersLoaded = True
            End If
            ' Button states are refreshed after both lists are filled, because they depend on what
            ' those lists now hold.
            UpdateButtonStates()
            ' These restore the remaining wizard pages from the same report name; each one logs
            ' its own errors, so a failure in one does not stop the next.
            InitializeSelectedAceType(strReportName)
            InitializePermissionSelection(strReportName)
            InitializeApplyontoSelection(strReportName)
            InitializePermissionApplyRules(strReportName)
            IntializeReportInfo(strReportName, strHostName)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "LoadExistingSearch")
        End Try
    End Sub

#End Region

#Region "Building Report Level Options"

    ''' <summary>
    ''' Gets the principal selection inputs for a selected enum mode.
    ''' </summary>
    ''' <param name="strReportName">Name of the STR report.</param>
    Public Function GetPrincipalSelectionInputs(ByVal strReportName As String) As Dictionary(Of Integer, String)
        Dim dPrincipalSelectionInputs As New Dictionary(Of Integer, String)
        Dim intHostOption As Integer = 0
        Dim strHostName As String = String.Empty
        Try
            ' Reads the host option and host or profile name saved for the
            ' "Reports-Enumeration-UserGroups" enumeration of this report.
            LoadSelectedProfileForObjectEnum(intHostOption, strReportName, "Reports-Enumeration-UserGroups", strHostName)
            ' Holds one entry, keyed by host option. With no saved row the result is {0: ""}.
            ' Example: a row with HostOption 2 and ProfileName "Corp" gives {2: "Corp"}. If the
            ' read throws, the dictionary is returned empty.
            dPrincipalSelectionInputs.Add(intHostOption, strHostName)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "GetPrincipalSelectionInputs")
        End Try
        Return dPrincipalSelectionInputs
    End Function

#End Region

#Region "Read Saved Options"

    ''' <summary>
    ''' Gets the search perm report level options.
    ''' </summary>
    ''' <param name="strDBFullPath">The STR DB full path.</param>
    ''' <param name="strReportID">The STR report ID.</param>
    ''' <param name="blnHideIdenticalPermissions">if set to <c>true</c> [BLN hide identical permissions].</param>
    ''' <param name="blnIncludeFiles">if set to <c>true</c> [BLN include files].</param>
    ''' <param name="blnExactpermissions">if set to <c>true</c> [BLN exactpermissions].</param>
    Public Sub GetSearchPermReportLevelOptions(ByVal strDBFullPath As String, _
    ByVal strReportID As String, _
    ByRef blnHideIdenticalPermissions As Boolean, _
    ByRef blnIncludeFiles As Boolean, _
    ByRef blnExactpermissions As Boolean)
        ' Unstructured error handling sends any failure to LocalErrHandler, which also runs after
        ' a normal finish.
        On Error GoTo LocalErrHandler
        Dim pADOConnection As Object = Nothing
        Dim pADORecordSet As Object = Nothing
        Dim SqlCon As SqlClient.SqlConnection = New SqlClient.SqlConnection
        Dim SqlCmd As SqlClient.SqlCommand

        ' Only this flag is reset here. The other two keep the caller's values when no row exists
        ' for the report.
        blnHideIdenticalPermissions = False
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            pADOConnection = CreateObject("ADODB.Connection")
            pADORecordSet = CreateObject("ADODB.Recordset")
            If OpenConnection(pADOConnection, strDBFullPath) = True Then
                ' The MDB table has no prefix, while the SQL query at the next branch uses the
                ' PowerSearch-prefixed table name.
                If OpenRecordSet(pADORecordSet, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [TaskName] = " & Quotes(strReportID), pADOConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) = True Then
                    If Not pADORecordSet.EOF Then
                        ' Only the exact text "Y" maps to True; any other stored value gives
                        ' False.
                        blnHideIdenticalPermissions = IIf(pADORecordSet("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(pADORecordSet("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(pADORecordSet("Show Exact Permissions").Value = "Y", True, False)
                    End If
                    Call CloseRecordset(pADORecordSet, True)
                End If
                Call CloseConnection(pADOConnection)
            End If

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If (OpenDBConnectionEx(pADOConnection, strDBFullPath) = True) Then
                If (OpenRecordsetEx(pADOConnection, pADORecordSet, "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] WHERE [TaskName] = " & Quotes(strReportID)) = True) Then
                    If Not pADORecordSet.EOF Then
                        blnHideIdenticalPermissions = IIf(pADORecordSet("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(pADORecordSet("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(pADORecordSet("Show Exact Permissions").Value = "Y", True, False)
                    End If
                    Call CloseRecordsetEx(pADORecordSet)
                End If
                Call CloseDBConnectionEx(pADOConnection)
            End If
        End If

' Reached by falling through as well as on error, so this cleanup runs on every call. On the MDB
' path State is checked first, so objects that the normal path already closed are not closed
' again.
LocalErrHandler:
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            'Close and delete objects
            If Not pADORecordSet Is Nothing Then
                If pADORecordSet.State Then pADORecordSet.Close()
            End If
            If Not pADOConnection Is Nothing Then
                If pADOConnection.State Then pADOConnection.Close()
            End If
            pADOConnection = Nothing
            pADORecordSet = Nothing
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            ' Close and delete objects
            CloseRecordsetEx(pADORecordSet)
            CloseDBConnectionEx(pADOConnection)
            SqlCmd = Nothing
        End If
        Exit Sub
    End Sub

    Private Sub LoadSharedFolders(ByRef lvwFolderHierarchy As ListView, ByRef strTaskName As String, ByRef pProcessedFolders As Collection)
        ' Resume Next lets a failing statement be skipped, so one bad row or lookup does not stop
        ' the load. It also means errors are neither logged nor raised.
        On Error Resume Next
        Dim pADOConnection As Object = Nothing
        Dim pADORecordSet As Object = Nothing
        Dim blnResult As Boolean = False
        Dim blnFlag As Boolean = False
        Dim blnEOF As Boolean
        Dim strFolderPath, strSQL As String
        Dim strTableName As String = String.Empty

        Cursor.Current = Cursors.WaitCursor
        ' LockWindowUpdate stops the list from redrawing while rows are added. It is released by
        ' LockWindowUpdate(0) at the end, which also runs after a skipped error.
        Dim HWND As IntPtr = lvwFolderHierarchy.Handle
        LockWindowUpdate(HWND.ToInt32)
        Dim objFolderSearch As SharedFolderOptions
        ' Cleared on each load so the evaluation-limit message can appear once per call.
        IsAddingFolder = False

        If gVssEvalType = VSSEvalType.VssEvalTypeEval Then
            _isEvaluationVersion = True
        Else
            _isEvaluationVersion = False
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            pADOConnection = CreateObject("ADODB.Connection")
            blnFlag = OpenConnection(pADOConnection, GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnFlag = OpenDBConnectionEx(pADOConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            ' On SQL the table-name prefix comes from GetTableResName and is put in front of the
            ' table name in the query.
            strTableName = GObj_DataHandler.GetTableResName("Permission Manager")
        End If

        If (blnFlag = True) Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                pADORecordSet = CreateObject("ADODB.Recordset")
                strSQL = "Select * from [tblGrantSharedFoldersList] where [TaskName] = " & Quotes(strTaskName)
                blnResult = OpenRecordSet(pADORecordSet, strSQL, pADOConnection, CursorType.adOpenForwardOnly, _
                 LockType.adLockReadOnly)
            Else
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    strSQL = "Select * from [" & strTableName & "tblGrantSharedFoldersList] where [TaskName] = " & Quotes(strTaskName)
                    blnResult = OpenRecordsetEx(pADOConnection, pADORecordSet, strSQL)
                End If
            End If
            If (blnResult = True) Then
                blnEOF = pADORecordSet.EOF
                Do While Not pADORecordSet.EOF
                    strFolderPath = pADORecordSet("Folder Path").Value
                    ' Clears any earlier error so that a failed key lookup below starts from a
                    ' clean Err state.
                    Err.Clear()
                    ' The Collection is keyed by the lower-cased path. A missing key raises an
                    ' error that Resume Next skips.
                    objFolderSearch = pProcessedFolders(LCase(strFolderPath))
                    If _isEvaluationVersion = False Then
                        ' The lower-cased path key keeps a folder saved twice with different case
                        ' from being listed twice.
                        If lvwFolderHierarchy.Items.ContainsKey(LCase(strFolderPath)) = False Then
                            lvwFolderHierarchy.Items.Add(LCase(strFolderPath), strFolderPath, "")
                        End If
                    Else ' In sharedfoldes eval version
                        ' The evaluation build lists at most five folders. Example: with five
                        ' listed, the sixth row shows the message once and it and later rows are
                        ' skipped, while the loop still drains the recordset.
                        If lvwFolderHierarchy.Items.Count < 5 Then
                            If lvwFolderHierarchy.Items.ContainsKey(LCase(strFolderPath)) = False Then
                                lvwFolderHierarchy.Items.Add(LCase(strFolderPath), strFolderPath, "")
                            End If
                        Else
                            If IsAddingFolder = False Then
                                IsAddingFolder = True
                                MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.OkOnly, "NTFS Security Manager")
                            End If
                        End If
                    End If
                    pADORecordSet.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(pADORecordSet, True)
                Else
                    CloseRecordsetEx(pADORecordSet)
                End If

            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(pADOConnection)
            Else
                CloseDBConnectionEx(pADOConnection)
            End If

        End If
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub LoadSelectedProfileForObjectEnum(ByRef intHostOption As Integer, ByVal strReportName As String, ByVal stroption As String, ByRef strHostName As String)
        Dim pADOConnection As Object = Nothing
        Dim pADORecordSet As Object = Nothing
        Dim blnResult As Boolean = False
        Dim blnFlag As Boolean = False
        Dim blnEOF As Boolean = False
        Dim strSql As String = Nothing
        Dim strTableName As String = String.Empty

        Try
            Cursor.Current = Cursors.WaitCursor
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                pADOConnection = CreateObject("ADODB.Connection")
                blnFlag = OpenConnection(pADOConnection, GObj_DataHandler.DbName("Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnFlag = OpenDBConnectionEx(pADOConnection, GObj_DataHandler.SingleSQLDbName("Power Search"))
                strTableName = GObj_DataHandler.GetTableResName("Power Search")
            End If

            ' The table prefix is empty on the MDB path, so the same query text serves both back
            ' ends. The query is built even when the connection failed, but it runs only when
            ' blnFlag is True.
            strSql = "Select distinct * from [" & strTableName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strReportName) & " And [Enum Object Type] = " & Quotes(stroption)
            If blnFlag = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    pADORecordSet = CreateObject("ADODB.Recordset")
                    blnResult = OpenRecordSet(pADORecordSet, strSql, pADOConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    blnResult = OpenRecordsetEx(pADOConnection, pADORecordSet, strSql)
                End If

                If blnResult = True Then
                    blnEOF = pADORecordSet.EOF
                    ' Each row overwrites both outputs, so when several rows match, the last one
                    ' read wins.
                    Do While Not pADORecordSet.EOF
                        ' A null HostOption is treated as 0, which selects the plain host name
                        ' below.
                        If Not IsDBNull(pADORecordSet("HostOption").Value) Then
                            intHostOption = CInt(pADORecordSet("HostOption").Value)
                        Else
                            intHostOption = 0
                        End If
                        ' A positive option means a saved profile is used, so ProfileName is
                        ' returned. Zero means a single host, so Host Name is returned. Example:
                        ' HostOption 0 with Host Name "SRV1" gives (0, "SRV1").
                        If intHostOption > 0 Then
                            If Not IsDBNull(pADORecordSet("ProfileName").Value) Then
                                strHostName = CStr(pADORecordSet("ProfileName").Value)
                            Else
                                strHostName = ""
                            End If
                        Else
                            If Not IsDBNull(pADORecordSet("Host Name").Value) Then
                                strHostName = CStr(pADORecordSet("Host Name").Value)
                            Else
                                strHostName = ""
                            End If
                        End If
                        pADORecordSet.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(pADORecordSet, True)
                    Else
                        CloseRecordsetEx(pADORecordSet)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(pADOConnection)
                Else
                    CloseDBConnectionEx(pADOConnection)
                End If
            End If
            ' Releases any window-update lock and restores the cursor. This method never called
            ' LockWindowUpdate with a handle itself.
            LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "LoadSelectedProfileForObjectEnum")
            ' On failure the objects are closed here, because the normal close calls inside the
            ' Try were skipped.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If Not pADORecordSet Is Nothing Then
                    If pADORecordSet.State Then pADORecordSet.Close()
                End If
                If Not pADOConnection Is Nothing Then
                    If pADOConnection.State Then pADOConnection.Close()
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(pADORecordSet)
                CloseDBConnectionEx(pADOConnection)
            End If
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Column 1 shows the apply-to-subfolders flag as text and column 2 shows the depth. Depth 0
    ''' shows "All", a positive depth shows the number, and "Not Applicable" is shown when
    ''' subfolders are excluded. The matching folder entry is updated as well.
    ''' </summary>
    Private Sub UpdateFolderRow(ByRef pListViewItem As ListViewItem, ByRef strFolderPath As String, ByRef blnApplyToSubFolders As Boolean, ByRef iSubFolders As Short, ByRef ProcessedFolders As Collection)
        Dim objFolderSearch As SharedFolderOptions
        If Not pListViewItem Is Nothing Then
            ' There is no error handler, so a path missing from the Collection raises to the
            ' caller.
            objFolderSearch = ProcessedFolders(LCase(strFolderPath))
            ' A sub-item is replaced when it already exists and inserted otherwise, so repeated
            ' calls do not add more columns.
            If pListViewItem.SubItems.Count > 1 Then
                pListViewItem.SubItems(1).Text = blnApplyToSubFolders
            Else
                pListViewItem.SubItems.Insert(1, New ListViewSubItem(Nothing, blnApplyToSubFolders))
            End If

            If blnApplyToSubFolders = True Then
                ' A negative depth matches neither branch, so column 2 and SubFolderLevel stay as
                ' they were.
                If iSubFolders > 0 Then
                    If pListViewItem.SubItems.Count > 2 Then
                        pListViewItem.SubItems(2).Text = iSubFolders
                    Else
                        pListViewItem.SubItems.Insert(2, New ListViewSubItem(Nothing, iSubFolders))
                    End If
                    objFolderSearch.SubFolderLevel = iSubFolders
                ElseIf iSubFolders = 0 Then
                    If pListViewItem.SubItems.Count > 2 Then
                        pListViewItem.SubItems(2).Text = "All"
                    Else
                        pListViewItem.SubItems.Insert(2, New ListViewSubItem(Nothing, "All"))
                    End If
                    ' Zero is the stored value meaning all levels, matching the "All" text shown
                    ' above.
                    objFolderSearch.SubFolderLevel = 0
                End If
            Else
                If blnApplyToSubFolders = False Then
                    If pListViewItem.SubItems.Count > 2 Then
                        pListViewItem.SubItems(2).Text = "Not Applicable"
                    Else
                        pListViewItem.SubItems.Insert(2, New ListViewSubItem(Nothing, "Not Applicable"))
                    End If
                End If
            End If
            ' The include-subfolders flag is written back to the entry whatever branch ran above.
            objFolderSearch.IncludeSubFolders = blnApplyToSubFolders
        End If
    End Sub

    Public Sub InitializeSelectedAceType(ByVal ReportName As String)
        Dim strType As String = String.Empty
        Try
            ' Fills strType through a ByRef argument. Only the exact, case-sensitive values
            ' "Allow" and "Deny" change the option buttons; any other value leaves them as they
            ' were.
            GetSelectedAceListforGrant(ReportName, strType)
            If strType = "Allow" Then
                ' "Allow" selects _optSubfoldersOnly and "Deny" selects _optThisFolderOnly,
                ' following the mapping the saved ACE type uses.
                _optSubfoldersOnly.Checked = True
            ElseIf strType = "Deny" Then
                _optThisFolderOnly.Checked = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "InitializeSelectedAceType")
        End Try
    End Sub

    Public Sub InitializePermissionSelection(ByVal ReportName As String)
        Dim lPermList As New List(Of String)
        Dim strPerm As String
        Try
            ' The list is filled through a ByRef argument. Each saved permission is then marked in
            ' FolderTreeView in turn.
            GetSelectedPermissionsforGrant(ReportName, lPermList)
            For Each strPerm In lPermList
                ' An exception from one permission ends the loop, so permissions after it in the
                ' list stay unmarked.
                SelectPermissions(FolderTreeView, strPerm)
            Next strPerm
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "InitializePermissionSelection")
        End Try
    End Sub

#End Region

End Class
End Namespace
