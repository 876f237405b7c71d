' Restores a saved copy-permissions task into the wizard form and saves the task's checked shares
' and accounts. Each database step reads `ADConnectionManager.BackEndDatabase` and then works
' either with an Access (MDB) file through ADODB objects or with a SQL back end through the
' `...Ex` helpers. On the SQL path, table names get a resource-name prefix. `LoadExistingSearch`
' drives the restore: it gets the report details, calls `VerifyEnumeratedReport` to enumerate the
' saved hosts again, and then refills the permission lists, the account results and their saved
' checks. `SaveCheckedShare` and `SaveCheckedAccount` replace a task's stored rows with the list
' positions that are checked now.
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

#Region "Private Variables"

#End Region


    ''' <summary>
    ''' Option of Built in reports 
    ''' </summary>
    ''' <param name="blnHideIdenticalPermissions">Receives the Hide Identical Permissions option</param>
    Sub GetFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, _
                                               ByVal strReportID As String, _
                                               ByRef blnHideIdenticalPermissions As Boolean, _
                                               ByVal strResName As String, _
                                               Optional ByVal strTaskName As String = "")
        ' Any runtime error jumps to the handler at the end, which logs it and resumes at the exit
        ' label, so the caller never sees an exception. After an error,
        ' `blnHideIdenticalPermissions` keeps whatever it held at that point.
        On Error GoTo Err_GetFolderPermBuiltinReportLevelOptions

        Dim blnisopened As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnRecordsetStatus As Boolean
        blnisopened = False
        blnRecordsetStatus = False
        Dim strwhere As String
        Dim strSsql As String
        'default options

        blnHideIdenticalPermissions = False

        ' The table is read only when a report ID or a task name is given. With both empty, the
        ' option stays at its False default and no connection is opened.
        If (Not ISEmpty(strReportID)) Or _
       (Not ISEmpty(strTaskName)) Then

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                blnisopened = OpenConnection(objConnection, strDBFullPath)
                ' The MDB tables have no resource prefix, so the name is cleared here and the
                ' SELECT below uses the bare table name.
                strResName = ""
            Else
                blnisopened = OpenDBConnectionEx(objConnection, strDBFullPath)
            End If
            If blnisopened Then
                strwhere = vbNullString
                ' Get Enumeration Level Permission Options
                strSsql = "SELECT * FROM [" + strResName + "tblFolderPermReportLevelOptions] "

                'ReportID
                If Not ISEmpty(strReportID) Then
                    ' With both filters given, the clause becomes `WHERE [ReportID] = … AND
                    ' [TaskName] = …`. With only a task name, the branch below adds its own
                    ' `WHERE`. The SELECT already ends with a space, so either form joins cleanly.
                    strwhere = "WHERE [ReportID] = " & Quotes(strReportID)
                End If
                'TaskName
                If Not ISEmpty(strTaskName) Then
                    If Not ISEmpty(strwhere) Then
                        strwhere &= " AND [TaskName] = " & Quotes(strTaskName)
                    Else
                        strwhere &= " WHERE [TaskName] = " & Quotes(strTaskName)
                    End If
                End If

                strSsql &= strwhere

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    blnRecordsetStatus = OpenRecordSet(objRecordset, strSsql, objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                Else
                    blnRecordsetStatus = OpenRecordsetEx(objConnection, objRecordset, strSsql)
                End If

                ' Only the first matching row is read, and extra rows are ignored. If no row
                ' matches, the option stays False.
                If blnRecordsetStatus Then
                    'Enumeration Level Permission Option
                    If Not objRecordset.EOF Then
                        ' Only the exact stored value `"Y"` turns the option on. Any other value,
                        ' such as `"N"` or `"y"`, gives False.
                        blnHideIdenticalPermissions = IIf(objRecordset.Fields("Hide Identical Permissions").Value = "Y", True, False)
                    End If
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRecordset, True)
                    Else
                        CloseRecordsetEx(objRecordset)
                    End If

                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        End If
