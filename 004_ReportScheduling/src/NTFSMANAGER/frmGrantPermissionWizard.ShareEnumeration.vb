' Gathers the wizard's share and permission choices and loads the host and share data behind them
' from the configured database. CollectPermissionOptions copies the folder list, the selected
' accounts and the option controls into the shared PermissionInfo object, then marks the dialog
' OK. EnumerateSharesForHosts and LoadGrantHostsForTask take hosts either from a list or from the
' Permission Manager database, look up credentials for each host, and pass them to an Enumerator.
' ReportExistsInDatabase checks those hosts against status rows, and LoadSharesIntoList reads
' matching tblShares rows into lvwFolders. Each database routine branches on the back end: an
' ADODB connection for MDB, or the Ex helpers with a table-name prefix for SQL.
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Security
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Runtime.CompilerServices
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports NTFSManagerDynamicAccessControl
Imports Pelvera.Security.DirectorySecurity
Imports Pelvera.NTFSManager.Win32

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form

    Private Sub CollectPermissionOptions(ByRef taskName As String, ByRef folderListView As System.Windows.Forms.ListView, ByRef folderTree As System.Windows.Forms.TreeView, ByVal SearchReportName As String)
        ' On any runtime error, the handler logs it and resumes at ExitHandle. That skips the
        ' DialogResult assignment, so the dialog is not marked OK, but the cursor and the
        ' window-update lock are still restored.
        On Error GoTo ErrHandle
        Dim I As Short
        Dim lngTotalSharesCounter As Integer
        Dim strResId As String
        Dim permissiononlyselectedfolderAceFlag As String
        Dim lstSelectedAccounts As New List(Of String)
        Dim lstSelectedoptions As New List(Of String)
        Dim lstSelectedFolders As New List(Of String)
        strResId = String.Empty
        Me.Refresh()
        Cursor.Current = Cursors.WaitCursor
        lngTotalSharesCounter = 0
        ' Every row of folderListView goes into the folder list, so lngTotalSharesCounter ends
        ' equal to folderListView.Items.Count.
        For I = 0 To folderListView.Items.Count - 1
            lstSelectedFolders.Add(folderListView.Items(I).Text)
            lngTotalSharesCounter = lngTotalSharesCounter + 1
        Next
        ' Account names are trimmed, blanks are skipped, and a name that repeats after trimming is
        ' kept once; for example, rows "Admins", " Admins " and "" yield a single entry.
        For Each itmx As ListViewItem In lvwSelectedAccounts.Items
            If Not String.IsNullOrEmpty(itmx.Text.Trim()) Then
                If Not lstSelectedAccounts.Contains(itmx.Text.Trim()) Then lstSelectedAccounts.Add(itmx.Text.Trim())
            End If
        Next
        ' The option list always gets one label: DenyRadioButton2, else AllowRadioButton, else
        ' _optReadOnly. Example: Allow checked, ReplaceCheckBox unchecked and InheritCheckBox
        ' ticked gives [AllowRadioButton.Text, InheritCheckBox.Text].
        If DenyRadioButton2.Checked Then
            lstSelectedoptions.Add(DenyRadioButton2.Text)
        Else
            If AllowRadioButton.Checked Then
                lstSelectedoptions.Add(AllowRadioButton.Text)
            Else
                lstSelectedoptions.Add(_optReadOnly.Text)
            End If
        End If
        ' When ReplaceCheckBox is checked, one more label is added: _optFullControl takes priority
        ' over ThisFolderRadioButton, and InheritRadioButton's label is the fallback when neither
        ' is checked.
        If ReplaceCheckBox.CheckState = System.Windows.Forms.CheckState.Checked Then
            If _optFullControl.Checked Then
                lstSelectedoptions.Add(_optFullControl.Text)
            Else
                If ThisFolderRadioButton.Checked Then
                    lstSelectedoptions.Add(ThisFolderRadioButton.Text)
                Else
                    lstSelectedoptions.Add(InheritRadioButton.Text)
                End If
            End If
        End If
        ' The two inherit check boxes add their labels independently, so SelectedOptions holds
        ' between one and four entries.
        If _chkInheritPermissions.CheckState = Windows.Forms.CheckState.Checked Then
            lstSelectedoptions.Add(_chkInheritPermissions.Text)
        End If
        If InheritCheckBox.Checked Then
            lstSelectedoptions.Add(InheritCheckBox.Text)
        End If

        PermissionInfo.SelectedOptions = lstSelectedoptions
        PermissionInfo.ResetAllPermissions = IIf(_optReadOnly.Checked, True, False)
        PermissionInfo.AddwithExistAccPermissions = IIf(DenyRadioButton2.Checked, True, False)
        PermissionInfo.ResetExistAccPermissions = IIf(AllowRadioButton.Checked, True, False)
        PermissionInfo.AllowInheritance = IIf(_optFullControl.Checked, True, False)
        PermissionInfo.CopyInheritance = IIf(ThisFolderRadioButton.Checked, True, False)
        PermissionInfo.RemoveInheritance = IIf(InheritRadioButton.Checked, True, False)
        PermissionInfo.RemoveChildExplicity = IIf(_chkInheritPermissions.CheckState = Windows.Forms.CheckState.Checked, True, False)
        ' GetSelectedAceType and GetSelectedApplyonto return strings that are stored on
        ' PermissionInfo below as SelectedAceTypes and SelectedApplyonto.
        permissiononlyselectedfolderAceFlag = GetSelectedAceType()
        strResId = GetSelectedApplyonto()
        CollectSelectedPermissions()
        PermissionInfo.ApplyPermissions = ApplyPermissionList
        ' The folder count is stored as text; for example, three rows give "3".
        PermissionInfo.SharedFolderCounter = CType(lngTotalSharesCounter, String)
        PermissionInfo.GroupsRequired = False
        PermissionInfo.SharedFolderList = lstSelectedFolders
        PermissionInfo.IsDialogCancelled = False
        PermissionInfo.SelectedAceTypes = permissiononlyselectedfolderAceFlag
        PermissionInfo.SelectedApplyonto = strResId
        PermissionInfo.SearchReportName = SearchReportName
        PermissionInfo.SelectedAccounts = lstSelectedAccounts
        PermissionInfo.ResetAllPermissions = IIf(_optReadOnly.Checked, True, False)
        PermissionInfo.AddwithExistAccPermissions = IIf(DenyRadioButton2.Checked, True, False)
        PermissionInfo.ResetExistAccPermissions = IIf(AllowRadioButton.Checked, True, False)
        PermissionInfo.AllowInheritance = IIf(_optFullControl.Checked, True, False)
        PermissionInfo.CopyInheritance = IIf(ThisFolderRadioButton.Checked, True, False)
        PermissionInfo.RemoveInheritance = IIf(InheritRadioButton.Checked, True, False)
        PermissionInfo.IncludeDescendants = IIf(InheritCheckBox.Checked, True, False)
        PermissionInfo.RemoveChildExplicity = IIf(_chkInheritPermissions.CheckState = Windows.Forms.CheckState.Checked, True, False)
        PermissionInfo.ApplyImmediate = IIf(_chkApplyToSubfolders.CheckState = Windows.Forms.CheckState.Checked, True, False)
        ' LockWindowUpdate with a zero handle releases any window-update lock so the form can
        ' repaint. The call is repeated under ExitHandle so the error path releases the lock too.
        LockWindowUpdate(0)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
