' Drives the report wizard's built-in report choice and its shared-folder list: picking a node in
' the report tree sets the report key, the step count and the banner text, while folders reach
' lvwFolders either from a text file of UNC paths or from the enumeration database for the
' report's hosts. The import runs inside a progress dialog; BrowseImportFile stores the chosen
' path in _currentProfileName and creates mobjProcessingDialog, and Prepare reads both. The share
' path loads host names for the report, runs EnumerateShareDomains when any host lacks a status
' record, and then lists the shares of those hosts. Both MDB and SQL back ends are handled by
' branching on BackEndDatabase.
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon.ADConnectionManager
Imports NTFSManagerCommon.cSearchInfo
Imports NTFSMANAGER.ReportScheduling
Namespace NTFSMANAGER
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    Private _isCancelled As Boolean = False
    ''' <summary>
    ''' Reused on every click of AddServer, which overwrites its settings each time before passing
    ''' it to ShareSelectionForm.
    ''' </summary>
    Private _searchInfo As New SearchInfo
    Private _accountProfiles As New Dictionary(Of String, String)
    Private _folderProfiles As New Dictionary(Of String, String)
    Private _indexLookup As New Dictionary(Of Integer, String)
    Private WithEvents objStatusUpdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(True)
    Private _pendingCount As Integer = 0
    Private _cancelRequested As Boolean = False

    Private Sub BrowseImportFile(sender As Object, e As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
        On Error GoTo L0
        With MainForm.dlgOpen
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            '~ SET VALUES REQUIRED FOR OPEN DIALOG BOX ~~~~~
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            .FileName = ""
            .Filter = "Text Documents (*.txt)|*.txt"
            ' Cleared before the dialog opens, so that cancelling leaves it empty and the import
            ' below is skipped.
            _currentProfileName = ""
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            '~ OPEN DIALOG BOX ~
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                _currentProfileName = .FileName
            End If
        End With
        'This condition holds true only if user selects a file
        If Not (ISEmpty(_currentProfileName)) Then
            ' The form is handed to the controller as its data collector; Prepare later relies on
            ' this mobjProcessingDialog instance and on _currentProfileName being set.
            mobjProcessingDialog = New ReportScheduling.ProgressDialogController
            mobjProcessingDialog.DialogCaption = "Importing..."
            mobjProcessingDialog.DataCollectorObject = Me
            mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialogForm
            mobjProcessingDialog.ShowDialog()

        End If
        Exit Sub
L0:
        ' Any failure while opening the dialog or starting the import is only logged, and the
        ' wizard stays as it was.
        WriteToLog(Err.Number, Err.Description, "frmPowerExport", "cmdImportFolderUNCPathFromFile_Click")
    End Sub
    Private Sub RemoveListItem2(ByRef lvwListview As System.Windows.Forms.ListView, ByRef itemIndex As Integer)
        ' The index must already exist in the list, because ListView.Items.RemoveAt throws when it
        ' is out of range.
        lvwListview.Items.RemoveAt(itemIndex)
    End Sub
#Region " Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        _isInitialLoad = True
    End Sub
#End Region

    Private Sub HandleReportNodeSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwBuiltinReport.AfterSelect
        _reportSelection.ReportName = e.Node.Text
        _reportSelection.ReportKey = e.Node.Name
        Dim intReportIndex As Integer
        ' The flag is true only when the selected node differs from the one seen last time;
        ' choosing the same node again clears it.
        If _currentDomain <> tvwBuiltinReport.SelectedNode.Name Then
            _isInitialLoad = True
            _currentDomain = tvwBuiltinReport.SelectedNode.Name
        Else
            _isInitialLoad = False
        End If
        'Set Report Number for a report name
        If _reportSelection.ReportKey <> "" Then
            ' Takes the digits after "Report", so "Report150" becomes 150; with an empty key the
            ' index stays 0.
            intReportIndex = Replace(_reportSelection.ReportKey, "Report", "")

        End If
        ' Bounds are exclusive. Report150 gives 4 steps, Report221 gives 3 and Report215 gives 2,
        ' while Report100, Report200 or an empty key (0 gives 3) fall into the other branches as
        ' the comparisons decide.
        If intReportIndex < 100 Then
            _totalSteps = 3
        ElseIf intReportIndex > 100 And intReportIndex < 200 Then
            _totalSteps = 4
        ElseIf intReportIndex > 200 And intReportIndex < 300 Then
            If intReportIndex > 220 Then
                _totalSteps = 3
            Else
                _totalSteps = 2
            End If
        Else
            _totalSteps = 2
        End If
        lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_totalSteps)
        UpdateBannerForStep()
        ' Only leaf nodes whose image key is "Report" count as a chosen report; group nodes show a
        ' hint and disable cmdCancel.
        If e.Node.ImageKey = "Report" Then
            TitleLabel.Text = "Select a report from the available Built-in Reports."
            PathTextBox.Text = CStr(e.Node.Tag)
            Me.Text = "Built-in Reports" & " - " & e.Node.Text
            cmdCancel.Enabled = True
            _reportSelection.ReportName = e.Node.Text
            _reportSelection.ReportKey = e.Node.Name
        Else
            TitleLabel.Text = Space(13) & e.Node.Text & vbNewLine & "        ......Select any of the child reports to proceed"
            cmdCancel.Enabled = False
            Me.Text = "Built-in Reports"
            PathTextBox.Text = "Select a report from the available Built-in Reports."
        End If
    End Sub

    Private Sub HandleSelectAllFoldersChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSelectAllFolders.CheckStateChanged
        ' Applies the header checkbox to every folder item, then enables cmdCancel only while at
        ' least one folder remains checked.
        ModifyListItemCheckState(lvwFolders, chkSelectAllFolders.CheckState = CheckState.Checked)
        cmdCancel.Enabled = IsAnySharedFolderSelectedInListview(lvwFolders)
    End Sub

    ''' <summary>
    ''' Imports the list of UNC folder paths from the selected file and reports whether the import succeeded
    ''' </summary>
    Public Sub Prepare()
        Dim blnSuccessfullyImported As Boolean
        ' Without a processing dialog no import runs, blnSuccessfullyImported stays False and the
        ' failure message is shown.
        If mobjProcessingDialog IsNot Nothing Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _currentProfileName & """. Please wait...")
            blnSuccessfullyImported = ImportUNCFolderPathListFromFile(_currentProfileName)
            mobjProcessingDialog.CloseDialog()
        End If
        ' Buttons are refreshed after the dialog closes, so they reflect the folders that were
        ' just added.
        UpdateFolderButtons()
        If blnSuccessfullyImported Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Manager")
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
        End If
    End Sub

    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        On Error GoTo L1
        Dim blnImportedList As Boolean
        Dim strInputLine As String = ""
        ' Remains 0 when no file was opened, which tells the cleanup at L0 whether to close
        ' anything.
        Dim intFileId As Int16
        If Not (ISEmpty(strFilePathName)) Then
            Cursor.Current = Cursors.WaitCursor
            intFileId = FreeFile()
            FileOpen(intFileId, strFilePathName, OpenMode.Input)
            Dim blnValidUNCPath As Boolean
            While Not (EOF(intFileId))
                ' Input reads one comma-delimited field at a time, so a line holding commas is
                ' handled as several entries.
                Input(intFileId, strInputLine)
                strInputLine = Trim(strInputLine)
                ' Strips one trailing backslash, so "\\srv\share\" becomes "\\srv\share" before it
                ' is checked and used as a key.
                If Strings.Right(strInputLine, 1) = "\" Then
                    strInputLine = Mid(strInputLine, 1, Len(strInputLine) - 1)
                End If
                blnValidUNCPath = IsValidUNCPath(Trim(strInputLine))
                If blnValidUNCPath Then
                    If mobjProcessingDialog IsNot Nothing Then
                        mobjProcessingDialog.SetReportItemDescription(strInputLine)
                    End If

                    Dim strServerName As String = String.Empty
                    Dim strNTFSAccountDomainName As String = String.Empty
                    Dim strNTFSAccountName As String = String.Empty
                    Dim strErrDescription As Object = Nothing
                    GetComputerNameFromUncPath(strInputLine, strServerName)
                    ' Resolves the domain and account of the server that hosts the share; empty
                    ' results leave the folder without an account tag.
                    GetComputerDomainName(strServerName, Nothing, Nothing, True, Me.Handle.ToInt32, strNTFSAccountDomainName, strNTFSAccountName, strErrDescription)

                    If Not (ISEmpty(strNTFSAccountDomainName)) And Not (ISEmpty(strNTFSAccountName)) Then
                        Dim strDomainAndAccountName As String = String.Empty
                        ' The tag takes the form "D" followed by domain, backslash and account,
                        ' for example "DCORP\SRV1$" when the lookup returns "CORP" and "SRV1$".
                        strDomainAndAccountName = "D" & strNTFSAccountDomainName & "\" & strNTFSAccountName
                        AddFolderItem(lvwFolders, strInputLine, _sharedFolderCollection, strDomainAndAccountName)
                    Else
                        AddFolderItem(lvwFolders, strInputLine, _sharedFolderCollection, "")
                    End If
                    ' Finds the item just added by its lowercased, trimmed path as the ListView
                    ' key and checks it, so imported folders arrive selected.
                    lvwFolders.Items.Item(LCase(Trim(strInputLine))).Checked = True
                    ' The function returns True once at least one line is a valid UNC path and the
                    ' loop finishes without an error.
                    blnImportedList = True
                End If
            End While
        End If
L0:
        ' Runs on both the normal path and the error path, so the file handle is released and the
        ' wait cursor is reset either way.
        If intFileId <> 0 Then
            FileClose(intFileId)
        End If
        Cursor.Current = Cursors.Default
        ImportUNCFolderPathListFromFile = blnImportedList
        Exit Function
L1:
        WriteToLog(Err.Number, Err.Description, "frmPowerExport", "ImportUNCFolderPathListFromFile")
        ' After any error the result is False, even if some lines were already added to the list.
        blnImportedList = False
        Resume L0
    End Function
    ''' <summary>
    ''' Appends each distinct, non-empty "Host Name" stored for the given report in the Reports
    ''' database to selectedSources, leaving the entries already in the list in place.
    ''' </summary>
    Private Sub LoadHostNames(ByVal strReportName As String, ByRef selectedSources As List(Of String))
        Dim objConnection As Object = Nothing
        Dim objrecordSet As Object = Nothing
        Dim blnIsOpen As Boolean = False
        Dim blnGotData As Boolean = False
        Dim tableResKey As String = String.Empty
        Dim strServerName As String
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            blnIsOpen = OpenConnection(objConnection, GObj_DataHandler.DbName("Reports"))
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' With SQL, the table name is built from a resource prefix, while MDB uses the bare
            ' table name.
            blnIsOpen = OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Reports"))
            ''Return table name from resource file.
            tableResKey = GObj_DataHandler.GetTableResName("Reports")
        End If
        If blnIsOpen Then
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objrecordSet = CreateObject("ADODB.Recordset")
                blnGotData = OpenRecordSet(objrecordSet, "Select * from tblHostsListForObjectEnum where [Report Name] = " & Quotes(strReportName), objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnGotData = OpenRecordsetEx(objConnection, objrecordSet, "Select * from [" & tableResKey & "tblHostsListForObjectEnum" & "] where [Report Name] = " & Quotes(strReportName))
            End If
            If blnGotData Then
                While Not (objrecordSet.eof)
                    strServerName = String.Empty
                    strServerName = objrecordSet("Host Name").value

                    If Not (ISEmpty(strServerName)) Then
                        ' Skips duplicates, so a host listed twice for the report appears once.
                        If Not selectedSources.Contains(strServerName) Then selectedSources.Add(strServerName)
                    End If
                    objrecordSet.MoveNext()
                End While
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(objrecordSet, True)
                Else
                    'SQL
                    Call CloseRecordsetEx(objrecordSet)
                End If
            End If
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call CloseConnection(objConnection)
            Else
                Call CloseDBConnectionEx(objConnection)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True as soon as any source has no row in the status table for the enumeration
    ''' report, meaning enumeration is still needed. It returns False for an empty list.
    ''' </summary>
    Private Function AnyHostNotRecorded(ByRef reportSources As List(Of String), ByRef reportName As String, ByRef dbSourceName As String) As Boolean
        Dim strQuery As String = ""
        Dim strSource As String
        Dim strReportName As String = String.Empty
        Dim blnShowReport As Boolean = False
        ''''start Report name Without server name
        strReportName = Mid(reportName, InStr(reportName, "-") + 1)
        If reportSources.Count > 0 Then
            For Each strReportSource As String In reportSources
                ' "CORP\SRV1" becomes "SRV1". A source without a backslash loses its first
                ' character, so "DSRV1" becomes "SRV1".
                If InStr(strReportSource, "\") <> 0 Then
                    strSource = Mid(strReportSource, InStr(strReportSource, "\") + 1)
                Else
                    strSource = Mid(strReportSource, 2)
                End If
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    strQuery = "Select * from [tblStatus] where [Src] = " & Quotes("\\" & strSource) & "  And " & "[ReportName] = " & Quotes(strReportName)
                Else
                    strQuery = "Select * from [BRtblStatus] where [Src] = " & Quotes("\\" & strSource) & "  And " & "[ReportName] = " & Quotes(strReportName)
                End If
                ' An empty result means this host has not been recorded, so the loop stops early.
                If Not (HasData(strQuery, dbSourceName)) Then '''(If the query result is empty then the report is not completed yet)
                    blnShowReport = True
                    Exit For 'break the for loop
                End If
            Next
        End If

        Return blnShowReport
    End Function
    ''' <summary>
    ''' Loads the shared folders of the given servers from the enumeration database into the "Folder(s)" listview.
    ''' </summary>
    ''' <remarks>objSelectedSources contains list of enumerated servers</remarks>
    Private Sub LoadSharesForServers(ByRef lvwSources As ListView, ByRef strVNFieldName As String, ByRef colAccountDetails As Collection, ByVal objSelectedSources As List(Of String))
        ' Errors are ignored line by line, so a failed connection or a missing column only leaves
        ' fewer folders in the list.
        On Error Resume Next
        Dim objConnection As Object = Nothing
        Dim objrecordSet As Object = Nothing
        Dim strSourceName As String
        Dim strSource As String = ""
        If objSelectedSources IsNot Nothing Then
            If objSelectedSources.Count > 0 Then 'Make the query
                For Each strServerName As String In objSelectedSources
                    strSourceName = strServerName
                    ' Unlike AnyHostNotRecorded, a name without a backslash is kept whole here.
                    If InStr(strSourceName, "\") <> 0 Then
                        strSourceName = Mid(strSourceName, InStr(strSourceName, "\") + 1)
                    End If
                    strSource = strSource & Quotes("\\" & strSourceName) & ","
                Next
            End If
        End If
        If Len(strSource) Then
            ' Turns the list into an SQL IN clause: sources "CORP\SRV1" and "SRV2" give
            ' ("\\SRV1","\\SRV2") after the trailing comma is dropped.
            strSource = "(" & Strings.Left(strSource, Len(strSource) - 1) & ")"
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                If OpenConnection(objConnection, strVNFieldName) Then
                    objrecordSet = CreateObject("ADODB.Recordset")
                    If OpenRecordSet(objrecordSet, "Select * from [tblShares]" & " where [ServerName] in " & strSource, objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                        While Not (objrecordSet.EOF)
                            ' Each share is added to lvwFolders and _sharedFolderCollection
                            ' together with the domain name stored for its row.
                            AddFolderItem(lvwFolders, objrecordSet("Share Path").Value, _sharedFolderCollection, objrecordSet("DomainName").value)
                            objrecordSet.MoveNext()
                        End While
                        CloseRecordset(objrecordSet, True)
                    End If
                    CloseConnection(objConnection)
                End If
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If OpenDBConnectionEx(objConnection, strVNFieldName) Then
                    If OpenRecordsetEx(objConnection, objrecordSet, "Select * from [EnumerationtblShares]" & " where [ServerName] in " & strSource) Then
                        While Not (objrecordSet.EOF)
                            AddFolderItem(lvwFolders, objrecordSet("Share Path").Value, _sharedFolderCollection, objrecordSet("DomainName").value)
                            objrecordSet.MoveNext()
                        End While
                        CloseRecordsetEx(objrecordSet)
                    End If
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        End If
        ' Selecting the first item gives the list a focus point whenever shares were loaded.
        If lvwFolders.Items.Count > 0 Then
            lvwFolders.Items(0).Selected = True
        End If
    End Sub
    Private Sub ShowEnterpriseSharesDialog(sender As Object, e As System.EventArgs) Handles AddServer.Click
        On Error Resume Next
        IsInputAlreadyGiven = True
        _searchInfo.IsPermissionsReport = True
        _searchInfo.ReportID = _reportSelection.ReportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _reportSelection.ReportKey
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        ' Only these report keys set the enumeration object type to 1; every other report uses 2.
        If _reportSelection.ReportKey = "Report213" Or _reportSelection.ReportKey = "Report222" Or _reportSelection.ReportKey = "Report211" Or _reportSelection.ReportKey = "Report213" Or _reportSelection.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = 1
        Else
            _searchInfo.EnumObjectType = 2
        End If
        ShareSelectionForm.gobjReportInfo = _searchInfo
        Dim objresults As DialogResult = Windows.Forms.DialogResult.None
        ' Shown modally; shares are collected from its enterprise tree only when the user confirms
        ' with OK.
        objresults = ShareSelectionForm.ShowDialog()
        If objresults = Windows.Forms.DialogResult.OK Then
            CollectSelectedShares(ShareSelectionForm.tvwEnterprise, False, True)
        End If
        ShareSelectionForm = Nothing

        ' The database-driven loading runs only when the input did not come from the program
        ' itself.
        If Not Me.IsInputFromProgram Then

            ' Report222 to Report225 take the specific-user path; all other keys go to the server
            ' path, which has its own index guard.
            If _reportSelection.ReportKey = "Report222" Or _reportSelection.ReportKey = "Report223" Or _reportSelection.ReportKey = "Report224" Or _reportSelection.ReportKey = "Report225" Then
                Me.ProcessSpecicUserShareInput()
            Else
                Me.ProcessServerShareInput()
            End If

        End If
        ' The folders button reflects whatever is in the list after both the dialog and the
        ' database loading.
        ShowFoldersButton.Enabled = lvwFolders.Items.Count > 0
    End Sub
    Public Sub ProcessServerShareInput()
        Dim intReportIndex As Int16 = Replace(_reportSelection.ReportKey, "Report", "")
        ' Runs only for report numbers below 220, so for example Report221 passes through here
        ' without any effect.
        If intReportIndex < 220 Then
            Dim colReports As New List(Of String)
            LoadHostNames(_reportSelection.ReportKey, colReports)
            Cursor.Current = Cursors.WaitCursor
            ' IIf evaluates both database-name arguments before choosing one, so both names are
            ' computed on every call.
            If AnyHostNotRecorded(colReports, "Reports-Enumeration-Shares", IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                ' Enumeration runs before the shares are read, so newly enumerated hosts can show
                ' up in the list that follows.
                EnumerateShareDomains(colReports)
            End If
            LoadSharesForServers(lvwFolders, IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), _sharedFolderCollection, colReports)
            UpdateFolderButtons()
            ' Proceeding stays disabled until at least one loaded folder is checked.
            cmdCancel.Enabled = IsAnySharedFolderSelectedInListview(lvwFolders)
            Cursor.Current = Cursors.Default
        End If
    End Sub
    Public Sub ProcessSpecicUserShareInput()
        Dim intReportIndex As Int16 = Replace(_reportSelection.ReportKey, "Report", "")
        ' Mirrors ProcessServerShareInput for report numbers above 220; number 220 itself is
        ' handled by neither method.
        If intReportIndex > 220 Then
            Dim colReports As New List(Of String)
            LoadHostNames(_reportSelection.ReportKey, colReports)
            Cursor.Current = Cursors.WaitCursor
            If AnyHostNotRecorded(colReports, "Reports-Enumeration-Shares", IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                EnumerateShareDomains(colReports)
            End If
            LoadSharesForServers(lvwFolders, IIf(BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), _sharedFolderCollection, colReports)
            UpdateFolderButtons()
            cmdCancel.Enabled = IsAnySharedFolderSelectedInListview(lvwFolders)
            Cursor.Current = Cursors.Default
        End If
    End Sub
End Class
End Namespace
