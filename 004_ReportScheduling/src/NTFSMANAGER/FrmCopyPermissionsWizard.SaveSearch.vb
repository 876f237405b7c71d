' Saves the copy-permissions wizard's current selections under a task name in the "Permission
' Manager" database. At each step it picks between an Access (MDB) file and a SQL Server backend.
' SaveSearch is the entry point: it settles the task name, then calls save helpers for the source
' and target folders, checked shares, accounts and list views, the apply rules, the report details
' and the chosen domain controllers and workstations, and last may prepare a report.
' SaveSelectedApplyRules and AddHostsToReportDatabase share one pattern: delete the task's old
' rows, open a connection, open an empty recordset, add rows, then close the recordset before the
' connection. Each method catches its own exceptions and passes them to WriteToLog, so a failed
' step is logged and later steps still run.
Imports NTFSManagerCommon
Imports ReportScheduling
Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.Analyser
Namespace NTFSMANAGER
Partial Public Class FrmCopyPermissionsWizard
    Inherits Form

    ''' <summary>
    ''' Procedure to save the Selected ApplyRules
    ''' </summary>
    Private Sub SaveSelectedApplyRules(ByVal strTaskName As String, ByRef blnResetAll As Boolean, ByRef blnRemoveExplicit As Boolean, ByRef blnResetExisting As Boolean, ByRef blnModifyExisting As Boolean, _
                                       ByRef blnAllowInheritance As Boolean, ByRef blnCopyInheritance As Boolean, ByRef blnRemoveInheritance As Boolean, ByRef blnSelectAll As Boolean, _
                                       ByRef blnSelectExplicitOnly As Boolean, ByRef blnSelectInheritOnly As Boolean, ByRef blnIncludeDescendants As Boolean)
        ' Late-bound ADO objects. The recordset and connection are reached only through the mGlob
        ' helpers and dynamic calls such as AddNew and Update.
        Dim rs, Cn As Object
        Dim rc, Connect As Boolean
        rs = Nothing : Cn = Nothing
        Connect = False : rc = False
        Dim strRESetAll As String = String.Empty
        Dim strRERem As String = String.Empty
        Dim strREDel As String = String.Empty
        Dim strREMod As String = String.Empty
        Dim strREAllInh As String = String.Empty
        Dim strRECopyInh As String = String.Empty
        Dim strRERemInh As String = String.Empty
        Dim strREIncDesc As String = String.Empty
        Dim strReSelAll As String = String.Empty
        Dim strReSelExpl As String = String.Empty
        Dim strReSelInh As String = String.Empty
        Try

            ' The task's old rules row is deleted before the connection is opened, so each task
            ' keeps at most one row. If the connection then fails, the task is left with no rules
            ' row at all.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.Zap("tblCopySelectedApplyRules", StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(strTaskName))
                ' Only the MDB path creates the connection object here. On the SQL path Cn is
                ' still Nothing when it is passed to OpenDBConnectionEx.
                Cn = CreateObject("ADODB.Connection")
                rc = mGlob.OpenConnection(Cn, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            Else
                mGlob.ZapSQLTable("[PermissionManagertblCopySelectedApplyRules]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(strTaskName))
                rc = mGlob.OpenDBConnectionEx(Cn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If rc Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then 'Backend Database Access
                    rs = CreateObject("ADODB.Recordset")
                    ' "where 1=2" matches no rows. The recordset comes back empty and serves only
                    ' as the table's column layout for AddNew. The optimistic lock is what lets it
                    ' be updated.
                    Connect = mGlob.OpenRecordSet(rs, "Select * from [tblCopySelectedApplyRules] where 1=2", Cn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else 'Backend Database MS SQL Server
                    Connect = mGlob.OpenRecordsetEx(Cn, rs, "Select * from [PermissionManagertblCopySelectedApplyRules] where 1=2")
                End If
                If Connect Then
                    ' Each flag is stored as "Y" or "N" rather than as a Boolean. For example,
                    ' blnResetAll = True becomes "Y" in ResetAllAccountMode.
                    strRESetAll = IIf(blnResetAll, "Y", "N") : strRERem = IIf(blnRemoveExplicit, "Y", "N")
                    strREDel = IIf(blnResetExisting, "Y", "N") : strREMod = IIf(blnModifyExisting, "Y", "N")
                    strREAllInh = IIf(blnAllowInheritance, "Y", "N") : strRECopyInh = IIf(blnCopyInheritance, "Y", "N")
                    strRERemInh = IIf(blnRemoveInheritance, "Y", "N") : strREIncDesc = IIf(blnIncludeDescendants, "Y", "N")
                    strReSelAll = IIf(blnSelectAll, "Y", "N") : strReSelExpl = IIf(blnSelectExplicitOnly, "Y", "N")
                    strReSelInh = IIf(blnSelectInheritOnly, "Y", "N")

                    Err.Clear()
                    If Err.Number = 0 Then
                        rs.AddNew()
                        ' The column order differs from the parameter order. ResetExistAccountMode
                        ' comes from blnResetExisting and RemoveExplicitAccount comes from
                        ' blnRemoveExplicit, so match columns to parameters by the variable names,
                        ' not by position.
                        rs("TaskName") = strTaskName
                        rs("ResetAllAccountMode") = strRESetAll
                        rs("ResetExistAccountMode") = strREDel
                        rs("ModifyExistAccountMode") = strREMod
                        rs("RemoveExplicitAccount") = strRERem
                        rs("AllowInheritance") = strREAllInh
                        rs("CopyInheritance") = strRECopyInh
                        rs("RemoveInheritance") = strRERemInh
                        rs("IncludeDescendants") = strREIncDesc
                        rs("SelectAll") = strReSelAll
                        rs("SelectExplicitOnly") = strReSelExpl
                        rs("SelectInheritOnly") = strReSelInh
                        rs.Update()
                    End If

                    ' The close helper must match the backend that opened the recordset. The
                    ' recordset is closed before its connection.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(rs, True)
                    Else
                        mGlob.CloseRecordsetEx(rs)
                    End If
                End If
                ' The connection is closed only when it opened. A failed recordset open still
                ' reaches this close.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(Cn)
                Else
                    mGlob.CloseDBConnectionEx(Cn)
                End If
            End If
        Catch ex As Exception
            ' The error is read from Err rather than from ex, then logged and swallowed.
            ' SaveSearch therefore carries on with its next save.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "SaveSelectedApplyRules")
        End Try

    End Sub

    ''' <summary>
    ''' End users can give a report/search name and save the selected options.
    ''' </summary>
    Public Sub SaveSearch(ByVal blnProceedDataCollection As Boolean, Optional ByRef strSearchReportName As String = Nothing)
        Dim strProfileName As String = ""
        Dim lstUser As New List(Of String)
        Dim htProfile As New Dictionary(Of String, List(Of String))
        Dim strTaskName As String = String.Empty
        Dim strSearchName As String = String.Empty
        Dim strNoHost As String = String.Empty
        Dim strhostName As String = String.Empty
        Dim strProfileOld As String = String.Empty
        Dim strProfileNew As String = String.Empty
        Dim lngFolderPathMode As Integer = 0
        Try
            mGlob.LockWindowUpdate(Me.Handle.ToInt32)
            mGlob.LockWindowUpdate(0)
            strTaskName = strSearchReportName
            ' A Nothing or empty name falls back to the placeholder "<New search(unsaved)>". Every
            ' unnamed save therefore writes under that single name, and SaveSelectedApplyRules
            ' replaces the previous unnamed save's rules.
            If String.IsNullOrEmpty(strTaskName) Then
                strTaskName = "<New search(unsaved)>"
            End If

            ' The trimmed notes text becomes the search name passed to SaveReportDetails.
            strSearchName = NotesTextBox.Text.Trim()

            ' Each helper gets either the Access database name or the SQL database name, depending
            ' on the backend, plus the table resource name. Every call in this method builds that
            ' argument pair the same way.
            SaveSourceFoldersList(SourcePermissionsList, REPORT_ID, strTaskName, SearchCollection, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                         StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager"))

            SaveTargetFoldersList(TargetPermissionsList, REPORT_ID, strTaskName, SearchCollection, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                        StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager"))


            SaveCheckedShare(SourcePermissionsList.CheckedIndices, REPORT_ID, strTaskName, SearchCollection, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                           StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager"))

            SaveCheckedAccount(ResultsList.CheckedIndices, REPORT_ID, strTaskName, SearchCollection, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                           StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager"))


            SaveToDatabaseCopyAccountListView(ResultsList, PrimaryListView, SecondaryListView, strTaskName, REPORT_ID, SearchCollection, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                                    StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager"))

            SaveCheckedAccounts(ResultsList, PrimaryListView, SecondaryListView, strTaskName, REPORT_ID, SearchCollection, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                                  StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager"))


            ' Arguments bind by position. CopyAllRadio maps to blnResetAll,
            ' InheritPermissionsCheckBox to blnRemoveExplicit, ShareRadio to blnResetExisting,
            ' FolderRadio to blnModifyExisting, AllUsersRadio to blnAllowInheritance,
            ' GlobalGroupRadio to blnCopyInheritance, UserRadio to blnRemoveInheritance,
            ' SelectAllCheckBox to blnSelectAll, SubfoldersCheck to blnSelectExplicitOnly,
            ' InheritCheck to blnSelectInheritOnly and AdvancedCheck to blnIncludeDescendants. The
            ' parentheses and comparisons pass copies, so the ByRef parameters cannot write back
            ' to the controls.
            SaveSelectedApplyRules(strTaskName, (CopyAllRadio.Checked), InheritPermissionsCheckBox.CheckState = CheckState.Checked, (ShareRadio.Checked), (FolderRadio.Checked), (AllUsersRadio.Checked), _
                                   (GlobalGroupRadio.Checked), (UserRadio.Checked), SelectAllCheckBox.CheckState = CheckState.Checked, SubfoldersCheck.CheckState = CheckState.Checked, _
                                   InheritCheck.CheckState = CheckState.Checked, AdvancedCheck.CheckState = CheckState.Checked)

            ' The flag is "N" when at least one account is checked in ResultsList. It is "Y" when
            ' none are.
            If ResultsList.CheckedItems.Count > 0 Then
                strNoHost = "N"
            Else
                strNoHost = "Y"
            End If

            ' The combo box placeholder means no profile was chosen, so strProfileOld stays empty.
            ' The target profile below follows the same rule.
            If SourceDriveComboBox.Text <> "--Select a Profile--" Then
                strProfileOld = SourceDriveComboBox.Text
            End If

            If TargetDriveComboBox.Text <> "--Select a Profile--" Then
                strProfileNew = TargetDriveComboBox.Text
            End If


            ' strhostName is never assigned in this method, so the report details are always saved
            ' with an empty host name.
            SaveReportDetails(strTaskName, strSearchName, strNoHost, strhostName, _
                                    IsUser, strProfileOld, strProfileNew, IsLocalGroup, IsGlobalGroup)

            ' One row is saved per selected domain controller. The dictionary value is passed as
            ' that controller's search option, and the workstation fields are left blank.
            For Each dcServer As String In SelectedDC.Keys
                Dim strSearchOption As String = String.Empty
                ' The key comes from the same dictionary's Keys, so TryGetValue finds it and fills
                ' strSearchOption.
                SelectedDC.TryGetValue(dcServer, strSearchOption)
                DomainTreeHelpers.SaveSelectedServerForAccountEnumerationforCopy(strTaskName, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager"), dcServer, strSearchOption, DCOption, "", "")

            Next

            ' One row is saved per selected workstation. The dictionary value is passed as its
            ' domain name, and the controller name and search option are left blank.
            For Each wkServer As String In SelectedWk.Keys
                Dim strWkDomName As String = String.Empty
                SelectedWk.TryGetValue(wkServer, strWkDomName)
                DomainTreeHelpers.SaveSelectedServerForAccountEnumerationforCopy(strTaskName, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager"), "", "", DCOption, wkServer, strWkDomName)
            Next

            UpdateHostSettingsForSearchReports(ReportPath, strTaskName)
            ' The name actually used is handed back through the ByRef parameter. A caller that
            ' passed nothing receives the placeholder name.
            strSearchReportName = strTaskName
            ' The folder permissions report is prepared here only when the caller is not going on
            ' to data collection.
            If Not blnProceedDataCollection Then
                PrepareFolderPermissionsReport(REPORT_ID, SourcePermissionsList, TargetPermissionsList, ResultsList.CheckedItems, strTaskName)
            End If
            ' The form is marked clean only when every step finished without an exception. Any
            ' logged error skips this line, so IsDirty keeps its earlier value.
            IsDirty = False
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "SaveSearch")
        End Try
    End Sub

    ''' <summary>
    ''' Function to add Hosts For PermissionsReports In DB InteractiveScanProfile 
    ''' </summary>
    ''' <param name="pEnumObjType"></param>
    ''' <param name="lstHost"></param>
    ''' <param name="pstrTaskName"></param>
    ''' <param name="pintHostOption"></param>
    ''' <param name="pstrProfileName"></param>
    ''' <remarks>For Interactive Scan Profile</remarks>
    Private Sub AddHostsToReportDatabase(ByRef pEnumObjType As String, ByRef lstHost As List(Of String), ByVal pstrTaskName As String, ByVal pintHostOption As Integer, ByVal pstrProfileName As String)
        Dim objCon As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnOpen As Boolean = False
        Dim blnGetDbRs As Boolean = False
        Dim strAnalyserName As String
        Try
            ' The SQL backend is tested explicitly here. For any other backend value blnOpen stays
            ' False, and the method writes nothing.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objCon = CreateObject("ADODB.Connection")
                blnOpen = mGlob.OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnOpen = mGlob.OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If blnOpen Then
                strAnalyserName = pstrTaskName
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The delete is limited to this task and this object type. Rows saved for the
                    ' same task under other object types remain.
                    objCon.Execute("Delete from [tblCopyHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(pstrTaskName) & " and [Enum Object Type] = " & mGlob.Quotes(pEnumObjType), , mGlob.adExecuteNoRecords)
                    objRs = CreateObject("ADODB.Recordset")
                    ' The query matches no rows, so this opens an empty updatable recordset used
                    ' only as the template for AddNew.
                    blnGetDbRs = mGlob.OpenRecordSet(objRs, "Select * from tblCopyHostsListForObjectEnum where 1=2", objCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    objCon.Execute("Delete from [PermissionManagertblCopyHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(pstrTaskName) & " and [Enum Object Type] = " & mGlob.Quotes(pEnumObjType), , mGlob.adExecuteNoRecords)
                    blnGetDbRs = mGlob.OpenRecordsetEx(objCon, objRs, "Select * from [PermissionManagertblCopyHostsListForObjectEnum] where 1=2")
                End If
                ' The recordset is closed only when it opened, and the connection is closed
                ' whenever it opened.
                If blnGetDbRs Then
                    ' Each entry in lstHost becomes one row. An empty list leaves the task with no
                    ' rows for this object type, because the delete has already run.
                    For Each strhost As String In lstHost
                        Dim strHost1 As String = Nothing
                        Dim strHost2 As String = strhost
                        strHost1 = Mid(strHost2, InStr(strHost2, "\") + 1)
                        objRs.AddNew()
                        objRs("TaskName") = pstrTaskName
                        ' Host Name stores the entry exactly as given. Report Name repeats the
                        ' task name, and HostOption and ProfileName come straight from the
                        ' parameters.
                        objRs("Host Name") = strHost2
                        objRs("Report Name") = strAnalyserName
                        objRs("Enum Object Type") = pEnumObjType
                        objRs("HostOption") = pintHostOption
                        objRs("ProfileName") = pstrProfileName
                        objRs.Update()
                    Next
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(objRs, True)
                    Else
                        mGlob.CloseRecordsetEx(objRs)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objCon)
                Else
                    mGlob.CloseDBConnectionEx(objCon)
                End If
            End If
        Catch ex As Exception
            ' Errors are logged under a label that differs from this method's name. Searching the
            ' log by method name will not find them.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "AddHostsForPermissionsReportsInDBInteractiveScanProfile")
        End Try
    End Sub

End Class
End Namespace
