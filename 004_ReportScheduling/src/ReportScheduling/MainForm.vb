' The partial class of the MDI parent window connects its menu and toolbar commands to whichever
' child window is active. The enable methods read the active child's grid late-bound through CObj
' and switch report commands on or off from its row and column counts, so each child type must
' expose the grid member they read. Printing chooses one of three report-viewer routes by the
' child's Name, and OnToolItemClick routes toolbar clicks by their Tag string to menu handlers or
' dialogs. Shared state such as _currentFilter, GI_ActiveWindows and
' StartupHelpers.GObj_DataHandler ties these handlers together, and closing the form clears the
' shared objects and deletes .ark files.
Imports System.IO
Imports System.Management
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Activities.Expressions
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Properties"

    ''' <summary>
    ''' Moved against the status bar by PositionProgressBar on each resize, but only while
    ''' _isFiltered is set.
    ''' </summary>
    Public WithEvents vssProgBar As DataGridView

#End Region

#Region "Methods"

#Region "Result Methods"

    ''' <summary>
    ''' Sets the enabled state of the filter, customize, refresh, print, preview and export commands
    ''' for a child that exposes Grd1. When the resource is "Registrys", filtering is always turned
    ''' off and SetFiltered(False) clears the filtered state, whatever ABFlag says. Any run-time
    ''' error is only logged, so commands set before the failure keep their new state.
    ''' </summary>
    Public Sub SetDataAvailable(ByRef ABFlag As Boolean)
        On Error GoTo ErrHandler

        If StartupHelpers.GObj_DataHandler.GStr_Resource <> "Registrys" Then
            filter.Enabled = ABFlag
            MnuToolFilter.Enabled = ABFlag
        Else
            SetFiltered(False)
            filter.Enabled = False
            MnuToolFilter.Enabled = False
        End If

        customize.Enabled = ABFlag
        MnuToolCustomize.Enabled = ABFlag
        ' With no active windows, every report command is disabled. Otherwise Refresh needs at
        ' least one column, and print, preview and export need at least one row. For example, a
        ' grid with 3 columns and 0 rows enables Refresh but leaves Print disabled.
        If GI_ActiveWindows = 0 Then
            MnuReportRefresh.Enabled = False
            print.Enabled = False
            MnuReportPrint.Enabled = False
            preview.Enabled = False
            export.Enabled = False
            MnuToolExport.Enabled = False
        Else
            ' CObj makes the Grd1 lookup late-bound, so it is resolved at run time and jumps to
            ' ErrHandler if the active child has no such member.
            MnuReportRefresh.Enabled = (CObj(ActiveMdiChild).Grd1.columncount > 0)
            print.Enabled = (CObj(ActiveMdiChild).Grd1.rowcount >= 1)
            MnuReportPrint.Enabled = (CObj(ActiveMdiChild).Grd1.rowcount >= 1)
            preview.Enabled = (CObj(ActiveMdiChild).Grd1.rowcount >= 1)
            export.Enabled = (CObj(ActiveMdiChild).Grd1.rowcount >= 1)
            MnuToolExport.Enabled = (CObj(ActiveMdiChild).Grd1.rowcount >= 1)
        End If
        Exit Sub
ErrHandler:
        Call WriteToLog(Err.Number, Err.Description, "mdiARK", "SetDataAvailable")
    End Sub
    ''' <summary>
    ''' Applies the same rules as SetDataAvailable but reads dgvReportViewer, and it treats an
    ''' active frmPermissionsModifier as if no window were open.
    ''' </summary>
    Public Sub SetDataAvailableforReportViewer(ByRef ABFlag As Boolean)
        On Error GoTo ErrHandler

        If StartupHelpers.GObj_DataHandler.GStr_Resource <> "Registrys" Then
            filter.Enabled = ABFlag
            MnuToolFilter.Enabled = ABFlag
        Else
            SetFiltered(False)
            filter.Enabled = False
            MnuToolFilter.Enabled = False
        End If

        customize.Enabled = ABFlag
        MnuToolCustomize.Enabled = ABFlag
        ' OrElse means ActiveMdiChild.Name is only read when GI_ActiveWindows is nonzero.
        If GI_ActiveWindows = 0 OrElse (ActiveMdiChild.Name = "frmPermissionsModifier") Then
            MnuReportRefresh.Enabled = False
            print.Enabled = False
            MnuReportPrint.Enabled = False
            preview.Enabled = False
            export.Enabled = False
            MnuToolExport.Enabled = False
        Else
            MnuReportRefresh.Enabled = (CObj(ActiveMdiChild).dgvReportViewer.columncount > 0)
            print.Enabled = (CObj(ActiveMdiChild).dgvReportViewer.rowcount >= 1)
            MnuReportPrint.Enabled = (CObj(ActiveMdiChild).dgvReportViewer.rowcount >= 1)
            preview.Enabled = (CObj(ActiveMdiChild).dgvReportViewer.rowcount >= 1)
            export.Enabled = (CObj(ActiveMdiChild).dgvReportViewer.rowcount >= 1)
            MnuToolExport.Enabled = (CObj(ActiveMdiChild).dgvReportViewer.rowcount >= 1)
        End If
        Exit Sub
