' Shows a read-only grid listing what a report was set up to cover: servers and domains, shared
' folders, or user and group accounts, read from the schedule tables. The caller fills the public
' fields before the form is shown. The Load handler then sets the caption and layout from
' gCurrentAction. The first Activated event picks the database and table prefix, then dispatches
' to one loader. Each loader sets the grid columns, opens a connection for the current back end,
' appends one row per record, and closes the recordset and connection. iCellHyperlink is shared
' between the applied-profile loader and the grid's click and mouse-move handlers.
Option Explicit On
Imports NTFSManagerCommon
Imports Microsoft.VisualBasic.Compatibility.VB6


Namespace ReportScheduling

''' <summary>
''' A dialog with a single grid, flxHosts, which every loader reuses. The grid starts with zero
''' columns on each Load.
''' </summary>
Friend Class ReportHostsForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Passed to WriteToLog as the module name when a loader's error handler runs.
    ''' </summary>
    Private Const csModuleName As String = "NTFSMANAGER-Main-frmReportHosts"

    ''' <summary>
    ''' Default column count for LoadColumnHeaders; it matches the two headers in
    ''' HEADERS_SPLIT_STRING.
    ''' </summary>
    Private Const sciTitleColumn As Short = 2
    Private Const iMinFormHeight As Short = 250
    ''' <summary>
    ''' Tab-separated headers. LoadColumnHeaders splits them into "Domain Name" and "Server Name"
    ''' for columns 0 and 1.
    ''' </summary>
    Private Const HEADERS_SPLIT_STRING = "Domain Name" + vbTab + "Server Name"

    ' ######### DECLARATIONS ############
    Public gstrReportTitle As String
    ''' <summary>
    ''' Report identifier. It is used as the [STab] or [ReportID] filter, and the Activated handler
    ''' also hands it to the report object and the folder-level lookup.
    ''' </summary>
    Public gstrReportID As String
    ''' <summary>
    ''' Task whose selections are listed. The SQL queries filter on it only when it is not blank or
    ''' when the form is not for a schedule.
    ''' </summary>
    Public gstrTaskName As String
    ''' <summary>
    ''' Decides how host-less rows are labelled, and whether the final column count drops to one.
    ''' </summary>
    Public gTaskType As DomainTreeHelpers.TaskType2
    ''' <summary>
    ''' When True, data comes from the TempScheduleInfo database and the TaskName filter is left out
    ''' of the host queries.
    ''' </summary>
    Public gblnIsForSchdule As Boolean
    ''' <summary>
    ''' Picks which of the three lists is loaded. Both the Load and Activated handlers branch on it.
    ''' </summary>
    Public gCurrentAction As NTFSMANAGER.SearchInfo.PowerExportActionEnum

    ''' <summary>
    ''' Set on first activation for built-in tasks. It is read at the end of PopulateReportData to
    ''' show only the domain column.
    ''' </summary>
    Private mblnIsOnlyDomainReportSelection As Boolean
    ''' <summary>
    ''' Guards the Activated handler so loading runs once. Load resets it to False.
    ''' </summary>
    Private m_VB6FormInitialized As Boolean

    ''' <summary>
    ''' Object type of a permissions report. It chooses the wording of the
    ''' hide-identical-permissions label.
    ''' </summary>
    Private mobjObjectType As NTFSManagerCommon.ObjectTypeEnum
    ''' <summary>
    ''' Height of the window frame in twips, meaning the window height minus its client height. It
    ''' is used when resizing the form around cmdClose.
    ''' </summary>
    Private miBottomDistance As Integer

    Private Const iMinFormWidth As Short = 1750
    ''' <summary>
    ''' Column index that acts as a preview link. It stays -1, matching no real column, unless the
    ''' applied-profile path sets it.
    ''' </summary>
    Private iCellHyperlink As Short

    '################# CONTROL ROUTINES ###################

    Private Sub SetCellHyperlinkStyle(ByVal iRow As Short, ByVal iCol As Short)
        Dim iLastCol As Short

        ' The cell is styled only when iRow is at or beyond the last row and iCol at or beyond the
        ' last column. For example, with RowCount 1 and ColumnCount 2, the call (0, 1) gives 0 > 0
        ' False and 1 > 1 False, so the cell turns blue and underlined.
        If Not (flxHosts.RowCount - 1 > iRow) Then
            If Not (flxHosts.ColumnCount - 1 > iCol) Then
                iLastCol = CShort(flxHosts.ColumnCount - 1)
                flxHosts.Rows(iRow).Cells(iCol).Style.ForeColor = System.Drawing.Color.Blue
                flxHosts.Rows(iRow).Cells(iCol).Style.Font = New System.Drawing.Font(Control.DefaultFont, System.Drawing.FontStyle.Underline)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks GetReportHostInputOption how hosts were chosen, then fills the grid one of two ways.
    ''' Any option value other than 0 or 1 leaves the grid untouched.
    ''' </summary>
    Private Sub LoadAppliedScanProfileForReport(ByRef DBConString As String, ByRef tstrTaskName As String, _
                                           ByRef vblnIsReportForSchedule As Boolean, ByRef tstrAppliedScanProfile As String, _
                                            ByRef blnIsOnlyDomainReportSelection As Boolean, ByVal strResName As String)
        Dim strServerName As String
        Dim lOption As Short
        Dim rsScanProfile As NTFSManagerCommon.ScanProfileTypeEnum

        ' Starts empty so the option lookup has a defined string to fill.
        strServerName = ""

        ' For a schedule, no task name is passed, since scheduled selections are stored without
        ' one.
        If vblnIsReportForSchedule = True Then
            lOption = GetReportHostInputOption(tstrAppliedScanProfile, Nothing, vblnIsReportForSchedule, strServerName, rsScanProfile)
        Else
            lOption = GetReportHostInputOption(tstrAppliedScanProfile, tstrTaskName, vblnIsReportForSchedule, strServerName, rsScanProfile)
        End If

        If lOption = 0 Then     ' ALL DOMAINS SELECTED BY THE USER
            ' Two headers are set up before PopulateReportData appends rows. PopulateReportData
            ' may later trim the grid to one column.
            Me.LoadColumnHeaders(True, HEADERS_SPLIT_STRING)
            Me.PopulateReportData(DBConString, tstrTaskName, tstrAppliedScanProfile, blnIsOnlyDomainReportSelection, strResName)
        ElseIf lOption = 1 Then             ' APPLIED SCAN PROFILE CONTAINS SERVERS OR DOMAINS
            'strServerName contains the server name
            'rsScanProfile contains the scan profile list type
            Call LoadHostsInfoScanProfileIsApplied(tstrAppliedScanProfile, strServerName, rsScanProfile)
        End If
    End Sub

    ''' <summary>
    ''' Shows a single row with the applied profile name and a link cell. Clicking the link previews
    ''' that profile through flxHosts_CellContentClick.
    ''' </summary>
    Private Sub LoadHostsInfoScanProfileIsApplied(ByRef tstrAppliedScanProfile As String, ByRef strServerName As String, ByRef rsScanProfile As NTFSManagerCommon.ScanProfileTypeEnum)
        On Error GoTo ErrHandler

        ' Two columns are created here, so ColumnCount - 1 below is always column 1, the link
        ' column.
        Me.LoadColumnHeaders(True, "Applied Scan Profile" + vbTab + "Servers/Domains", 2)
        flxHosts.RowCount = flxHosts.RowCount + 1
        flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = strServerName
        flxHosts.Rows(flxHosts.RowCount - 1).Cells(1).Value = "Click here to preview"
        ' The row just added is the last row, so both tests in SetCellHyperlinkStyle pass and the
        ' cell gets the link style.
        SetCellHyperlinkStyle(CShort(flxHosts.RowCount - 1), CShort(flxHosts.ColumnCount - 1))
        ' Recording the column lets the click and mouse-move handlers treat only this column as a
        ' link.
        iCellHyperlink = CShort(flxHosts.ColumnCount - 1)

        Exit Sub