' This block is reached both after the normal path and, through `Resume`, after a logged error, so
' a recordset or connection that was opened before a failure still gets closed.
Exit_GetFolderPermBuiltinReportLevelOptions:
        If Not (objRecordset Is Nothing) Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRecordset, True)
            Else
                CloseRecordsetEx(objRecordset)
            End If
        End If
        If Not (objConnection Is Nothing) Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
        Exit Sub
Err_GetFolderPermBuiltinReportLevelOptions:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")
        Resume Exit_GetFolderPermBuiltinReportLevelOptions
    End Sub

    ''' <summary>
    '''  Initializes the Existing report information
    ''' </summary>
    Sub LoadExistingSearch(ByVal strReportName As String)
        Dim blnisopened As Boolean
        Dim PExpandedFolders As String = String.Empty
        Dim ImportedExpandedFolderCol As New Dictionary(Of String, System.Collections.Generic.List(Of String))
        Dim ListNTFSPath As New List(Of String)
        blnisopened = False
        Dim strReportID As String = String.Empty
        Dim strEID As String = String.Empty
        Dim strShareEID As String = String.Empty
        Try

            ' Details view, plus the two columns added when none exist, gives the hidden primary
            ' list a fixed layout before `PopulateListViewAccounts` fills it further down.
            PrimaryListView.View = View.Details


            If PrimaryListView.Columns.Count = 0 Then
                PrimaryListView.Columns.Add("IFlag")
                PrimaryListView.Columns.Add("PFlag")
            End If

            'Clear None Nodes
            If Not (PrimaryListView.Items.Count = 0) Then
                PrimaryListView.Items.Clear()
            End If
            If Not (SecondaryListView.Items.Count = 0) Then
                SecondaryListView.Items.Clear()
            End If

            ' Unchecked before the lists are rebuilt, so the select-all state does not carry over
            ' from the previous search.
            SelectAllCheckBox.Checked = False

            'Get the Report Details
            GetReportDetailsforCopy(strReportName, blnisopened, strEID, strShareEID, strReportID, IsUser, IsLocalGroup, IsGlobalGroup)

            ' An empty profile name from the stored report shows the placeholder text instead of a
            ' blank combo box.
            If Not (strEID = "") Then
                SourceDriveComboBox.Text = strEID
            Else
                SourceDriveComboBox.Text = "--Select a Profile--"
            End If
            If Not (strShareEID = "") Then
                TargetDriveComboBox.Text = strShareEID
            Else
                TargetDriveComboBox.Text = "--Select a Profile--"
            End If
            SourcePermissionsList.Items.Clear()

            ' Each call enumerates the saved hosts again before a list is filled. The source list
            ' is filled only while `_hasChanges` is False.
            VerifyEnumeratedReport(strReportName)
            If Not _hasChanges Then
                PopulateListView(SourcePermissionsList, strReportName, SearchCollection)
            End If
            TargetPermissionsList.Items.Clear()
            ' The second enumeration feeds the target list. Only this branch sets `_hasChanges` to
            ' True and enables the select-all button after filling.
            VerifyEnumeratedReport(strReportName)
            If Not _hasChanges Then
                PopulateListView1(TargetPermissionsList, strReportName, SearchCollection)
                _hasChanges = True
                SelectAllButton.Enabled = True
            End If

            ' The saved share checks are applied only after the source list has been refilled, so
            ' they land on the rebuilt rows.
            LoadCopyShareChecks(SourcePermissionsList, strReportName)

            UpdateSourceOptionsState()
            UpdateAddRemoveButtons()

            ' The results list and both helper lists are cleared again here, because
            ' `PopulateListViewAccounts` rebuilds all three together for this report.
            ResultsList.Items.Clear()
            SecondaryListView.Items.Clear()
            PrimaryListView.Items.Clear()

            ' Checkboxes are off while the columns and rows are rebuilt. They are turned back on
            ' before `LoadCopyAccountChecks`, so the saved account checks show on the new rows.
            ResultsList.CheckBoxes = False
            ResultsList.Columns.Clear()
            PopulateListViewAccounts(ResultsList, PrimaryListView, SecondaryListView, strReportName)
            ResultsList.CheckBoxes = True
            LoadCopyAccountChecks(ResultsList, strReportName)
            ' The apply rules and report info are loaded last, once every list is in place, and
            ' `InitializeReportInfo` receives the report ID that `GetReportDetailsforCopy` filled
            ' in.
            InitializePermissionApplyRules(strReportName)
            InitializeReportInfo(strReportName, strReportID)

        Catch ex As Exception
            ' The exception is only logged. Lists already cleared or refilled before the failure
            ' stay as they are.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "LoadExistingSearch")
        End Try

    End Sub

    ''' <summary>
    ''' Method to save the checked share indices of the task
    ''' </summary>
    Private Sub SaveCheckedShare(ByRef chkedNode As ListView.CheckedIndexCollection, ByRef strReportID As String, ByRef TaskName As String, ByRef Namecol As Collection, ByRef DB As String, ByVal strResName As String)
        ' `On Error Resume Next` skips every failing step, including a failed delete, open or
        ' field write, and the method gives no result to the caller.
        On Error Resume Next
        Dim Objconn As Object = Nothing
        Dim rsFolderCollection As Object = Nothing
        Dim visitedfolderstatus As Boolean = False
        Dim blnisopened As Boolean = False
        Dim key As Integer
        Dim strShareName As String = String.Empty
        Dim strDomainName As String = String.Empty

        ' With nothing checked the task's saved rows are still deleted below and none are written,
        ' so unchecking every share clears the saved checks.
        If chkedNode Is Nothing Then
            Exit Sub
        End If

        ' The task's old rows are deleted before the connection opens, using `TaskName` alone as
        ' the key, so rows under every report ID for that task are removed.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Objconn = CreateObject("ADODB.Connection")
            'Delete the Existing Info
            Zap("tblCopyShareIndex", DB, "[TaskName] = " & Quotes(TaskName))

            'Open the connection
            blnisopened = OpenConnection(Objconn, DB)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            'Delete the Existing Info
            ZapSQLTable("[" & strResName & "tblCopyShareIndex]", DB, "[TaskName] = " & Quotes(TaskName))

            'Open the connection
            blnisopened = OpenDBConnectionEx(Objconn, DB)
        End If

        If blnisopened Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rsFolderCollection = CreateObject("ADODB.Recordset")
                ' `where 1=2` returns no rows but gives the table's columns, so `AddNew` can
                ' append records without loading the existing ones.
                visitedfolderstatus = OpenRecordSet(rsFolderCollection, "Select * from [tblCopyShareIndex] where 1=2", Objconn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                visitedfolderstatus = OpenRecordsetEx(Objconn, rsFolderCollection, "Select * from [" & strResName & "tblCopyShareIndex] where 1=2")
            End If

            If visitedfolderstatus Then
                'Save each checked index
                For Each key In chkedNode
                    rsFolderCollection.AddNew()
                    rsFolderCollection.Fields("TaskName").Value = TaskName
                    rsFolderCollection.Fields("ReportID").Value = strReportID
                    rsFolderCollection.Fields("ServerName").Value = strShareName
                    ' The stored value is the item's position in the `ListView`, not its text. It
                    ' matches the right share again only if the list is rebuilt in the same order.
                    rsFolderCollection.Fields("ShareIndex").value = key
                    rsFolderCollection.Fields("DomainName").Value = strDomainName
                    rsFolderCollection.Update()
                Next key
                ' The recordset is closed here, but only when it opened. The connection below is
                ' closed whenever it opened, even if the recordset failed.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rsFolderCollection, True)
                Else
                    CloseRecordsetEx(rsFolderCollection)
                End If
            End If

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(Objconn)
            Else
                CloseDBConnectionEx(Objconn)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Method to save the checked account indices of the task
    ''' </summary>
    Private Sub SaveCheckedAccount(ByRef chkedNode As ListView.CheckedIndexCollection, ByRef strReportID As String, ByRef TaskName As String, ByRef Namecol As Collection, ByRef DB As String, ByVal strResName As String)
        ' Same rules as SaveCheckedShare: every error is skipped, and an empty selection clears the
        ' old rows.
        On Error Resume Next
        Dim Objconn As Object = Nothing
        Dim rsFolderCollection As Object = Nothing
        Dim visitedfolderstatus As Boolean = False
        Dim blnisopened As Boolean = False
        Dim key As Integer
        Dim strAccountName As String = String.Empty
        Dim strDomainName As String = String.Empty

        If chkedNode Is Nothing Then
            Exit Sub
        End If

        ' Same delete-then-append order as the share method, but on the account index table and
        ' its own SQL-prefixed name.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Objconn = CreateObject("ADODB.Connection")
            'Delete the Existing Info
            Zap("tblCopyAccountIndex", DB, "[TaskName] = " & Quotes(TaskName))

            'Open the connection
            blnisopened = OpenConnection(Objconn, DB)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            'Delete the Existing Info
            ZapSQLTable("[" & strResName & "tblCopyAccountIndex]", DB, "[TaskName] = " & Quotes(TaskName))

            'Open the connection
            blnisopened = OpenDBConnectionEx(Objconn, DB)
        End If

        If blnisopened Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rsFolderCollection = CreateObject("ADODB.Recordset")
                visitedfolderstatus = OpenRecordSet(rsFolderCollection, "Select * from [tblCopyAccountIndex] where 1=2", Objconn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                visitedfolderstatus = OpenRecordsetEx(Objconn, rsFolderCollection, "Select * from [" & strResName & "tblCopyAccountIndex] where 1=2")
            End If

            If visitedfolderstatus Then
                'Save each checked index
                For Each key In chkedNode
                    rsFolderCollection.AddNew()
                    rsFolderCollection.Fields("TaskName").Value = TaskName
                    rsFolderCollection.Fields("ReportID").Value = strReportID
                    ' The account table uses the same column names as the share table, so the
                    ' account's list position is written to `ShareIndex`.
                    rsFolderCollection.Fields("ServerName").Value = strAccountName
                    rsFolderCollection.Fields("ShareIndex").value = key
                    rsFolderCollection.Fields("DomainName").Value = strDomainName
                    rsFolderCollection.Update()
                Next key
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rsFolderCollection, True)
                Else
                    CloseRecordsetEx(rsFolderCollection)
                End If
            End If

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(Objconn)
            Else
                CloseDBConnectionEx(Objconn)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the saved share profiles into the profile combo boxes
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' Both combo boxes are filled before `MyBase.OnLoad`, so handlers of the `Load` event
        ' already see the saved profiles.
        LoadSavedShareProfiles(SourceDriveComboBox)
        LoadSavedShareProfiles(TargetDriveComboBox)
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Method to enumerate the shares of the hosts saved for the task
    ''' </summary>
    ''' <param name="strTaskName">Name of the task</param>
    Private Sub VerifyEnumeratedReport(ByRef strTaskName As String)
        ' Reads the hosts saved for the task under the `"Reports-Enumeration-Shares"` type, builds
        ' a credential entry for each one, and hands the whole list to the analyser's enumerator
        ' in one call.
        Dim objConnection As Object = Nothing
        Dim blnisopened As Boolean
        Dim objRecordset As Object = Nothing
        Dim blnrecordStatus As Boolean
        Dim blnIsEOF As Boolean
        Dim ArrProfileNames() As String = Nothing
        Dim ReportEnumeratorObj As NTFSManagerAnalyser.Enumerator
        Dim strVal As String
        Dim objDomainInfo As NTFSManagerCommon.DomainUserNameandPasswordInfo
        Dim i As Int16
        Dim strCompName As String
        Dim strDomainName As String
        Dim lstNames As System.Collections.Generic.List(Of NTFSManagerCommon.DomainUserNameandPasswordInfo)
        Dim strResName As String

        objConnection = Nothing
        objRecordset = Nothing
        lstNames = New System.Collections.Generic.List(Of NTFSManagerCommon.DomainUserNameandPasswordInfo)
        blnisopened = False
        blnrecordStatus = False
        strResName = String.Empty

        ' On the SQL path the table-name prefix comes from the data handler. On the MDB path it
        ' stays empty.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            blnisopened = OpenConnection(objConnection, GObj_DataHandler.DbName("Permission Manager"))
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnisopened = OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            strResName = GObj_DataHandler.GetTableResName("Permission Manager")
        End If

        ReportEnumeratorObj = New NTFSManagerAnalyser.Enumerator

        If blnisopened Then

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRecordset = CreateObject("ADODB.Recordset")
                ' A client-side cursor (value 3 is ADO's `adUseClient`) makes `RecordCount` return
                ' the real row count, which is needed to size `ArrProfileNames` below. The SQL
                ' branch asks for the same cursor location.
                objRecordset.CursorLocation = 3
                blnrecordStatus = OpenRecordSet(objRecordset, "Select * from [tblCopyHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " And [Enum Object Type] = " & Quotes("Reports-Enumeration-Shares"), objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnrecordStatus = NTFSManagerCommon.mGlob.OpenRecordsetExWithLocation(objConnection, objRecordset, "Select * from [" & strResName & "tblCopyHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " And [Enum Object Type] = " & Quotes("Reports-Enumeration-Shares"), NTFSManagerCommon.mGlob.CursorLocationEnum.adUseClient)
            End If

            If blnrecordStatus Then

                ' The data handler is pointed at the Reports resource and the enumerator tables
                ' are checked only when at least one host row exists.
                blnIsEOF = objRecordset.EOF
                If Not blnIsEOF Then
                    GObj_DataHandler.GStr_Resource = "Reports"
                    GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
                    ReportEnumeratorObj.GObj_DataHandler = GObj_DataHandler
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If
                    ' The array is sized from `RecordCount`, so with three rows it gets indexes 0
                    ' to 2. `i` starts at -1 and is raised before each write.
                    ReDim ArrProfileNames(objRecordset.recordcount - 1)
                End If
                i = -1
                While Not objRecordset.EOF
                    strCompName = String.Empty
                    ' A stored value such as `"CORP\SRV01"` gives host name `"SRV01"` and domain
                    ' `"CORP"`. A value without a backslash is used whole as the host name, and
                    ' the domain stays empty.
                    strVal = objRecordset("Host Name").Value
                    strCompName = strVal
                    If (InStr(strVal, "\") <> 0) Then
                        strVal = Mid(strVal, InStr(strVal, "\") + 1)
                    End If
                    i = i + 1
                    ArrProfileNames(i) = strVal
                    strDomainName = String.Empty
                    If (InStr(strCompName, "\") <> 0) Then
                        strDomainName = Mid(strCompName, 1, InStr(strCompName, "\") - 1)
                    End If
                    objDomainInfo = New NTFSManagerCommon.DomainUserNameandPasswordInfo
                    ' The lookup gets the window handle of this form along with the host and
                    ' domain. Its result replaces the empty object created on the line above.
                    objDomainInfo = GetComputerDomainNameUserNamePasswordList(strVal, Me.Handle.ToInt32, strDomainName)
                    lstNames.Add(objDomainInfo)
                    objRecordset.MoveNext()
                End While
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objRecordset, True)
                Else
                    CloseRecordsetEx(objRecordset)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
        ' `blnIsEOF` was set before the rows were read. This runs the enumeration over every
        ' collected host when the query found at least one row.
        If Not blnIsEOF Then
            ReportEnumeratorObj.CollectFolderWithDictionary(lstNames, False)
        End If
        ReportEnumeratorObj = Nothing
        ArrProfileNames = Nothing
    End Sub

End Class
End Namespace
