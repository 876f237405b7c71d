' Builds the summary grid for a scheduled export, saves the chosen shared folders to a table,
' fills the domain report tree and imports UNC folder paths from a text file. Every database step
' branches on the configured back end: MDB uses the plain ADO helpers and bare table names, while
' SQL uses the Ex helpers and table names with a resource prefix. OnImportFileClick stores the
' picked file in _exportFolder and opens a progress dialog controller with this form as its data
' collector. Prepare then reads those two fields, so it depends on that click having set them.
' AddSummaryRow writes cells at indexes that depend on the layout ConfigureSummaryColumns2 chose,
' and the two grid event handlers use the grid cursor to pass state between them.
Imports Pelvera.NTFSManager.Common

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

#Region "Declarations.."

#End Region

#Region "Function BuildReportHostList"

    ''' <summary>
    ''' Returns the report's rows from the temporary host table as a parenthesised, comma-separated
    ''' list of host names, each written as "\\" plus the name and passed through Quotes. For
    ''' example, rows "DOM\srv1" and "srv2" yield (\\srv1,\\srv2) with each item quoted. The result
    ''' is an empty string when no rows match or the connection does not open.
    ''' </summary>
    Private Function BuildReportHostList(ByRef strReportID As String) As String
        Dim rsCursor As Object
        Dim strSQL As String
        Dim strTableName As String
        Dim strDBName As String
        Dim connCursor As Object
        Dim blnResult As Boolean
        Dim strHostName As String
        Dim strMsSqlEntry As String

        BuildReportHostList = String.Empty
        connCursor = Nothing
        rsCursor = Nothing
        strSQL = String.Empty
        strHostName = String.Empty
        strDBName = String.Empty
        strTableName = String.Empty
        ' If the back end is neither MDB nor SQL, both names stay empty and blnResult stays False
        ' below, so the function returns an empty string.
        Select Case NTFSManagerCommon.ADConnectionManager.BackEndDatabase
            Case mGlob.DatabaseOption.MDB
                strDBName = StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")
                strTableName = "tblHostsListForObjectEnum"
            Case mGlob.DatabaseOption.SQL
                strDBName = StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
                strTableName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo") & "tblHostsListForObjectEnum"
        End Select

        blnResult = False
        Select Case NTFSManagerCommon.ADConnectionManager.BackEndDatabase
            Case mGlob.DatabaseOption.MDB
                connCursor = CreateObject("ADODB.Connection")
                blnResult = OpenConnection(connCursor, strDBName)
            Case mGlob.DatabaseOption.SQL
                blnResult = OpenDBConnectionEx(connCursor, strDBName)
        End Select

        ' The recordset and connection are closed only inside this branch, because they are opened
        ' only when the connection succeeded.
        If blnResult = True Then
            Select Case NTFSManagerCommon.ADConnectionManager.BackEndDatabase
                Case mGlob.DatabaseOption.MDB
                    ' Both back ends build the same query; only the table name and the helper that
                    ' opens the recordset differ.
                    strSQL = "Select * from [" & strTableName & "] where [Report Name] = " & Quotes(strReportID)
                    rsCursor = CreateObject("ADODB.Recordset")
                    blnResult = OpenRecordSet(rsCursor, strSQL, connCursor, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                Case mGlob.DatabaseOption.SQL
                    strSQL = "Select * from [" & strTableName & "] where [Report Name] = " & Quotes(strReportID)
                    blnResult = OpenRecordsetEx(connCursor, rsCursor, strSQL)
            End Select
            If blnResult = True Then
                Do Until rsCursor.EOF

                    strHostName = rsCursor("Host Name").Value

                    'If Host Name is prefixed up to a backslash then strip it here
                    If InStr(strHostName, "\") Then
                        strHostName = Mid(strHostName, InStr(strHostName, "\") + 1)
                    End If

                    ' Every entry ends with a comma; the final comma is removed after the loop.
                    strMsSqlEntry = Quotes("\\" & strHostName) & ","

                    BuildReportHostList = BuildReportHostList & strMsSqlEntry

                    rsCursor.MoveNext()
                Loop

                Select Case NTFSManagerCommon.ADConnectionManager.BackEndDatabase
                    Case mGlob.DatabaseOption.MDB
                        CloseRecordset(rsCursor, True)
                    Case mGlob.DatabaseOption.SQL
                        CloseRecordsetEx(rsCursor)
                End Select
            End If

            Select Case NTFSManagerCommon.ADConnectionManager.BackEndDatabase
                Case mGlob.DatabaseOption.MDB
                    CloseConnection(connCursor)
                Case mGlob.DatabaseOption.SQL
                    CloseDBConnectionEx(connCursor)
            End Select
        End If

        ' A nonzero Len means at least one entry exists, so the last character (the trailing
        ' comma) is dropped and the list is wrapped, turning "x,y," into "(x,y)".
        If Len(BuildReportHostList) Then
            BuildReportHostList = "(" & Microsoft.VisualBasic.Left(BuildReportHostList, Len(BuildReportHostList) - 1) & ")"
        End If


    End Function
#End Region

#Region "Sub ConfigureSummaryColumns2"
    ''' <summary>
    ''' Setting ColumnCount to 0 first removes all existing columns before rebuilding. The
    ''' seven-column layout adds User/Group Accounts at index 1, which pushes every later column one
    ''' place right. If neither flag is set, the grid is left with no columns.
    ''' </summary>
    Private Sub ConfigureSummaryColumns2()
        With grdSummary
            .ColumnCount = 0
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            If _includeUserGroupColumn Then
                .ColumnCount = 7
                .Columns(0).HeaderText = "Report Name"
                .Columns(1).HeaderText = "User/Group" & vbCrLf & "Accounts"
                .Columns(2).HeaderText = "Shared Folders"
                .Columns(3).HeaderText = "Export As"
                .Columns(4).HeaderText = "Export Folder" & vbCrLf & "(Export Path\Task Name)"
                .Columns(5).HeaderText = "Printer"
                .Columns(6).HeaderText = "E-mail"
            ElseIf _folderSelectionMade Then
                .ColumnCount = 6
                .Columns(0).HeaderText = "Report Name"
                .Columns(1).HeaderText = "Shared Folders"
                .Columns(2).HeaderText = "Export As"
                .Columns(3).HeaderText = "Export Folder" & vbCrLf & "(Export Path\Task Name)"
                .Columns(4).HeaderText = "Printer"
                .Columns(5).HeaderText = "E-mail"
            End If
        End With
    End Sub
#End Region

#Region "Sub AddSummaryRow"

    ''' <summary>
    ''' Appends one row to UserGrid for a report node, but first reconfigures grdSummary's columns
    ''' so that the cell indexes used below match the current flags.
    ''' </summary>
    Private Sub AddSummaryRow(ByRef UserGrid As DataGridView, ByRef poNode As TreeNode)
        ConfigureSummaryColumns2()

        Dim lngSub As Short
        Dim dblHorizontalOffset As Single, strSavePath As String
        Dim objColor As System.Drawing.Color

        ' Joins the export path and the trimmed task name with exactly one backslash, so "D:\Out"
        ' and "D:\Out\" with task "Weekly" both give "D:\Out\Weekly".
        If Microsoft.VisualBasic.Right(_reportSettings.ExportPath, 1) <> "\" Then
            strSavePath = _reportSettings.ExportPath & "\" & Trim(TxtTaskName.Text)
        Else
            strSavePath = _reportSettings.ExportPath & Trim(TxtTaskName.Text)
        End If

        dblHorizontalOffset = 0.0F

        ' Grows the grid by one row; every write below targets that last row at index RowCount -
        ' 1.
        UserGrid.RowCount = UserGrid.RowCount + 1
        lblCaption.Height = 15
        lblCaption.Width = UserGrid.Columns(0).Width
        lblCaption.Text = poNode.Text
        UserGrid.Rows(UserGrid.RowCount - 1).Cells(0).Value = poNode.Text
        ' Cell 1 is styled as a link (blue, underlined). OnSummaryCellMouseMove shows a hand
        ' cursor over column 1, and OnSummaryCellClick then opens the hosts dialog.
        UserGrid.Rows(UserGrid.RowCount - 1).Cells(1).Value = "Click here to view"
        UserGrid.Rows(UserGrid.RowCount - 1).Cells(1).Style.ForeColor = System.Drawing.Color.Blue

        UserGrid.Rows(UserGrid.RowCount - 1).Cells(1).Style.Font = New Font(Control.DefaultFont, System.Drawing.FontStyle.Underline)

        If _includeUserGroupColumn Then
            UserGrid.Rows(UserGrid.RowCount - 1).Cells(2).Value = "Click here to view"
            UserGrid.Rows(UserGrid.RowCount - 1).Cells(2).Style.ForeColor = System.Drawing.Color.Blue
            UserGrid.Rows(UserGrid.RowCount - 1).Cells(2).Style.Font = New Font(Control.DefaultFont, System.Drawing.FontStyle.Underline)

            ' lngSub shifts the Export As, Export Folder and Printer columns right by one when the
            ' User/Group column exists; for example, Export As is column 2 with six columns and
            ' column 3 with seven.
            lngSub = 1
        ElseIf _folderSelectionMade Then
            lngSub = 0
        End If

        ' Export format and save path go to columns 2 + lngSub and 3 + lngSub, matching the header
        ' layout built by ConfigureSummaryColumns2.
        If _reportSettings.ExportReport Then
            lblCaption.Height = 15
            lblCaption.Width = UserGrid.Columns(3 + lngSub).Width
            lblCaption.Text = strSavePath
            UserGrid.Rows(UserGrid.RowCount - 1).Cells(2 + lngSub).Value = _reportSettings.ExportFormat
            UserGrid.Rows(UserGrid.RowCount - 1).Cells(3 + lngSub).Value = strSavePath
        End If

        If _reportSettings.PrintReport Then
            lblCaption.Height = 15
            lblCaption.Width = UserGrid.Columns(4 + lngSub).Width
            lblCaption.Text = _reportSettings.PrinterName
            UserGrid.Rows(UserGrid.RowCount - 1).Cells(4 + lngSub).Value = _reportSettings.PrinterName
        End If
        If _reportSettings.EmailReport Then
            lblCaption.Height = 15
            ' The E-mail column index is chosen directly as 6 or 5 rather than through lngSub.
            lblCaption.Width = UserGrid.Columns(4).Width
            If _includeUserGroupColumn Then UserGrid.Rows(UserGrid.RowCount - 1).Cells(6).Value = _reportSettings.SentAddress Else UserGrid.Rows(UserGrid.RowCount - 1).Cells(5).Value = _reportSettings.SentAddress
        End If

        ' The row Tag holds the node name with every "Report" removed, so "Report12" becomes "12".
        ' OnSummaryCellClick puts the "Report" prefix back for non-standard reports.
        UserGrid.Rows(UserGrid.RowCount - 1).Tag = Replace(poNode.Name, "Report", "")

    End Sub
#End Region

#Region "Sub SaveSharedFolders"

    ''' <summary>
    ''' Replaces the stored shared-folder rows for one report. It first deletes existing rows with
    ''' this ReportID, then inserts one row per list item, reading folder options from pcolFolders
    ''' keyed by the lower-cased folder path. Because of On Error Resume Next, any failing statement
    ''' is skipped and execution continues with the next one.
    ''' </summary>
    Private Sub SaveSharedFolders(ByRef plvwFolder As ListView, ByRef pstrReportID As String, _
                                    ByRef pstrTaskName As String, ByRef pcolFolders As Collection, _
                                    ByRef pstrDBName As String, ByVal pstrTablePrefix As String)

        On Error Resume Next

        Dim blnIncludeSubFolders As Boolean, blnOpen As Boolean
        Dim intIndex As Short, intSubFolderLevel As Short

        Dim cnnADO As Object
        Dim rsCustomizedReportList As Object = Nothing
        cnnADO = Nothing

        Dim objFolderInfo As SharedFolderOptions
        Dim blnResult As Boolean
        Dim strDomainName As String
        Dim strFolderName As String = String.Empty
        Dim strCheck As String = String.Empty

        strDomainName = String.Empty
        blnOpen = False
        blnResult = False

        ' A missing or empty list returns before the delete, so rows already stored for the report
        ' are kept.
        If plvwFolder Is Nothing Then Exit Sub
        If plvwFolder.Items.Count = 0 Then Exit Sub

        Select Case NTFSManagerCommon.ADConnectionManager.BackEndDatabase
            Case mGlob.DatabaseOption.MDB
                cnnADO = CreateObject("ADODB.Connection")
                ' The delete runs before the connection is opened, so it happens even if opening
                ' the connection then fails.
                Call Zap("tblSharedFoldersList", pstrDBName, "[ReportID] = " & Quotes(pstrReportID))
                blnOpen = OpenConnection(cnnADO, pstrDBName)
            Case mGlob.DatabaseOption.SQL
                Call ZapSQLTable("[" & pstrTablePrefix & "tblSharedFoldersList]", pstrDBName, "[ReportID] = " & Quotes(pstrReportID))
                blnOpen = OpenDBConnectionEx(cnnADO, pstrDBName)
        End Select

        If blnOpen = True Then

            Select Case NTFSManagerCommon.ADConnectionManager.BackEndDatabase
                Case mGlob.DatabaseOption.MDB
                    rsCustomizedReportList = CreateObject("ADODB.Recordset")
                    ' "where 1=2" returns no rows, which opens an empty recordset with the table's
                    ' columns that AddNew can append to; the optimistic lock makes it writable.
                    blnResult = OpenRecordSet(rsCustomizedReportList, "Select * from [tblSharedFoldersList] where 1=2", cnnADO, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Case mGlob.DatabaseOption.SQL
                    blnResult = OpenRecordsetEx(cnnADO, rsCustomizedReportList, "Select * from [" & pstrTablePrefix & "tblSharedFoldersList] where 1=2")
            End Select

            If blnResult = True Then
                For intIndex = 0 To plvwFolder.Items.Count - 1
                    strFolderName = plvwFolder.Items.Item(intIndex).Text
                    ' The server name is the text from position 3 up to the next backslash, so
                    ' "\\srv1\share\dir" gives "srv1".
                    strCheck = Mid(strFolderName, 3, InStr(3, strFolderName, "\") - 3)
                    ' The item's Tag value is stored unchanged as the DomainName column.
                    strDomainName = plvwFolder.Items.Item(intIndex).Tag

                    objFolderInfo = pcolFolders(LCase(strFolderName))
                    blnIncludeSubFolders = objFolderInfo.IncludeSubFolders
                    intSubFolderLevel = objFolderInfo.SubFolderLevel

                    rsCustomizedReportList.AddNew()

                    rsCustomizedReportList("TaskName").Value = pstrTaskName
                    rsCustomizedReportList("ReportID").Value = pstrReportID
                    rsCustomizedReportList("ServerName").Value = strCheck
                    rsCustomizedReportList("Folder Path").Value = strFolderName
                    rsCustomizedReportList("Folder Level").Value = intSubFolderLevel
                    rsCustomizedReportList("Include subFolders").Value = blnIncludeSubFolders
                    rsCustomizedReportList("DomainName").Value = strDomainName
                    ' Update commits each row before the next AddNew starts a new one.
                    rsCustomizedReportList.Update()
                Next
                Select Case NTFSManagerCommon.ADConnectionManager.BackEndDatabase
                    Case mGlob.DatabaseOption.MDB
                        CloseRecordset(rsCustomizedReportList, True)
                    Case mGlob.DatabaseOption.SQL
                        CloseRecordsetEx(rsCustomizedReportList)
                End Select
            End If

            Select Case NTFSManagerCommon.ADConnectionManager.BackEndDatabase
                Case mGlob.DatabaseOption.MDB
                    CloseConnection(cnnADO)
                Case mGlob.DatabaseOption.SQL
                    CloseDBConnectionEx(cnnADO)
            End Select
        End If
    End Sub

#End Region

#Region "Sub HandleFoldersChanged"

    ''' <summary>
    ''' Double-clicking the folder list reuses the edit-settings button handler, but only when the
    ''' list has at least one item.
    ''' </summary>
    Private Sub HandleFoldersChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lvwFolders.DoubleClick
        If lvwFolders.Items.Count > 0 Then OnEditFolderSettingsClick(cmdEditFolderSettings, New EventArgs())
    End Sub
#End Region

#Region "Sub PopulateDomainReports"

    ''' <summary>
    ''' Rebuilds tvwDomainReports from the Domains branch of tvwReports. When blnCheckState is True,
    ''' it walks each child of the Domains node and passes that child's first node to
    ''' AddCheckedReportNodes. Otherwise it starts at the Domains node itself, and only if
    ''' _lastSelectedReport is "Domains". It passes that node's first child and continues only while
    ''' the next sibling is also named "Domains".
    ''' </summary>
    Private Sub PopulateDomainReports(ByRef blnCheckState As Boolean)

        Dim objRoot As TreeNode = Nothing
        tvwDomainReports.Nodes.Clear()

        If blnCheckState Then
            objRoot = tvwReports.Nodes("Domains").FirstNode
        Else
            If _lastSelectedReport = "Domains" Then
                objRoot = tvwReports.Nodes("Domains")
            End If
        End If

        If blnCheckState Then
            Do Until objRoot Is Nothing
                Call AddCheckedReportNodes(tvwDomainReports, objRoot.FirstNode, blnCheckState)
                'get next domain node list
                objRoot = objRoot.NextNode
            Loop
        Else
            Do While Not objRoot Is Nothing AndAlso objRoot.Name = "Domains"
                Call AddCheckedReportNodes(tvwDomainReports, objRoot.FirstNode, blnCheckState)
                'get next domain node list
                objRoot = objRoot.NextNode
                If objRoot Is Nothing Then Exit Do
            Loop
        End If
        ' After the rebuild, the first node is selected and DomainGridNodeClick is called with
        ' synthetic click arguments, so the dependent view shows that node without a user click.
        EnableTreeviewTooltips(tvwDomainReports)
        If tvwDomainReports.Nodes.Count > 0 Then
            tvwDomainReports.SelectedNode = tvwDomainReports.Nodes(0)
            Call DomainGridNodeClick(tvwDomainReports, New TreeNodeMouseClickEventArgs(tvwDomainReports.SelectedNode, MouseButtons.None, 0, 0, 0))
        End If

    End Sub
#End Region

#Region "Sub OnImportFileClick"

    ''' <summary>
    ''' _exportFolder holds the picked text file path. It is reset first so that cancelling the
    ''' dialog leaves it Nothing and no import starts.
    ''' </summary>
    Private Sub OnImportFileClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdImportFolderUNCPathFromFile.Click

        On Error GoTo ErrorHandler

        My.Forms.MainForm.dlgOpen.FileName = ""
        My.Forms.MainForm.dlgOpen.Filter = "Text Documents (*.txt)|*.txt"
        _exportFolder = Nothing

        If My.Forms.MainForm.dlgOpen.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            _exportFolder = My.Forms.MainForm.dlgOpen.FileName
        End If

        If IsNothing(_exportFolder) = False Then
            mobjProcessingDialog = New ProgressDialogController
            mobjProcessingDialog.DialogCaption = "Importing..."
            ' The controller receives this form as its data collector; Prepare is this form's
            ' public method that runs the import against that controller.
            mobjProcessingDialog.DataCollectorObject = Me
            mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialogForm
            mobjProcessingDialog.ShowDialog()
        End If

        Exit Sub
ErrorHandler:
        ' Errors are only logged; the user sees no message from this handler.
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "cmdImportFolderUNCPathFromFile_Click")

    End Sub

    ''' <summary>
    ''' Runs the import while the progress dialog is up, with its cancel button hidden, then closes
    ''' the dialog. If mobjProcessingDialog is Nothing, no import runs and success stays False, so
    ''' the failure message is shown. UpdateControlStates runs in both cases.
    ''' </summary>
    Public Sub Prepare()
        Dim success As Boolean
        If mobjProcessingDialog IsNot Nothing Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _exportFolder & """. Please wait...")

            success = ImportUNCFolderPathListFromFile(_exportFolder)
            mobjProcessingDialog.CloseDialog()
        End If

        Call UpdateControlStates()

        If success Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Manager")
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
        End If

    End Sub
#End Region

#Region "Function ImportUNCFolderPathListFromFile"

    ''' <summary>
    ''' Reads the file with Input, which ends a value at each comma or line break, so one line
    ''' holding commas yields several candidate paths. Each value is trimmed and loses one trailing
    ''' backslash, so "\\srv1\share\" becomes "\\srv1\share". Values that IsValidUNCPath rejects are
    ''' skipped silently. Each accepted path is added to lvwFolders and checked, and the result is
    ''' True if at least one path was added.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        Dim blnImported As Boolean
        Dim intFileNumber As Short

        On Error GoTo ErrorHandler

        Dim strUNCPath As String = ""

        If Not ISEmpty(strFilePathName) Then
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' intFileNumber stays 0 when the path is empty, which lets the cleanup below skip
            ' FileClose.
            intFileNumber = CShort(FreeFile())
            FileOpen(intFileNumber, strFilePathName, OpenMode.Input)
            Do While Not EOF(intFileNumber)
                Input(intFileNumber, strUNCPath)
                strUNCPath = Trim(strUNCPath)
                If Microsoft.VisualBasic.Right(strUNCPath, 1) = "\" Then
                    strUNCPath = Mid(strUNCPath, 1, Len(strUNCPath) - 1)
                End If

                If IsValidUNCPath(strUNCPath) Then
                    If mobjProcessingDialog IsNot Nothing Then
                        mobjProcessingDialog.SetReportItemDescription(strUNCPath)
                    End If

                    Dim strComputerName As String = String.Empty
                    Dim strHostName As String
                    Dim strDomainName As String = String.Empty
                    strHostName = String.Empty
                    Dim objDomainInfo As Object = Nothing
                    Dim strDomainKey As String

                    GetComputerNameFromUncPath(strUNCPath, strComputerName)
                    ' Resolves the domain and host of the computer named in the path, passing this
                    ' form's window handle.
                    GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomainName, strHostName, objDomainInfo)

                    ' When both names resolve, the key is "D" + domain + "\" + host, for example
                    ' "DCORP\srv1"; otherwise an empty key is stored.
                    If Not ISEmpty(strDomainName) And Not ISEmpty(strHostName) Then
                        strDomainKey = String.Empty
                        strDomainKey = "D" & strDomainName & "\" & strHostName
                        AddFolderListItem(lvwFolders, strUNCPath, _addedShares, strDomainKey)
                    Else
                        AddFolderListItem(lvwFolders, strUNCPath, _addedShares, "")
                    End If
                    ' The item is looked up by its lower-cased path, the same form used as the key
                    ' elsewhere in this form.
                    lvwFolders.Items(LCase(strUNCPath)).Checked = True
                    blnImported = True
                End If
            Loop
        End If

' CloseFile is reached both after a normal read and through Resume from the handler, so in both
' cases the file is closed and the cursor restored.
CloseFile:
        If intFileNumber <> 0 Then
            FileClose(intFileNumber)
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
        ImportUNCFolderPathListFromFile = blnImported
        Exit Function

ErrorHandler:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "ImportUNCFolderPathListFromFile")
        ' Any error makes the whole import return False, even if earlier paths were already added
        ' to the list.
        blnImported = False
        Resume CloseFile
    End Function
#End Region

#Region "Sub ClearDaySelections"

    ''' <summary>
    ''' Unchecks all seven day check boxes, chkday0 through chkday6.
    ''' </summary>
    Private Sub ClearDaySelections()
        chkday0.CheckState = CheckState.Unchecked
        chkday1.CheckState = CheckState.Unchecked
        chkday2.CheckState = CheckState.Unchecked
        chkday3.CheckState = CheckState.Unchecked
        chkday4.CheckState = CheckState.Unchecked
        chkday5.CheckState = CheckState.Unchecked
        chkday6.CheckState = CheckState.Unchecked
    End Sub
#End Region

#Region "Summary grid events"

    ''' <summary>
    ''' The cursor doubles as state: a click opens the hosts dialog only where
    ''' OnSummaryCellMouseMove set the hand cursor. For non-standard reports the ID is rebuilt from
    ''' the row Tag ("12" becomes "Report12"). For standard reports the display name in column 0 is
    ''' mapped to an internal name instead.
    ''' </summary>
    Private Sub OnSummaryCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdSummary.CellContentClick
        Dim strReportID As String

        If grdSummary.Cursor = Cursors.Hand Then
            If Not _isStandardReport Then
                strReportID = "Report" & grdSummary.CurrentRow.Tag
            Else
                strReportID = CStr(grdSummary.CurrentRow.Cells(0).Value)
                strReportID = GetInternalTabNameFromDisplayTabName(strReportID)
            End If

            My.Forms.ReportHostsForm.gstrReportID = strReportID
            My.Forms.ReportHostsForm.gblnIsForSchdule = True
            My.Forms.ReportHostsForm.gTaskType = IIf(_isStandardReport, TaskType2.TaskTypeStandard, TaskType2.TaskTypeBuiltin)
            My.Forms.ReportHostsForm.gstrReportTitle = CStr(grdSummary.CurrentRow.Cells(0).Value)
            My.Forms.ReportHostsForm.gstrTaskName = Trim(TxtTaskName.Text)

            ' Without _includeSelectedReport the dialog opens in default host selection. With the
            ' User/Group column, column 1 selects accounts and column 2 selects shared folders.
            ' Otherwise it selects shared folders.
            If Not _includeSelectedReport Then
                My.Forms.ReportHostsForm.gCurrentAction = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection
            ElseIf _includeUserGroupColumn Then
                If e.ColumnIndex = 1 Then
                    My.Forms.ReportHostsForm.gCurrentAction = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection
                ElseIf e.ColumnIndex = 2 Then
                    My.Forms.ReportHostsForm.gCurrentAction = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
                End If
            ElseIf _folderSelectionMade Then
                My.Forms.ReportHostsForm.gCurrentAction = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
            End If

            My.Forms.ReportHostsForm.ShowDialog()
            ' Assigning Nothing to a My.Forms default instance disposes it, so the next access
            ' creates a fresh form with reset fields.
            My.Forms.ReportHostsForm = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Shows a hand cursor over column 1 of any data row. Over column 2 it shows one only when both
    ''' _includeSelectedReport and _includeUserGroupColumn are set, because only then is that column
    ''' a link. RowIndex -1 is the header row and is excluded.
    ''' </summary>
    Private Sub OnSummaryCellMouseMove(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles grdSummary.CellMouseMove

        On Error Resume Next

        Dim objGraphics As System.Drawing.Graphics = grdSummary.CreateGraphics()

        With grdSummary
            If e.ColumnIndex = 1 And e.RowIndex <> -1 Then
                .Cursor = Cursors.Hand
            ElseIf e.ColumnIndex = 2 And e.RowIndex <> -1 Then
                .Cursor = Cursors.Default
                If _includeSelectedReport Then
                    If _includeUserGroupColumn Then
                        .Cursor = Cursors.Hand
                    End If
                End If
            Else
                .Cursor = Cursors.Default
            End If
        End With
        objGraphics.Dispose()
    End Sub
#End Region

End Class
End Namespace
