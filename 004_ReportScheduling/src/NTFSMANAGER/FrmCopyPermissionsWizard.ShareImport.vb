' Puts share and folder UNC paths into the wizard's source or target list view from three sources:
' a share selection dialog, a text file imported under a progress dialog, or a saved profile
' picked in a combo box. Which list view and profile combo are used is decided from the selected
' tab's text, and the result is kept in the shared fields _activeListView and _profileComboBox.
' File import is split in two: a click handler stores _importFilePath and creates
' mobjProcessingDialog with this form as its data collector, then Prepare reads both and runs the
' import. NeedsReportRefresh and EnumerateSharesFromPaths deal with the analysis database: the
' first checks it for status rows, the second sets up and runs share enumeration.
Imports System.IO
Imports NTFSManagerAnalyser
Imports NTFSManagerCommon
Imports App
Imports ReportScheduling
Namespace NTFSMANAGER
Partial Public Class FrmCopyPermissionsWizard
    Inherits Form



    ''' <summary>
    ''' Returns True as soon as one folder path has no status row for this report, and False when
    ''' every path has one. An empty list gives False and runs no query. The report name is the
    ''' logon user text after its first "-", so "DOM-Report211" gives "Report211". Text with no "-"
    ''' is used whole, because InStr returns 0 and Mid then starts at position 1.
    ''' </summary>
    Private Function NeedsReportRefresh(ByRef r_dctFolderPathList As List(Of String), ByRef strLogonUser As String, ByRef strAnalysisDb As String, ByVal p_strEnumType As String) As Boolean

        Dim dctFolderPathEnumerator As List(Of String).Enumerator

        Dim strCurrentFolderPath As String
        Dim blnScanReqd As Boolean
        Dim strSqlQuery As String = String.Empty
        Dim strSharePath As String
        Dim strReportName As String

        blnScanReqd = False

        strReportName = Mid(strLogonUser, (InStr(strLogonUser, "-") + 1))

        If r_dctFolderPathList.Count > 0 Then

            ' With an MDB back end the status table name takes no prefix. The parameter is ByVal,
            ' so clearing it here does not change the caller's value.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                p_strEnumType = String.Empty
            End If

            dctFolderPathEnumerator = r_dctFolderPathList.GetEnumerator
            Do While dctFolderPathEnumerator.MoveNext

                strCurrentFolderPath = dctFolderPathEnumerator.Current
                ' The share path is the text after the first backslash, so "CORP\srv01\share"
                ' becomes "srv01\share" and the query looks for "\\srv01\share". With no backslash
                ' only the first character is dropped, so "Xsrv" becomes "srv".
                If InStr(strCurrentFolderPath, "\") <> 0 Then
                    strSharePath = Mid(strCurrentFolderPath, (InStr(strCurrentFolderPath, "\") + 1))
                Else
                    strSharePath = Mid(strCurrentFolderPath, 2)
                End If

                strSqlQuery = "Select * from [" & p_strEnumType & "tblStatus]where [Src] = " & Quotes("\\" & strSharePath) & "  And [ReportName] = " & Quotes(strReportName)

                ' The loop stops at the first path whose query returns no data, so the paths after
                ' it are never checked.
                If Not HasData(strSqlQuery, strAnalysisDb) Then
                    blnScanReqd = True
                    Exit Do
                End If
            Loop

        End If

        NeedsReportRefresh = blnScanReqd

    End Function

    ''' <summary>
    ''' Each entry is read as "domain\computer". The method builds one credential record per entry,
    ''' makes sure the enumerator tables exist for the current back end, and then hands all records
    ''' to the collector in a single call. A Nothing list skips all of this; an empty list still
    ''' runs the table check and the collector, with no records.
    ''' </summary>
    Private Sub EnumerateSharesFromPaths(ByVal dctFolderPathList As List(Of String))

        Dim objCollector As NTFSManagerAnalyser.Enumerator

        Dim intEnum As Integer

        Dim dctDomainUserNameandPasswordInfoInfoList As List(Of DomainUserNameandPasswordInfo)
        Dim objDomainUserNameandPasswordInfoInfo As DomainUserNameandPasswordInfo

        Dim strServerLogOnUserNames() As String = Nothing

        Dim strComputerName As String
        Dim strFolder As String
        Dim strComputerDomainName As String

        dctDomainUserNameandPasswordInfoInfoList = New List(Of DomainUserNameandPasswordInfo)


        ' These values are set on the shared data handler before the collector gets the same
        ' handler object, so the enumeration runs under the "Reports" resource and tab.
        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"


        objCollector = New NTFSManagerAnalyser.Enumerator
        objCollector.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        If Not dctFolderPathList Is Nothing Then
            If dctFolderPathList.Count > 0 Then
                ' The array is sized only when there are entries; with zero entries the loop below
                ' does not run, so it is never indexed.
                ReDim strServerLogOnUserNames(dctFolderPathList.Count - 1)
            End If

            For intEnum = 0 To (dctFolderPathList.Count - 1) Step +1

                strComputerName = String.Empty
                strComputerName = dctFolderPathList(intEnum).ToString()
                strFolder = String.Empty
                strFolder = strComputerName

                ' For "CORP\srv01" the computer name becomes "srv01" and the domain becomes
                ' "CORP". An entry with no backslash keeps the whole text as the computer name and
                ' leaves the domain empty.
                If InStr(strComputerName, "\") <> 0 Then
                    strComputerName = Mid(strComputerName, (InStr(strComputerName, "\") + 1))

                End If

                strServerLogOnUserNames(intEnum) = strComputerName

                strComputerDomainName = String.Empty
                If InStr(strFolder, "\") <> 0 Then
                    strComputerDomainName = Mid(strFolder, 1, (InStr(strFolder, "\") - 1))
                End If

                objDomainUserNameandPasswordInfoInfo = New DomainUserNameandPasswordInfo

                ' The form's window handle is passed as an Integer together with the computer name
                ' and domain. Whatever record comes back is added to the list as is.
                objDomainUserNameandPasswordInfoInfo = GetComputerDomainNameUserNamePasswordList(strComputerName, Me.Handle.ToInt32, strComputerDomainName)
                dctDomainUserNameandPasswordInfoInfoList.Add(objDomainUserNameandPasswordInfoInfo)

            Next


            ' Only the MDB and SQL back ends get a table check; any other value goes straight to
            ' collection.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            objCollector.CollectFolderWithDictionary(dctDomainUserNameandPasswordInfoInfoList, False)

        End If

        objCollector = Nothing
        strServerLogOnUserNames = Nothing

    End Sub

    Private Sub OnSelectSharesClicked(sender As System.Object, e As System.EventArgs) Handles ViewLogButton.Click
        ' Any runtime error in this handler is skipped, and execution continues with the next
        ' statement.
        On Error Resume Next

        Dim blnAllSharesSelected As Boolean
        Dim dlgResult As DialogResult

        dlgResult = New DialogResult

        mGlob.IsInputAlreadyGiven = True

        _isUpdating = False

        _searchInfo.IsPermissionsReport = True
        _searchInfo.ReportID = _permissionManagerInfo.ReportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _permissionManagerInfo.ReportKey
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection

        ' These report keys select enumeration object type 1; every other key selects type 2.
        If _permissionManagerInfo.ReportKey = "Report213" Or _permissionManagerInfo.ReportKey = "Report222" Or _permissionManagerInfo.ReportKey = "Report211" Or _permissionManagerInfo.ReportKey = "Report213" Or _permissionManagerInfo.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = 1
        Else
            _searchInfo.EnumObjectType = 2
        End If


        My.Forms.ShareSelectionForm.gobjReportInfo = _searchInfo
        dlgResult = My.Forms.ShareSelectionForm.ShowDialog()
        If dlgResult = DialogResult.Cancel Then
            ' Setting the default form instance to Nothing disposes it, so the next use of
            ' My.Forms.ShareSelectionForm creates a fresh dialog.
            My.Forms.ShareSelectionForm = Nothing
            Exit Sub
        End If

        blnAllSharesSelected = False
        ' An empty SearchCollection after the dialog is treated as "all shares selected".
        If SearchCollection.Count = 0 Then
            blnAllSharesSelected = True
        Else
            blnAllSharesSelected = False
        End If

        ' The tree is read from the dialog before the instance is released on the next line; the
        ' reverse order would read a new, empty form.
        CollectSelectedShares(My.Forms.ShareSelectionForm.tvwEnterprise, False, blnAllSharesSelected)
        My.Forms.ShareSelectionForm = Nothing

        ' Input supplied by the program skips the per-report processing. Reports 222 to 225 go
        ' through the user-specific share path; all other reports use server share processing.
        If Not IsInputFromProgram Then
            If _permissionManagerInfo.ReportKey = "Report222" Or _permissionManagerInfo.ReportKey = "Report223" Or _permissionManagerInfo.ReportKey = "Report224" Or _permissionManagerInfo.ReportKey = "Report225" Then
                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()
            End If
        End If

        UpdateRemoveButton()

    End Sub

    ''' <summary>
    ''' Tab text "1" selects the source list and "2" the target list. Any other tab leaves the
    ''' caller's reference unchanged, so it keeps whatever list it held before.
    ''' </summary>
    Private Sub GetActiveListView(ByRef objListViewSelected As ListView)

        Dim strSelected As Integer
        strSelected = MainTabs.SelectedTab.Text

        If strSelected = "1" Then
            objListViewSelected = SourcePermissionsList
        ElseIf strSelected = "2" Then
            objListViewSelected = TargetPermissionsList
        End If

    End Sub

    ''' <summary>
    ''' Uses the same tab rule as GetActiveListView to pick the source or target profile combo box.
    ''' </summary>
    Private Sub GetActiveProfileComboBox(ByRef r_objComboBoxSelected As ComboBox)

        Dim strSelected As Integer
        strSelected = MainTabs.SelectedTab.Text

        If strSelected = "1" Then
            r_objComboBoxSelected = SourceDriveComboBox
        ElseIf strSelected = "2" Then
            r_objComboBoxSelected = TargetDriveComboBox
        End If

    End Sub

    ''' <summary>
    ''' Uses the main form's shared open dialog, limited to .txt files. When the path is not empty,
    ''' the import runs inside a modal progress dialog whose controller calls back into this form.
    ''' Cancelling the file dialog returns at once without refreshing any button state.
    ''' </summary>
    Private Sub OnImportClick(sender As System.Object, e As System.EventArgs) Handles PreviousButton.Click
        On Error GoTo Handler

        My.Forms.MainForm.dlgOpen.FileName = ""
        My.Forms.MainForm.dlgOpen.Filter = "Text Documents (*.txt)|*.txt"

        If My.Forms.MainForm.dlgOpen.ShowDialog() = DialogResult.OK Then
            _importFilePath = My.Forms.MainForm.dlgOpen.FileName


            If Not ISEmpty(_importFilePath) Then
                mobjProcessingDialog = New ReportScheduling.ProgressDialogController
                mobjProcessingDialog.DialogCaption = "Importing..."
                mobjProcessingDialog.DataCollectorObject = Me
                mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialogForm
                mobjProcessingDialog.ShowDialog()
            End If
        Else
            Exit Sub
        End If

        ' These refreshes run after the progress dialog closes, so they see the entries the import
        ' added.
        UpdateSourceOptionsState()
        UpdateAddRemoveButtons()

        Exit Sub
Handler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "btnImport_Click")
    End Sub

    ''' <summary>
    ''' Reads the file with legacy Input, which returns one comma- or line-delimited field at a
    ''' time, so a line holding commas gives several entries; strError holds each entry, not an
    ''' error. Returns True only if at least one path reached the list view. A domain failure stops
    ''' the whole import, and the entries after it are never read.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        On Error GoTo ErrorHandler
        Dim blnStatus As Boolean
        Dim strError As String
        Dim strADName As String
        Dim intFileNumber As Short

        Dim strComputerName As String
        Dim strComputerDomainName As String
        Dim strAccountName As String

        Dim strLogOnUserName As String

        Dim varErrorList As Object

        strError = ""


        If Not ISEmpty(strFilePathName) Then


            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            intFileNumber = FreeFile()

            FileOpen(intFileNumber, strFilePathName, OpenMode.Input)
            _isUpdating = False

            Do While Not EOF(intFileNumber)

                Input(intFileNumber, strError)
                strError = Trim(strError)

                ' A trailing backslash is removed, so "\\srv\share\" and "\\srv\share" count as
                ' the same entry for the duplicate check.
                If Microsoft.VisualBasic.Right(strError, 1) = "\" Then
                    strError = Mid(strError, 1, Len(strError) - 1)
                End If

                ' The list view is chosen again for each entry, from the tab that is selected at
                ' that moment.
                GetActiveListView(_activeListView)
                If ListItemPresent(_activeListView, strError) Then
                    Continue Do
                End If

                If IsValidUNCPath(Trim(strError)) Then

                    If Not (mobjProcessingDialog Is Nothing) Then
                        mobjProcessingDialog.SetReportItemDescription(strError)
                    End If

                    strComputerName = String.Empty
                    strComputerDomainName = String.Empty
                    strAccountName = String.Empty

                    varErrorList = Nothing
                    strLogOnUserName = String.Empty

                    ' In the non-full version the domain lookup and its checks run in this block
                    ' as well as in the lookup below, which runs for every version.
                    If GB_FullVersion = False Then
                        If GetComputerNameFromUncPath(strError, strComputerName) Then

                            If GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strComputerDomainName, strAccountName, varErrorList) Then

                                If ISEmpty(strComputerDomainName) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", vbExclamation, "NTFS Security Manager")
                                    Exit Do
                                End If

                            Else

                                strLogOnUserName = "An unknown error occurred."

                                If Not IsNothing(varErrorList) Then
                                    ' When an error list came back, element 1 replaces the generic
                                    ' message shown to the user.
                                    strLogOnUserName = varErrorList(1)
                                    varErrorList = Nothing
                                End If

                                MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & strLogOnUserName, vbExclamation, "NTFS Security Manager")

                                Exit Do
                            End If
                        End If
                    End If

                    If GetComputerNameFromUncPath(strError, strComputerName) Then
                        If GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strComputerDomainName, strAccountName, varErrorList) Then
                            If ISEmpty(strComputerDomainName) Then
                                MsgBox("Unable to determine the domain to which the computer belongs.", vbExclamation, "NTFS Security Manager")
                                Exit Do
                            End If
                        Else

                            strLogOnUserName = "An unknown error occurred."

                            If Not IsNothing(varErrorList) Then
                                strLogOnUserName = varErrorList(1)
                                varErrorList = Nothing
                            End If

                            MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & strLogOnUserName, vbExclamation, "NTFS Security Manager")
                            Exit Do
                        End If
                    End If
                    ' With both a domain and an account name, the entry is tagged "D" + domain +
                    ' "\" + account; for example, CORP and svc give "DCORP\svc". Otherwise it is
                    ' added with an empty tag.
                    If (Not ISEmpty(strComputerDomainName) And Not ISEmpty(strAccountName)) Then
                        strADName = String.Empty
                        strADName = "D" & strComputerDomainName & "\" & strAccountName
                        ' Paths that are neither an existing directory nor an existing file are
                        ' skipped without a message and do not count toward success.
                        If Not Directory.Exists(strError) And Not File.Exists(strError) Then
                            Continue Do
                        End If
                        GetActiveListView(_activeListView)
                        AddSharePathToListSecond(_activeListView, strError, SearchCollection, strADName)
                    Else
                        If Not Directory.Exists(strError) And Not File.Exists(strError) Then
                            Continue Do
                        End If
                        GetActiveListView(_activeListView)
                        AddSharePathToListSecond(_activeListView, strError, SearchCollection, "")
                    End If
                    blnStatus = True
                End If
            Loop
        End If
' Reached both at normal completion and through Resume from the error handler. A nonzero file
' number is read as True, so the file is closed only if FreeFile had assigned one.
CleanUp:
        If intFileNumber Then
            FileClose(intFileNumber)
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
        ImportUNCFolderPathListFromFile = blnStatus

        Exit Function
' After any runtime error the result is False, even if some entries were already added.
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "ImportUNCFolderPathListFromFile")
        blnStatus = False
        Resume CleanUp
    End Function
    ''' <summary>
    ''' Runs the import only when a progress controller exists: it hides Cancel, shows the file
    ''' name, imports, then closes the dialog. With no controller, blnStatus keeps its default False
    ''' and the failure message is shown.
    ''' </summary>
    Public Sub Prepare()

        Dim blnStatus As Boolean

        If Not mobjProcessingDialog Is Nothing Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _importFilePath & """. Please wait...")
            blnStatus = ImportUNCFolderPathListFromFile(_importFilePath)
            mobjProcessingDialog.CloseDialog()
        End If

        If blnStatus Then
            ' The success message is suppressed when _isUpdating is True.
            If _isUpdating = False Then
                MsgBox("Imported successfully.", vbInformation, "NTFS Security Manager")
            End If
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", vbExclamation, "NTFS Security Manager")
        End If

    End Sub

    ''' <summary>
    ''' Works like the source import handler, but it does not refresh source options or add/remove
    ''' buttons afterwards. The list that receives the entries is chosen by the selected tab, not by
    ''' which button was clicked.
    ''' </summary>
    Private Sub OnTargetImportClick(sender As System.Object, e As System.EventArgs) Handles RetryButton.Click
        On Error GoTo Handler

        My.Forms.MainForm.dlgOpen.FileName = ""
        My.Forms.MainForm.dlgOpen.Filter = "Text Documents (*.txt)|*.txt"
        If My.Forms.MainForm.dlgOpen.ShowDialog() = DialogResult.OK Then

            _importFilePath = My.Forms.MainForm.dlgOpen.FileName


            If Not ISEmpty(_importFilePath) Then
                mobjProcessingDialog = New ReportScheduling.ProgressDialogController
                mobjProcessingDialog.DialogCaption = "Importing..."
                mobjProcessingDialog.DataCollectorObject = Me
                mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialogForm
                mobjProcessingDialog.ShowDialog()
            End If
        Else
            Exit Sub
        End If

        Exit Sub
Handler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "btnTargetImport_Click")

    End Sub

    Private Sub OnSourceColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles SourcePermissionsList.ColumnClick
        ' Tag holds the state for the next click. Starting from an unset Tag: the first click
        ' stores Descending and sorts with Ascending; the second stores Ascending and passes
        ' SortOrder.None; the third stores Descending and sorts Ascending again. Assigning
        ' ListViewItemSorter re-sorts the list at once.
        If SourcePermissionsList.Tag = SortOrder.Ascending Then
            SourcePermissionsList.Tag = SortOrder.Descending
            SourcePermissionsList.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Ascending)
        ElseIf SourcePermissionsList.Tag = SortOrder.Descending Then
            SourcePermissionsList.Tag = SortOrder.Ascending
            SourcePermissionsList.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.None)
        Else
            SourcePermissionsList.Tag = SortOrder.Descending
            SourcePermissionsList.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Ascending)
        End If
    End Sub

    ''' <summary>
    ''' This only turns Next off while the source list is empty; nothing here turns it back on.
    ''' </summary>
    Private Sub UpdateSourceButtonState(sender As Object, e As System.Windows.Forms.DrawListViewItemEventArgs) Handles SourcePermissionsList.DrawItem
        If SourcePermissionsList.Items.Count = 0 Then
            NextButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Uses the same three-state Tag cycle as the source list's column click handler.
    ''' </summary>
    Private Sub OnTargetColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles TargetPermissionsList.ColumnClick
        If TargetPermissionsList.Tag = SortOrder.Ascending Then
            TargetPermissionsList.Tag = SortOrder.Descending
            TargetPermissionsList.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Ascending)
        ElseIf TargetPermissionsList.Tag = SortOrder.Descending Then
            TargetPermissionsList.Tag = SortOrder.Ascending
            TargetPermissionsList.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.None)
        Else
            TargetPermissionsList.Tag = SortOrder.Descending
            TargetPermissionsList.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Ascending)
        End If
    End Sub

    Private Sub UpdateTargetButtonState(sender As Object, e As System.Windows.Forms.DrawListViewItemEventArgs) Handles TargetPermissionsList.DrawItem
        If TargetPermissionsList.Items.Count = 0 Then
            SelectAllButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Entering the target list turns Select All on whatever the item count; it is turned off again
    ''' while the list is drawn empty.
    ''' </summary>
    Private Sub EnableTargetButton(sender As Object, e As System.EventArgs) Handles TargetPermissionsList.Enter
        SelectAllButton.Enabled = True
    End Sub

    Private Sub OnTargetProfileChanged(sender As Object, e As System.EventArgs) Handles TargetDriveComboBox.SelectedIndexChanged

        Dim dctUserAccounts As List(Of ShareDomainWrapper) = New List(Of ShareDomainWrapper)
        Dim intSetFlag As Integer

        Try
            If TargetDriveComboBox.Items.Count > 0 Then
                ' The placeholder text and empty text both mean no profile, so nothing is loaded.
                If TargetDriveComboBox.Text.ToString() = "--Select a Profile--" OrElse TargetDriveComboBox.Text.ToString() = "" Then
                    intSetFlag = 0
                Else
                    intSetFlag = 1
                End If

                If (intSetFlag) Then
                    ' Share folders saved under the profile name are loaded and added; Select All
                    ' is turned on only if the target list then holds items.
                    GetSavedShareFolders(TargetDriveComboBox.Text, dctUserAccounts)
                    AddSharesFromProfile(TargetPermissionsList, dctUserAccounts)
                    If Not TargetPermissionsList.Items.Count = 0 Then
                        SelectAllButton.Enabled = True
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "cmbScanProfileTarget")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Adds each saved profile entry to the list view chosen by the selected tab. An invalid UNC
    ''' path or a failed domain lookup shows a message, resets the active profile combo to the
    ''' placeholder and abandons the rest of the profile. Duplicates and paths that do not exist are
    ''' skipped without a message.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByRef objListView As ListView, ByVal dctUserAccounts As List(Of ShareDomainWrapper))

        Dim strReportName As String
        Dim strComputerName As String
        Dim strComputerDomainName As String
        Dim strAccountName As String
        Dim varErrorList As Object
        Dim strLogOnUserName As String

        Try
            strComputerName = String.Empty
            strComputerDomainName = String.Empty
            strAccountName = String.Empty
            varErrorList = Nothing
            strLogOnUserName = String.Empty

            If dctUserAccounts.Count > 0 Then

                _isUpdating = False

                For Each objItem As ShareDomainWrapper In dctUserAccounts
                    strReportName = objItem.SharePath
                    _isUpdating = False
                    ' Only the trimmed path is used for validation and the duplicate check. The
                    ' entry added below is the original SharePath, tagged with the profile's
                    ' stored domain name.
                    If Microsoft.VisualBasic.Right(strReportName, 1) = "\" Then
                        strReportName = Mid(strReportName, 1, Len(strReportName) - 1)
                    End If

                    If Not IsValidUNCPath(strReportName) Then
                        MsgBox("The share/folder UNC path is incorrect.", vbExclamation, "NTFS Security Manager")
                        GetActiveProfileComboBox(_profileComboBox)
                        _profileComboBox.Text = "--Select a Profile--"
                        Exit Sub
                    End If

                    GetActiveListView(_activeListView)
                    If ListItemPresent(_activeListView, strReportName) Then
                        Continue For
                    End If

                    ' In the non-full version the lookup and its aborts run here as well as in the
                    ' lookup below, which runs for every version.
                    If GB_FullVersion = False Then
                        If GetComputerNameFromUncPath(strReportName, strComputerName) Then
                            If GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strComputerDomainName, strAccountName, varErrorList) Then
                                If ISEmpty(strComputerDomainName) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", vbExclamation, "NTFS Security Manager")
                                    GetActiveProfileComboBox(_profileComboBox)
                                    ' The change handlers treat the placeholder text as no
                                    ' selection, so resetting it loads nothing.
                                    _profileComboBox.Text = "--Select a Profile--"
                                    Exit Sub
                                End If

                            Else

                                strLogOnUserName = "An unknown error occurred."

                                If Not IsNothing(varErrorList) Then
                                    strLogOnUserName = varErrorList(1)
                                    varErrorList = Nothing
                                End If

                                MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & strLogOnUserName, vbExclamation, "NTFS Security Manager")
                                GetActiveProfileComboBox(_profileComboBox)
                                _profileComboBox.Text = "--Select a Profile--"
                                Exit Sub
                            End If
                        End If
                    End If

                    If GetComputerNameFromUncPath(strReportName, strComputerName) Then
                        If GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strComputerDomainName, strAccountName, varErrorList) Then
                            If ISEmpty(strComputerDomainName) Then
                                MsgBox("Unable to determine the domain to which the computer belongs.", vbExclamation, "NTFS Security Manager")
                                GetActiveProfileComboBox(_profileComboBox)
                                _profileComboBox.Text = "--Select a Profile--"
                                Exit Sub
                            End If
                        Else

                            strLogOnUserName = "An unknown error occurred."

                            If Not IsNothing(varErrorList) Then
                                strLogOnUserName = varErrorList(1)
                                varErrorList = Nothing
                            End If

                            MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & strLogOnUserName, vbExclamation, "NTFS Security Manager")
                            GetActiveProfileComboBox(_profileComboBox)
                            _profileComboBox.Text = "--Select a Profile--"
                            Exit Sub
                        End If
                    End If

                    ' The search collection is created on first use, before the first entry is
                    ' added to it.
                    If SearchCollection Is Nothing Then
                        SearchCollection = New Microsoft.VisualBasic.Collection
                    End If

                    If Not Directory.Exists(strReportName) And Not File.Exists(strReportName) Then
                        Continue For
                    End If

                    GetActiveListView(_activeListView)
                    AddSharePathToListSecond(_activeListView, objItem.SharePath, SearchCollection, objItem.DomainName)


                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "AddSharesFromProfile")
        End Try
    End Sub


    ''' <summary>
    ''' Works like the target handler, but source options and add/remove buttons are refreshed after
    ''' every selection change, including the placeholder.
    ''' </summary>
    Private Sub OnSourceProfileChanged(sender As Object, e As System.EventArgs) Handles SourceDriveComboBox.SelectedIndexChanged

        Dim intSetFlag As Integer
        Dim dctUserAccounts As List(Of ShareDomainWrapper) = New List(Of ShareDomainWrapper)


        Try
            If SourceDriveComboBox.Items.Count > 0 Then
                If SourceDriveComboBox.Text.ToString() = "--Select a Profile--" OrElse SourceDriveComboBox.Text.ToString() = "" Then
                    intSetFlag = 0
                Else
                    intSetFlag = 1
                End If

                If (intSetFlag) Then
                    GetSavedShareFolders(SourceDriveComboBox.Text, dctUserAccounts)
                    AddSharesFromProfile(SourcePermissionsList, dctUserAccounts)
                End If
            End If

            UpdateSourceOptionsState()
            UpdateAddRemoveButtons()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "cmbScanProfile")
            Exit Sub
        End Try
    End Sub

End Class
End Namespace
