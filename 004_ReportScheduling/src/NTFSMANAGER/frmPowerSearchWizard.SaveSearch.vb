' Saves the power-search wizard's settings to the MDB or SQL back end under one task name.
' SaveSearch resolves the name and writes the parts in a fixed order: accounts and enumeration
' hosts, shared folders, report-level options, ACE types and permissions, report details, and then
' the selected domain controllers and workstations. After that it renames stored entries from
' _lastDomainName to the task name. SaveSharedFolders clears the task's rows in
' tblSharedFoldersList and rewrites one row per folder list item, using stored folder options
' where they exist. Both methods choose every database call by
' ADConnectionManager.BackEndDatabase, so the two branches must be kept in step.
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits Form

    ''' <summary>
    ''' Writes every part of the search under one task name and, unless blnProceedDataCollection is
    ''' True, prepares the folder permissions report. strSearchReportName is ByRef and receives the
    ''' name actually used. Errors are logged, not rethrown; IsDialogCancelled is set then, so a
    ''' caller that closes the form next does not take a failed save as a finished one.
    ''' </summary>
    Public Sub SaveSearch(ByVal blnProceedDataCollection As Boolean, Optional ByRef strSearchReportName As String = Nothing)

        Try
            Dim intReportNumber As Short
            Dim strProfileName As String = String.Empty
            Dim strSearchFilter As String = String.Empty
            Dim strAllAccounts As String = String.Empty
            Dim strFilterProfile As String = String.Empty
            Dim intDisplayOption As Integer = 0
            Dim intDomain As Integer
            Dim intComputer As Integer
            Dim intResponse As Short
            Dim enmEnumType As NTFSManagerCommon.ScanProfileTypeEnum

            'Save search
            If intReportNumber > 200 And intReportNumber < 300 Then
                If cmdOK.Text = "&Generate" And cmdOK.Enabled = True Then
                    If _showParentPermissionWarning Then

                        If chkHideIdenticalPermissions.CheckState = CheckState.Unchecked Then
                            intResponse = MsgBox("You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." & vbCrLf & vbCrLf & "Do you wish to proceed?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "NTFS Security Manager")
                            If intResponse = vbNo Then
                                Exit Sub
                            End If
                            _showParentPermissionWarning = False

                        End If

                    End If
                End If

            End If

            Call mGlob.LockWindowUpdate(Me.Handle.ToInt32())

            Call mGlob.LockWindowUpdate(0)

            'Save search

            intReportNumber = 255
            ' intReportNumber is 255 at this point, so both the range check and the >220 check
            ' pass and the save branch runs.
            If intReportNumber > 200 And intReportNumber < 300 Then
                If intReportNumber > 220 Then

                    'In NTFS SM 4.1 Version Search name becomes optional
                    strProfileName = strSearchReportName
                    ' An empty or missing name falls back to the placeholder, so every row below
                    ' is written under a non-empty task name.
                    If String.IsNullOrEmpty(strProfileName) Then
                        strProfileName = "<New search(unsaved)>"
                    End If
                    strSearchFilter = _txtSearchFilter.Text.Trim()

                    ' Keys select the enumeration mode. Key 1 holds a scan profile type, key 2 a
                    ' domain for account enumeration, and key 0 a domain whose servers are stored.
                    ' Other keys are ignored.
                    If SelectedUserEnumMode.Keys.Count > 0 Then
                        Dim k As Integer
                        For Each k In SelectedUserEnumMode.Keys
                            If k = 2 Or k = 1 Then
                                If k = 1 Then

                                    Dim strProfileType As String
                                    strProfileType = String.Empty
                                    SelectedUserEnumMode.TryGetValue(k, strProfileType)

                                    ' Exit Sub here returns inside the Try, so _isDirty stays set
                                    ' and strSearchReportName is not updated. Rows already written
                                    ' for earlier keys remain.
                                    If Not (DomainTreeHelpers.GetScanProfileType(strProfileType, enmEnumType)) Then
                                        MsgBox("Unable to retrive profile type for " + mGlob.Quotes(strProfileType) + ". The profile cannot be applied.", vbExclamation, "NTFS Security Manager")
                                        Exit Sub
                                    End If

                                    Dim lstDomain As New List(Of String)

                                    Dim strAllComputers As Object = Nothing
                                    Dim strAllDomains As Object = Nothing
                                    Dim strADAllComputers As Object = Nothing
                                    Dim strAllADDomains As Object = Nothing

                                    ' The domain and computer lists come back as late-bound Object
                                    ' arrays, which is why they are read with UBound and indexed
                                    ' directly.
                                    If DomainTreeHelpers.GetDomainListForScanProfile(strProfileType, strAllDomains, strADAllComputers) Then

                                        If Not (IsNothing(strAllDomains)) Then
                                            For intDomain = 0 To UBound(strAllDomains)

                                                If DomainTreeHelpers.GetComputerListForScanProfile(strProfileType, strAllDomains(intDomain), strAllComputers, strAllADDomains) Then
                                                    If Not (IsNothing(strAllComputers)) Then
                                                        For intComputer = 0 To UBound(strAllComputers)
                                                            ' Each entry is "D", the domain, a backslash and the
                                                            ' computer, e.g. domain CORP and computer FS1 give
                                                            ' "DCORP\FS1". Contains keeps a computer listed
                                                            ' under the same domain from being added twice.
                                                            If lstDomain.Contains(("D" & strAllDomains(intDomain) & "\") & strAllComputers(intComputer)) = False Then
                                                                lstDomain.Add(("D" & strAllDomains(intDomain) & "\") & strAllComputers(intComputer))
                                                            End If
                                                        Next
                                                    End If

                                                End If
                                            Next
                                        End If

                                    End If

                                    If lstDomain.Count > 0 Then
                                        AddHostsForPermissionsReportsInDB("Reports-Enumeration-UserGroups", lstDomain, strProfileName, 1, strProfileType)
                                    End If
                                End If

                                If k = 2 Then

                                    Dim strDomain As String = String.Empty
                                    SelectedUserEnumMode.TryGetValue(k, strDomain)
                                    AddAccountProfileToDBUserEnumeration(strProfileName, "Reports-Enumeration-UserGroups", strDomain)

                                End If

                                ' This accounts-list save sits outside the k = 1 and k = 2 checks.
                                ' When both keys are present, it therefore runs once for each of
                                ' them.
                                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    Me.SaveAccountsListForScanProfileSearch(lvwSelectedAccounts, strProfileName, REPORT_ID, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
                                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                    Me.SaveAccountsListForScanProfileSQLSearch(lvwSelectedAccounts, strProfileName, REPORT_ID, "NTFSSecurityManager-" & My.Computer.Name)
                                End If

                            Else
                                ' Unlike keys 1 and 2, the domain is passed to the accounts-list
                                ' save here, and ValidateProfileAndStoreServers runs after the
                                ' servers are added.
                                If k = 0 Then
                                    Dim strDomain As String = String.Empty
                                    SelectedUserEnumMode.TryGetValue(k, strDomain)
                                    AddServersForPermissionsReportsInDB(strDomain, "Reports-Enumeration-UserGroups", strProfileName, 0, "")
                                    ValidateProfileAndStoreServers(strProfileName)
                                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                        Me.SaveAccountsListForSearch(lvwSelectedAccounts, strProfileName, REPORT_ID, strDomain, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
                                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                        Me.SaveAccountsListSQLSearch(lvwSelectedAccounts, strProfileName, REPORT_ID, strDomain, "NTFSSecurityManager-" & My.Computer.Name)
                                    End If
                                End If

                            End If

                        Next

                    Else
                        ' With no enumeration mode selected, the accounts are still saved, with an
                        ' empty domain.
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            Me.SaveAccountsListForSearch(lvwSelectedAccounts, strProfileName, REPORT_ID, "", StartupHelpers.GObj_DataHandler.DbName("Power Search"))
                        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            Me.SaveAccountsListSQLSearch(lvwSelectedAccounts, strProfileName, REPORT_ID, "", "NTFSSecurityManager-" & My.Computer.Name)
                        End If
                    End If

                    ' VB's IIf evaluates both arguments, so DbName and SingleSQLDbName are both
                    ' called whichever back end is active. Only the matching result is passed.
                    Call SaveSharedFolders(lvwFolders, REPORT_ID, strProfileName, _collectedFolders, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Power Search"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search")), StartupHelpers.GObj_DataHandler.GetTableResName("Power Search"))
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call SaveFolderPermBuiltinReportLevelOptionsForSearch(strProfileName, StartupHelpers.GObj_DataHandler.DbName("Power Search"), REPORT_ID, chkHideIdenticalPermissions.CheckState = CheckState.Checked, _chkIncludeSubfolders.CheckState = CheckState.Checked, _chkIncludeSystem.CheckState = CheckState.Checked)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        Call SaveFolderPermBuiltinReportLevelOptionsSQLForSearch(strProfileName, "NTFSSecurityManager-" & My.Computer.Name, REPORT_ID, chkHideIdenticalPermissions.CheckState = CheckState.Checked, _chkIncludeSubfolders.CheckState = CheckState.Checked, _chkIncludeSystem.CheckState = CheckState.Checked)
                    End If

                    ' CollectSelectedPermissions is called between the ACE-type save and the three
                    ' permission-level saves. Keep this order when adding steps.
                    Call SaveSelectedAceTypes(strProfileName, GetSelectedAceType())
                    Call CollectSelectedPermissions()
                    Call SaveSelectedCommonPermissions(strProfileName)
                    Call SaveSelectedBasicPermissions(strProfileName)
                    Call SaveSelectedAdvancedPermissions(strProfileName)

                    ' "N" means specific accounts were chosen; "Y" (an empty selection) means all
                    ' accounts.
                    If lvwSelectedAccounts.Items.Count > 0 Then
                        strAllAccounts = "N"
                    Else
                        strAllAccounts = "Y"
                    End If

                    ' The combo's placeholder text counts as no filter profile, which leaves
                    ' strFilterProfile empty.
                    If _cboFilter.Text <> "--Select a Profile--" Then
                        strFilterProfile = _cboFilter.Text
                    End If

                    ' Display options are encoded as 0 for differences, 1 for all and 2 for none.
                    ' If no radio button is checked, the initial 0 is kept.
                    If _rbShowDifferences.Checked Then
                        intDisplayOption = 0
                    ElseIf _rbShowAll.Checked Then
                        intDisplayOption = 1
                    ElseIf _rbIncludeNone.Checked Then
                        intDisplayOption = 2
                    End If

                    ' The last argument records whether only the selected folders are scanned, as
                    ' "Y" or "N".
                    Call SaveReportDetails(strProfileName, strSearchFilter, strAllAccounts, intDisplayOption, strFilterProfile, IsUser, IsLocalGroup, IsGlobalGroup, "DACL", IIf(_rbSelectedFolders.Checked, "Y", "N"))

                    Dim strDCName As String
                    ' Domain-controller entries are saved with empty workstation fields, and the
                    ' workstation loop below does the reverse. Both use the same DCOption.
                    For Each strDCName In SelectedDC.Keys
                        Dim strDCValue As String
                        strDCValue = String.Empty
                        SelectedDC.TryGetValue(strDCName, strDCValue)
                        Call DomainTreeHelpers.SaveSelectedServerForAccountEnumeration(strProfileName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Power Search"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search")), StartupHelpers.GObj_DataHandler.GetTableResName("Power Search"), strDCName, strDCValue, DCOption, "", "")

                    Next

                    Dim k1 As String

                    For Each k1 In SelectedWk.Keys
                        Dim strWkValue As String = String.Empty
                        SelectedWk.TryGetValue(k1, strWkValue)
                        Call DomainTreeHelpers.SaveSelectedServerForAccountEnumeration(strProfileName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Power Search"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search")), StartupHelpers.GObj_DataHandler.GetTableResName("Power Search"), "", "", DCOption, k1, strWkValue)

                    Next

                    ' The two replace calls take _lastDomainName and the final profile name, so
                    ' they must follow every write made under that name above.
                    Call ReplaceTaskNameOnServers(_lastDomainName, strProfileName)
                    Call ReplaceTaskNameInReportSettings(_lastDomainName, strProfileName)
                    ' The ByRef name is set only on this successful path, and only after all
                    ' writes, so it may differ from the caller's input when the placeholder was
                    ' used.
                    strSearchReportName = strProfileName

                    If blnProceedDataCollection = False Then
                        Call PrepareFolderPermissionsReport(REPORT_ID, lvwFolders, _treeAccounts, strProfileName)
                    End If

                End If


                ' The dirty flag is cleared only when the whole sequence reaches this point
                ' without an exception.
                _isDirty = False

                Exit Sub


            End If


        Catch ex As Exception
            ' Inside a Catch, Err.Number and Err.Description reflect the caught exception, so the
            ' log records that failure.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveSearch")
            _builtinReportSelection.IsDialogCancelled = True
        End Try

    End Sub

    ''' <summary>
    ''' Nearly all parameters are ByRef, but the method only reads them; none is assigned back to
    ''' the caller.
    ''' </summary>
    Private Sub SaveSharedFolders(ByRef lvwFol As ListView, ByRef strRepID As String, ByRef strProfileName As String, ByRef colTemp As Collection, ByRef strDBName As String, ByVal strTableRes As String)

        ' With On Error Resume Next, any failing statement is skipped and execution continues. A
        ' missing collection key or a bad Mid call therefore does not stop the loop, and the
        ' variable involved keeps its previous value.
        On Error Resume Next
        Dim i As Int16
        Dim objCon As Object = Nothing
        Dim objRST As Object = Nothing
        Dim blnOpenConnection As Boolean
        Dim strSubFoldersFlag As Boolean = False
        Dim strTrusteeDomain As String = String.Empty
        Dim blnOpenRecordSet As Boolean
        Dim strFolderPath As String = String.Empty
        Dim strComputerName As String = String.Empty
        Dim objFolderOptions As SharedFolderOptions
        Dim strSubFolderLevel As Short = 0

        blnOpenConnection = False
        blnOpenRecordSet = False

        ' A missing or empty list returns before the delete below, so rows already stored for this
        ' task stay as they were.
        If lvwFol Is Nothing Then Exit Sub
        If lvwFol.Items.Count = 0 Then Exit Sub

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objCon = CreateObject("ADODB.Connection")
            ' Existing rows for this task name are deleted first, so a save replaces the folder
            ' list instead of appending to it. SQL table names carry the strTableRes prefix.
            Call mGlob.Zap("tblSharedFoldersList", strDBName, "[TaskName] = " & mGlob.Quotes(strProfileName))
            blnOpenConnection = mGlob.OpenConnection(objCon, strDBName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Call mGlob.ZapSQLTable("[" & strTableRes & "tblSharedFoldersList" & "]", strDBName, "[TaskName] = " & mGlob.Quotes(strProfileName))
            blnOpenConnection = mGlob.OpenDBConnectionEx(objCon, strDBName)
        End If

        If blnOpenConnection = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRST = CreateObject("ADODB.Recordset")
                ' The "1=2" condition returns no rows. The recordset is opened only to supply the
                ' table's columns for AddNew.
                blnOpenRecordSet = mGlob.OpenRecordSet(objRST, "Select * from [tblSharedFoldersList] where 1=2", objCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnOpenRecordSet = mGlob.OpenRecordsetEx(objCon, objRST, "Select * from [" & strTableRes & "tblSharedFoldersList] where 1=2")
            End If

            If blnOpenRecordSet = True Then

                For i = 0 To lvwFol.Items.Count - 1
                    strFolderPath = lvwFol.Items(i).Text
                    ' For "\\SRV01\share", InStr(3, ..., "\") finds 8, so Mid(path, 3, 5) gives
                    ' "SRV01". A path without a backslash after position 3 makes the length
                    ' negative; Mid then fails and the previous computer name is kept.
                    strComputerName = Mid(strFolderPath, 3, InStr(3, strFolderPath, "\") - 3)
                    ' The item's ImageKey is stored as the row's DomainName.
                    strTrusteeDomain = lvwFol.Items(i).ImageKey
                    ' Clearing the variable first matters: if the lookup by lower-cased path fails
                    ' under Resume Next, the variable stays Nothing instead of holding the
                    ' previous folder's options, and the list view fallback is used.
                    objFolderOptions = Nothing
                    objFolderOptions = colTemp(LCase(strFolderPath))
                    If Not objFolderOptions Is Nothing Then
                        strSubFoldersFlag = objFolderOptions.IncludeSubFolders
                        strSubFolderLevel = objFolderOptions.SubFolderLevel
                    Else
                        ' The fallback reads sub-item 1 as the Boolean include flag and sub-item 2
                        ' as the level, where "All" maps to 0. The flag and level are declared
                        ' outside the loop, so with two or fewer sub-items a row inherits the
                        ' previous row's values.
                        If lvwFol.Items(i).SubItems.Count > 2 Then strSubFoldersFlag = lvwFol.Items(i).SubItems(1).Text
                        If lvwFol.Items(i).SubItems.Count > 2 Then
                            If lvwFol.Items(i).SubItems(2).Text = "All" Then
                                strSubFolderLevel = 0
                            Else
                                strSubFolderLevel = lvwFol.Items(i).SubItems(2).Text
                            End If
                        End If
                    End If

                    ' Each list item becomes one new row, and Update commits it before the next
                    ' item is read.
                    objRST.AddNew()
                    objRST("TaskName").Value = strProfileName
                    objRST("ReportID").Value = strRepID
                    objRST("ServerName").Value = strComputerName
                    objRST("Folder Path").Value = strFolderPath
                    objRST("Folder Level").Value = strSubFolderLevel
                    objRST("Include subFolders").Value = strSubFoldersFlag
                    objRST("DomainName").Value = strTrusteeDomain

                    objRST.Update()
                Next

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseRecordset(objRST, True)
                Else
                    Call mGlob.CloseRecordsetEx(objRST)
                End If

            End If

            ' The connection is closed even when the recordset failed to open, because this step
            ' sits outside the blnOpenRecordSet check.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call mGlob.CloseConnection(objCon)
            Else
                Call mGlob.CloseDBConnectionEx(objCon)
            End If
        End If

    End Sub

End Class

End Namespace
