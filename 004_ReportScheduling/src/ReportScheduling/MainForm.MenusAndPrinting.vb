' Handles the MDI parent's menu commands for export, filtering, toolbar and tree visibility and
' window layout. It also drives the status-bar progress display and previews or prints the active
' child's grid. Most handlers reach ActiveMdiChild through CObj late binding, so they need the
' child to expose members such as Grd1, BRSelectionInfoObject, ReportDate or tvwEnterprise; a
' child without them fails only at run time. Export and printing read shared settings from
' StartupHelpers.GObj_DataHandler, and HidePbar turns off what ShowPbar turns on.
Imports System.Management
Imports Microsoft.Win32

Imports System.Security
Imports System.Security.AccessControl
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSManager
Imports NTFSManagerAnalyser
Imports Pelvera.NTFSManager.Common
Imports Pelvera.Windows.Application
Imports System.Activities
Imports Pelvera.ReportViewer.Manager
Imports Pelvera.DirectoryServices.ActiveDirectory

Namespace ReportScheduling
Partial Class MainForm
    Inherits System.Windows.Forms.Form

#Region " VB JScript Functions "
    ''' <summary>
    ''' Picks one of three export paths from the active child's form Name, and each path ends in a
    ''' DomainTreeHelpers report viewer opened in export-dialog mode.
    ''' </summary>
    Public Sub MnuToolExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuToolExport.Click
        Me.Refresh()
        Dim Dm_Host As String = String.Empty
        Dim Dm_Domain As String = String.Empty
        ' Freezes repainting of the active child while its data is copied and the viewer opens;
        ' repainting resumes only when the LockWindowUpdate(0) call at the end is reached.
        mGlob.LockWindowUpdate(CObj(ActiveMdiChild).Handle.ToInt32)
        If ActiveMdiChild.Name = "frmBuiltinReport" Or ActiveMdiChild.Name = "frmPowerSearchReports" Then

            ' Both branches copy Grd1 into a fresh DataTable and open the same permission viewer;
            ' search reports differ only in first setting ReportHeaderName.
            If CObj(ActiveMdiChild).BRSelectionInfoObject.IspermissionReport And Not CObj(ActiveMdiChild).BRSelectionInfoObject.IsSearchReport Then
                Dim Phdt As New System.Data.DataTable
                Call DomainTreeHelpers.SavePermissionDataInTableForReportViwer(CObj(ActiveMdiChild).Grd1, Phdt)
                DomainTreeHelpers.ShowReportViewerForPermissionReports(ActiveMdiChild, Phdt, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowExportDialog, CObj(ActiveMdiChild).FieldDisplayName, "Nothing", "Nothing", CObj(ActiveMdiChild).ReportDate)
            Else
                If CObj(ActiveMdiChild).BRSelectionInfoObject.IsSearchReport Then
                    ' The comparison ignores case under the invariant culture, so "<NEW
                    ' SEARCH(UNSAVED)>" also matches, and the header drops the angle brackets,
                    ' e.g. "<New search(unsaved)>" becomes "New search(unsaved)".
                    If String.Equals(CStr(CObj(ActiveMdiChild).BRSelectionInfoObject.SearchReportName), "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                        CObj(ActiveMdiChild).ReportHeaderName = "New search(unsaved)"
                    Else
                        CObj(ActiveMdiChild).ReportHeaderName = CObj(ActiveMdiChild).BRSelectionInfoObject.SearchReportName
                    End If
                End If
                Dim dt As New System.Data.DataTable
                Call DomainTreeHelpers.SavePermissionDataInTableForReportViwer(CObj(ActiveMdiChild).Grd1, dt)
                DomainTreeHelpers.ShowReportViewerForPermissionReports(ActiveMdiChild, dt, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowExportDialog, CObj(ActiveMdiChild).FieldDisplayName, "Nothing", "Nothing", CObj(ActiveMdiChild).ReportDate)
            End If
        ElseIf ActiveMdiChild.Name = "frmPermissionsChangeHistory" Or ActiveMdiChild.Name = "frmCAPHistory" Then
            ' History children are read from dgvReportViewer rather than Grd1, and the viewer also
            ' gets the child's Fromdate, Todate and Viewmode.
            CObj(ActiveMdiChild).ReportHeaderName = "Change History"
            Dim totdt As New System.Data.DataTable
            Dim FromDate, TodateDate As Date
            Dim HistoryDomain As String

            FromDate = CObj(ActiveMdiChild).Fromdate
            TodateDate = CObj(ActiveMdiChild).Todate
            Call DomainTreeHelpers.SavePermissionDataInTableForReportViwer(CObj(ActiveMdiChild).dgvReportViewer, totdt)
            DomainTreeHelpers.ShowReportViewerForPermissionChangeReports(ActiveMdiChild, totdt, FromDate, TodateDate, CObj(ActiveMdiChild).Viewmode, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowExportDialog, HistoryDomain, "Nothing", "Nothing", CObj(ActiveMdiChild).ReportDate)
        Else
            ' Any other child is not copied from a grid: host and domain are resolved from its
            ' tree for the current resource, then the viewer runs the child's ReportViewerSQLQuery
            ' against ReportDBName.
            Dim Trv As TreeView = CObj(ActiveMdiChild).tvwEnterprise
            DomainTreeHelpers.GetDomainHost(Trv, StartupHelpers.GObj_DataHandler.GStr_Resource, Dm_Host, Dm_Domain)
            ' Writes the local reference back so that any reference change made by GetDomainHost
            ' reaches the child's tvwEnterprise.
            CObj(ActiveMdiChild).tvwEnterprise = Trv
            DomainTreeHelpers.ShowReportViewerEX(ActiveMdiChild, CObj(ActiveMdiChild).ReportViewerSQLQuery, CObj(ActiveMdiChild).ReportDBName, NTFSManagerCommon.ReportViewerShowTypeEnum.ShowExportDialog, "", Dm_Host, Dm_Domain, False, Nothing)
        End If
        mGlob.LockWindowUpdate(0)
    End Sub
    ''' <summary>
    ''' Opens the filter dialog modally, owned by this form; a form shown with ShowDialog is not
    ''' disposed when it closes, so Dispose is called here.
    ''' </summary>
    Public Sub MnuToolFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuToolFilter.Click
        Dim objFilterForm As New FilterForm
        objFilterForm.ShowDialog(Me)
        objFilterForm.Dispose()
        objFilterForm = Nothing
    End Sub

    Public Sub MnuToolScanProfiles_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuToolScanProfiles.Click
    End Sub

    ''' <summary>
    ''' Copies the shared data handler before the schedule dialog and copies it back afterwards, so
    ''' changes the dialog makes to GObj_DataHandler are undone once it closes.
    ''' </summary>
    Private Sub ShowScheduleDialog()
        Dim ObjDataHandler As Object = New DataHandler
        ObjDataHandler.Copy(StartupHelpers.GObj_DataHandler)
        ScheduledTasksForm.ShowDialog()
        ScheduledTasksForm = Nothing
        StartupHelpers.GObj_DataHandler.Copy(ObjDataHandler)
        ObjDataHandler = Nothing
    End Sub

    ''' <summary>
    ''' The menu check mark is flipped first and the toolbar's visibility then follows it, so the
    ''' two always match.
    ''' </summary>
    Public Sub mnuviewtoolbar_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuViewToolbar.Click
        MnuViewToolbar.Checked = Not (MnuViewToolbar.Checked)
        TbrMain.Visible = MnuViewToolbar.Checked
    End Sub

    Public Sub mnuViewTree_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuViewTree.Click
        ' With no child open there is no tree to toggle, so the menu item is hidden and the
        ' active-window count reset to 0.
        If ActiveMdiChild Is Nothing Then  ' If last window closed from a child window
            MnuViewTree.Visible = False
            mGlob.GI_ActiveWindows = 0
        Else
            ' The check mark and the child's tree visibility are set together in each branch,
            ' keeping the menu in step with the tree.
            If MnuViewTree.Checked Then
                MnuViewTree.Checked = False
                DomainTreeHelpers.SetTreeVisible(ActiveMdiChild, False)
            Else
                MnuViewTree.Checked = True
                DomainTreeHelpers.SetTreeVisible(ActiveMdiChild, True)
            End If
        End If
    End Sub

    Public Sub mnuWindowArrange_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuWindowArrange.Click
        ' ArrangeIcons only lines up minimized child windows; open ones keep their place.
        LayoutMdi(System.Windows.Forms.MdiLayout.ArrangeIcons)
    End Sub

    Public Sub MnuWindowCascade_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuWindowCascade.Click
        LayoutMdi(System.Windows.Forms.MdiLayout.Cascade)
    End Sub

    Public Sub MnuWindowTileHoriz_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuWindowTileHoriz.Click
        LayoutMdi(System.Windows.Forms.MdiLayout.TileHorizontal)
    End Sub

    Public Sub MnuWindowTileVert_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuWindowTileVert.Click
        LayoutMdi(System.Windows.Forms.MdiLayout.TileVertical)
    End Sub


    ''' <summary>
    ''' Shared click handler for the status labels; it acts on the trimmed label text, so "Filtered"
    ''' reopens the filter dialog, "Customized" the customize dialog, and any other text does
    ''' nothing.
    ''' </summary>
    Private Sub OnStatusLabelClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles WarnLabel.Click, filterStatus.Click, custom.Click, MessageLabel.Click, ProgressLabel.Click
        Dim Asender As ToolStripStatusLabel = DirectCast(sender, ToolStripStatusLabel)
        Select Case Trim(Asender.Text)
            Case "Filtered"
                MnuToolFilter_Click(MnuToolFilter, New System.EventArgs)
            Case "Customized"
                MnuToolCustomize_Click(MnuToolCustomize, New System.EventArgs)
        End Select
    End Sub


#End Region

    Public Sub ShowPbar()
        Dim ShowBar As System.Windows.Forms.DataGridView = Me.vssProgBar
        ProgressLabel.Visible = True
        ' Places the grid used as a progress bar 284 pixels left of the status bar's right edge; a
        ' status bar 800 wide puts its left edge at 516.
        ShowBar.Left = Me.SbrMain.Width - 284
        ShowBar.Visible = True
        Me.MessageLabel.Visible = True
        ' Brings the bar above the status-bar labels, and the Refresh forces a repaint now instead
        ' of waiting for the message loop.
        ShowBar.BringToFront()
        SbrMain.Refresh()

        ShowBar = Nothing


    End Sub

    Public Sub HidePbar()
        ' Setting ColumnCount to 0 removes every column, discarding whatever cells the bar was
        ' showing.
        Me.vssProgBar.ColumnCount = 0
        Me.vssProgBar.Visible = False
        ProgressLabel.Visible = False
        MessageLabel.Text = ""
        MessageLabel.Visible = False
        SbrMain.Refresh()
    End Sub

    Public Sub SetCancelled(ByRef ABCancelledFlag As Boolean)
        ' The warning label's visibility follows the flag; the ByRef argument is only read.
        WarnLabel.Visible = ABCancelledFlag
    End Sub

    Public Sub PreviewReport()
        ' With Resume Next, a failing statement such as CreateObject for an unregistered class is
        ' skipped and later calls on the Nothing object fail and are skipped too, so the method
        ' can end with no preview and no message.
        On Error Resume Next

        Dim ArkPrinter As Object
        Dim Ptitle As String
        If ActiveMdiChild Is Nothing Then Exit Sub


        ' Preview goes on only when _isRefreshing is True; otherwise a message box is shown and
        ' nothing is created.
        If _isRefreshing = False Then
            MsgBox("Unable to show preview as no printer is attached to this system.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If
        Cursor.Current = Cursors.Default
        ' The COM class depends on the child's category: "Resources" uses the second class, any
        ' other category the first.
        If CObj(ActiveMdiChild).ResourceCategoryName <> "Resources" Then
            ArkPrinter = CreateObject("ARKPreview.IARKPrinter")
        Else
            ArkPrinter = CreateObject("ARKPreview_MSH.IARKPrinter_MSH")
        End If
        ArkPrinter.ProductName = "NTFS Security Manager"
        ArkPrinter.EvalMsg = NTFSManagerCommon.mGlob.gStr_EvalMesg & " Please purchase the product to activate all features. Thank you for evaluating NTFSSecurityManager."
        ArkPrinter.Evalversion = False
        ArkPrinter.FixedColShade = True
        ArkPrinter.FixedRowShade = True
        ArkPrinter.Title1("NTFS Security Manager v2.2", , , 14)
        ' For any resource except "Reports", SetDomain_Host works on the child's tree before
        ' GStr_Domain and GStr_Host are read for the title below.
        If ActiveMdiChild Is Nothing = False And StartupHelpers.GObj_DataHandler.GStr_Resource <> "Reports" Then
            Dim Trv As TreeView = CObj(ActiveMdiChild).tvwEnterprise
            DomainTreeHelpers.SetDomain_Host(Trv, StartupHelpers.GObj_DataHandler.GStr_Resource)
            CObj(ActiveMdiChild).tvwEnterprise = Trv
        End If
        ' A domain takes priority over a host; domain "CORP" with DisplayTab "Shares" gives
        ' "Domain : CORP     Resource : Shares".
        If StartupHelpers.GObj_DataHandler.GStr_Domain <> "" Then
            Ptitle = "Domain : " & StartupHelpers.GObj_DataHandler.GStr_Domain
        Else
            Ptitle = "Server : " & StartupHelpers.GObj_DataHandler.GStr_Host
        End If

        Ptitle = Ptitle & "     Resource : " & CStr(StartupHelpers.GObj_DataHandler.DisplayTab)
        ArkPrinter.Title2(Ptitle, , , 10)
        ' Today() is joined into the text, so the date is formatted by the current culture.
        ArkPrinter.Title3("Date: " & Today(), True, , 10)
        ArkPrinter.TitleSeprator = True

        ' The printer object reads its rows straight from the child's Grd1 grid.
        ArkPrinter.SourceGrid = CObj(ActiveMdiChild).Grd1
        Cursor.Current = Cursors.Default
        ArkPrinter.ShowPreview()
        ArkPrinter = Nothing
    End Sub

    ''' <summary>
    ''' Builds the same titles as PreviewReport with a different first title, then sends the grid to
    ''' the printer instead of showing a preview.
    ''' </summary>
    Public Sub PrintReport()
        On Error Resume Next

        Dim ArkPrinter As Object
        Dim Ptitle As String
        If ActiveMdiChild Is Nothing Then Exit Sub


        If _isRefreshing = False Then
            MsgBox("Unable to print as no printer is attached to this system.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If
        ' Under Resume Next this catches any error raised by the statements above and leaves
        ' before a printer object is created.
        If Err.Number <> 0 Then Exit Sub
        If CObj(ActiveMdiChild).ResourceCategoryName <> "Resources" Then
            ArkPrinter = CreateObject("ARKPreview.IARKPrinter")
        Else
            ArkPrinter = CreateObject("ARKPreview_MSH.IARKPrinter_MSH")
        End If
        ArkPrinter.ProductName = "NTFS Security Manager"
        ArkPrinter.EvalMsg = NTFSManagerCommon.mGlob.gStr_EvalMesg & " Please purchase the product to activate all features. Thank you for evaluating NTFSSecurityManager."
        ArkPrinter.Evalversion = False
        ArkPrinter.FixedColShade = True
        ArkPrinter.FixedRowShade = True
        ArkPrinter.Title1(Space(1) & "NTFSSecurityManager" & Space(1), , , 14)
        If ActiveMdiChild Is Nothing = False And StartupHelpers.GObj_DataHandler.GStr_Resource <> "Reports" Then
            Dim Trv As TreeView = CObj(ActiveMdiChild).tvwEnterprise
            DomainTreeHelpers.SetDomain_Host(Trv, StartupHelpers.GObj_DataHandler.GStr_Resource)
            CObj(ActiveMdiChild).tvwEnterprise = Trv
        End If
        If StartupHelpers.GObj_DataHandler.GStr_Domain <> "" Then
            Ptitle = "Domain : " & StartupHelpers.GObj_DataHandler.GStr_Domain
        Else
            Ptitle = "Server : " & StartupHelpers.GObj_DataHandler.GStr_Host
        End If
        Ptitle = Ptitle & "     Resource : " & CStr(StartupHelpers.GObj_DataHandler.DisplayTab)
        ArkPrinter.Title2(Ptitle, , , 10)
        ArkPrinter.Title3("Date: " & Today(), True, , 10)
        ArkPrinter.TitleSeprator = True

        ArkPrinter.SourceGrid = CObj(ActiveMdiChild).Grd1
        ArkPrinter.PrintReport()
        ArkPrinter = Nothing
    End Sub
End Class
End Namespace