ErrHandler:
        ' Errors are logged and the method returns. Any rows already added stay in the grid.
        Call WriteToLog(Err.Number, Err.Description, csModuleName, "LoadAppliedScanProfileForReport")
    End Sub

    ''' <summary>
    ''' Appends one grid row per selection record for the profile. Standard domain profiles are
    ''' expanded into their listed hosts. At the end it sets the final column count.
    ''' </summary>
    Private Sub PopulateReportData(ByRef DBConString As String, ByRef tstrTaskName As String, ByRef tstrAppliedScanProfile As String, ByRef blnIsOnlyDomainReportSelection As Boolean, ByVal strResName As String)
        Dim IsHostExists As Boolean

        Dim sdomainName As String
        Dim sHostName As String
        Dim StrSelect As String

        Dim rs As Object = Nothing
        Dim objConnection As Object = Nothing
        Dim rsHosts As Object = Nothing

        Dim bReturnValue As Boolean = False
        Dim blnRecExists As Boolean = False
        Dim bRecordSetStatus As Boolean = False

        ' Screen redraw is suspended while rows are appended. It is released by
        ' LockWindowUpdate(0) at the end of the method.
        LockWindowUpdate(Me.Handle.ToInt32)
        If gblnIsForSchdule = True Then
            ' Schedule records are matched on [STab] alone. Task records below also need the
            ' TaskName. strResName is empty for MDB, so the table name is bare.
            StrSelect = "Select [Src Name],[RLevel], [STab] from [" & strResName & "tblSchedules] where [STab] = " & Quotes(tstrAppliedScanProfile)
        Else
            StrSelect = "Select [Src Name],[RLevel], [STab] from [" & strResName & "tblSchedules] where TaskName=" & Quotes(tstrTaskName) & " and [STab] = " & Quotes(tstrAppliedScanProfile)
        End If

        ' MDB creates its own ADODB connection before opening it. SQL leaves creating the object
        ' to OpenDBConnectionEx.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' OPEN DB CONNECTION
            objConnection = CreateObject("ADODB.Connection")
            bReturnValue = OpenConnection(objConnection, DBConString)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bReturnValue = OpenDBConnectionEx(objConnection, DBConString)

        End If

        ' If the connection fails, no records are read, but the column count is still set below.
        If bReturnValue = True Then
            ' OPEN RECORDSET
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rs = CreateObject("ADODB.Recordset")

                blnRecExists = OpenRecordSet(rs, StrSelect, objConnection, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnRecExists = OpenRecordsetEx(objConnection, rs, StrSelect)
            End If

            If blnRecExists = True Then
                ' READ DOMAIN NAME AND HOST NAME
                Do While Not rs.EOF
                    ' A backslash marks a domain\host entry. The domain starts at the second
                    ' character and stops before the first backslash, and the host is everything
                    ' after it. For example, "xDOM\HOST" has its backslash at position 5, so the
                    ' domain is Mid(s, 2, 3) = "DOM" and the host is "HOST".
                    If InStr(rs("Src Name").value, "\") <> 0 Then
                        sdomainName = Mid(rs("Src Name").value, 2, InStr(rs("Src Name").value, "\") - 2)
                        sHostName = Mid(rs("Src Name").value, InStr(rs("Src Name").value, "\") + 1)

                        ' Recording that a host row exists keeps both columns visible for standard
                        ' tasks at the end.
                        IsHostExists = True
                        ' ASSIGN DOMAIN AND HOST NAME TO FLEX GRID
                        flxHosts.RowCount = flxHosts.RowCount + 1
                        flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells.Item(0).Value = sdomainName
                        flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells.Item(1).Value = sHostName
                    Else
                        ' Without a backslash, the whole value is treated as a domain name.
                        sdomainName = rs("Src Name").value
                        If gTaskType = DomainTreeHelpers.TaskType2.TaskTypeStandard Then
                            Dim strID As String
                            Dim sType As String
                            strID = Mid(tstrAppliedScanProfile, 1, InStr(tstrAppliedScanProfile, "-") - 1)
                            sType = Mid(tstrAppliedScanProfile, InStr(tstrAppliedScanProfile, "-") + 1)
                            ' Only these three profile IDs, compared in lower case, can list
                            ' individual hosts per domain. Other standard profiles get a
                            ' domain-only row.
                            If LCase(tstrAppliedScanProfile) = "domains-summary" Or LCase(tstrAppliedScanProfile) = "domains-shares" Or LCase(tstrAppliedScanProfile) = "domains-applications" Then

                                Dim iReturnValue As Short

                                If gblnIsForSchdule = True Then
                                    ' For schedules, an empty task name is passed, matching the
                                    ' TaskName-free lookup used elsewhere.
                                    iReturnValue = GetDomainScanOption(sdomainName, tstrAppliedScanProfile, "", gblnIsForSchdule)
                                Else
                                    iReturnValue = GetDomainScanOption(sdomainName, tstrAppliedScanProfile, tstrTaskName, gblnIsForSchdule)
                                End If

                                ' A result of 0 means the whole domain was chosen, so one "All
                                ' Servers" row stands in for its hosts.
                                If iReturnValue = 0 Then
                                    'all hosts
                                    flxHosts.RowCount = flxHosts.RowCount + 1
                                    flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells.Item(0).Value = sdomainName
                                    flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells.Item(1).Value = "All Servers"
                                Else
                                    IsHostExists = True

                                    If gblnIsForSchdule = True Then
                                        ' The host list is read per domain through a second
                                        ' recordset on the same open connection.
                                        StrSelect = "Select * from [" & strResName & "tblDomainSummaryHostsList] where [Domain Name] = " & Quotes(sdomainName)
                                    Else
                                        StrSelect = "Select * from [" & strResName & "tblDomainSummaryHostsList] where [Domain Name] = " & Quotes(sdomainName) & " and [TaskName]=" & Quotes(tstrTaskName)
                                    End If

                                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                        ' OPEN RECORDSET
                                        rsHosts = CreateObject("ADODB.Recordset")

                                        ' A forward-only, read-only cursor is enough for this
                                        ' single pass over the hosts.
                                        bRecordSetStatus = OpenRecordSet(rsHosts, StrSelect, objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                                    Else
                                        bRecordSetStatus = OpenRecordsetEx(objConnection, rsHosts, StrSelect)
                                    End If

                                    If bRecordSetStatus = True Then
                                        Do While Not rsHosts.EOF
                                            ' The domain comes from the host list row, replacing
                                            ' the name taken from [Src Name].
                                            sdomainName = rsHosts("Domain Name").value
                                            sHostName = rsHosts("Host Name").value

                                            ' ASSIGN DOMAIN AND HOST NAME TO FLEX GRID
                                            flxHosts.RowCount = flxHosts.RowCount + 1
                                            flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells.Item(0).Value = sdomainName
                                            flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells.Item(1).Value = sHostName

                                            rsHosts.MoveNext()
                                        Loop

                                        ' The inner recordset is closed before the outer loop
                                        ' moves on, so each domain opens a fresh one.
                                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                            Call CloseRecordset(rsHosts, True)
                                        Else
                                            CloseRecordsetEx(rsHosts)
                                        End If
                                    End If
                                End If
                            Else
                                ' ASSIGN DOMAIN NAME TO FLEX GRID
                                flxHosts.RowCount = flxHosts.RowCount + 1
                                ' Only column 0 is filled, so the host column stays blank for
                                ' these profiles.
                                flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells.Item(0).Value = sdomainName
                            End If
                        Else
                            ' ASSIGN DOMAIN AND HOST NAME TO FLEX GRID
                            flxHosts.RowCount = flxHosts.RowCount + 1
                            ' For task types other than standard, a domain entry always means all
                            ' of its servers.
                            flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells.Item(0).Value = sdomainName
                            flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells.Item(1).Value = "All Servers"
                        End If
                    End If
                    rs.MoveNext()

                Loop

                ' CLOSE RECORDSET
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The outer recordset is closed only when it was opened successfully.
                    Call CloseRecordset(rs, True)
                Else
                    CloseRecordsetEx(rs)
                End If
            End If

            ' CLOSE DB CONNECTION
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                ' The connection is closed on both paths whenever it was opened, even if no
                ' records were found.
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If

        Dim lOption As Short

        ' By default two columns stay visible. A value of 1 trims the grid to the domain column,
        ' dropping any host values.
        lOption = 2

        If gTaskType = DomainTreeHelpers.TaskType2.TaskTypeBuiltin Then
            If mblnIsOnlyDomainReportSelection = True Then
                ' A built-in report that covers only domains shows just the Domain Name column.
                lOption = 1
            End If
        ElseIf gTaskType = DomainTreeHelpers.TaskType2.TaskTypeStandard Then
            If IsHostExists = False Then
                ' A standard task with no individual hosts shows just domains. A host-less domain
                ' row then fills only column 0.
                lOption = 1
            End If
        End If

        ' Passing False only sets ColumnCount and keeps the headers set at the start of the load.
        Me.LoadColumnHeaders(False, HEADERS_SPLIT_STRING, lOption)
        LockWindowUpdate(0)

    End Sub

    '############ END MODULE ROUTINES ########

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click

        Call Me.Close()
    End Sub

    ''' <summary>
    ''' Runs the data load on the first activation only, after Load has laid out the form. Later
    ''' activations exit at the top.
    ''' </summary>
    Private Sub frmReportHosts_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        If (m_VB6FormInitialized = True) Then Exit Sub
        Dim blnHideIdenticalPermsOfSubFolders As Boolean = False
        Dim blnIncludeMembership, blnincludeSID As Boolean

        Dim strDbName As String = String.Empty
        Dim strResName As String
        blnIncludeMembership = False
        blnincludeSID = False

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' The flag is set before any loading, so reactivations while the form is open skip the
        ' reload.
        m_VB6FormInitialized = True
        Me.Refresh()

        Dim objReport As Object
        strResName = String.Empty

        If gTaskType = DomainTreeHelpers.TaskType2.TaskTypeBuiltin Then

            objReport = New NTFSManagerAnalyser.Reports
            objReport.GObj_DataHandler = GObj_DataHandler
            ' The report object reads the report ID through the shared data handler, so GStr_Tab
            ' is set before IsOnlyDomainReport is called.
            GObj_DataHandler.GStr_Tab = gstrReportID
            ' This result feeds the column-count choice at the end of PopulateReportData.
            mblnIsOnlyDomainReportSelection = objReport.IsOnlyDomainReport(gstrReportID)
            objReport = Nothing

        End If
        ' MDB uses a database name with bare table names. SQL uses one database plus a table-name
        ' prefix held in strResName.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' Scheduled reports read TempScheduleInfo, and task reports read Schedule.
            If gblnIsForSchdule = True Then
                strDbName = GObj_DataHandler.DbName("TempScheduleInfo")
            Else
                strDbName = GObj_DataHandler.DbName("Schedule")
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If gblnIsForSchdule = True Then
                strDbName = GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
                strResName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
            Else
                strDbName = GObj_DataHandler.SingleSQLDbName("Schedule")
                strResName = GObj_DataHandler.GetTableResName("Schedule")
            End If
        End If
        If gCurrentAction = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection Then
            Call LoadAppliedScanProfileForReport(strDbName, gstrTaskName, gblnIsForSchdule, gstrReportID, mblnIsOnlyDomainReportSelection, strResName)
        ElseIf gCurrentAction = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection Then
            Call LoadSharedFolders(strDbName, gstrTaskName, gstrReportID, strResName)
            ' Reads the stored folder-level options through ByRef flags. They start as False, so
            ' the boxes stay unchecked if nothing is read.
            GetFolderPermBuiltinReportLevelOptions(strDbName, gstrReportID, blnHideIdenticalPermsOfSubFolders, strResName, blnIncludeMembership, blnincludeSID, "")

            ' IIf returns Object here, which is converted to CheckState when assigned.
            chkHideIdenticalPermissions.CheckState = IIf(blnHideIdenticalPermsOfSubFolders = True, CheckState.Checked, CheckState.Unchecked)
            chkIncludeMembership.CheckState = IIf(blnIncludeMembership = True, CheckState.Checked, CheckState.Unchecked)
            chkIncludeSid.CheckState = IIf(blnincludeSID = True, CheckState.Checked, CheckState.Unchecked)
        ElseIf gCurrentAction = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection Then
            Call LoadUsersAndGroups(strDbName, gstrTaskName, gstrReportID, strResName)
        End If
        ' The cursor is restored even when a loader finds no rows.
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Sets the caption and vertical layout for the chosen list, and resets state before the
    ''' Activated handler loads data.
    ''' </summary>
    Private Sub frmReportHosts_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' SET CONTROL POSITIONS
        miBottomDistance = CInt(Support.PixelsToTwipsY(Height) - Support.PixelsToTwipsY(ClientRectangle.Height))
        chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Unchecked
        cmdClose.Top = chkHideIdenticalPermissions.Top

        ' The form is shrunk so cmdClose sits 60 twips above the bottom of the client area, with
        ' the checkbox row hidden.
        Me.Height = CInt(Support.TwipsToPixelsY(Support.PixelsToTwipsY(cmdClose.Top) + Support.PixelsToTwipsY(cmdClose.Height) + miBottomDistance + 60))

        chkHideIdenticalPermissions.Visible = False
        lblHideIdenticalPerm.Visible = False
        ' The checkbox is only ever displayed, never edited. Its state comes from the stored
        ' options in the Activated handler.
        chkHideIdenticalPermissions.Enabled = False
        chkHideIdenticalPermissions.Image = My.Forms.MainForm.img16by16.Images("checked")
        If gCurrentAction = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection Then
            Text = "Selected Servers/Domains"
        ElseIf gCurrentAction = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection Then
            Text = "Selected shared folders"
            ' Folder and file permission reports get different label text. Any other object type
            ' keeps the label's existing text.
            mobjObjectType = GetPermReportObjectTypeForID(gstrReportID)

            If (mobjObjectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFolders) Then
                lblHideIdenticalPerm.Text = "&Do not display folders that have the same permissions as the parent folder"
            ElseIf (mobjObjectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFiles) Then
                lblHideIdenticalPerm.Text = "&Do not display files that have the same permissions as the parent folder"
            End If
            chkHideIdenticalPermissions.Visible = True
            lblHideIdenticalPerm.Visible = True
            ' cmdClose is moved 200 twips below the checkbox, and the form grows to fit it with
            ' the same 60-twip margin.
            cmdClose.Top = CInt(Support.TwipsToPixelsY(Support.PixelsToTwipsY(chkHideIdenticalPermissions.Top) + Support.PixelsToTwipsY(chkHideIdenticalPermissions.Height) + 200))
            Me.Height = CInt(Support.TwipsToPixelsY(Support.PixelsToTwipsY(cmdClose.Top) + Support.PixelsToTwipsY(cmdClose.Height) + miBottomDistance + 60))
        ElseIf gCurrentAction = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection Then
            Text = "Selected user/group accounts"
        End If
        ' Clearing the flag lets the next Activated event run the load.
        m_VB6FormInitialized = False
        mblnIsOnlyDomainReportSelection = False
        txtReporName.Text = gstrReportTitle
        ' With zero columns, each loader starts from an empty grid and builds its own columns.
        flxHosts.ColumnCount = 0
        ' A value of -1 matches no column index, so clicks and hovering act as links only after
        ' the applied-profile path sets it.
        iCellHyperlink = -1

    End Sub
    ''' <summary>
    ''' Sets the grid's column count and, when the flag is True, its header text from a
    ''' tab-separated list. Every header needs a column, so the split must give no more parts than
    ''' iColumnCount.
    ''' </summary>
    Private Sub LoadColumnHeaders(ByRef iLoadFromFile As Boolean, Optional ByRef sHeaders As String = HEADERS_SPLIT_STRING, Optional ByRef iColumnCount As Short = sciTitleColumn)
        Dim i As Short
        Dim arrstrHeaders As String() = Nothing

        With flxHosts
            ' The count is set before the headers, so columns are added or removed first. Lowering
            ' it drops columns from the right along with their cell values.
            .ColumnCount = iColumnCount
            If iLoadFromFile Then ' LOAD COLUMN HEADERS FROM STRING SPLITED BY A SEPARATOR

                ' Wrapping lets long paths and names show in full within a column.
                .DefaultCellStyle.WrapMode = DataGridViewTriState.[True]
                arrstrHeaders = sHeaders.Split(New Char() {vbTab})

                ' Headers are assigned in order. For example, "Folder Path", "Include sub-folders"
                ' and "Folder level" go to columns 0, 1 and 2.
                For i = 0 To CShort(arrstrHeaders.GetLength(0) - 1)
                    .Columns(i).HeaderText = arrstrHeaders(i)
                Next i

                arrstrHeaders = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Lists the account names saved for the report in a single column.
    ''' </summary>
    Private Sub LoadUsersAndGroups(ByRef strConnection As String, ByRef tstrTaskName As String, ByRef tstrAppliedScanProfile As String, ByVal strResName As String)

        Dim strSelect As String

        Dim rs As Object = Nothing
        Dim objConnection As Object = Nothing

        Dim bReturnValue As Boolean = False
        Dim blnRecExists As Boolean = False

        Me.LoadColumnHeaders(True, "Account Name", 1)
        LockWindowUpdate(Me.Handle.ToInt32)

        ' A blank or all-space task name means the selection is tied only to the report ID.
        If Len(Trim(tstrTaskName)) <> 0 Then
            strSelect = "Select [Account Name] from [" & strResName & "tblAccountsList] where [TaskName] = " & Quotes(tstrTaskName) & " And [ReportID] = " & Quotes(tstrAppliedScanProfile)
        Else
            strSelect = "Select [Account Name] from [" & strResName & "tblAccountsList] where [ReportID] = " & Quotes(tstrAppliedScanProfile)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' OPEN DB CONNECTION
            objConnection = CreateObject("ADODB.Connection")
            bReturnValue = OpenConnection(objConnection, strConnection)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bReturnValue = OpenDBConnectionEx(objConnection, strConnection)
        End If

        ' A failed connection leaves the single header column with no rows.
        If bReturnValue = True Then
            ' OPEN RECORDSET
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rs = CreateObject("ADODB.Recordset")

                blnRecExists = OpenRecordSet(rs, strSelect, objConnection, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnRecExists = OpenRecordsetEx(objConnection, rs, strSelect)
            End If

            If blnRecExists = True Then
                ' READ ACCOUNT NAMES
                Do While Not rs.EOF

                    flxHosts.RowCount = flxHosts.RowCount + 1
                    ' Each record adds one row, so duplicate accounts in the table show up as
                    ' duplicate rows.
                    flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = rs("Account Name").Value

                    rs.MoveNext()
                Loop

                ' CLOSE RECORDSET
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(rs, True)
                Else
                    CloseRecordsetEx(rs)
                End If
            End If
            ' CLOSE DB CONNECTION
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
        LockWindowUpdate(0)
    End Sub

    ''' <summary>
    ''' Lists the shared folders saved for the report. It shows whether each one includes
    ''' sub-folders, and to what depth.
    ''' </summary>
    Private Sub LoadSharedFolders(ByRef strConnection As String, ByRef tstrTaskName As String, ByRef tstrAppliedScanProfile As String, ByVal strResName As String)

        Dim strSelect As String

        Dim rs As Object = Nothing
        Dim objConnection As Object = Nothing

        Dim bReturnValue As Boolean = False
        Dim blnRecExists As Boolean = False

        ' Three columns are needed, because rows write to Cells(0) to Cells(2).
        Me.LoadColumnHeaders(True, "Folder Path" + vbTab + "Include sub-folders" + vbTab + "Folder level", 3)
        LockWindowUpdate(Me.Handle.ToInt32)

        ' The TaskName filter is applied only for a non-blank task name, as in LoadUsersAndGroups.
        If Len(Trim(tstrTaskName)) <> 0 Then
            strSelect = "Select [Folder Path],[Folder Level], [Include subFolders] from [" & strResName & "tblSharedFoldersList] where [TaskName] = " & Quotes(tstrTaskName) & " And [ReportID] = " & Quotes(tstrAppliedScanProfile)
        Else
            strSelect = "Select [Folder Path],[Folder Level], [Include subFolders] from [" & strResName & "tblSharedFoldersList] where [ReportID] = " & Quotes(tstrAppliedScanProfile)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' OPEN DB CONNECTION
            objConnection = CreateObject("ADODB.Connection")
            bReturnValue = OpenConnection(objConnection, strConnection)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bReturnValue = OpenDBConnectionEx(objConnection, strConnection)
        End If

        If bReturnValue = True Then
            ' OPEN RECORDSET
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rs = CreateObject("ADODB.Recordset")

                blnRecExists = OpenRecordSet(rs, strSelect, objConnection, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnRecExists = OpenRecordsetEx(objConnection, rs, strSelect)
            End If

            If blnRecExists = True Then
                ' READ SHARED FOLDERS
                Do While Not rs.EOF

                    flxHosts.RowCount = flxHosts.RowCount + 1
                    ' The caption label is resized to the first column and shows each path in
                    ' turn, so it ends up holding the last folder read.
                    lblCaption.Height = 15
                    lblCaption.Width = flxHosts.Columns(0).Width

                    lblCaption.Text = rs("Folder Path").Value
                    flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = rs("Folder Path").Value
                    flxHosts.Rows(flxHosts.RowCount - 1).Cells(1).Value = rs("Include subfolders").Value
                    ' The level applies only when sub-folders are included. For example, with
                    ' Include True and Level 3 the cell shows 3, with Level 0 it shows "All", and
                    ' with Include False it shows "Not Applicable".
                    If rs("Include Subfolders").Value = True Then
                        If rs("Folder Level").Value <> 0 Then
                            flxHosts.Rows(flxHosts.RowCount - 1).Cells(2).Value = rs("Folder Level").Value
                        Else
                            flxHosts.Rows(flxHosts.RowCount - 1).Cells(2).Value = "All"
                        End If
                    Else
                        flxHosts.Rows(flxHosts.RowCount - 1).Cells(2).Value = "Not Applicable"
                    End If

                    rs.MoveNext()
                Loop

                ' CLOSE RECORDSET
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(rs, True)
                Else
                    CloseRecordsetEx(rs)
                End If
            End If
            ' CLOSE DB CONNECTION
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
        LockWindowUpdate(0)
    End Sub


    ''' <summary>
    ''' Opens the scan profile preview when a link cell is clicked. Errors inside the handler are
    ''' ignored.
    ''' </summary>
    Private Sub flxHosts_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles flxHosts.CellContentClick
        On Error Resume Next

        ' A row index of -1 is the header row, which has no profile name.
        If e.RowIndex = -1 Then Exit Sub

        If e.RowIndex > -1 Then
            ' iCellHyperlink is -1 unless the applied-profile view was loaded, so other lists
            ' never trigger a preview.
            If e.ColumnIndex = iCellHyperlink Then
                Dim strProfileName As String
                ' The profile name is taken from the first cell of the current row, where
                ' LoadHostsInfoScanProfileIsApplied stored it.
                strProfileName = Trim(CStr(flxHosts.CurrentRow.Cells(0).Value))
                Call PreviewScanProfile(strProfileName)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows a hand cursor over the link column of data rows, and the default cursor everywhere
    ''' else.
    ''' </summary>
    Private Sub flxHosts_CellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles flxHosts.CellMouseMove
        On Error Resume Next
        Dim grphSample As Drawing.Graphics
        grphSample = flxHosts.CreateGraphics

        ' The cursor is reset on every move, so leaving the link column restores the default
        ' cursor.
        flxHosts.Cursor = Cursors.Default

        With flxHosts
            If e.RowIndex > -1 Then
                If e.ColumnIndex = iCellHyperlink Then
                    flxHosts.Cursor = Cursors.Hand
                End If
            End If
        End With
        ' The Graphics object from CreateGraphics is released on each mouse move.
        grphSample.Dispose()
    End Sub


End Class
End Namespace
