' Restores a saved search into the wizard's controls by reading its stored settings back from the
' report database. LoadExistingSearch is the entry point: it fetches report details through
' DomainTreeHelpers, sets radio buttons and check boxes, loads the selected accounts and the
' report-level options, and then applies the saved ACE types and permissions to the tree views.
' Each database read chooses its table name and its open and close helpers from
' ADConnectionManager.BackEndDatabase, either Access (MDB) or SQL, and must take the same branch
' to close as it did to open. CollectCheckedPermissions works in the other direction, gathering
' checked tree nodes into BasicPermissions and AdvancedPermissions.
Imports NTFSManagerCommon
Imports ReportScheduling
Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits Form


    ''' <summary>
    ''' Recursively walks a node and its descendants and files each checked node by the first letter
    ''' of its Text, not its Tag: "b" goes to BasicPermissions and "a" goes to AdvancedPermissions,
    ''' case-insensitively. Other checked nodes only set the flag. The Contains checks keep both
    ''' lists free of duplicates, which matters because a checked child is added both by its own
    ''' recursive call and by the parent's loop. out_blnAnyOneChecked is only ever set to True, so
    ''' the caller must initialise it.
    ''' </summary>
    Private Sub CollectCheckedPermissions(ByVal e As TreeNode, ByRef out_blnAnyOneChecked As Boolean)
        If e.Checked = True Then
            out_blnAnyOneChecked = True
            If e.Text.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                If BasicPermissions.Contains(e.Text) = False Then
                    BasicPermissions.Add(e.Text)
                End If
            ElseIf e.Text.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                If AdvancedPermissions.Contains(e.Text) = False Then
                    AdvancedPermissions.Add(e.Text)
                End If
            End If
        End If

        For Each tn As TreeNode In e.Nodes
            CollectCheckedPermissions(tn, out_blnAnyOneChecked)
            ' The flag is ByRef and never reset, so it stays True once any earlier node in this
            ' walk was checked; the child's own checked state decides whether it is added.
            If out_blnAnyOneChecked AndAlso tn.Checked Then
                If tn.Text.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                    If BasicPermissions.Contains(tn.Text) = False Then
                        BasicPermissions.Add(tn.Text)
                    End If
                ElseIf tn.Text.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                    If AdvancedPermissions.Contains(tn.Text) = False Then
                        AdvancedPermissions.Add(tn.Text)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the list view with the accounts saved for a report, one item per row. Each item uses
    ''' the lower-cased account name as its key, the name as its text, and the row's ServerName as
    ''' its Tag. For MDB this method creates the connection and reads tblAccountsList. For SQL,
    ''' OpenDBConnectionEx supplies the connection and the table is PowerSearchtblAccountsList.
    ''' </summary>
    Private Sub LoadSelectedAccounts(ByRef list As ListView, ByRef strReportName As String, ByRef DatabaseName As String)

        Dim blnResult As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnGotRecord As Boolean = False
        blnResult = False
        ' Clearing happens before any connection attempt, so if the database cannot be opened the
        ' list is left empty.
        list.Items.Clear()

        ' If BackEndDatabase matches neither option, blnResult stays False and nothing is read.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            blnResult = mGlob.OpenConnection(objConnection, DatabaseName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnResult = mGlob.OpenDBConnectionEx(objConnection, DatabaseName)
        End If

        If blnResult Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRecordset = CreateObject("ADODB.Recordset")
                ' The report name is wrapped by mGlob.Quotes and then concatenated directly into
                ' the WHERE clause.
                blnGotRecord = mGlob.OpenRecordSet(objRecordset, "Select * from [tblAccountsList] where [TaskName] = " + mGlob.Quotes(strReportName), objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnGotRecord = mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [PowerSearchtblAccountsList] where [TaskName] = " + mGlob.Quotes(strReportName))
            End If

            If blnGotRecord = True Then
                Do While objRecordset.EOF = False
                    ' ServerName is stored in Tag rather than in a subitem, so it is not shown in
                    ' the list view.
                    list.Items.Add(LCase(objRecordset("Account Name").Value), objRecordset("Account Name").Value, "").Tag = objRecordset("ServerName").Value
                    objRecordset.MoveNext()
                Loop
                ' The recordset must be closed by the helper that matches the back end that opened
                ' it.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRecordset, True)
                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If

            ' The connection is closed whether or not the query returned any rows.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objConnection)
            Else
                mGlob.CloseDBConnectionEx(objConnection)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Maps each stored ACE type name for the report onto one check box: "Allow" checks
    ''' _chkSearchSubfolders, "Deny" checks _chkIncludeHidden, "Allow(Inherited)" checks
    ''' _chkMatchCase and "Deny(Inherited)" checks _chkMatchWholeWord. Matching is exact and
    ''' case-sensitive, and unknown names are ignored. Boxes are only ever set, never cleared. Any
    ''' exception is logged and swallowed.
    ''' </summary>
    Public Sub InitializeSelectedAceType(ByVal ReportName As String)
        Dim objSelectedAceTypeList As List(Of String) = New List(Of String)
        Try
            DomainTreeHelpers.GetSelectedAceList(ReportName, objSelectedAceTypeList)

            For Each SelectedAce As String In objSelectedAceTypeList
                Select Case SelectedAce
                    Case "Allow"
                        _chkSearchSubfolders.Checked = True
                    Case "Deny"
                        _chkIncludeHidden.Checked = True
                    Case "Allow(Inherited)"
                        _chkMatchCase.Checked = True
                    Case "Deny(Inherited)"
                        _chkMatchWholeWord.Checked = True
                End Select
            Next
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "InitializeSelectedAceType")
        End Try
    End Sub

    ''' <summary>
    ''' Loads three permission lists saved for the report and checks the matching tree nodes. Common
    ''' permissions are looked up in _treeSearchScope with tags starting "F1", basic ones in the
    ''' same tree with tags starting "b", and advanced ones in _treeAccounts with tags starting "a".
    ''' </summary>
    Public Sub InitializePermissionSelection(ByVal ReportName As String)
        Dim objSelectedAdvancedPermissionList As List(Of String)
        Dim objSelectedBasicPermissionList As List(Of String) = New List(Of String)
        objSelectedAdvancedPermissionList = New List(Of String)
        Dim objSelectedSpecialPermissionList As List(Of String) = New List(Of String)
        Try
            DomainTreeHelpers.GetSelectedCommonPermissions(ReportName, objSelectedSpecialPermissionList)
            DomainTreeHelpers.GetSelectedBasicPermissions(ReportName, objSelectedBasicPermissionList)
            DomainTreeHelpers.GetSelectedAdvancedPermissions(ReportName, objSelectedAdvancedPermissionList)

            For Each SelectedAce As String In objSelectedSpecialPermissionList
                Call SelectPermissions(_treeSearchScope, SelectedAce, "F1")
            Next
            For Each SelectedAce As String In objSelectedBasicPermissionList
                Call SelectPermissions(_treeSearchScope, SelectedAce, "b")
            Next
            For Each SelectedAce As String In objSelectedAdvancedPermissionList
                Call SelectPermissions(_treeAccounts, SelectedAce, "a")
            Next
            ' These assignments run after LoadExistingSearch has already set the same radio
            ' buttons from ReportByDaysValue, so a non-empty list overrides that choice. When both
            ' lists have entries, _rbAllFolders is assigned last.
            If objSelectedBasicPermissionList.Count > 0 Then
                _rbSelectedFolders.Checked = True
            End If
            If objSelectedAdvancedPermissionList.Count > 0 Then
                _rbAllFolders.Checked = True
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "InitializePermissionSelection")
        End Try
    End Sub

    ''' <summary>
    ''' Scans only the top-level nodes. A case-insensitive text match is checked only when its Tag
    ''' starts with itemTag, and that comparison is case-sensitive. A top-level node whose text does
    ''' not match is searched recursively through SelectSubNodePermissions. A matched node with no
    ''' Tag throws at StartsWith, and the Catch logs the error and ends the scan.
    ''' </summary>
    Public Sub SelectPermissions(ByRef trvItems As TreeView, ByVal ItemToSelect As String, ByVal itemTag As String)
        Try
            For Each trn As TreeNode In trvItems.Nodes
                If String.Equals(trn.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) = True Then
                    Dim strTag As String = trn.Tag
                    If strTag.StartsWith(itemTag) Then
                        trn.Checked = True
                    End If
                    ' The scan stops at the first top-level text match even if its tag did not
                    ' match, so later top-level nodes and their subtrees are not searched.
                    Exit For
                Else
                    SelectSubNodePermissions(trn, ItemToSelect, itemTag)
                End If
            Next
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SelectPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' The first block does something only for a node that is already checked and matches, and then
    ''' it returns early without visiting children. Otherwise each child is tested: a child whose
    ''' text and tag both match is checked and the loop ends. Every other child is searched
    ''' recursively, including a text match with the wrong tag. Nothing is ever unchecked.
    ''' </summary>
    Public Sub SelectSubNodePermissions(ByRef SubNode As TreeNode, ByVal ItemToSelect As String, ByVal ItemTag As String)
        Try
            If SubNode.Checked = True Then
                If String.Equals(SubNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) = True Then
                    Dim strTag As String = SubNode.Tag
                    If strTag.StartsWith(ItemTag) Then
                        SubNode.Checked = True
                        Exit Sub
                    End If
                End If
            End If
            If SubNode.Nodes.Count > 0 Then
                For Each trn As TreeNode In SubNode.Nodes
                    If String.Equals(trn.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) = True Then
                        Dim strTag As String = trn.Tag
                        If strTag.StartsWith(ItemTag) Then
                            trn.Checked = True
                            Exit For
                        End If
                    End If
                    ' This point is reached only for children that did not both match and get
                    ' checked, because a full match leaves the loop first.
                    SelectSubNodePermissions(trn, ItemToSelect, ItemTag)
                Next
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SelectSubNodePermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Entry point for reopening a saved search. The order matters: report details and radio
    ''' buttons come first, then accounts, report-level options, folders, button states, ACE types,
    ''' permissions and finally report info. Later steps can overwrite controls set by earlier ones,
    ''' as InitializePermissionSelection does with the folder radio buttons.
    ''' </summary>
    Public Sub LoadExistingSearch(ByVal strReportName As String)
        Dim SearchEveryone As Boolean
        Dim IsFilesSelectionEnabled As Boolean
        Dim IsHideIdenticalPermissionEnabled As Boolean
        Dim IsExactPermissionSelectionEnabled As Boolean

        IsHideIdenticalPermissionEnabled = False
        SearchEveryone = False
        IsFilesSelectionEnabled = False
        IsExactPermissionSelectionEnabled = False

        Dim Description As String = String.Empty
        Dim ShareName As String = String.Empty
        Dim DateValue As Integer = 0

        Dim ReportByLastModifyDate As String = String.Empty
        Dim ReportByDaysValue As String = String.Empty

        Try
            DomainTreeHelpers.GetReportDetails(strReportName, SearchEveryone, DateValue, ShareName, Description, IsUser, IsLocalGroup, IsGlobalGroup, ReportByLastModifyDate, ReportByDaysValue)

            ' DateValue 0, 1 and 2 select _rbShowDifferences, _rbShowAll and _rbIncludeNone. Any
            ' other value leaves all three unchanged.
            If DateValue = 0 Then
                _rbShowDifferences.Checked = True
            ElseIf DateValue = 1 Then
                _rbShowAll.Checked = True
            ElseIf DateValue = 2 Then
                _rbIncludeNone.Checked = True
            End If

            ' Only an exact "Y" selects _rbSelectedFolders. An empty string, "y" or anything else
            ' selects _rbAllFolders.
            If ReportByDaysValue = "Y" Then
                _rbSelectedFolders.Checked = True
            Else
                _rbAllFolders.Checked = True
            End If

            ' Accounts are loaded only when the search is not for everyone. Otherwise
            ' lvwSelectedAccounts and SelectedUserEnumMode keep whatever they held.
            If SearchEveryone = False Then
                SelectedUserEnumMode.Clear()
                SelectedUserEnumMode = GetPrincipalSelectionInputs(strReportName)
                ' IIf evaluates both DbName and SingleSQLDbName whatever the back end, then passes
                ' the MDB path or the SQL database name that matches it.
                Call LoadSelectedAccounts(lvwSelectedAccounts, strReportName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Power Search"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search")))

            End If
            chkHideIdenticalPermissions.CheckState = CheckState.Checked
            ' All three option flags start False. If no options row exists for the report, they
            ' stay False and the check boxes below are cleared.
            GetSearchPermReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Power Search"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search")), strReportName, IsHideIdenticalPermissionEnabled, IsFilesSelectionEnabled, IsExactPermissionSelectionEnabled)

            chkHideIdenticalPermissions.Checked = IsHideIdenticalPermissionEnabled
            _chkIncludeSubfolders.Checked = IsFilesSelectionEnabled
            _chkIncludeSystem.Checked = IsExactPermissionSelectionEnabled

            ' The collection is created only once, so LoadSharedFolders always receives an
            ' existing collection.
            If _collectedFolders Is Nothing Then
                _collectedFolders = New Collection
            End If
            ' Host shares are reloaded from the Enumerator database only when IsReportStale
            ' reports the "Reports-Enumeration-Shares" data as stale for this report.
            If IsReportStale(strReportName, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                LoadHostSharesFromDatabase(strReportName)
            End If

            ' _foldersLoaded ensures LoadSharedFolders fills lvwFolders only once per form
            ' instance, even if a search is loaded again.
            If _foldersLoaded = False Then
                Call LoadSharedFolders(lvwFolders, strReportName, _collectedFolders)
                _foldersLoaded = True
            End If

            UpdateButtonStates()
            InitializeSelectedAceType(strReportName)
            InitializePermissionSelection(strReportName)
            IntializeReportInfo(strReportName, Description)

            ' Or evaluates both sides, unlike OrElse, so IsAnySharedFolderSelectedInListview
            ' always runs. Cancel is enabled whenever the folder list has at least one item.
            If lvwFolders.Items.Count > 0 Or DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders) Then
                cmdCancel.Enabled = True
            Else
                cmdCancel.Enabled = False
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "LoadExistingSearch")
        End Try
    End Sub


    ''' <summary>
    ''' Reads the user and group enumeration profile for the report and returns it as a single-entry
    ''' dictionary mapping mode to name. For example, if the profile call leaves both values
    ''' unchanged, the result is {0: ""}. If LoadHostProfileForEnum throws, the error is logged and
    ''' an empty dictionary is returned.
    ''' </summary>
    Public Function GetPrincipalSelectionInputs(ByVal strReportName As String) As Dictionary(Of Integer, String)

        Dim out_lngUserEnumMode As Integer
        Dim out_lngUserEnumName As String
        Dim Group As New Dictionary(Of Integer, String)
        out_lngUserEnumMode = 0
        out_lngUserEnumName = String.Empty

        Try
            Call LoadHostProfileForEnum(out_lngUserEnumMode, strReportName, "Reports-Enumeration-UserGroups", out_lngUserEnumName)
            Group.Add((out_lngUserEnumMode), out_lngUserEnumName)
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "GetPrincipalSelectionInputs")
        End Try
        GetPrincipalSelectionInputs = Group
    End Function
    ''' <summary>
    ''' Reads the report's row from the report-level options table and converts each column into a
    ''' Boolean. Only blnHideIdenticalPermissions is reset here; when no row exists, the other two
    ''' keep the values the caller passed in. On Error sends any runtime error to the label, and
    ''' normal flow also falls through to it, so the cleanup block runs in both cases.
    ''' </summary>
    Public Sub GetSearchPermReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef blnIncludeFiles As Boolean, ByRef blnExactpermissions As Boolean)
        On Error GoTo Err_GetPermReportLevelOptions
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim objsqlCmd As SqlClient.SqlCommand = Nothing
        Dim sqlCon As New SqlClient.SqlConnection
        blnHideIdenticalPermissions = False
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            objRecordset = CreateObject("ADODB.Recordset")
            If mGlob.OpenConnection(objConnection, strDBFullPath) = True Then
                If mGlob.OpenRecordSet(objRecordset, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [TaskName] = " + mGlob.Quotes(strReportID), objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly) = True Then
                    ' Only the first matching row is read. Further rows for the same TaskName are
                    ' ignored.
                    If Not objRecordset.EOF Then
                        ' The comparison is exact: "Y" gives True, while "y", "N" or an empty
                        ' value give False.
                        blnHideIdenticalPermissions = IIf(objRecordset("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(objRecordset("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(objRecordset("Show Exact Permissions").Value = "Y", True, False)
                    End If
                    mGlob.CloseRecordset(objRecordset, True)
                End If
                mGlob.CloseConnection(objConnection)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If mGlob.OpenDBConnectionEx(objConnection, strDBFullPath) Then
                If mGlob.OpenRecordsetEx(objConnection, objRecordset, "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] WHERE [TaskName] = " + mGlob.Quotes(strReportID)) Then
                    If Not objRecordset.EOF Then
                        blnHideIdenticalPermissions = IIf(objRecordset("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(objRecordset("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(objRecordset("Show Exact Permissions").Value = "Y", True, False)
                    End If
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
                mGlob.CloseDBConnectionEx(objConnection)
            End If
        End If
' After a normal run the helpers have already closed the MDB objects. Checking State before each
' Close means only objects that are still open, for example after an error part-way through, get
' closed here.
Err_GetPermReportLevelOptions:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If Not objRecordset Is Nothing Then
                If objRecordset.State Then
                    objRecordset.Close()
                End If
            End If
            If Not objConnection Is Nothing Then
                If objConnection.State Then
                    objConnection.Close()
                End If
            End If
            objConnection = Nothing
            objRecordset = Nothing
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                mGlob.CloseRecordsetEx(objRecordset)
                mGlob.CloseDBConnectionEx(sqlCon)
                objsqlCmd = Nothing
            End If
        End If
    End Sub

End Class
End Namespace