' Both the success path and Resume from ErrHandle reach ExitHandle. Its On Error Resume Next keeps
' a failure during cleanup from re-entering the handler.
ExitHandle:
        On Error Resume Next
        Cursor.Current = Cursors.Default
        LockWindowUpdate(0)
        Exit Sub
ErrHandle:
        ' The log entry carries the source label "PrepareFolderPermissionsReport", not this
        ' method's own name, so searches of the log must use that label.
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "PrepareFolderPermissionsReport")
        Resume ExitHandle
    End Sub

    ''' <summary>
    ''' Returns True as soon as one host listed for taskName and objectType in the Power Search
    ''' database has no tblStatus row for its report. Returns False when every host has such a row,
    ''' when no host rows are found, or when the connection cannot be opened.
    ''' </summary>
    Private Function ReportExistsInDatabase(ByRef taskName As String, ByRef objectType As String, ByRef strResName As String) As Boolean
        Dim myConn As Object = Nothing
        Dim rs As Object = Nothing
        Dim retVal As Boolean = False
        Dim sqlres As Boolean = False
        Dim hasFoundentry As Boolean = False
        ' The report name is the text after the first hyphen in objectType, so
        ' "Reports-Enumeration-Shares" gives "Enumeration-Shares". With no hyphen, InStr returns 0
        ' and Mid starts at 1, which keeps the whole string.
        Dim reportname As String = Mid(objectType, InStr(objectType, "-") + 1)
        Dim reportResName As String = String.Empty
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            myConn = CreateObject("ADODB.Connection")
            sqlres = OpenConnection(myConn, GObj_DataHandler.DbName("Power Search"))
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            sqlres = OpenDBConnectionEx(myConn, GObj_DataHandler.SingleSQLDbName("Power Search"))
            ' Only the SQL back end sets this table prefix; for MDB, reportResName stays empty, so
            ' the same query text names the plain tables.
            reportResName = GObj_DataHandler.GetTableResName("Power Search")
        End If
        If sqlres Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rs = CreateObject("ADODB.Recordset")
                hasFoundentry = OpenRecordSet(rs, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & Quotes(taskName) & " And [Enum Object Type] = " & Quotes(objectType), myConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                hasFoundentry = OpenRecordsetEx(myConn, rs, "Select * from [" & reportResName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(taskName) & " And [Enum Object Type] = " & Quotes(objectType))
            End If
            If hasFoundentry Then
                While Not rs.EOF
                    Dim strHost As String = rs("Host Name").Value
                    ' A host stored as "CORP\FS01" is reduced to "FS01", and the status lookup
                    ' then searches for Src = "\\FS01".
                    If InStr(strHost, "\") <> 0 Then
                        strHost = Mid(strHost, InStr(strHost, "\") + 1)
                    End If

                    Dim strStatusQuery As String = "Select * from [" & reportResName & "tblStatus] where [Src] = " & Quotes("\\" & strHost) & "  And [ReportName] = " & Quotes(reportname)
                    ' HasData runs the status query against the strResName resource. The first
                    ' host without a status row ends the scan, so later rows are not visited.
                    If Not HasData(strStatusQuery, strResName) Then
                        retVal = True
                        Exit While
                    End If
                    rs.MoveNext()
                End While
                ' The recordset and connection are closed with the helper that matches the back
                ' end that opened them.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rs, True)
                Else
                    CloseRecordsetEx(rs)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(myConn)
            Else
                CloseDBConnectionEx(myConn)
            End If
        End If
        Return retVal
    End Function

    Private Sub BuildAccountTypeList(ByVal taskName As String, ByRef accountListView As System.Windows.Forms.ListView, ByRef dataobjecttypereportname As String, ByRef strResName As String, ByVal boolValue As Boolean, ByVal boolValue1 As Boolean, ByVal boolValue2 As Boolean)
        On Error Resume Next
        Dim strGroupTypes As String = ""
        ' Each flag appends a quoted account type followed by a comma; with boolValue and
        ' boolValue2 set, the result after trimming is "'User','Global Group'".
        If boolValue = True Then strGroupTypes = strGroupTypes & "'User'" & ","
        If boolValue1 = True Then strGroupTypes = strGroupTypes & "'Local Group'" & ","
        If boolValue2 = True Then strGroupTypes = strGroupTypes & "'Global Group'" & ","
        ' The ISEmpty guard skips the trim when no flag is set, because Len minus one would then
        ' be negative.
        If Not ISEmpty(strGroupTypes) Then strGroupTypes = Strings.Left(strGroupTypes, Len(strGroupTypes) - 1)
        ResetSelection()

    End Sub

    ''' <summary>
    ''' Each entry of the form "DOMAIN\HOST" is split into the host after the backslash and the
    ''' domain before it, while a bare "FS01" gives host "FS01" and an empty domain. The credential
    ''' records for all hosts are gathered in list order and passed together to the Enumerator.
    ''' </summary>
    Private Sub EnumerateSharesForHosts(ByVal computerList As List(Of String))
        Dim clsEnum As Enumerator
        Dim DomainNamePassword As DomainUserNameandPasswordInfo
        Dim infoList As List(Of NTFSManagerCommon.DomainUserNameandPasswordInfo)
        Dim strHosts() As String = Nothing
        infoList = New List(Of NTFSManagerCommon.DomainUserNameandPasswordInfo)
        ' These data-handler settings select the shares enumeration tab, and the handler is given
        ' to the Enumerator before any host is processed.
        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        clsEnum = New Enumerator()
        clsEnum.GObj_DataHandler = GObj_DataHandler
        ' A Nothing list skips everything. An empty list still runs the table check and an
        ' enumeration with no credentials.
        If (Not computerList Is Nothing) Then
            Dim lngIndex As Integer
            Dim strHostName As String
            Dim strOrigHostName As String
            Dim strComputerName As String
            If computerList.Count > 0 Then
                ReDim strHosts(computerList.Count - 1)
            End If
            For lngIndex = 0 To computerList.Count - 1
                strComputerName = String.Empty
                strComputerName = computerList(lngIndex).ToString
                strOrigHostName = String.Empty
                strOrigHostName = strComputerName
                If InStr(strComputerName, "\") <> 0 Then
                    strComputerName = Mid(strComputerName, InStr(strComputerName, "\") + 1)
                End If
                strHosts(lngIndex) = strComputerName
                strHostName = String.Empty
                If InStr(strOrigHostName, "\") <> 0 Then
                    strHostName = Mid(strOrigHostName, 1, InStr(strOrigHostName, "\") - 1)
                End If
                DomainNamePassword = New DomainUserNameandPasswordInfo()
                ' The form's window handle is passed with each lookup, and the newly constructed
                ' record is replaced by the one the lookup returns.
                DomainNamePassword = GetComputerDomainNameUserNamePasswordList(strComputerName, Me.Handle.ToInt32, strHostName)
                infoList.Add(DomainNamePassword)
            Next
            ' The Enumerator tables are checked for the active back end before the enumeration
            ' starts.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            clsEnum.CollectFolderWithDictionary(infoList, False)

        End If
        clsEnum = Nothing
        strHosts = Nothing
    End Sub

    ''' <summary>
    ''' Reads the hosts saved for taskName under "Reports-Enumeration-Shares" from the Permission
    ''' Manager database. It resolves each host's credentials the same way EnumerateSharesForHosts
    ''' does, then runs one share enumeration over all of them.
    ''' </summary>
    Private Sub LoadGrantHostsForTask(ByRef taskName As String)
        Dim blnNoSavedHosts As Boolean
        Dim boolValue As Boolean
        Dim intIndex As Short
        Dim pConn As Object = Nothing
        Dim rs As Object = Nothing
        Dim clsEnum As Enumerator
        Dim trow As Boolean
        Dim DomainNamePassword As DomainUserNameandPasswordInfo
        Dim infoList As List(Of NTFSManagerCommon.DomainUserNameandPasswordInfo)
        Dim _BackEndDBResName As String
        Dim strHosts() As String = Nothing
        infoList = New List(Of NTFSManagerCommon.DomainUserNameandPasswordInfo)
        boolValue = False
        trow = False
        _BackEndDBResName = String.Empty
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            pConn = CreateObject("ADODB.Connection")
            boolValue = OpenConnection(pConn, GObj_DataHandler.DbName("Permission Manager"))
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            boolValue = OpenDBConnectionEx(pConn, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            _BackEndDBResName = GObj_DataHandler.GetTableResName("Permission Manager")
        End If
        clsEnum = New Enumerator()
        If boolValue Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rs = CreateObject("ADODB.Recordset")
                ' A client-side cursor is requested so that RecordCount reports the real row
                ' count, which sizes strHosts below; a forward-only server cursor would report -1
                ' instead.
                rs.CursorLocation = CursorLocationEnum.adUseClient
                trow = OpenRecordSet(rs, "Select * from [tblGrantHostsListForObjectEnum] where [TaskName] = " & Quotes(taskName) & " And [Enum Object Type] = " & Quotes("Reports-Enumeration-Shares"), pConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' The SQL branch requests the same client-side cursor through its own helper.
                trow = OpenRecordsetExWithLocation(pConn, rs, "Select * from [" & _BackEndDBResName & "tblGrantHostsListForObjectEnum] where [TaskName] = " & Quotes(taskName) & " And [Enum Object Type] = " & Quotes("Reports-Enumeration-Shares"), CursorLocationEnum.adUseClient)
            End If
            If trow Then
                ' When no rows come back, blnNoSavedHosts is True, the loop below does not run, and
                ' enumeration is skipped. If the connection or query fails, blnNoSavedHosts keeps its
                ' default of False, so enumeration still runs with an empty host list.
                blnNoSavedHosts = rs.EOF
                If Not blnNoSavedHosts Then
                    ' The data handler is set up and the Enumerator tables are checked only when
                    ' at least one saved host exists.
                    GObj_DataHandler.GStr_Resource = "Reports"
                    GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
                    clsEnum.GObj_DataHandler = GObj_DataHandler
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If

                    ' With N rows, strHosts gets slots 0 to N-1. Because intIndex starts at -1,
                    ' the first host lands in slot 0.
                    ReDim strHosts(rs.recordcount - 1)

                End If
                intIndex = -1

                ' Each row's host name is split the same way as in EnumerateSharesForHosts:
                ' "CORP\FS01" yields host "FS01" and domain "CORP".
                While Not rs.EOF
                    Dim strComputerName As String
                    strComputerName = String.Empty
                    Dim strHost As String = rs("Host Name").Value
                    strComputerName = strHost
                    If InStr(strHost, "\") <> 0 Then strHost = Mid(strHost, InStr(strHost, "\") + 1)
                    intIndex = intIndex + 1
                    strHosts(intIndex) = strHost
                    Dim strHostName As String
                    strHostName = String.Empty
                    If InStr(strComputerName, "\") <> 0 Then
                        strHostName = Mid(strComputerName, 1, InStr(strComputerName, "\") - 1)
                    End If
                    DomainNamePassword = New DomainUserNameandPasswordInfo()
                    DomainNamePassword = GetComputerDomainNameUserNamePasswordList(strHost, Me.Handle.ToInt32, strHostName)
                    infoList.Add(DomainNamePassword)
                    rs.MoveNext()
                End While

                ' The recordset is closed only when the query succeeded, but the connection is
                ' closed whenever it was opened.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rs, True)
                Else
                    CloseRecordsetEx(rs)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(pConn)
            Else
                CloseDBConnectionEx(pConn)
            End If
        End If
        If blnNoSavedHosts = False Then
            clsEnum.CollectFolderWithDictionary(infoList, False)
        End If
        clsEnum = Nothing
        strHosts = Nothing


    End Sub

    ''' <summary>
    ''' Fills the form's lvwFolders with the Share Path of every tblShares row whose ServerName is
    ''' among the task's hosts, then selects the first item. Each row's DomainName and
    ''' sharesCollection are passed to AddSharedFolderItem.
    ''' </summary>
    Private Sub LoadSharesIntoList(ByRef lvwFoldersview As System.Windows.Forms.ListView, ByRef StrTaskName As String, ByRef dbName As String, ByRef sharesCollection As Microsoft.VisualBasic.Collection, ByVal FrmEnumTypeCaption As String)
        ' Because of On Error Resume Next, a failed open or row read is skipped silently and
        ' execution continues to the final selection step.
        On Error Resume Next
        Dim blnSQL As Boolean
        Dim objCon As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnSQLRes As Boolean
        blnSQL = False
        blnSQLRes = False
        Dim strHosts As String
        ' The result of GetHostListForTask is appended directly after "in", so it must already be
        ' a parenthesised list of quoted names. An empty result skips all database work.
        strHosts = GetHostListForTask(StrTaskName)
        If Not ISEmpty(strHosts) Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objCon = CreateObject("ADODB.Connection")
                blnSQL = OpenConnection(objCon, dbName)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                blnSQL = OpenDBConnectionEx(objCon, dbName)
            End If
            If blnSQL Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRs = CreateObject("ADODB.Recordset")
                    blnSQLRes = OpenRecordSet(objRs, "Select * from [tblShares] where [ServerName] in " & strHosts, objCon, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' For SQL, FrmEnumTypeCaption serves as the table prefix, the role that
                    ' GetTableResName plays in the other methods, while MDB uses the bare table
                    ' name.
                    blnSQLRes = OpenRecordsetEx(objCon, objRs, "Select * from [" & FrmEnumTypeCaption & "tblShares] where [ServerName] in " & strHosts)
                End If
                If blnSQLRes Then
                    While Not objRs.EOF
                        Call AddSharedFolderItem(lvwFolders, objRs("Share Path").Value, sharesCollection, objRs("DomainName").value)
                        objRs.MoveNext()
                    End While
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRs, True)
                    Else
                        CloseRecordsetEx(objRs)
                    End If
                End If

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objCon)
                Else
                    CloseDBConnectionEx(objCon)
                End If
            End If
        End If

        ' The first item is selected whenever the list has rows, including rows that were already
        ' present before this call.
        If lvwFolders.Items.Count > 0 Then lvwFolders.Items(0).Selected = True

    End Sub

    Private Sub UpdateButtonStates()
        ' cmdCancel is enabled when lvwFolders has items or any item is selected. Or evaluates
        ' both sides, so IsAnySharedFolderSelectedInListview is always called.
        cmdCancel.Enabled = lvwFolders.Items.Count > 0 Or IsAnySharedFolderSelectedInListview(lvwFolders)
        ' _cmdAddAccount follows the folder count only when IsLoadfromModify is False; otherwise
        ' its state is left unchanged.
        If IsLoadfromModify = False Then _cmdAddAccount.Enabled = lvwFolders.Items.Count > 0
    End Sub

End Class
End Namespace