ErrHandler:
        Call WriteToLog(Err.Number, Err.Description, "mdiARK", "SetDataAvailableforReportViewer")
    End Sub
    Public Sub SetCustomized(ByRef ABFilteredFlag As Boolean)
        custom.Visible = ABFilteredFlag
    End Sub

#End Region

#Region "Form Methods"

    ''' <summary>
    ''' Keeps vssProgBar 214 pixels left of the status bar's right edge and 3 pixels above its top.
    ''' For example, a status bar 800 wide gives Left = 586.
    ''' </summary>
    Private Sub PositionProgressBar(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        If _isFiltered Then
            With vssProgBar
                .Left = (SbrMain.Width - 214)
                .Top = (SbrMain.Top - 3)
            End With
        End If
    End Sub

    Private Sub CleanUpOnClose(ByVal sender As Object, _
                      ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Resume Next lets each later cleanup step run even when an earlier one fails, such as
        ' Kill raising an error when no .ark file matches.
        On Error Resume Next
        StartupHelpers.GObj_DataHandler = Nothing
        Dim strPath As String = ""
        ' Deletes every .ark file in the folder that mGlob.CurrentPath returns.
        Kill(mGlob.CurrentPath(strPath, False) & "\*.ark")
        NTFSManagerCommon.gobjConnectionMGR = Nothing
        frmSplash.Close()
    End Sub

#Region "Help"

    ''' <summary>
    ''' After the modal About dialog closes, this reinitializes once when the path-changed flag is
    ''' set and then clears the flag. It then rebuilds the title from the evaluation state and
    ''' closes the main window when the license checks fail.
    ''' </summary>
    Public Sub mnuHelpAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuHelpAbout.Click
        ShowAboutDialog(Me, My.Resources.ntfsmanagerabtlogo, False)
        If mGlob.blnIsPathChanged = True Then
            InitializeForAppChanges()
            mGlob.blnIsPathChanged = False
        End If
        If gVssEvalType = VSSEvalType.VSSEvalTypeExpired Or _
           gVssEvalType = VSSEvalType.VssEvalTypeEval Then
            Me.Text = "NTFS Security Manager v2.2 (Evaluation Version)"

        Else
            Me.Text = "NTFS Security Manager v2.2"

        End If

        ' Closing here raises FormClosed, so CleanUpOnClose runs its cleanup.
        If gVssEvalType = VSSEvalType.VSSEvalTypeExpired Or gblnEvalExpired = True Or IsNothing(gstrLicenseType) Then
            Me.Close()
            Exit Sub

        End If

    End Sub

    Public Sub mnuHelpContents_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuHelpContents.Click
        Try
            ' The help file is looked up through ProgramFilePath. If the file is missing, a
            ' warning names the folder that was searched, and any exception is shown in a message
            ' box instead of being raised.
            Dim strAppPath As String = ProgramFilePath("NTFS Security Manager.chm", True)
            If System.IO.File.Exists(strAppPath) Then
                Help.ShowHelp(Me, strAppPath)
            Else
                MessageBox.Show("Unable to show help contents as help document('NTFS Security Manager.chm') is not found in '" & ProgramFilePath("", True) & "'.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show("The following error occurred while  launching help file: " & vbNewLine & ex.Message, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub MnuHelpReadMe_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuHelpReadMe.Click
        frmReadMe.ShowDialog()
        frmReadMe = Nothing
    End Sub

    Public Sub MnuHelpTips_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuHelpTips.Click
        StartupTipsForm.ShowDialog()
        StartupTipsForm = Nothing
    End Sub

#End Region

#Region "Menu Options"

    ''' <summary>
    ''' A new DomainsForm2 is created on each click. A pending _currentFilter selects its opening
    ''' tab, and it is cleared afterwards so it applies only to this one opening.
    ''' </summary>
    Public Sub MnuNewDomains_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuNewDomains.Click
        Dim objDomainsForm As New DomainsForm2
        Refresh()
        If Not ISEmpty(_currentFilter) Then
            objDomainsForm.SelectedTabNameFromAP = _currentFilter
        End If
        objDomainsForm.Show()
        _currentFilter = String.Empty
    End Sub
    ''' <summary>
    ''' This has no Handles clause, so it runs only when something calls it or attaches it
    ''' elsewhere.
    ''' </summary>
    Public Sub MnuNewReports_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        'Load the form frmViewBuiltinReports
        frmViewBuiltinReports.MdiParent = Me
        Me.Refresh()
        frmViewBuiltinReports.Show()

    End Sub

    Public Sub MnuNewResources_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuNewResources.Click
        Dim objResourcesForm As New ResourcesForm

        ' Uses the same one-time tab hand-off through _currentFilter as MnuNewDomains_Click.
        If (Not ISEmpty(_currentFilter)) Then
            objResourcesForm.SelectedTabNameFromAP = _currentFilter
        End If
        Me.Refresh()
        objResourcesForm.Show()
        _currentFilter = String.Empty
    End Sub

    Public Sub MnuReportExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuReportExit.Click
        Me.Close()
    End Sub

    Public Sub mnuReportPreview_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)


    End Sub

    Public Sub mnuReportPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuReportPrint.Click
        Dim strResource As String = String.Empty
        Dim strHostName As String = String.Empty

        Me.Refresh()
        ' Stops the active child from redrawing while the report data is gathered;
        ' LockWindowUpdate(0) at the end lets it redraw again.
        LockWindowUpdate(ActiveMdiChild.Handle.ToInt32)

        ShowEvalMessageForPrint()
        ' The child's Name picks the route. Built-in and power-search reports copy Grd1,
        ' change-history windows copy dgvReportViewer along with the date range and view mode, and
        ' every other child goes through its SQL query and database name.
        If ((ActiveMdiChild.Name = "frmBuiltinReport") Or (ActiveMdiChild.Name = "frmPowerSearchReports")) Then

            ' A permission report that is not a search goes straight to the viewer. Search reports
            ' first get a header name, and the unsaved placeholder is shown without its angle
            ' brackets.
            If (CObj(ActiveMdiChild).BRSelectionInfoObject.IspermissionReport And Not CObj(ActiveMdiChild).BRSelectionInfoObject.IsSearchReport) Then
                Dim dtActivemDIChild As New DataTable
                SavePermissionDataInTableForReportViwer(CObj(ActiveMdiChild).Grd1, dtActivemDIChild)
                ShowReportViewerForPermissionReports(ActiveMdiChild, dtActivemDIChild, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow, CObj(ActiveMdiChild).FieldDisplayName, "Nothing", "Nothing", CObj(ActiveMdiChild).ReportDate)
            Else
                If (CObj(ActiveMdiChild).BRSelectionInfoObject.IsSearchReport) Then
                    If (String.Equals(CObj(ActiveMdiChild).BRSelectionInfoObject.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase)) Then
                        CObj(ActiveMdiChild).ReportHeaderName = "New search(unsaved)"
                    Else
                        CObj(ActiveMdiChild).ReportHeaderName = CObj(ActiveMdiChild).BRSelectionInfoObject.SearchReportName
                    End If
                End If
                Dim objdtfrmBuiltinReport As New DataTable
                SavePermissionDataInTableForReportViwer(CObj(ActiveMdiChild).Grd1, objdtfrmBuiltinReport)
                ShowReportViewerForPermissionReports(ActiveMdiChild, objdtfrmBuiltinReport, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow, CObj(ActiveMdiChild).FieldDisplayName, "Nothing", "Nothing", CObj(ActiveMdiChild).ReportDate)
            End If
        ElseIf ((ActiveMdiChild.Name = "frmPermissionsChangeHistory") Or (ActiveMdiChild.Name = "frmCAPHistory")) Then

            Dim dtclassAces As New DataTable
            SavePermissionDataInTableForReportViwer(CObj(ActiveMdiChild).dgvReportViewer, dtclassAces)
            CObj(ActiveMdiChild).ReportHeaderName = "Change History"
            ShowReportViewerForPermissionChangeReports(ActiveMdiChild, dtclassAces, CObj(ActiveMdiChild).Fromdate, CObj(ActiveMdiChild).Todate, CObj(ActiveMdiChild).Viewmode, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow, Nothing, "Nothing", "Nothing", CObj(ActiveMdiChild).ReportDate)
        Else
            ' GetDomainHost fills strResource and strHostName by reference from the enterprise
            ' tree and the current resource, and these are passed on to ShowReportViewerEX.
            GetDomainHost(CObj(ActiveMdiChild).tvwEnterprise, StartupHelpers.GObj_DataHandler.GStr_Resource, strResource, strHostName)
            ShowReportViewerEX(ActiveMdiChild, CObj(ActiveMdiChild).ReportViewerSQLQuery, CObj(ActiveMdiChild).ReportDBName, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow, "", _
                 strResource, strHostName, False, Nothing)
        End If
        LockWindowUpdate(0)

    End Sub


    Public Sub MnuReportRefresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuReportRefresh.Click

        ' Refreshes as if F5 had been pressed, with no source control given.
        RefreshData(Keys.F5, NTFSManagerCommon.SourceControlEnum.SourceControlNothing)


    End Sub

    Private Sub ShowPowerExport()
        PowerExportForm.ShowDialog()
    End Sub

#End Region

#Region "Tools Options"


    Public Sub mnuSysInfoCurrentStatus_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub

#End Region

    ''' <summary>
    ''' Routes a toolbar click by the string in the item's Tag. An item whose Tag matches none of
    ''' the cases does nothing.
    ''' </summary>
    Private Sub OnToolItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles compare.Click, customreport.Click, favorites.Click, ArchiveSchedulesToolStripMenuItem.Click, _
                                                                        customize.Click, filter.Click, preview.Click, print.Click, export.Click, schedule.Click, exportplus.Click, printplus.Click
        Dim objToolItem As ToolStripItem = CType(sender, ToolStripItem)

        Select Case objToolItem.Tag
            Case "customize"
                MnuToolCustomize_Click(MnuToolCustomize, New System.EventArgs)
            Case "filter"
                MnuToolFilter_Click(MnuToolFilter, New System.EventArgs)
            Case "preview"
                ' The preview button goes to mnuReportPreview_Click, passing MnuReportPrint as the
                ' sender.
                mnuReportPreview_Click(MnuReportPrint, New System.EventArgs)
            Case "export"
                MnuToolExport_Click(MnuToolExport, New System.EventArgs)
            Case "schedule"

                ShowScheduleDialog()

            Case "standardreports"

                ' Builds a ScheduledTask in Create mode with the standard type and fills it
                ' through MoveDataForTaskEx("Temp"). It is assigned to
                ' PowerExportForm.gTaskSettings before the modal dialog opens, and both references
                ' are cleared afterwards.
                Dim objTaskSettings As ScheduledTask
                Dim objActive As PowerExportForm
                objTaskSettings = New ScheduledTask
                objTaskSettings.Mode = "Create"
                objTaskSettings.TaskType = TaskType2.TaskTypeStandard

                MoveDataForTaskEx("Temp", objTaskSettings)
                objActive = New PowerExportForm
                PowerExportForm.gTaskSettings = objTaskSettings
                PowerExportForm.ShowDialog()
                objTaskSettings = Nothing
                PowerExportForm = Nothing

            Case "scheduledtasks"

                ScheduledTasksForm.ShowDialog()
            Case "arkhivestandardreports"
                ' Follows the same task setup as "standardreports" but hands the task to
                ' ArchiveExportForm.
                Dim objTaskSettings As ScheduledTask
                objTaskSettings = New ScheduledTask
                objTaskSettings.Mode = "Create"
                objTaskSettings.TaskType = TaskType2.TaskTypeStandard
                MoveDataForTaskEx("Temp", objTaskSettings)
                ArchiveExportForm.gTaskSettings = objTaskSettings
                ArchiveExportForm.ShowDialog()
                objTaskSettings = Nothing
                ArchiveExportForm = Nothing
        End Select
    End Sub

    Public Sub MnuToolCustomize_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuToolCustomize.Click
        ' The customize dialog opens only when a child window is active and that child is not
        ' frmADReports.
        If Not ActiveMdiChild Is Nothing Then
            If ActiveMdiChild.Name <> "frmADReports" Then
                CustomViewForm.ShowDialog()
            End If

        End If
    End Sub

#End Region


#End Region

End Class
End Namespace
