' Builds a read-only summary dialog for a search, report or permission task (grant, revoke, copy,
' apply or revoke a central access policy). Most entry points clear SummaryTextBox and write
' headed sections through MakeBold and MakeNormal. Each Load… method works on its own: the caller
' picks one, and it either reads a saved template by name through module-level Get… helpers or
' formats lists and flags passed in directly. A second surface, the flxHosts grid, is shaped by
' LoadSummaryList and then filled with rows by the host, account, folder, scan-profile and
' key/value loaders. mintObjectColIndex records which grid column acts as a clickable preview
' link. Most loaders catch errors and log them under mstrClassName, so the dialog still shows
' whatever text was written before the failure.
Option Strict Off
Option Explicit On

Imports NTFSManagerCommon


Namespace ReportScheduling
''' <summary>
''' One form serves every task kind. The caller chooses which text or grid content appears by
''' calling the matching public loader after creating the form.
''' </summary>
Friend Class SearchSettingsForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Passed to WriteToLog as the source name for every error this form logs, alongside the method
    ''' name, so log lines can be traced back here.
    ''' </summary>
    Private Const mstrClassName As String = "NTFSMANAGER-Main-frmSearchSettings"

    ''' <summary>
    ''' Read only as the default column count of LoadSummaryList. A grid built without an explicit
    ''' count therefore gets two columns, which matches the two tab-separated parts of
    ''' DEFAULT_SEARCHSUMMARY_TABLENAME.
    ''' </summary>
    Private Const ENTRIES_PER_PAGE As Short = 2
    Private Const MAX_OPERATION_ICONS As Short = 250
    ''' <summary>
    ''' Tab-separated header text. LoadSummaryList splits it on vbTab into one header per column,
    ''' giving "Domain Name" and "Server Name" here.
    ''' </summary>
    Private Const DEFAULT_SEARCHSUMMARY_TABLENAME As String = "Domain Name" & vbTab & "Server Name"

    Public gstrReportTitle As String
    Public gstrReportID As String
    Public gstrTaskName As String
    Public gTaskType As DomainTreeHelpers.TaskType2
    Public gblnIsForSchdule As Boolean
    Public gCurrentAction As NTFSMANAGER.SearchInfo.PowerExportActionEnum

    Private mInitializeServerColumnWidth As Boolean
    Private mInitializeshareColumnWidth As Boolean
    Private mObjectType As NTFSManagerCommon.ObjectTypeEnum
    Private mlngServersCount As Integer
    Private Const FORM_ID As Short = 1750
    ''' <summary>
    ''' Index of the grid column whose cell clicks call PreviewScanProfile. It is set by
    ''' LoadAppliedScanProfileForReport. Until then it keeps the Short default of 0, so a click on
    ''' column 0 content would also trigger a preview.
    ''' </summary>
    Private mintObjectColIndex As Short


    ''' <summary>
    ''' Styles one grid cell as a link, with blue text and an underlined font. It acts only when the
    ''' given row and column are the last ones (or beyond), because both early exits fire whenever a
    ''' later row or column exists.
    ''' </summary>
    Private Sub SetActiveButton(ByVal lngRowIndex As Short, ByVal lngColumnIndex As Short)
        Dim tmpVarColumnCount As Short

        ' With RowCount 5, row index 4 passes (4 > 4 is false), but row index 2 exits (4 > 2). The
        ' same test applies to the column, so only the bottom-right cell region gets styled.
        If flxHosts.RowCount - 1 > lngRowIndex Then Exit Sub
        If flxHosts.ColumnCount - 1 > lngColumnIndex Then Exit Sub

        'set the column no as active column no
        tmpVarColumnCount = flxHosts.ColumnCount - 1

        'Set the color of the text in the active cell
        flxHosts.Rows(lngRowIndex).Cells(lngColumnIndex).Style.ForeColor = Color.Blue
        ' A new Font is built from Control.DefaultFont with only Underline set. Any bold or size
        ' from the grid's own cell style is not carried over to this cell.
        flxHosts.Rows(lngRowIndex).Cells(lngColumnIndex).Style.Font = New Font(Control.DefaultFont, FontStyle.Underline)

    End Sub

    ''' <summary>
    ''' Chooses how the host grid is filled for a report. It asks GetReportHostInputOption where the
    ''' report's hosts came from, then either lays out a plain domain/server table or a single
    ''' scan-profile row with a preview link. Any other input option leaves the grid untouched.
    ''' </summary>
    Private Sub LoadSearchSummaryonHostTable(ByRef strSeverListTableName As String, ByRef strSeverNameIdentifier As String, ByRef blnAllServerSelected As Boolean, ByRef strSourceBDName As String, ByRef powercreatedtimestamp As Boolean)

        Dim intInputOption As Short
        Dim eListType As NTFSManagerCommon.ScanProfileTypeEnum
        Dim strScanProfile As String = ""

        ' When all servers are selected, the server identifier is replaced by Nothing, so the
        ' lookup is not narrowed to one server. In both branches the same ByRef locals receive the
        ' scan profile name and list type.
        If blnAllServerSelected Then
            intInputOption = GetReportHostInputOption(strSourceBDName, Nothing, blnAllServerSelected, strScanProfile, eListType)
        Else
            intInputOption = GetReportHostInputOption(strSourceBDName, strSeverNameIdentifier, blnAllServerSelected, strScanProfile, eListType)
        End If

        ' Network input gets only the two default headers here. No rows are added, so the grid
        ' stays empty unless another method fills it.
        If intInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
            LoadSummaryList(True, DEFAULT_SEARCHSUMMARY_TABLENAME)
        ElseIf intInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
            ' The scan profile name and list type filled in by GetReportHostInputOption are passed
            ' on, so the preview row shows the profile the report was built from.
            LoadAppliedScanProfileForReport(strSourceBDName, strScanProfile, eListType)
        End If

    End Sub

    ''' <summary>
    ''' Lays out a two-column grid, appends one row holding the scan profile name and a link-styled
    ''' "Click here to preview" cell, and records that cell's column so flxHosts_CellContentClick
    ''' can open the preview.
    ''' </summary>
    Private Sub LoadAppliedScanProfileForReport(ByRef strReportName As String, ByRef strScanProfile As String, ByRef eListType As NTFSManagerCommon.ScanProfileTypeEnum)
        On Error GoTo ErrorHandler

        ' An explicit column count of 2 matches the two headers. LoadSummaryList indexes Columns
        ' by header position, so more headers than columns would fail.
        LoadSummaryList(True, "Applied Scan Profile" & vbTab & "Servers/Domains", 2)

        ' The row is appended rather than written at a fixed index, so calling this twice leaves
        ' two profile rows. LoadSummaryList only resets columns and headers, not rows.
        flxHosts.RowCount = flxHosts.RowCount + 1
        flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = strScanProfile
        flxHosts.Rows(flxHosts.RowCount - 1).Cells(1).Value = "Click here to preview"
        ' RowCount - 1 and ColumnCount - 1 name the row just added and the last column (index 1).
        ' Those are exactly the indexes SetActiveButton's guards allow through.
        SetActiveButton(flxHosts.RowCount - 1, flxHosts.ColumnCount - 1)
        ' Stores column 1, so only clicks on the "Click here to preview" cell, not on the profile
        ' name, start a preview.
        mintObjectColIndex = flxHosts.ColumnCount - 1
        Exit Sub

ErrorHandler:
        WriteToLog(Err.Number, Err.Description, mstrClassName, "LoadAppliedScanProfileForReport")
    End Sub

    ''' <summary>
    ''' Rebuilds the summary text for a saved search read by name. Sections appear in this order:
    ''' search name, shares/folders/files, access control types, basic permissions, advanced plus
    ''' common permissions, then security principals. Each list comes from its own Get… helper
    ''' filling a fresh list.
    ''' </summary>
    Public Sub LoadSearchSummary(ByVal strReportName As String)

        Dim colSelectedShareAndFolderList As List(Of String) = New List(Of String)
        Dim colSelectedAceList As List(Of String) = New List(Of String)
        Dim colSelectedBasicPermissions As List(Of String) = New List(Of String)
        Dim colSelectedAdvancedPermissions As List(Of String) = New List(Of String)
        Dim colSelectedCommonPermissions As List(Of String) = New List(Of String)

        Dim blnSelectAllAccounts As Boolean = Nothing
        Dim lngTotalAccountsCount As Integer = 0
        Dim strOption As String = String.Empty

        Dim colSelectedAccountList As List(Of String) = New List(Of String)
        Dim strAccount As String
        Dim strFolder As String
        Dim strPermission As String
        Dim strAceType As String
        Dim strCPItem As String
        Try
            ' Clearing first makes each call replace any earlier summary instead of appending to
            ' it.
            Me.SummaryTextBox.Clear()

            MakeBold("Search Name:" & Space(1) & strReportName & vbCrLf, Me.SummaryTextBox)

            ' The helper fills the passed list. If it adds nothing, the heading below is still
            ' written with no entries under it.
            GetSavedSearchShareFolderList(strReportName, colSelectedShareAndFolderList)

            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Selected shares/folders/files:" & vbCrLf, Me.SummaryTextBox)

            For Each strFolder In colSelectedShareAndFolderList
                MakeNormal("-->" & Space(1) & strFolder & vbCrLf, Me.SummaryTextBox)
            Next

            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Access Control Type:" & vbCrLf, Me.SummaryTextBox)

            GetSelectedAceList(strReportName, colSelectedAceList)

            For Each strAceType In colSelectedAceList
                MakeNormal("-->" & Space(1) & strAceType & vbCrLf, Me.SummaryTextBox)
            Next

            ' Basic permissions get a heading only when at least one exists. Unlike the share and
            ' ACE sections, an empty result leaves no trace in the text.
            GetSelectedBasicPermissions(strReportName, colSelectedBasicPermissions)

            If colSelectedBasicPermissions.Count > 0 Then

                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Basic Permissions:" & vbCrLf, Me.SummaryTextBox)

                For Each strPermission In colSelectedBasicPermissions
                    MakeNormal("-->" & Space(1) & strPermission & vbCrLf, Me.SummaryTextBox)
                Next

            End If


            ' Both lists are read before the check, but common permissions are written only inside
            ' the advanced block. With, for example, zero advanced and three common permissions,
            ' nothing from either list appears.
            GetSelectedAdvancedPermissions(strReportName, colSelectedAdvancedPermissions)
            GetSelectedCommonPermissions(strReportName, colSelectedCommonPermissions)
            If colSelectedAdvancedPermissions.Count > 0 Then

                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Advanced Permissions:" & vbCrLf, Me.SummaryTextBox)

                For Each strPermission In colSelectedAdvancedPermissions
                    MakeNormal("-->" & Space(1) & strPermission & vbCrLf, Me.SummaryTextBox)
                Next

                ' Common permissions share the Advanced Permissions heading and bullet style, so
                ' the reader sees one combined list.
                For Each strCPItem In colSelectedCommonPermissions
                    MakeNormal("-->" & Space(1) & strCPItem & vbCrLf, Me.SummaryTextBox)
                Next

            End If


            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Selected Security Principals:" & vbCrLf, Me.SummaryTextBox)


            ' Only the select-all flag from this call is used below. It starts as False (the
            ' Boolean value of Nothing), so unless GetReportDetails sets it, the explicit account
            ' list is shown.
            GetReportDetails(strReportName, blnSelectAllAccounts, lngTotalAccountsCount, strOption, Nothing, True, True, True, "DACL", Nothing)

            ' When all accounts are selected, a fixed sentence stands in for the list, and
            ' GetSelectedAccountsForSearch is not queried at all.
            If Not blnSelectAllAccounts Then
                colSelectedAccountList = GetSelectedAccountsForSearch(strReportName)

                For Each strAccount In colSelectedAccountList
                    MakeNormal(Space(1) & strAccount & vbCrLf, Me.SummaryTextBox)
                Next
            Else
                MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbCrLf, Me.SummaryTextBox)
            End If


        Catch ex As Exception
            ' VB fills Err from the caught exception inside a Catch block. The Err.Number and
            ' Err.Description logged here therefore describe the failure that ended the summary
            ' partway through.
            WriteToLog(Err.Number, Err.Description, mstrClassName, "LoadSearchSummary")
        End Try

    End Sub



    ''' <summary>
    ''' Writes a summary for an unsaved report selection passed in by the caller. Each section
    ''' switches on IsAuditReport: permission (DACL) reports read lists from mobjReportSeleInfo, and
    ''' auditing (SACL) reports read users, shares and success/failure flags from AsaclInfo.
    ''' AsaclInfo may be Nothing; the audit branches then fall back to the all-principals text or
    ''' print nothing.
    ''' </summary>
    Public Sub LoadNewSearchSummary(ByVal mobjReportSeleInfo As NTFSMANAGER.BuiltinReportSelectionInfo, ByVal AsaclInfo As NTFSManagerCommon.AuditInfoSelection)

        Dim strAccountName As String
        Dim blnSelectAccount As Boolean = False 'Falg to check whether the account is selected or not
        Dim strMessage As String = String.Empty
        Dim SharewrapperItem As ShareFolderWrapper
        Try
            Me.SummaryTextBox.Clear()

            MakeBold("Report Name:" & Space(1) & mobjReportSeleInfo.SearchReportName & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)

            ' The report type line is the only place the DACL/SACL choice is stated outright.
            ' Later sections silently follow the same flag.
            If Not mobjReportSeleInfo.IsAuditReport Then
                MakeBold("Report Type:" & Space(1) & "Permissions (DACL)" & vbCrLf, Me.SummaryTextBox)
                MakeBold(vbCrLf, Me.SummaryTextBox)
            Else
                MakeBold("Report Type:" & Space(1) & "Auditing (SACL)" & vbCrLf, Me.SummaryTextBox)
                MakeBold(vbCrLf, Me.SummaryTextBox)
            End If
            MakeBold("Selected Security Principals:" & vbCrLf, Me.SummaryTextBox)

            ' For DACL, an empty SelectedAccounts list means every principal. That is why the
            ' fixed "All security principals" sentence replaces the list instead of leaving the
            ' section blank.
            If Not mobjReportSeleInfo.IsAuditReport Then
                If mobjReportSeleInfo.SelectedAccounts.Count > 0 Then
                    For Each strAccountName In mobjReportSeleInfo.SelectedAccounts
                        MakeNormal(Space(1) & strAccountName & vbCrLf, Me.SummaryTextBox)
                    Next
                Else
                    MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbCrLf, Me.SummaryTextBox)

                End If
            Else
                ' The Nothing check comes first, and AndAlso stops before UserList is read. A
                ' missing AsaclInfo therefore prints the all-principals sentence instead of
                ' raising an error.
                If Not AsaclInfo Is Nothing AndAlso AsaclInfo.UserList.Count > 0 Then
                    For Each strAccountName In AsaclInfo.UserList
                        MakeNormal(Space(1) & strAccountName & vbCrLf, Me.SummaryTextBox)
                    Next
                Else
                    MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbCrLf, Me.SummaryTextBox)
                End If
            End If

            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Selected shares/folders/files:" & vbCrLf, Me.SummaryTextBox)

            ' Blank or Nothing entries in SharedFolderList are skipped, so padding entries in the
            ' caller's list do not become empty bullets.
            If Not mobjReportSeleInfo.IsAuditReport Then
                For Each strAccountName In mobjReportSeleInfo.SharedFolderList

                    If Not String.IsNullOrEmpty(strAccountName) Then
                        MakeNormal("-->" & Space(1) & strAccountName + vbCrLf, Me.SummaryTextBox)
                    End If
                Next
            Else

                ' For audit reports with no AsaclInfo or no share wrappers, only the heading is
                ' written. There is no fallback text here.
                If Not AsaclInfo Is Nothing AndAlso AsaclInfo.ShareWrapper.Count > 0 Then
                    For Each SharewrapperItem In AsaclInfo.ShareWrapper
                        If Not String.IsNullOrEmpty(SharewrapperItem.ShareName) Then
                            MakeNormal("-->" & Space(1) & SharewrapperItem.ShareName + vbCrLf, Me.SummaryTextBox)
                        End If
                    Next
                End If
            End If

            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Access Control Type:" & vbCrLf, Me.SummaryTextBox)

            If Not mobjReportSeleInfo.IsAuditReport Then
                For Each strAccountName In mobjReportSeleInfo.SelectedAceTypes
                    If Not String.IsNullOrEmpty(strAccountName) Then
                        MakeNormal("-->" & Space(1) & strAccountName + vbCrLf, Me.SummaryTextBox)
                    End If
                Next
            Else
                ' The three audit flags are tested independently. If IsSuccess, IsFailure and
                ' IsAll are all True, the section lists Success, Failure and Both together.
                If Not AsaclInfo Is Nothing Then
                    If AsaclInfo.IsSuccess Then
                        MakeNormal("-->" & Space(1) & "Success" + vbCrLf, Me.SummaryTextBox)
                    End If
                    If AsaclInfo.IsFailure Then
                        MakeNormal("-->" & Space(1) & "Failure" + vbCrLf, Me.SummaryTextBox)
                    End If
                    If AsaclInfo.IsAll Then
                        MakeNormal("-->" & Space(1) & "Both" + vbCrLf, Me.SummaryTextBox)
                    End If
                End If
            End If

            ' For DACL reports with entries, a heading and the list are written. For an empty DACL
            ' list, the Else branch writes a single bold "Basic Permissions: All Permissions" line
            ' without a blank line before it. Audit reports get neither.
            If Not mobjReportSeleInfo.IsAuditReport AndAlso mobjReportSeleInfo.BasicPermissions.Count > 0 Then

                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Basic Permissions:" & vbCrLf, Me.SummaryTextBox)

                For Each strAccountName In mobjReportSeleInfo.BasicPermissions
                    If Not String.IsNullOrEmpty(strAccountName) Then
                        MakeNormal("-->" & Space(1) & strAccountName + vbCrLf, Me.SummaryTextBox)
                    End If
                Next
            Else
                If Not mobjReportSeleInfo.IsAuditReport Then
                    MakeBold("Basic Permissions: All Permissions" + vbCrLf, Me.SummaryTextBox)
                End If
            End If

            ' Unlike the basic section, this check ignores IsAuditReport. An audit report whose
            ' AdvancedPermissions list is empty still gets the "Permissions: All Permissions"
            ' line.
            If mobjReportSeleInfo.AdvancedPermissions.Count > 0 Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Advanced Permissions:" & vbCrLf, Me.SummaryTextBox)

                For Each strAccountName In mobjReportSeleInfo.AdvancedPermissions
                    If Not String.IsNullOrEmpty(strAccountName) Then
                        MakeNormal("-->" & Space(1) & strAccountName + vbCrLf, Me.SummaryTextBox)
                    End If
                Next
            Else
                MakeBold("Permissions: All Permissions" + vbCrLf, Me.SummaryTextBox)
            End If
            ' Both branches write the blank separator, so the Include Files line always appears,
            ' ending with True or False.
            If mobjReportSeleInfo.IncludeFiles Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Include Files: True" + vbCrLf, Me.SummaryTextBox)
            Else
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Include Files: False" + vbCrLf, Me.SummaryTextBox)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrClassName, "LoadSearchSummary")
        End Try

    End Sub


    ''' <summary>
    ''' Writes a summary for a manager-style report selection. It shows principals, shares, ACE
    ''' types and then the basic and advanced permission lists, with no DACL/SACL split and no "All
    ''' Permissions" fallback lines.
    ''' </summary>
    Public Sub LoadNewSearchSummaryforManagerReport(ByVal mobjReportSeleInfo As NTFSMANAGER.BuiltinReportSelectionInfo)

        Dim strAccountName As String
        Dim blnSelectAccount As Boolean = False 'Falg to check whether the account is selected or not
        Dim strMessage As String = String.Empty
        Try
            Me.SummaryTextBox.Clear()

            MakeBold("Report Name:" & Space(1) & mobjReportSeleInfo.SearchReportName & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Selected Security Principals:" & vbCrLf, Me.SummaryTextBox)

            ' An empty SelectedAccounts list is shown as all principals, as in
            ' LoadNewSearchSummary.
            If mobjReportSeleInfo.SelectedAccounts.Count > 0 Then
                For Each strAccountName In mobjReportSeleInfo.SelectedAccounts
                    MakeNormal(Space(1) & strAccountName & vbCrLf, Me.SummaryTextBox)
                Next
            Else
                MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbCrLf, Me.SummaryTextBox)

            End If
            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Selected shares/folders/files:" & vbCrLf, Me.SummaryTextBox)

            For Each strAccountName In mobjReportSeleInfo.SharedFolderList
                If Not String.IsNullOrEmpty(strAccountName) Then
                    MakeNormal("-->" & Space(1) & strAccountName + vbCrLf, Me.SummaryTextBox)
                End If
            Next
            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Access Control Type:" & vbCrLf, Me.SummaryTextBox)

            For Each strAccountName In mobjReportSeleInfo.SelectedAceTypes
                If Not String.IsNullOrEmpty(strAccountName) Then
                    MakeNormal("-->" & Space(1) & strAccountName + vbCrLf, Me.SummaryTextBox)
                End If
            Next

            ' An empty permission list drops its whole section, heading included. A selection with
            ' no basic or advanced permissions ends after the access control types.
            If mobjReportSeleInfo.BasicPermissions.Count > 0 Then

                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Basic Permissions:" & vbCrLf, Me.SummaryTextBox)

                For Each strAccountName In mobjReportSeleInfo.BasicPermissions
                    If Not String.IsNullOrEmpty(strAccountName) Then
                        MakeNormal("-->" & Space(1) & strAccountName + vbCrLf, Me.SummaryTextBox)
                    End If
                Next

            End If

            If mobjReportSeleInfo.AdvancedPermissions.Count > 0 Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Advanced Permissions:" & vbCrLf, Me.SummaryTextBox)

                For Each strAccountName In mobjReportSeleInfo.AdvancedPermissions
                    If Not String.IsNullOrEmpty(strAccountName) Then
                        MakeNormal("-->" & Space(1) & strAccountName + vbCrLf, Me.SummaryTextBox)
                    End If
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrClassName, "LoadSearchSummary")
        End Try

    End Sub


    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub SearchSettingsForm_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' Cursor.Current applies to the current thread. Resetting it whenever the form is
        ' activated returns the pointer to the default arrow after any earlier busy cursor.
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub SearchSettingsForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Sets the grid's column count and, when asked, its header texts from a tab-separated string.
    ''' Existing rows are not cleared, so callers that add rows afterwards append to whatever the
    ''' grid already holds. The header string must have no more parts than intColumnCount.
    ''' </summary>
    Private Sub LoadSummaryList(ByRef blnSetHeaders As Boolean, Optional ByRef strColumnHeaders As String = DEFAULT_SEARCHSUMMARY_TABLENAME, Optional ByRef intColumnCount As Short = ENTRIES_PER_PAGE)

        Dim i As Short
        Dim mainList() As String = Nothing

        With flxHosts
            ' The column count is set even when blnSetHeaders is False. In that case any new
            ' columns keep default header text.
            .ColumnCount = intColumnCount

            If blnSetHeaders Then

                ' Cell wrapping is turned on only on the header path, so long folder paths and
                ' principal names wrap in grids built through it.
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True

                ' For example, "Folder Path\tInclude sub-folders\tFolder level" with count 3
                ' splits into three strings that become the headers of columns 0, 1 and 2.
                mainList = strColumnHeaders.Split(vbTab)

                ' GetLength(0) is the number of split parts. Columns(i) is indexed directly, so a
                ' fourth tab-separated part with only three columns would go past the last column
                ' and throw.
                For i = 0 To mainList.GetLength(0) - 1
                    .Columns(i).HeaderText = mainList(i)
                Next
                mainList = Nothing

            End If
        End With

    End Sub

    ''' <summary>
    ''' Loads account names for a report (optionally narrowed to a task) from the tblAccountsList
    ''' table into a one-column grid. It goes through the ADO helpers OpenConnection, OpenRecordSet,
    ''' CloseRecordset and CloseConnection. Rows are appended one per record.
    ''' </summary>
    Private Sub LoadAccounts(ByRef strConnectString As String, ByRef strTaskCriteria As String, ByRef reportID As String)

        Dim rs As Object = Nothing
        Dim db As Object = Nothing

        Dim strSQL As String

        ' A single column titled "Account Name". Each record fills only cell 0 of its new row.
        LoadSummaryList(True, "Account Name", 1)

        ' LockWindowUpdate pauses redrawing of this window while rows are added one at a time. The
        ' call with 0 at the end releases it.
        LockWindowUpdate(Me.Handle.ToInt32)

        ' A blank or whitespace-only task criterion drops the TaskName filter, so every account
        ' row for the ReportID is loaded. Both values go through Quotes before being placed in the
        ' SQL text.
        If Len(Trim(strTaskCriteria)) <> 0 Then
            strSQL = "Select [Account Name] from [tblAccountsList] where [TaskName] = " & Quotes(strTaskCriteria) & " And [ReportID] = " & Quotes(reportID)
        Else
            strSQL = "Select [Account Name] from [tblAccountsList] where [ReportID] = " & Quotes(reportID)
        End If

        db = CreateObject("ADODB.Connection")
        ' If the connection fails, no recordset is opened and the grid keeps just its header. The
        ' window lock is still released below.
        If OpenConnection(db, strConnectString) Then
            rs = CreateObject("ADODB.Recordset")
            ' Records are read only when OpenRecordSet reports success. Only then is
            ' CloseRecordset called, and CloseConnection follows in either case.
            If OpenRecordSet(rs, strSQL, db, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic) Then
                'Rows contain records
                Do While Not rs.EOF
                    ' Each record grows RowCount by one and writes into the new last row, so row
                    ' order follows the recordset order.
                    Me.flxHosts.RowCount = flxHosts.RowCount + 1

                    flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = rs("Account Name").Value
                    rs.MoveNext()
                Loop
                CloseRecordset(rs, True)
            End If
            CloseConnection(db)
        End If

        ' Passing 0 to LockWindowUpdate releases the lock taken above and lets the window repaint
        ' with all rows in place.
        LockWindowUpdate(0)

    End Sub

    ''' <summary>
    ''' Loads a report's folder list from tblSharedFoldersList into a three-column grid. It shows
    ''' each path, its include-sub-folders flag and a folder-level description derived from both
    ''' fields.
    ''' </summary>
    Private Sub LoadSharesFolders(ByRef strConnectString As String, ByRef strFolderCriteria As String, ByRef reportID As String)

        Dim rs As Object = Nothing
        Dim db As Object = Nothing

        Dim strSQL As String

        ' Three headers with an explicit count of 3, matching the three cells each record fills
        ' below.
        LoadSummaryList(True, "Folder Path" & vbTab & "Include sub-folders" & vbTab & "Folder level", 3)

        LockWindowUpdate(Me.Handle.ToInt32)

        ' As in LoadAccounts, a blank criterion loads every folder row for the report ID.
        ' Otherwise rows are also filtered by TaskName.
        If Len(Trim(strFolderCriteria)) <> 0 Then
            strSQL = "Select [Folder Path],[Folder Level], [Include subFolders] from [tblSharedFoldersList] where [TaskName] = " & Quotes(strFolderCriteria) & " And [ReportID] = " & Quotes(reportID)
        Else
            strSQL = "Select [Folder Path],[Folder Level], [Include subFolders] from [tblSharedFoldersList] where [ReportID] = " & Quotes(reportID)
        End If

        db = CreateObject("ADODB.Connection")
        If OpenConnection(db, strConnectString) Then
            rs = CreateObject("ADODB.Recordset")
            If OpenRecordSet(rs, strSQL, db, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic) Then
                'Rows contain records
                Do While Not rs.EOF
                    Me.flxHosts.RowCount = flxHosts.RowCount + 1

                    flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = rs("Folder Path").Value
                    flxHosts.Rows(flxHosts.RowCount - 1).Cells(1).Value = rs("Include subfolders").Value
                    ' The level column depends on the sub-folder flag. With sub-folders included,
                    ' level 3 shows 3 and level 0 shows "All". With sub-folders excluded, the
                    ' column shows "Not Applicable" whatever level is stored.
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
                CloseRecordset(rs, True)
            End If
            CloseConnection(db)
        End If

        LockWindowUpdate(0)

    End Sub


    ''' <summary>
    ''' Opens a scan profile preview when the content of the recorded link column is clicked. Header
    ''' clicks (row index -1) are ignored.
    ''' </summary>
    Private Sub flxHosts_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles flxHosts.CellContentClick

        ' With On Error Resume Next, a failure in trimming the cell value or in PreviewScanProfile
        ' does not leave the handler as an exception. Execution continues at the next statement,
        ' and the click ends quietly.
        On Error Resume Next
        If e.RowIndex = -1 Then
            Exit Sub
        ElseIf e.RowIndex > -1 Then
            If e.ColumnIndex = mintObjectColIndex Then
                ' The value comes from column 0 of CurrentRow. For the scan-profile layout, that
                ' cell holds the profile name written by LoadAppliedScanProfileForReport, not a
                ' server name.
                Dim serverName As String = Trim(Me.flxHosts.CurrentRow.Cells(0).Value)
                PreviewScanProfile(serverName)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Shows a dictionary as a two-column Properties/Value grid, one row per key in the
    ''' dictionary's enumeration order. Any exception is swallowed without logging, so the grid may
    ''' end up partly filled.
    ''' </summary>
    Public Sub SetDataSource(ByVal Items As Dictionary(Of String, String))

        Try

            Dim i As String
            Dim c As String
            'Write Column Headers
            Call LoadSummaryList(True, "Properties" & vbTab & "Value")

            ' Keys come from the same dictionary, so TryGetValue always finds them. Resetting c to
            ' String.Empty first keeps a stale value from the previous key out of the row if the
            ' lookup ever failed.
            For Each i In Items.Keys
                c = String.Empty
                Items.TryGetValue(i, c)
                'Rows contain records
                Me.flxHosts.RowCount = flxHosts.RowCount + 1
                flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = i
                flxHosts.Rows(flxHosts.RowCount - 1).Cells(1).Value = c
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Writes a pre-run summary of a revoke task from the caller's lists: task title, paths,
    ''' optional principals, optional permissions with an ACE type, and an optional template name.
    ''' Applyontotype is accepted but not written.
    ''' </summary>
    Public Sub loadAppliedpermissionDetailforRevoke(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), _
                                                    ByVal permissions As List(Of String), ByVal ACEtypelst As List(Of String), ByVal Applyontotype As String, ByVal Reportname As String)
        Dim path As String
        Dim account As String
        Dim ACEtype As String = String.Empty
        Dim permission As String
        Try
            SummaryTextBox.Clear()
            MakeBold(Managertask & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)

            MakeBold("Selected Permissions Entries to Revoke permissions:" & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeNormal("Shares/folders:" & vbCrLf, Me.SummaryTextBox)
            For Each path In pathlst
                MakeNormal(Space(3) & path & vbCrLf, SummaryTextBox)
            Next
            ' The principals section appears only when at least one account was selected. An empty
            ' list drops it entirely.
            If selectedAccountlist.Count <> 0 Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeNormal("Security Principals:" & vbCrLf, Me.SummaryTextBox)
                For Each account In selectedAccountlist
                    MakeNormal(Space(3) & account & vbCrLf, Me.SummaryTextBox)
                Next
            End If
            ' The ACE type is read from the first element of ACEtypelst only when permissions
            ' exist. If ACEtypelst is empty at that point, the index fails, the Catch logs it, and
            ' the summary stops after the shares and principals.
            If permissions.Count <> 0 Then
                ACEtype = ACEtypelst(0).ToString()
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeNormal("Permissions:" & vbCrLf, Me.SummaryTextBox)
                For Each permission In permissions
                    MakeNormal(Space(3) & permission & vbCrLf, Me.SummaryTextBox)
                Next

                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeNormal("ACE Type:" & vbCrLf, Me.SummaryTextBox)
                MakeNormal(Space(3) & ACEtype & vbCrLf, Me.SummaryTextBox)
            End If
            ' An empty name suppresses the template section. A Nothing name does not equal
            ' String.Empty here, so it still prints the "Template Name:" heading with a blank line
            ' under it.
            If Not String.Equals(Reportname, String.Empty) Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeNormal("Template Name:" & vbCrLf, Me.SummaryTextBox)
                MakeNormal(Space(3) & Reportname & vbCrLf, Me.SummaryTextBox)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrClassName, "LoadSearchSummaryforRevoke")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a pre-run summary for applying a central access policy: task title, policy name,
    ''' paths, any selected option strings and an optional template name, all taken directly from
    ''' the arguments.
    ''' </summary>
    Public Sub LoadAppliedpermissionDetailsforApplyCAP(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal SelectedOptions As List(Of String), ByVal Reportname As String)
        Dim path As String
        Dim ACEtype As String = String.Empty
        Dim selectedOption As String
        Try
            Me.SummaryTextBox.Clear()
            MakeBold(Managertask & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)

            MakeNormal("Policy Name:" & vbCrLf, Me.SummaryTextBox)
            MakeNormal(Space(3) & policyname & vbCrLf, Me.SummaryTextBox)

            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeNormal("Shares/Folders:" & vbCrLf, Me.SummaryTextBox)
            For Each path In pathlst
                MakeNormal(Space(3) & path & vbCrLf, Me.SummaryTextBox)
            Next

            ' Selected options are listed only when the caller passed some, so a plain apply shows
            ' no options heading.
            If Not SelectedOptions.Count = 0 Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeNormal("Selected Options:" & vbCrLf, Me.SummaryTextBox)
                For Each selectedOption In SelectedOptions
                    MakeNormal(Space(3) & selectedOption & vbCrLf, Me.SummaryTextBox)
                Next
            End If



            ' Case-insensitive comparison has no effect against an empty string. Only an exactly
            ' empty Reportname hides the template section.
            If Not String.Equals(Reportname, String.Empty, StringComparison.InvariantCultureIgnoreCase) Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeNormal("Template Name:" & vbCrLf, Me.SummaryTextBox)
                MakeNormal(Space(3) & Reportname & vbCrLf, Me.SummaryTextBox)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrClassName, "LoadSearchSummaryforApplyCAP")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a pre-run summary for revoking a central access policy. RevokeCAP (remove any policy)
    ''' is tested before RevokeSpecifiedCAP (remove one named policy), so if both are True only the
    ''' first mode is described. Sub-folder and file options are listed under whichever mode
    ''' applies.
    ''' </summary>
    Public Sub LoadAppliedpermissionDetailsforRevokeCAP(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal RevokeCAP As Boolean, ByVal RevokeSpecifiedCAP As Boolean, _
                                                        ByVal Applymode As Boolean, ByVal IncludeFiles As Boolean, ByVal Reportname As String)
        Dim path As String
        Dim ACEtype As String = String.Empty
        Try
            Me.SummaryTextBox.Clear()
            MakeBold(Managertask & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)

            MakeNormal("Selected Revoke Mode:" & vbCrLf, Me.SummaryTextBox)

            ' When neither mode flag is set, only the "Selected Revoke Mode:" heading appears, and
            ' the Applymode and IncludeFiles lines are skipped with it.
            If RevokeCAP Then
                MakeNormal(Space(1) & "Revoke any applied CAP from selected shares and folders." & vbCrLf, Me.SummaryTextBox)
                If Applymode Then
                    MakeNormal(Space(1) & "Apply to all the sub-folders." & vbCrLf, Me.SummaryTextBox)
                End If
                If IncludeFiles Then
                    MakeNormal(Space(1) & "Include files present inside folders." & vbCrLf, Me.SummaryTextBox)
                End If
            ElseIf RevokeSpecifiedCAP Then
                MakeNormal(Space(1) & "Revoke a specific CAP from selected shares and folders." & vbCrLf, Me.SummaryTextBox)
                If Applymode Then
                    MakeNormal(Space(1) & "Apply to all the sub-folders." & vbCrLf, Me.SummaryTextBox)
                End If
                If IncludeFiles Then
                    MakeNormal(Space(1) & "Include files present inside folders." & vbCrLf, Me.SummaryTextBox)
                End If
                ' The policy name is shown only for the specific-policy mode, because the "any
                ' applied CAP" mode does not target a named policy.
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeNormal("Policy Name:" & vbCrLf, Me.SummaryTextBox)
                MakeNormal(Space(3) & policyname & vbCrLf, Me.SummaryTextBox)
            End If

            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeNormal("Shares/Folders:" & vbCrLf, Me.SummaryTextBox)
            For Each path In pathlst
                MakeNormal(Space(3) & path & vbCrLf, Me.SummaryTextBox)
            Next
            If Not String.Equals(Reportname, String.Empty, StringComparison.InvariantCultureIgnoreCase) Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeNormal("Template Name:" & vbCrLf, Me.SummaryTextBox)
                MakeNormal(Space(3) & Reportname & vbCrLf, Me.SummaryTextBox)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrClassName, "LoadSearchSummaryforRevokeCAP")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a pre-run summary for granting permissions from the arguments. It lists accounts,
    ''' paths, permissions, the single ACE type and the apply-onto option, each under its own
    ''' heading even when its list is empty. A template name section follows only when Reportname is
    ''' non-empty.
    ''' </summary>
    Public Sub LoadAppliedpermissionDetailsforGrant(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal Reportname As String)
        Dim path As String
        Dim account As String
        Dim permission As String
        Try
            SummaryTextBox.Clear()
            MakeBold(Managertask & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)

            MakeBold("Selected Permission Entries to Grant Permissions:" & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeNormal("Accounts:" & vbCrLf, Me.SummaryTextBox)
            For Each account In selectedAccountlist
                MakeNormal(Space(3) & account & vbCrLf, Me.SummaryTextBox)
            Next
            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeNormal("shares/folders:" & vbCrLf, Me.SummaryTextBox)
            For Each path In pathlst
                MakeNormal(Space(3) & path & vbCrLf, Me.SummaryTextBox)
            Next
            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeNormal("Permissions:" & vbCrLf, Me.SummaryTextBox)
            For Each permission In permissions
                MakeNormal(Space(3) & permission & vbCrLf, Me.SummaryTextBox)
            Next
            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeNormal("ACE Type:" & vbCrLf, Me.SummaryTextBox)
            MakeNormal(Space(3) & ACEtype & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeNormal("Applyonto Option:" & vbCrLf, Me.SummaryTextBox)
            MakeNormal(Space(3) & Applyontotype & vbCrLf, Me.SummaryTextBox)
            ' Same template-name rule as the other Applied… methods: an empty string hides the
            ' section, while Nothing still shows an empty heading.
            If Not String.Equals(Reportname, String.Empty, StringComparison.InvariantCultureIgnoreCase) Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeNormal("Template Name:" & vbCrLf, Me.SummaryTextBox)
                MakeNormal(Space(3) & Reportname & vbCrLf, Me.SummaryTextBox)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrClassName, "LoadSearchSummaryforGrant")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the summary for a saved apply-policy template read by name. It shows the numbered
    ''' paths, the chosen policy, and the two option flags returned alongside the path list.
    ''' </summary>
    Public Sub LoadSearchSummaryforApplyCAP(ByVal strReportName As String)
        Dim success As Boolean
        Dim failure As Boolean
        Dim pathcount As Integer
        Dim folderandfilelst As List(Of String) = New List(Of String)
        Dim Foldername As String = String.Empty
        Dim path As String
        Dim policyname As String = String.Empty

        Try
            Me.SummaryTextBox.Clear()

            MakeBold("Template Name:" & Space(1) & strReportName & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)

            ' Besides filling the path list, the helper sets success and failure. Below, success
            ' is shown as "Apply to all the sub-folders" and failure as "Include files present
            ' inside folders".
            GetSavedShareFolderListforApplyCAP(strReportName, folderandfilelst, success, failure)

            MakeBold("Selected shared folder(s)/file(s):" & vbCrLf, Me.SummaryTextBox)
            pathcount = 1

            ' Paths are numbered from 1 with a period and space, for example "1. <first path>",
            ' "2. <second path>".
            For Each path In folderandfilelst
                MakeNormal(pathcount & "." & Space(1) & path & vbCrLf, Me.SummaryTextBox)
                pathcount = pathcount + 1
            Next

            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Selected central access policy:" & vbCrLf, Me.SummaryTextBox)

            ' policyname starts as String.Empty. If the helper leaves it unchanged, a line holding
            ' a single space is written under the heading.
            GetSelectedCAPforApplyCAP(strReportName, policyname)

            MakeNormal(Space(1) & policyname & vbCrLf, Me.SummaryTextBox)
            ' The options heading appears only when at least one flag is set. With both set, both
            ' lines appear in the order sub-folders, then files.
            If success Or failure Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Selected options:" & vbCrLf, Me.SummaryTextBox)
                If success Then
                    MakeNormal("Apply to all the sub-folders." & vbCrLf, Me.SummaryTextBox)
                End If
                If failure Then
                    MakeNormal("Include files present inside folders." & vbCrLf, Me.SummaryTextBox)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrClassName, "LoadSearchSummaryforApplyCAP")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the summary for a saved revoke-policy template. It reads the path list with its two
    ''' option flags and the revoke mode flags, then writes the mode, options, numbered paths and,
    ''' only for the specific-policy mode, the policy name.
    ''' </summary>
    Public Sub LoadSearchSummaryforRevokeCAP(ByVal strReportName As String)
        Dim failure As Boolean
        Dim RevokeCAP As Boolean
        Dim RevokeSpecifiedCAP As Boolean
        Dim success As Boolean
        Dim pathcount As Integer
        Dim folderandfilelst As List(Of String) = New List(Of String)
        Dim Folername As String = String.Empty
        Dim path As String
        Dim policyname As String = String.Empty
        Try
            Me.SummaryTextBox.Clear()

            MakeBold("Template Name:" & Space(1) & strReportName & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)

            ' success and failure here mean the same as in LoadSearchSummaryforApplyCAP:
            ' sub-folders and include files.
            GetSavedShareFolderListforRevokeCAP(strReportName, folderandfilelst, success, failure)

            ' The helper's argument order is specified-policy flag first, then any-policy flag.
            ' This is the reverse of the local declaration order, so both must stay matched to the
            ' helper's signature.
            GetSelectedRevokeCAPOptions(strReportName, RevokeSpecifiedCAP, RevokeCAP)


            MakeBold("Selected Revoke Mode:" & vbCrLf, Me.SummaryTextBox)
            ' RevokeCAP wins when both flags are set. If neither is set, the heading stands alone,
            ' though the option lines below may still print.
            If RevokeCAP Then
                MakeNormal(Space(1) & "Revoke any applied CAP from selected shares and folders." & vbCrLf, Me.SummaryTextBox)
            ElseIf RevokeSpecifiedCAP Then
                MakeNormal(Space(1) & "Revoke a specific CAP from selected shares and folders." & vbCrLf, Me.SummaryTextBox)
            End If

            ' The option lines are written outside the mode branch, so they appear even when no
            ' revoke mode was recorded.
            If success Then
                MakeNormal(Space(1) & "Apply to all the sub-folders." & vbCrLf, Me.SummaryTextBox)
            End If
            If failure Then
                MakeNormal(Space(1) & "Include files present inside folders." & vbCrLf, Me.SummaryTextBox)
            End If

            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Selected shared folder(s)/file(s):" & vbCrLf, Me.SummaryTextBox)
            pathcount = 1

            For Each path In folderandfilelst
                MakeNormal(pathcount & "." & Space(1) & path & vbCrLf, Me.SummaryTextBox)
                pathcount = pathcount + 1
            Next

            ' The policy is looked up only for the specific-policy mode. For the any-policy mode,
            ' GetSelectedCAPforRevokeCAP is never called.
            If RevokeSpecifiedCAP Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Selected central access policy:" & vbCrLf, Me.SummaryTextBox)

                GetSelectedCAPforRevokeCAP(strReportName, policyname)

                MakeNormal(Space(1) & policyname & vbCrLf, Me.SummaryTextBox)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrClassName, "LoadSearchSummaryforRevokeCAP")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the summary for a saved grant template. It reads principals, paths, permissions,
    ''' ACE type, apply-onto option, assignment rules and inheritance rules through separate helpers
    ''' keyed by template name, and writes each as a headed, mostly numbered section.
    ''' </summary>
    Public Sub LoadSearchSummaryforGrant(ByVal strReportName As String)
        Dim colSelectedAccountList As List(Of String) = New List(Of String)
        Dim colSavedShareAndFolderList As List(Of String) = New List(Of String)
        Dim blnSelectAllAccounts As Boolean = False
        Dim lngaccountCount As Integer
        Dim colPermissions As List(Of String) = New List(Of String)
        Dim strAccount As String = String.Empty
        Dim strPermission As String = String.Empty
        Dim strAceList As List(Of String) = New List(Of String)
        Dim strAce As String = String.Empty
        Dim sApplyonToOption As String = String.Empty
        Dim ApplyOntoArray As List(Of String) = New List(Of String)
        Dim blnSelectAllFiles As Boolean
        Dim strOption As String = String.Empty
        Dim blnReplaceAllAccounts As Boolean
        Dim blnReplaceChildPermissions As Boolean
        Dim blnReplaceExistingPermissions As Boolean
        Dim blnAddToExistingPermissions As Boolean
        Dim blnAllowinherit As Boolean
        Dim blnCopyinherit As Boolean
        Dim blnRemoveinherit As Boolean
        Dim blnApplyToNonInherited As Boolean
        Dim strcriteria As String = String.Empty


        Try
            SummaryTextBox.Clear()

            MakeBold("Template Name:" & Space(1) & strReportName & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)

            MakeBold("Selected Security Principals:" & vbCrLf, Me.SummaryTextBox)

            ' Only the select-all flag from this call decides what follows. strOption and
            ' strcriteria are filled but not written to the summary.
            GetReportDetailsforGrant(strReportName, blnSelectAllAccounts, strOption, strcriteria, Nothing, True, True, True)
            ' With select-all off, accounts are listed with the number right after a leading space
            ' and no space after the period, for example " 1.<account>".
            If Not blnSelectAllAccounts Then
                colSelectedAccountList = GetSelectedAccountsForGrant(strReportName)

                lngaccountCount = 1
                For Each strAccount In colSelectedAccountList
                    ' The same counter is reused for principals, paths and permissions, and is
                    ' reset to 1 before each list, so each section starts at 1.
                    MakeNormal(Space(1) & lngaccountCount & "." & strAccount & vbCrLf, SummaryTextBox)
                    lngaccountCount = lngaccountCount + 1
                Next
            Else
                MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbCrLf, Me.SummaryTextBox)
            End If

            GetSavedShareFolderListforGrant(strReportName, colSavedShareAndFolderList)

            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Selected shared folder(s)/file(s):" & vbCrLf, Me.SummaryTextBox)
            lngaccountCount = 1
            For Each strAccount In colSavedShareAndFolderList
                MakeNormal(lngaccountCount & "." & Space(1) & strAccount & vbCrLf, Me.SummaryTextBox)
                lngaccountCount = lngaccountCount + 1
            Next
            ' Permissions are shown only when the template has at least one. Otherwise the summary
            ' moves straight to the access control type.
            GetSelectedPermissionsforGrant(strReportName, colPermissions)
            If colPermissions.Count > 0 Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Selected Permissions:" & vbCrLf, Me.SummaryTextBox)
                lngaccountCount = 1
                For Each strPermission In colPermissions
                    MakeNormal(lngaccountCount & "." & Space(1) & strPermission & vbCrLf, Me.SummaryTextBox)
                    lngaccountCount = lngaccountCount + 1
                Next
            End If


            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Access Control Type:" & vbCrLf, Me.SummaryTextBox)

            ' The ACE type comes back as one string rather than a list, so the section always
            ' holds exactly one line, which may be blank.
            GetSelectedAceListforGrant(strReportName, strAce)
            MakeNormal(Space(1) & strAce & vbCrLf, Me.SummaryTextBox)

            ' blnSelectAllFiles is returned with the option and only adds an explanatory line when
            ' an apply-onto option is present.
            GetSelectedApplyontooptionforGrant(strReportName, sApplyonToOption, blnSelectAllFiles)

            ' An empty option string drops the whole apply-onto section, including the
            ' select-all-files note.
            If Not sApplyonToOption = String.Empty Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Applyonto option:" & vbCrLf, Me.SummaryTextBox)

                MakeNormal(Space(1) & sApplyonToOption & vbCrLf, Me.SummaryTextBox)
                If blnSelectAllFiles Then
                    MakeNormal(Space(1) & "(Apply these Permission to this objects and /or containers within this container only.)" & vbCrLf, SummaryTextBox)
                End If

            End If
            ' The eight rule flags are filled positionally, so their order must match the helper's
            ' parameter order exactly. A swap would attach the wrong sentence to a setting.
            GetSelectedApplyRules(strReportName, blnReplaceAllAccounts, blnReplaceChildPermissions, blnReplaceExistingPermissions, blnAddToExistingPermissions, blnAllowinherit, blnCopyinherit, blnRemoveinherit, blnApplyToNonInherited)
            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Assignment Rule:" & vbCrLf, Me.SummaryTextBox)
            ' Only the first true flag is described, in this precedence: replace all accounts,
            ' replace existing permissions, add to existing permissions. With none set, the
            ' "Assignment Rule:" heading has no line "1.".
            If blnReplaceAllAccounts Then
                MakeNormal("1." & Space(1) & "Remove all existing Accounts and Replace with the selected Accounts and Permissions" & vbCrLf, Me.SummaryTextBox)
            ElseIf blnReplaceExistingPermissions Then
                MakeNormal("1." & Space(1) & "Replace the Account's existing Permissions with the new permissions, If the selected Account already exist in the permissionslist" & vbCrLf, Me.SummaryTextBox)
            ElseIf blnAddToExistingPermissions Then
                MakeNormal("1." & Space(1) & "Add the new Permissions to Account's existing permissions, If the selected Account already exist in the permissionslist" & vbCrLf, Me.SummaryTextBox)
            End If
            ' Child-permission replacement takes precedence over applying to non-inherited items.
            ' Line "2." can appear without line "1." when no assignment flag was set.
            If blnReplaceChildPermissions Then
                MakeNormal("2." & Space(1) & "Replace all child objects existing permissions with the inheritable permissions from this object " & vbCrLf, Me.SummaryTextBox)
            ElseIf blnApplyToNonInherited Then
                MakeNormal("2." & Space(1) & "Also apply the above to subfolders and files that do not have inheritance set (non-inherited folders and files)" & vbCrLf, Me.SummaryTextBox)
            End If

            ' The heading is written only when an inheritance flag is set. Allow, then copy, then
            ' remove are checked in that order, and only the first true one is shown.
            If blnAllowinherit Or blnCopyinherit Or blnRemoveinherit Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Inheritance Rule:" & vbCrLf, Me.SummaryTextBox)
                If blnAllowinherit Then
                    MakeNormal("Allow Inherited permissions from the current object's parent" & vbCrLf, Me.SummaryTextBox)

                ElseIf blnCopyinherit Then
                    MakeNormal("Copy Inherited permissions from the current object's parent" & vbCrLf, Me.SummaryTextBox)
                ElseIf blnRemoveinherit Then
                    MakeNormal("Remove Inherited permissions from the current object's parent" & vbCrLf, Me.SummaryTextBox)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrClassName, "LoadSearchSummaryforGrant")
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds the summary for a saved revoke template. It reads the revoke options and the folder
    ''' list with sub-folder/file flags, then writes the revoke mode, account selection, principals
    ''' (either selected accounts or per-folder removed accounts), numbered paths and, for
    ''' account-based revokes, the permission selection details.
    ''' </summary>
    Public Sub LoadSearchSummaryforRevoke(ByVal strReportName As String)
        Dim strPermission As String = String.Empty
        Dim blnSelectAllAccounts As Boolean = False
        Dim colSavedShareAndFolderList As List(Of String) = New List(Of String)
        Dim colAccounts As List(Of String) = New List(Of String)
        Dim ShareAccounts As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim lngaccountCount As Integer
        Dim colRemovedAccounts As List(Of String) = New List(Of String)
        Dim blnAllAccounts As Boolean = False
        Dim blnSelectedAccount As Boolean = False
        Dim blnExplicitAccount As Boolean = False
        Dim blnIncludefiles As Boolean = False
        Dim blnIncludeSubFolders As Boolean = False
        Dim blnRevokeExplicitPermissions As Boolean = False
        Dim blnSelectAllPermissions As Boolean = False
        Dim blnAccountSelectedPermissions As Boolean = False
        Dim blnCompleteMatch As Boolean = False
        Dim colPermissions As List(Of String) = New List(Of String)
        Dim strfolderNameIdentifier As String = String.Empty
        Dim colSelectedAceList As List(Of String) = New List(Of String)
        Dim strAce As String = String.Empty
        Dim strAccountname As String = String.Empty
        Dim strRevokeMode As String = String.Empty
        Dim strPermissionMatchMode As String = String.Empty
        Dim strReportTitle As String = String.Empty

        Try
            SummaryTextBox.Clear()

            MakeBold("Template Name:" & Space(1) & strReportName & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)
            ' All seven flags are filled by position. blnSelectedAccount chooses between revoking
            ' everyone and revoking chosen accounts, and it also gates the account-mode and
            ' permission sections further down.
            GetSelectedRevokeOptions(strReportName, blnAllAccounts, blnSelectedAccount, blnExplicitAccount, blnRevokeExplicitPermissions, blnSelectAllPermissions, blnAccountSelectedPermissions, blnCompleteMatch)
            ' Besides the folder list, this helper returns the include-sub-folders and
            ' include-files flags printed under the revoke mode.
            GetSavedSearchShareFolderListforRevoke(strReportName, colSavedShareAndFolderList, blnIncludeSubFolders, blnIncludefiles)

            MakeBold("Selected Revoke Mode:" & vbCrLf, Me.SummaryTextBox)
            ' Mode text is driven by blnSelectedAccount alone. For example, with blnAllAccounts
            ' True and blnSelectedAccount False, the "Revoke all existing Accounts" sentence is
            ' shown.
            If Not blnSelectedAccount Then
                MakeNormal(Space(1) & "Revoke all existing Accounts and their Permissions from the selected shared folder(s)/file(s) permissions list." & vbCrLf, Me.SummaryTextBox)
            Else
                MakeNormal(Space(1) & "Revoke the selected set of Accounts and their permissions from the selected shared folder(s)/file(s) permissions list." & vbCrLf, Me.SummaryTextBox)
            End If

            If blnIncludeSubFolders Then
                MakeNormal(Space(1) & "Apply to all the sub-folders. " & vbCrLf, Me.SummaryTextBox)
            End If

            If blnIncludefiles Then
                MakeNormal(Space(1) & "Include files present inside folders. " & vbCrLf, Me.SummaryTextBox)
            End If
            ' Account selection mode is meaningful only for an account-based revoke. Explicit
            ' means every explicitly assigned account, and anything else means the chosen list.
            If blnSelectedAccount Then


                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Account Selection Mode:" & vbCrLf, Me.SummaryTextBox)


                If blnExplicitAccount Then
                    MakeNormal(Space(1) & "All existing explicit Accounts." & vbCrLf, Me.SummaryTextBox)
                Else
                    MakeNormal(Space(1) & "Selected Accounts" & vbCrLf, Me.SummaryTextBox)
                End If

            End If

            ' When neither explicit nor all-accounts revoke is set, the chosen principals are
            ' listed. Otherwise the Else branch lists, per folder, the accounts recorded as
            ' removed.
            If Not (blnExplicitAccount Or blnAllAccounts) Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Selected Security Principals:" & vbCrLf, Me.SummaryTextBox)

                ' Only blnSelectAllAccounts is used from this call. If it comes back True, the
                ' principals heading stays empty, since no fallback sentence is written here.
                GetReportDetailsforRevoke(strReportName, blnSelectAllAccounts, strRevokeMode, strPermissionMatchMode, Nothing, True, True, True)

                If Not blnSelectAllAccounts Then
                    colAccounts = GetSelectedAccountsForRevoke(strReportName)
                    lngaccountCount = 1
                    For Each strAccountname In colAccounts
                        MakeNormal(lngaccountCount & "." & Space(1) & strAccountname & vbCrLf, SummaryTextBox)

                        lngaccountCount = lngaccountCount + 1
                    Next
                End If

            Else
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Removed Security Principals:" & vbCrLf, Me.SummaryTextBox)

                ' Each folder gets its own bold sub-heading and a list numbered from 1.
                ' GetRevokedShareAccount is given the same colAccounts list on every pass, and
                ' "Nil" is written when that list is empty after the call.
                For Each strfolderNameIdentifier In colSavedShareAndFolderList
                    GetRevokedShareAccount(strReportName, strfolderNameIdentifier, colAccounts)
                    lngaccountCount = 1
                    MakeBold(Space(1) & strfolderNameIdentifier & " Removed Accounts: " & vbCrLf, Me.SummaryTextBox)
                    If colAccounts.Count > 0 Then
                        For Each strAccountname In colAccounts
                            ' Removed accounts use two spaces after the number, for example "1.
                            ' <account>", which sets them apart from the single-space numbering
                            ' elsewhere.
                            MakeNormal(lngaccountCount & "." & Space(2) & strAccountname & vbCrLf, SummaryTextBox)
                            lngaccountCount = lngaccountCount + 1
                        Next
                    Else
                        MakeNormal(Space(1) & "Nil" & vbCrLf, SummaryTextBox)
                    End If
                Next

            End If


            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Selected shared folder(s)/file(s):" & vbCrLf, Me.SummaryTextBox)
            lngaccountCount = 1
            For Each strfolderNameIdentifier In colSavedShareAndFolderList
                MakeNormal(lngaccountCount & "." & Space(1) & strfolderNameIdentifier & vbCrLf, Me.SummaryTextBox)
                lngaccountCount = lngaccountCount + 1
            Next

            ' Permission details matter only for account-based revokes. The options are read again
            ' here into the same flags before the permission mode is checked.
            If blnSelectedAccount Then
                GetSelectedRevokeOptions(strReportName, blnAllAccounts, blnSelectedAccount, blnExplicitAccount, blnRevokeExplicitPermissions, blnSelectAllPermissions, blnAccountSelectedPermissions, blnCompleteMatch)
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Permissions Selection Mode:" & vbCrLf, Me.SummaryTextBox)
                ' When all permissions are selected, a single "All permissions" line replaces the
                ' list, ACE type and permission revoke mode.
                If Not blnSelectAllPermissions Then
                    MakeNormal(Space(1) & "seleted permissions and Access control type" & vbCrLf, Me.SummaryTextBox)

                    GetSelectedPermissionsforRevoke(strReportName, colPermissions)

                    If colPermissions.Count > 0 Then
                        MakeBold(vbCrLf, Me.SummaryTextBox)
                        MakeBold("Selected Permissions:" & vbCrLf, Me.SummaryTextBox)
                        lngaccountCount = 1
                        For Each strPermission In colPermissions
                            MakeNormal(lngaccountCount & "." & Space(1) & strPermission & vbCrLf, Me.SummaryTextBox)
                            lngaccountCount = lngaccountCount + 1
                        Next
                    End If


                    MakeBold(vbCrLf, Me.SummaryTextBox)
                    MakeBold("Access Control Type:" & vbCrLf, Me.SummaryTextBox)

                    GetSelectedAceListforRevoke(strReportName, colSelectedAceList)
                    For Each strAce In colSelectedAceList
                        ' The stored value "Both", compared without regard to case, is shown as
                        ' "Allow and Deny". Any other ACE value is written as stored.
                        If String.Equals(strAce, "Both", StringComparison.InvariantCultureIgnoreCase) Then
                            MakeNormal(Space(1) & "Allow and Deny" & vbCrLf, Me.SummaryTextBox)
                        Else
                            MakeNormal(Space(1) & strAce & vbCrLf, Me.SummaryTextBox)
                        End If
                    Next

                    MakeBold(vbCrLf, Me.SummaryTextBox)
                    MakeBold("Permissions Revoke Mode:" & vbCrLf, Me.SummaryTextBox)

                    ' Complete match means the account is revoked only if its permissions match
                    ' the selected ones. Without it, the selected permissions are revoked from the
                    ' account. If blnAccountSelectedPermissions is False, the heading stands
                    ' alone.
                    If blnAccountSelectedPermissions And blnCompleteMatch Then
                        MakeNormal(Space(1) & "Revoke the Account only,if the Account's permissions should match to the selected permissions" & vbCrLf, Me.SummaryTextBox)
                    ElseIf blnAccountSelectedPermissions And Not blnCompleteMatch Then
                        MakeNormal(Space(1) & "Revoke the Account with the selected permissions." & vbCrLf, Me.SummaryTextBox)
                    End If
                Else
                    MakeNormal(Space(1) & "All permissions" & vbCrLf, Me.SummaryTextBox)
                End If

            End If



        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrClassName, "LoadSearchSummaryforRevoke")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the activity log with whatever program the shell associates with the file. Any
    ''' failure, such as a missing file or no associated program, is logged instead of shown.
    ''' </summary>
    Private Sub btnviewlog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewLogButton.Click
        Try
            ' InitLog runs first, so the log is set up before its path is resolved and opened.
            StartupHelpers.InitLog()
            Dim filePath As String = CurrentPath("Activitylog.log", True)
            ' Process.Start with a file path opens the file through the shell's association, not
            ' by running the path as a program.
            System.Diagnostics.Process.Start(filePath)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrClassName, "btnviewlog_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a pre-run summary for copying permissions: task title, source and target paths, then
    ''' one line per checked ListView item built from its subitems, and an optional template name.
    ''' Unchecked items are ignored.
    ''' </summary>
    Public Sub LoadAppliedpermissionDetailsforCopy(ByVal Managertask As String, ByVal sourcepathlst As List(Of String), ByVal targetpathlst As List(Of String), ByVal selectedAccountlist As ListView, ByVal Reportname As String)
        Dim sourcepath As String
        Dim targetpath As String
        Dim ACEtype As String = String.Empty
        Dim selectedAccount As ListViewItem
        Dim AccountName As String = Nothing
        Dim Permission1 As String = Nothing
        Dim Permission2 As String = Nothing
        Dim ACEtype1 As String = Nothing
        Dim lngaccountCount As Integer

        Try
            SummaryTextBox.Clear()
            MakeBold(Managertask & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)

            MakeNormal("Source folder/file:" & vbCrLf, Me.SummaryTextBox)
            For Each sourcepath In sourcepathlst
                MakeNormal(Space(3) & sourcepath & vbCrLf, SummaryTextBox)
            Next
            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeNormal("Target folder(s)/file(s):" & vbCrLf, Me.SummaryTextBox)
            For Each targetpath In targetpathlst
                MakeNormal(Space(3) & targetpath & vbCrLf, SummaryTextBox)
            Next
            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeNormal("Selected permissions/access control entries:" & vbCrLf, Me.SummaryTextBox)
            lngaccountCount = 1
            ' CheckedItems holds only ticked rows, so numbering counts checked entries. For
            ' example, checking rows 2 and 5 of a list yields lines "1." and "2.".
            For Each selectedAccount In selectedAccountlist.CheckedItems
                AccountName = selectedAccount.Text.Trim()
                ' Subitems 1 and 2 are always read. An item with fewer than three subitems fails
                ' here, and the Catch logs it, ending the list at that item.
                Permission1 = selectedAccount.SubItems(1).Text
                Permission2 = selectedAccount.SubItems(2).Text
                ' The ACE type at subitem 4 is added only when an item has exactly five subitems.
                ' For example, "1. <account>--><perm>--><perm>--><ace>" is produced from five
                ' subitems, and the same line without the last part from any other count.
                If selectedAccount.SubItems.Count = 5 Then
                    ACEtype1 = selectedAccount.SubItems(4).Text
                    MakeNormal(lngaccountCount & "." & Space(1) & AccountName & "-->" & Permission1 & "-->" & Permission2 & "-->" & ACEtype1 & vbCrLf, Me.SummaryTextBox)
                    lngaccountCount = lngaccountCount + 1
                Else
                    MakeNormal(lngaccountCount & "." & Space(1) & AccountName & "-->" & Permission1 & "-->" & Permission2 & vbCrLf, Me.SummaryTextBox)
                    lngaccountCount = lngaccountCount + 1
                End If
            Next

            If Not String.Equals(Reportname, String.Empty, StringComparison.InvariantCultureIgnoreCase) Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeNormal("Template Name:" & vbCrLf, Me.SummaryTextBox)
                MakeNormal(Space(3) & Reportname & vbCrLf, Me.SummaryTextBox)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrClassName, "LoadSearchSummaryforCopy")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the summary for a saved copy template. It writes the selected entries, a single
    ''' numbered source folder, numbered target folders, and assignment and inheritance rules read
    ''' through the copy-specific helpers.
    ''' </summary>
    Public Sub LoadSearchSummaryforCopy(ByVal strReportName As String)
        Dim colSelectedAccountList As List(Of String) = New List(Of String)
        Dim collist As List(Of String) = New List(Of String)
        Dim colSavedShareAndFolderList As List(Of String) = New List(Of String)
        Dim blnSelectAllAccounts As Boolean = False
        Dim lngaccountCount As Integer
        Dim colPermissions As List(Of String) = New List(Of String)
        Dim strAccount As String = String.Empty
        Dim strAceList As List(Of String) = New List(Of String)
        Dim sApplyonToOption As String = String.Empty
        Dim ApplyOntoArray As List(Of String) = New List(Of String)
        Dim blnReplaceAllAccounts As Boolean = False
        Dim blnResetSubFolderFilePermissions As Boolean = False
        Dim blnReplaceExistingPermissions As Boolean = False
        Dim blnAddToExistingPermissions As Boolean = False
        Dim blnAllowinherit As Boolean = False
        Dim blnCopyinherit As Boolean = False
        Dim blnRemoveinherit As Boolean = False
        Dim blnExtraOption1 As Boolean = False
        Dim blnExtraOption2 As Boolean = False
        Dim blnExtraOption3 As Boolean = False
        Dim blnApplyToNonInherited As Boolean = False
        Dim sourcefolder As String = String.Empty
        Dim targetfolder As String = String.Empty
        Dim strSaveasname As String = String.Empty
        Dim colTargetFolderList As List(Of String) = New List(Of String)
        Dim lngtargetfolderCount As Integer
        Try
            SummaryTextBox.Clear()

            MakeBold("Template Name:" & Space(1) & strReportName & vbCrLf, Me.SummaryTextBox)
            MakeBold(vbCrLf, Me.SummaryTextBox)

            MakeBold("Selected Permissions/Access Control Entries:" & vbCrLf, Me.SummaryTextBox)

            ' Only the select-all flag from this call is used. The apply-onto option and save-as
            ' name it fills are not written here.
            GetReportDetailsforCopy(strReportName, blnSelectAllAccounts, sApplyonToOption, strSaveasname, Nothing, True, True, True)

            If Not blnSelectAllAccounts Then

                colSelectedAccountList = GetSelectedAccountsForCopy(strReportName)
                lngaccountCount = 1
                For Each strAccount In colSelectedAccountList
                    MakeNormal(Space(1) & lngaccountCount & "." & strAccount & vbCrLf, SummaryTextBox)
                    lngaccountCount = lngaccountCount + 1
                Next
            Else
                MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbCrLf, Me.SummaryTextBox)
            End If

            ' The source list is filled first, and then passed into the name lookup.
            ' GetSavedSourceFolderNameforCopy receives the list as well as the template name when
            ' it produces the single source folder string.
            GetSavedSourceFolderListforCopy(strReportName, collist)

            GetSavedSourceFolderNameforCopy(strReportName, collist, sourcefolder)



            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Selected Source shared folder/file:" & vbCrLf, Me.SummaryTextBox)
            lngtargetfolderCount = 1

            ' The source is always shown as one entry numbered 1, even if the source list holds
            ' several paths. An empty result still writes "1. " with no path.
            MakeNormal(lngtargetfolderCount & "." & Space(1) & sourcefolder & vbCrLf, Me.SummaryTextBox)

            GetSavedTargetFolderListforCopy(strReportName, colTargetFolderList)

            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Selected Target shared folder(s)/file(s):" & vbCrLf, Me.SummaryTextBox)
            lngtargetfolderCount = 1
            For Each targetfolder In colTargetFolderList
                MakeNormal(lngtargetfolderCount & "." & Space(1) & targetfolder & vbCrLf, Me.SummaryTextBox)
                lngtargetfolderCount = lngtargetfolderCount + 1
            Next
            ' Eleven flags are filled by position. Only seven of them, the replace, reset, add,
            ' the three inheritance flags and apply-to-non-inherited, change the text below, so
            ' the positional order still has to match the helper's signature.
            GetSelectedApplyRulesforCopy(strReportName, blnReplaceAllAccounts, blnResetSubFolderFilePermissions, blnReplaceExistingPermissions, blnAddToExistingPermissions, blnAllowinherit, blnCopyinherit, blnRemoveinherit, blnExtraOption1, blnExtraOption2, blnExtraOption3, blnApplyToNonInherited)
            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Assignment Rule:" & vbCrLf, Me.SummaryTextBox)
            ' Same precedence as the grant summary: replace all accounts, then replace existing
            ' permissions, then add to existing permissions. Only the first true flag produces
            ' line "1.".
            If blnReplaceAllAccounts Then
                MakeNormal("1." & Space(1) & "Remove all existing Accounts and Replace with the selected Accounts and Permissions" & vbCrLf, Me.SummaryTextBox)
            ElseIf blnReplaceExistingPermissions Then
                MakeNormal("1." & Space(1) & "Replace the Account's existing Permissions with the new permissions, If the selected Account already exist in the permissionslist" & vbCrLf, Me.SummaryTextBox)
            ElseIf blnAddToExistingPermissions Then
                MakeNormal("1." & Space(1) & "Add the new Permissions to Account's existing permissions, If the selected Account already exist in the permissionslist" & vbCrLf, Me.SummaryTextBox)
            End If
            If blnResetSubFolderFilePermissions Then
                MakeNormal("2." & Space(1) & "Replace all child objects existing permissions with the inheritable permissions from this object " & vbCrLf, Me.SummaryTextBox)
            ElseIf blnApplyToNonInherited Then
                MakeNormal("2." & Space(1) & "Also apply the above to subfolders and files that do not have inheritance set (non-inherited folders and files)" & vbCrLf, Me.SummaryTextBox)
            End If

            ' Inheritance text appears only when an inheritance flag is set, and only the first
            ' true one of allow, copy and remove is described.
            If blnAllowinherit Or blnCopyinherit Or blnRemoveinherit Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Inheritance Rule:" & vbCrLf, Me.SummaryTextBox)
                If blnAllowinherit Then
                    MakeNormal("Allow Inherited permissions from the current object's parent" & vbCrLf, Me.SummaryTextBox)

                ElseIf blnCopyinherit Then
                    MakeNormal("Copy Inherited permissions from the current object's parent" & vbCrLf, Me.SummaryTextBox)
                ElseIf blnRemoveinherit Then
                    MakeNormal("Remove Inherited permissions from the current object's parent" & vbCrLf, Me.SummaryTextBox)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrClassName, "LoadSearchSummaryforCopy")
        End Try
    End Sub

End Class
End Namespace
