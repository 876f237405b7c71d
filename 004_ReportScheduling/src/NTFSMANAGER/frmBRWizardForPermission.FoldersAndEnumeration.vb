' Runs a multi-step wizard that builds a folder-permission report. One page-switching routine
' reads the step number in m_PreviousPage and the numeric report key, then shows the matching
' frame. Before filling the folder or account lists, it runs enumeration for any selected server
' that has no status row yet. On the last step, the Cancel button is captioned "&Finish"; pressing
' it saves the selected accounts, shared folders and options to the Reports database, then copies
' the checked folders into _reportSelection and closes the form. Only report numbers 201–299
' change anything. Numbers above 220 go through domain accounts and then shares, while 201–220 go
' straight to shares. The steps share _reportSelection, _sharedFolderCollection, _isInitialLoad,
' _hideIdenticalPending and the "dc" and "shares" nodes of tvwSelected.
#Region "Imports"
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
#End Region
#Region "Public class"
Namespace NTFSMANAGER
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Step number that ToggleFrames_12_5_2010 reads to decide which frame is visible; the Finish
    ''' path sets it to _totalSteps.
    ''' </summary>
    Dim m_PreviousPage As Short

    ''' <summary>
    ''' Applies the current wizard step. When cmdCancel reads "&amp;Finish" it saves and collects
    ''' the report input and returns; otherwise it switches frames by m_PreviousPage. Any exception
    ''' is written to the log and not rethrown.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
    Public Sub ToggleFrames_12_5_2010()
        Dim reportNumber, answer As Short
        Dim enumeratorDb As String
        Dim domainName As String = ""
        enumeratorDb = ""
        Try
            UpdateBannerForStep()
            ' The key's numeric tail becomes the report number: "Report215" gives 215. A tail that
            ' is not numeric makes CShort raise, and the Catch below ends the method.
            reportNumber = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
            If reportNumber > 200 And reportNumber < 300 Then
                If cmdCancel.Text = "&Finish" Then
                    If _reportObjectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFiles Then
                        ' The memory warning is asked at most once. Initial load checks the box
                        ' and sets _hideIdenticalPending, so the question appears only for file
                        ' reports where the user has since unchecked it. Answering No returns with
                        ' nothing saved; Yes clears the flag.
                        If _hideIdenticalPending Then
                            If chkHideIdenticalPermissions.CheckState = CheckState.Unchecked Then
                                answer = CShort(MsgBox("You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." & vbCrLf & vbCrLf & "Do you wish to proceed?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "NTFS Security Manager"))
                                If answer = MsgBoxResult.No Then
                                    Return
                                End If
                                _hideIdenticalPending = False
                            End If
                        End If
                    End If
                End If
            End If

            If cmdCancel.Text = "&Finish" Then
                m_PreviousPage = _totalSteps
                reportNumber = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
                ' Window redraw is frozen while the buttons are disabled and the frames hidden,
                ' and it is released two steps later.
                mGlob.LockWindowUpdate(Me.Handle.ToInt32())
                cmdOK.Enabled = False
                cmdClose.Enabled = False
                cmdCancel.Enabled = False
                frFolders.Visible = False
                frSelectAccounts.Visible = False
                mGlob.LockWindowUpdate(0)
                reportNumber = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
                If reportNumber > 200 And reportNumber < 300 Then
                    ' Account reports (above 220) save the selected accounts only for the first
                    ' node under "dc". The text after the backslash is used, so "ABC\XYZ" becomes
                    ' "XYZ".
                    If reportNumber > 220 Then
                        If Not tvwSelected.Nodes("dc").FirstNode Is Nothing Then
                            domainName = tvwSelected.Nodes("dc").FirstNode.Text
                            If InStr(domainName, "\") <> 0 Then domainName = Mid(domainName, InStr(domainName, "\") + 1)
                            DomainTreeHelpers.SaveAccountsList(lvwSelectedAccounts, String.Empty, _reportSelection.ReportKey, domainName, StartupHelpers.GObj_DataHandler.DbName("Reports"), "")
                        End If
                    End If
                    ' Folders and options are saved before CollectSelectedFolders, which closes
                    ' the form only if at least one folder is checked.
                    SaveSharedFolders(lvwFolders, _reportSelection.ReportKey, _sharedFolderCollection, StartupHelpers.GObj_DataHandler.DbName("Reports"))
                    DomainTreeHelpers.SaveFolderPermBuiltinReportLevelOptions(StartupHelpers.GObj_DataHandler.DbName("Reports"), _reportSelection.ReportKey, chkHideIdenticalPermissions.CheckState = CheckState.Checked, "", chkIncludeMembership.CheckState = CheckState.Checked, chkIncludeSID.CheckState = CheckState.Checked)
                    CollectSelectedFolders(_reportSelection.ReportKey, lvwFolders)
                End If
                ' Buttons and the folder frame are restored here so the user can correct the
                ' selection when no folder was checked and the form stayed open.
                cmdOK.Enabled = True
                cmdClose.Enabled = True
                cmdCancel.Enabled = True
                frFolders.Visible = True
                _isBuildingReport = False
                Return
            End If

            ' With an empty key, reportNumber keeps its earlier value, which is 0 on a fresh call,
            ' so no report-range branch below runs.
            If _reportSelection.ReportKey <> "" Then reportNumber = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
            If m_PreviousPage = 1 Then
                fraReportSelection.Visible = True
                frUserListServerSelection.Visible = False
                frSelectAccounts.Visible = False
                frShareListServerSelection.Visible = False
                frFolders.Visible = False
                cmdOK.Enabled = False
            ElseIf m_PreviousPage = 2 Then
                If reportNumber > 200 And reportNumber < 300 Then
                    If reportNumber > 220 Then
                        ' And binds tighter than Or. The tree is therefore filled when it is
                        ' empty, and also refilled on initial load when it already has nodes.
                        If tvwUserListServers.Nodes.Count = 0 Or tvwUserListServers.Nodes.Count <> 0 And _isInitialLoad Then
                            DomainTreeHelpers.FillTreeWithDomainsEX(tvwUserListServers, False, False, "computers", False)
                        End If
                    End If
                    If tvwSharedFolderListServers.Nodes.Count = 0 Or tvwSharedFolderListServers.Nodes.Count <> 0 And _isInitialLoad Then
                        DomainTreeHelpers.FillTreeWithDomainsEX(tvwSharedFolderListServers, False, False, "computers", False)
                    End If
                    ' First visit only: work out whether the report covers files or folders,
                    ' default hide-identical to checked and arm the warning, prepare the trees and
                    ' lists, and make sure the Enumerator database exists.
                    If _isInitialLoad Then
                        _reportObjectType = DomainTreeHelpers.GetPermReportObjectTypeForID(_reportSelection.ReportKey)
                        chkHideIdenticalPermissions.CheckState = CheckState.Checked
                        _hideIdenticalPending = True
                        If _reportObjectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFolders Then
                            chkHideIdenticalPermissions.Text = "&Do not display folders that have the same permissions as the parent folder"
                        ElseIf _reportObjectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFiles Then
                            chkHideIdenticalPermissions.Text = "&Do not display files that have the same permissions as the parent folder"
                        End If
                        If _sharedFolderCollection Is Nothing Then _sharedFolderCollection = New Collection()
                        PopulateServerTree(tvwSelected)
                        ConfigureFolderListView(lvwFolders)
                        lvwAccountsList.Items.Clear()
                        lvwSelectedAccounts.Items.Clear()
                        chkUser.CheckState = CheckState.Checked
                        chkLocalGroup.CheckState = CheckState.Checked
                        chkGlobalGroup.CheckState = CheckState.Checked
                        enumeratorDb = StartupHelpers.GObj_DataHandler.DbName("Enumerator")
                        ' Dir returns an empty string when no file matches, even counting
                        ' read-only, hidden and system files; CheckDb is then asked to prepare the
                        ' Enumerator database.
                        If Len(Dir(enumeratorDb, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                    End If
                End If
                If reportNumber > 200 And reportNumber < 300 Then
                    If reportNumber > 220 Then
                        ' cmdCancel acts as the Next/Finish button here. It is enabled only when
                        ' at least one server sits under the "dc" node for account reports, or
                        ' under "shares" for folder reports.
                        cmdCancel.Enabled = tvwSelected.Nodes("dc").GetNodeCount(False) > 0
                        frUserListServerSelection.Visible = True
                        frShareListServerSelection.Visible = False
                    Else
                        cmdCancel.Enabled = tvwSelected.Nodes("shares").GetNodeCount(False) > 0
                        frShareListServerSelection.Visible = True
                        frUserListServerSelection.Visible = False
                    End If
                End If
                frFolders.Visible = False
                frSelectAccounts.Visible = False
                fraReportSelection.Visible = False
                If IsInputFromActionPane Then
                    cmdOK.Enabled = False
                Else
                    cmdOK.Enabled = True
                End If
                ' When this step is the last one, the button turns into Finish and the
                ' initial-load setup will not run again.
                If m_PreviousPage = _totalSteps Then
                    _isInitialLoad = False
                    cmdCancel.Text = "&Finish"
                End If
            ElseIf m_PreviousPage = 3 Then
                If _reportSelection.ReportKey <> "" Then reportNumber = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
                If reportNumber > 200 And reportNumber < 300 Then
                    If reportNumber > 220 Then
                        If Not tvwSelected.Nodes("dc").FirstNode Is Nothing Then
                            domainName = tvwSelected.Nodes("dc").FirstNode.Text
                            ' Unlike the Finish path, a name without a backslash loses its first
                            ' character, as Mid(text, 2) does.
                            If InStr(domainName, "\") <> 0 Then
                                domainName = Mid(domainName, InStr(domainName, "\") + 1)
                            Else
                                domainName = Mid(domainName, 2)
                            End If
                        End If
                        Cursor.Current = Cursors.WaitCursor
                        ' Enumeration runs only if some selected server lacks a status row. The
                        ' database argument is a file path for the MDB back end and a single SQL
                        ' database name otherwise.
                        If NeedsEnumeration(tvwSelected.Nodes("dc"), "Reports-Enumeration-UserGroups", CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))) Then
                            If Not tvwSelected.Nodes("dc").FirstNode Is Nothing Then EnumerateUserGroups()
                        End If
                        BuildAccountFilter(lvwAccountsList, domainName, StartupHelpers.GObj_DataHandler.DbName("Enumerator"))
                        Cursor.Current = Cursors.Default
                        ' Next is enabled only once at least one account has been moved into the
                        ' selected list.
                        If lvwSelectedAccounts.Items.Count > 0 Then
                            cmdCancel.Enabled = True
                        Else
                            cmdCancel.Enabled = False
                        End If
                    Else
                        Cursor.Current = Cursors.WaitCursor
                        ' Shares are enumerated only for servers without a status row; the folder
                        ' list is then loaded from whatever the Enumerator store holds.
                        If NeedsEnumeration(tvwSelected.Nodes("shares"), "Reports-Enumeration-Shares", CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))) Then EnumerateShares()
                        PopulateFoldersFromDatabase(lvwFolders, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))), _sharedFolderCollection)
                        UpdateFolderButtons()
                        cmdCancel.Enabled = DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)
                        Cursor.Current = Cursors.Default
                    End If
                End If
                ' Clearing _isInitialLoad stops a later return to step 2 from resetting the trees,
                ' options and account lists.
                _isInitialLoad = False
                frUserListServerSelection.Visible = False
                frShareListServerSelection.Visible = False
                fraReportSelection.Visible = False
                ' Numbers below 100, and from 101 to 199, change no frame. Numbers above 220 show
                ' account selection, and any other value, 201 to 220 among them, shows the folder
                ' list.
                If reportNumber < 100 Then
                ElseIf reportNumber > 100 And reportNumber < 200 Then
                ElseIf reportNumber > 220 Then
                    frSelectAccounts.Visible = True
                    frFolders.Visible = False
                Else
                    frFolders.Visible = True
                    frSelectAccounts.Visible = False
                End If
            ElseIf m_PreviousPage = 4 Then
                frUserListServerSelection.Visible = False
                frSelectAccounts.Visible = False
                frFolders.Visible = False
                fraReportSelection.Visible = False
                If reportNumber > 200 And reportNumber < 300 Then
                    If reportNumber > 220 Then
                        cmdCancel.Enabled = tvwSelected.Nodes("shares").GetNodeCount(False) > 0
                        frShareListServerSelection.Visible = True
                    End If
                End If
            ElseIf m_PreviousPage = 5 Then
                If reportNumber > 200 And reportNumber < 300 Then
                    If reportNumber > 220 Then
                        Cursor.Current = Cursors.WaitCursor
                        If NeedsEnumeration(tvwSelected.Nodes("shares"), "Reports-Enumeration-Shares", CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))) Then EnumerateShares()
                        PopulateFoldersFromDatabase(lvwFolders, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))), _sharedFolderCollection)
                        UpdateFolderButtons()
                        cmdCancel.Enabled = DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)
                        Cursor.Current = Cursors.Default
                        frUserListServerSelection.Visible = False
                        frShareListServerSelection.Visible = False
                        frSelectAccounts.Visible = False
                        fraReportSelection.Visible = False
                        frFolders.Visible = True
                    End If
                End If
            End If
            ' This check runs after whichever step branch ran, so the Finish caption appears as
            ' soon as the last step is reached.
            If m_PreviousPage = _totalSteps Then cmdCancel.Text = "&Finish"
        Catch y As Exception
            ' The logged source name differs from this method's name, so search logs by that text.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "ToggleFrame_12_5_5_2010")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces this report's rows in tblSharedFoldersList. All old rows for the ReportID are
    ''' deleted first, then one row is added per list item that has options in the collection, keyed
    ''' by folder path. On Error Resume Next makes any failure skip silently.
    ''' </summary>
    Private Sub SaveSharedFolders(ByRef lvw As ListView, ByRef reportId As String, ByRef folderCollection As Collection, ByRef dbPath As String)
        On Error Resume Next
        Dim index As Short
        Dim connection As Object = Nothing
        Dim options As ReportScheduling.SharedFolderOptions
        Dim recordset As Object = Nothing
        Dim serverName As String
        Dim domainName As String
        mGlob.Zap("tblSharedFoldersList", dbPath, "[ReportID] = " & mGlob.Quotes(reportId))
        connection = CreateObject("ADODB.Connection")
        If mGlob.OpenConnection(connection, dbPath) Then
            recordset = CreateObject("ADODB.Recordset")
            ' The always-false 1=2 condition opens an empty recordset that still has the table's
            ' columns, so AddNew can be used without reading existing rows.
            If mGlob.OpenRecordSet(recordset, "Select * from [tblSharedFoldersList] where 1=2", connection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic) Then
                For index = 0 To lvw.Items.Count - 1
                    ' Err is cleared before each lookup, because a path missing from the
                    ' Collection raises an error; that item is then skipped.
                    Err.Clear()
                    options = CType(folderCollection(lvw.Items(index).Text), ReportScheduling.SharedFolderOptions)
                    If Err.Number = 0 Then
                        recordset.AddNew()
                        ' The server is taken from the UNC path, starting at character 3 and
                        ' running up to the next backslash: "\\SRV01\Share" gives "SRV01", a
                        ' length of 8−3=5.
                        serverName = Mid(lvw.Items(index).Text, 3, InStr(3, lvw.Items(index).Text, "\") - 3)
                        domainName = CStr(lvw.Items(index).Tag)
                        ' The tag holds the domain with a marker sequence attached, and the marker
                        ' is removed before saving.
                        domainName = domainName.Replace("*$^&@", "")
                        recordset("ServerName") = serverName
                        recordset("Folder Path") = lvw.Items(index).Text
                        recordset("Include subFolders") = options.IncludeSubFolders
                        recordset("Folder Level") = options.SubFolderLevel
                        recordset("ReportID") = reportId
                        recordset("DomainName") = domainName
                        recordset.Update()
                    End If
                Next
                mGlob.CloseRecordset(recordset, True)
            End If
            mGlob.CloseConnection(connection)
        End If
    End Sub

    ''' <summary>
    ''' Gathers the paths of checked list items and copies the membership and SID options into
    ''' _reportSelection. If at least one folder is checked, it marks the dialog as not cancelled
    ''' and closes the form; otherwise it shows a message and the form stays open.
    ''' </summary>
    Private Sub CollectSelectedFolders(ByRef reportKey As String, ByRef lvw As ListView)
        On Error GoTo L1
        Dim index As Short
        Dim folderCount As Integer
        Dim folders() As Object = Nothing
        Me.Refresh()
        Cursor.Current = Cursors.WaitCursor
        folderCount = 0
        For index = 0 To lvw.Items.Count - 1
            If lvw.Items(index).Checked Then
                folderCount = folderCount + 1
                ' ReDim Preserve to folderCount leaves one empty slot past the last path: two
                ' checked folders give slots 0..2. The true count travels separately in
                ' SharedFolderCounter.
                ReDim Preserve folders(folderCount)
                folders(folderCount - 1) = lvw.Items(index).Text
            End If
        Next
        _reportSelection.IncludeMembership = CBool(IIf(chkIncludeMembership.Checked, True, False))
        _reportSelection.IncludeSID = CBool(IIf(chkIncludeSID.Checked, True, False))
        If folderCount > 0 Then
            _reportSelection.SharedFolderCounter = CStr(folderCount)
            _reportSelection.GroupsRequired = False
            _reportSelection.SharedFolderList = folders
            _reportSelection.IsDialogCancelled = False
            mGlob.LockWindowUpdate(0)
            Close()
        Else
            MessageBox.Show("Select at least one shared Folder", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
' Cleanup shared by the normal path and the error path: it resets the cursor and releases any
' window-update lock.
L0:
        On Error Resume Next
        If Not IsNothing(folders) Then
            folders = Nothing
        End If
        Cursor.Current = Cursors.Default
        mGlob.LockWindowUpdate(0)
        Exit Sub
' Errors are logged and then resume at the cleanup label, so the cursor and lock are still reset.
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "frmARKBuiltinReport", "PrepareFolderPermissionsReport")
        Resume L0
    End Sub

    ''' <summary>
    ''' Returns True as soon as any child of parentNode has no status row for this report in the
    ''' back end's status table. With no children it returns False, so no enumeration runs.
    ''' </summary>
    Private Function NeedsEnumeration(ByRef parentNode As TreeNode, ByRef tabName As String, ByRef dbPath As String) As Boolean
        Dim needed As Boolean
        Dim node As TreeNode
        Dim serverName As String
        Dim sql As String = String.Empty
        needed = False
        ' The report name is the text after the first dash: "Reports-Enumeration-Shares" gives
        ' "Enumeration-Shares".
        Dim reportName As String = Mid(tabName, InStr(tabName, "-") + 1)
        If parentNode.GetNodeCount(False) > 0 Then
            node = parentNode.FirstNode
            Do While Not node Is Nothing
                ' The server name is the text after the backslash or, without one, the text minus
                ' its first character. It is matched against Src with "\\" in front.
                If InStr(node.Text, "\") <> 0 Then
                    serverName = Mid(node.Text, InStr(node.Text, "\") + 1)
                Else
                    serverName = Mid(node.Text, 2)
                End If
                ' The MDB back end keeps status in tblStatus, while SQL uses BRtblStatus.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    sql = "Select * from tblStatus where [Src] = " & mGlob.Quotes("\\" & serverName) & "  And [ReportName] = " & mGlob.Quotes(reportName)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    sql = "Select * from [BRtblStatus] where [Src] = " & mGlob.Quotes("\\" & serverName) & "  And [ReportName] = " & mGlob.Quotes(reportName)
                End If
                ' The first server without a status row is enough to require enumeration, so the
                ' loop stops there.
                If Not mGlob.HasData(sql, dbPath) Then
                    needed = True
                    Exit Do
                End If
                node = node.NextNode
            Loop
        End If
        Return needed
    End Function

    ''' <summary>
    ''' Points the shared data handler at the user/group enumeration tab and creates an Enumerator
    ''' bound to it. It collects the server names under "dc" and makes sure the Enumerator store
    ''' exists for the active back end.
    ''' </summary>
    Private Sub EnumerateUserGroups()
        Dim index As Short
        Dim userEnumerator As Enumerator
        Dim parentNode As TreeNode
        Dim serverName As String
        Dim node As TreeNode
        Dim servers() As String = Nothing
        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        userEnumerator = New Enumerator()
        userEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        parentNode = tvwSelected.Nodes("dc")
        If Not parentNode Is Nothing Then
            ' The array is sized to the number of child nodes, so index runs in step with the node
            ' walk.
            If parentNode.GetNodeCount(False) > 0 Then ReDim servers(parentNode.GetNodeCount(False) - 1)
            index = 0
            node = parentNode.FirstNode
            Do While Not node Is Nothing
                serverName = node.Text
                ' Only the part after a backslash is kept, so "ABC\SRV1" becomes "SRV1"; names
                ' without a backslash are kept whole.
                If InStr(serverName, "\") <> 0 Then serverName = Mid(serverName, InStr(serverName, "\") + 1)
                servers(index) = serverName
                node = node.NextNode
                index = index + 1
            Loop
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        End If
        userEnumerator = Nothing
        servers = Nothing
    End Sub

    ''' <summary>
    ''' Builds a quoted, comma-separated list of the checked account types, then refreshes the
    ''' account buttons. With User and the local-group box checked it gives 'User','&lt;local group
    ''' caption&gt;'.
    ''' </summary>
    Private Sub BuildAccountFilter(ByRef lvw As ListView, ByRef domainName As String, ByRef dbPath As String)
        On Error Resume Next
        Dim accountFilter As String = ""
        If chkUser.CheckState = CheckState.Checked Then
            accountFilter &= "'User',"
        End If
        ' Group types use their checkbox captions as the filter values, so changing a caption
        ' changes the value.
        If chkGlobalGroup.CheckState = CheckState.Checked Then
            accountFilter = accountFilter & "'" & chkGlobalGroup.Text & "',"
        End If
        If chkLocalGroup.CheckState = CheckState.Checked Then
            accountFilter = accountFilter & "'" & chkLocalGroup.Text & "',"
        End If
        If Not mGlob.ISEmpty(accountFilter) Then
            ' The trailing comma is dropped; when nothing is checked the string stays empty and is
            ' left as it is.
            accountFilter = Strings.Left(accountFilter, Len(accountFilter) - 1)
        End If
        UpdateAccountButtons()
    End Sub

    ''' <summary>
    ''' For each computer, written as DOMAIN\server or as a bare name, it looks up credentials and
    ''' collects them. It then makes sure the Enumerator store exists and hands the whole credential
    ''' list to CollectFolderWithDictionary. A Nothing list skips all of this.
    ''' </summary>
    Private Sub EnumerateShareDomains(ByVal computers As List(Of String))
        Dim shareEnumerator As Enumerator
        Dim credentials As List(Of DomainUserNameandPasswordInfo)
        Dim servers() As String = Nothing
        credentials = New List(Of DomainUserNameandPasswordInfo)()
        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        shareEnumerator = New Enumerator()
        shareEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        If Not computers Is Nothing Then
            Dim index As Integer
            Dim domainName, serverName As String
            Dim credentialInfo As DomainUserNameandPasswordInfo
            Dim fullName As String
            If computers.Count > 0 Then ReDim servers(computers.Count - 1)
            For index = 0 To computers.Count - 1
                serverName = String.Empty
                serverName = computers(index).ToString()
                credentialInfo = New DomainUserNameandPasswordInfo()
                fullName = String.Empty
                fullName = serverName
                If InStr(serverName, "\") <> 0 Then serverName = Mid(serverName, InStr(serverName, "\") + 1)
                servers(index) = serverName
                domainName = String.Empty
                ' The domain is the text before the backslash: "ABC\SRV1" gives domain "ABC" and
                ' server "SRV1". Without a backslash the domain stays empty.
                If InStr(fullName, "\") <> 0 Then domainName = Mid(fullName, 1, InStr(fullName, "\") - 1)
                ' The form's window handle is passed along with the server and domain to get that
                ' computer's credential record.
                credentialInfo = DomainTreeHelpers.GetComputerDomainNameUserNamePasswordList(serverName, Me.Handle.ToInt32(), domainName)
                credentials.Add(credentialInfo)
            Next
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            ' The store check comes first so that the folder collection writes into an Enumerator
            ' database or tables that already exist.
            shareEnumerator.CollectFolderWithDictionary(credentials, False)
        End If
        shareEnumerator = Nothing
        servers = Nothing
    End Sub
End Class
End Namespace
#End Region
