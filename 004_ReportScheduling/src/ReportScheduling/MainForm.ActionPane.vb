' Drives the action pane of the main MDI window. On first activation it checks the licence state,
' sets the title and may close the window. It fills the report tree and sends a chosen node either
' to the domain or resource windows or to a report wizard, which may open an frmPermissionReports
' child. Sliding is shared state: handlers set _isActionPaneVisible and start tmrAction, and the
' tick handler then moves the pane width until it is fully open or closed, but only in auto-hide
' mode. Find and Find Next in the tree share _foundNodes, _findIndex and the Tag of cmdFind.
Option Strict Off
Option Explicit On
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports NTFSMANAGER

Namespace ReportScheduling
Partial Friend Class MainForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Runs on every activation of the main form. The licence and title logic below runs only the
	''' first time, guarded by _isActivated.
	''' </summary>
	Public Sub ActivateMDIForm() Handles MyBase.Activated
		' This check comes before the once-only guard, so it runs on every activation while a
		' child window is active.
		If Not ActiveMdiChild Is Nothing Then SetActiveWindow()
		
		' _isActivated is set before any dialog is shown, so an activation raised while the modal
		' About dialog is open or closing returns here instead of showing the dialog again.
		If _isActivated Then
			Exit Sub
		Else
			_isActivated = True
			
			' The modal About dialog appears for evaluation and expired states, and also whenever
			' gblnEvalExpired is set, even if gVssEvalType says otherwise.
			If gVssEvalType = VSSEvalType.VssEvalTypeEval Or gVssEvalType = VSSEvalType.VssEvalTypeEval Or gVssEvalType = VSSEvalType.VSSEvalTypeExpired Or gblnEvalExpired Then
				'show modal form
				Dim dialogStyle As NTFSManagerCommon.DialogButtonStyleEnum
				' An expired licence gets a Close button; a running evaluation gets a Start
				' button. The style must be set on the default AboutForm instance before
				' ShowAboutDialog displays it.
				If gVssEvalType = VSSEvalType.VSSEvalTypeExpired Or gblnEvalExpired = True Then
					dialogStyle = NTFSManagerCommon.DialogButtonStyleEnum.DialogButtonClose
				Else
					dialogStyle = NTFSManagerCommon.DialogButtonStyleEnum.DialogButtonStart
				End If
				
				My.Forms.AboutForm.DialogButtonStyle = dialogStyle
				ShowAboutDialog(Me, My.Resources.ntfsmanagerabtlogo, True)
				' blnIsPathChanged is cleared after reinitialising, so InitializeForAppChanges
				' runs at most once per change.
				If blnIsPathChanged Then
					StartupHelpers.InitializeForAppChanges()
					blnIsPathChanged = False
				End If
			End If
			
			' The title marks the evaluation state; expired and licensed states both get the plain
			' title.
			If gVssEvalType = VSSEvalType.VssEvalTypeEval Or gVssEvalType = VSSEvalType.VssEvalTypeEval Then
				Me.Text = "NTFS Security Manager v2.2 (Evaluation Version)"
			Else
				Me.Text = "NTFS Security Manager v2.2"
			End If
			Dim flag As Boolean
			' flag decides whether the window stays open. An expired state closes it; evaluation
			' and licensed states keep it open and hide the compare control.
			If gVssEvalType = VSSEvalType.VSSEvalTypeExpired Or gblnEvalExpired Or IsNothing(Trim(gstrLicenseType)) Then
				flag = False
			ElseIf gVssEvalType = VSSEvalType.VssEvalTypeEval Then
				flag = True
			Else
				flag = True
			End If
			If flag = True Then
				compare.Visible = False
				
				mGlob.LockWindowUpdate(Me.Handle.ToInt32)
				mGlob.LockWindowUpdate(Me.Handle.ToInt32)
				mGlob.LockWindowUpdate(0)
			Else
				Me.Close()
			End If
		End If
	End Sub
	
	''' <summary>
	''' The popup-menu handlers here forward to the matching main-menu handler and pass the
	''' main-menu item as the sender, so both menus run the same code.
	''' </summary>
	Private Sub HandleReportRefresh(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuPopupRefresh.Click
		MnuReportRefresh_Click(MnuReportRefresh, New System.EventArgs())
	End Sub
	
	Public Sub MnuPopupCustomize_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuPopupCustomize.Click
		MnuToolCustomize_Click(MnuToolCustomize, New System.EventArgs())
	End Sub
	
	Public Sub MnuPopupExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuPopupExport.Click
		MnuToolExport_Click(MnuToolExport, New System.EventArgs())
	End Sub
	
	Public Sub MnuPopupFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuPopupFilter.Click
		MnuToolFilter_Click(MnuToolFilter, New System.EventArgs())
	End Sub
	
	''' <summary>
	''' This popup item opens ScheduledTasksForm modally, not a Power Export window.
	''' </summary>
	Public Sub MnuPopupPowerExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuPopupPowerExport.Click
		My.Forms.ScheduledTasksForm.ShowDialog()
	End Sub
	
	Public Sub MnuPopupPreview_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuPopupPreview.Click
		mnuReportPrint_Click(MnuReportPrint, New System.EventArgs())
	End Sub
	
	Private Sub RefreshActionPane()
		ShowScheduleDialog()
	End Sub
	
	''' <summary>
	''' Each tick moves the pane 10 pixels. Opening from width 0 gives 10, 20, …, 240, then 250,
	''' because 240 is still below 243; the next tick finds 250 and stops. So a full open takes 25
	''' resizes and a stop tick. The splitter is shown only once the pane is fully open and hidden
	''' once it reaches 0.
	''' </summary>
	Private Sub SlideActionPane(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrAction.Tick
		If _isAutoHide Then
			If _isActionPaneVisible Then
				' The test is against 243 but the step is 10, so the pane can end up to 9 pixels
				' wider than 243 (250 when starting from 0).
				If fraActionPane.Width < 243 Then
					fraActionPane.Width = fraActionPane.Width + 10
				Else
					tmrAction.Stop()
					Splitter1.Visible = True
				End If
			Else
				' Closing stops only when the width is 0 or less. From 250 that takes 25 steps of
				' 10.
				If fraActionPane.Width > 0 Then
					fraActionPane.Width = fraActionPane.Width - 10
				Else
					tmrAction.Stop()
					Splitter1.Visible = False
				End If
			End If
		End If
	End Sub
	
	''' <summary>
	''' The tbAction strip is shown together with the pane only in auto-hide mode; hiding the pane
	''' always hides it.
	''' </summary>
	Private Sub ToggleActionPaneVisibility(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuActionPane.Click
		If mnuActionPane.Checked = True Then
			Splitter1.Visible = True
			fraActionPane.Visible = True
			If _isAutoHide = True Then tbAction.Visible = True
		Else
			Splitter1.Visible = False
			fraActionPane.Visible = False
			tbAction.Visible = False
		End If
	End Sub
	
	Private Sub DoNothing(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
	End Sub
	
	''' <summary>
	''' Flips auto-hide mode and swaps the button image for the one held by the hidden pbHideOFF or
	''' pbHideON box. Turning auto-hide off also hides tbAction; turning it on does not show
	''' tbAction.
	''' </summary>
	Private Sub cmdAutoHide_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles pbAutoHide.Click
		If _isAutoHide Then
			_isAutoHide = False
			pbAutoHide.Image = pbHideOFF.Image
			tbAction.Visible = False
		Else
			_isAutoHide = True
			pbAutoHide.Image = pbHideON.Image
		End If
		
		' The new mode is saved through DomainTreeHelpers each time it changes.
		DomainTreeHelpers.SetAutoHideModeSetting(_isAutoHide)
	End Sub
	
	''' <summary>
	''' Runs on pbClose.Click. It reads the saved action-pane settings and shows the alert dialog
	''' only when the style value is "Y" and the read succeeds. It then unchecks the Action Pane
	''' menu item.
	''' </summary>
	Private Sub LoadActionPaneSettings(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbClose.Click
		Dim strActionPaneStyle As String = String.Empty
		Dim strDT As String = ""
		Dim strActionPaneVisible As String = ""
		Dim Usersnames As String = ""
		
		If DomainTreeHelpers.GetActionPaneSetting(strDT, strActionPaneVisible, strActionPaneStyle, Usersnames) Then
			If IIf(strActionPaneStyle = "Y", True, False) Then My.Forms.frmAlertMSG.ShowDialog()
		End If
		
		' DoNothing has an empty body, so after this line the only visible effect is the unchecked
		' menu item.
		mnuActionPane.Checked = False
		DoNothing(sender, e)
		
		' Assigning Nothing to a My.Forms default instance disposes it, so the next ShowDialog
		' builds a fresh alert form.
		My.Forms.frmAlertMSG = Nothing
	End Sub
	
	''' <summary>
	''' sender is late-bound (Option Strict Off), so BackColor and BorderStyle are resolved at run
	''' time on whichever box raised the event.
	''' </summary>
	Private Sub ShowActionPaneBorder(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbClose.MouseEnter, pbAutoHide.MouseEnter
		sender.BackColor = System.Drawing.SystemColors.ActiveBorder
		sender.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		' Stopping the timer while the mouse is over a pane button freezes any slide in progress
		' at its current width.
		tmrAction.Stop()
	End Sub
	
	Private Sub HideActionPaneBorder(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbClose.MouseLeave, pbAutoHide.MouseLeave
		sender.BackColor = System.Drawing.SystemColors.Control
		sender.BorderStyle = System.Windows.Forms.BorderStyle.None
	End Sub
	
	''' <summary>
	''' A click on the show strip reverses the wanted state and starts the timer. This does nothing
	''' unless auto-hide is on.
	''' </summary>
	Private Sub StartPaneAnimation(ByVal sender As Object, ByVal e As System.EventArgs) Handles tlpShowActionFrame.Click
		If _isAutoHide Then
			If _isActionPaneVisible Then
				_isActionPaneVisible = False
				tmrAction.Start()
			Else
				_isActionPaneVisible = True
				tmrAction.Start()
			End If
		End If
	End Sub
	
	''' <summary>
	''' Collapses the pane before opening a new report, so the report is not covered by the pane.
	''' </summary>
	Private Sub HandleNewReportsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuNewReports.Click
		_isActionPaneVisible = False
		tmrAction.Start()
		MnuNewReports_Click(sender, e)
	End Sub
	
	Private Sub OnActionNodeSelected(ByVal sender As Object, ByVal e As System.EventArgs)
		If Not TvwActionStandard.SelectedNode Is Nothing Then RunSelectedAction(cmdOpen, New System.EventArgs())
	End Sub
	
	''' <summary>
	''' Enter is turned into a synthetic left single-click on the selected node and routed through
	''' the double-click handler. If nothing is selected, the node is Nothing and the guard there
	''' does nothing.
	''' </summary>
	Private Sub OnActionTreeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TvwActionStandard.KeyDown
		If e.KeyData = Keys.Enter Then
			OnActionNodeClicked(sender, New System.Windows.Forms.TreeNodeMouseClickEventArgs(TvwActionStandard.SelectedNode, System.Windows.Forms.MouseButtons.Left, 1, 0, 0))
		End If
	End Sub
	
	''' <summary>
	''' Selects the clicked node first, so RunSelectedAction, which reads only SelectedNode, acts on
	''' that node.
	''' </summary>
	Private Sub OnActionNodeClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TvwActionStandard.NodeMouseDoubleClick
		TvwActionStandard.SelectedNode = e.Node
		If Not TvwActionStandard.SelectedNode Is Nothing Then RunSelectedAction(cmdOpen, New System.EventArgs())
	End Sub
	
	''' <summary>
	''' Does one of three things for the selected node: ignores category and root nodes, opens a
	''' domain or resource window, or runs a report wizard for a leaf report.
	''' </summary>
	Private Sub RunSelectedAction(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOpen.Click
		If TvwActionStandard.SelectedNode Is Nothing Then Exit Sub
		
		' The filter is cleared on every run, so a node name kept from an earlier selection cannot
		' leak into the next domain or resource window.
		_currentFilter = System.String.Empty
		
		' Tag is compared late-bound. A node whose Tag is Nothing equals "" under VB string rules,
		' so untagged nodes are ignored along with "SR" and "BR" nodes.
		If (TvwActionStandard.SelectedNode.Tag = "SR") Or (TvwActionStandard.SelectedNode.Tag = "BR") Or (TvwActionStandard.SelectedNode.Tag = "") Then
			Exit Sub
		ElseIf (TvwActionStandard.SelectedNode.Parent.Tag = "SR") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "netconfigu") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "osconfigu") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "printers") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "hardwareinfonew") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "displayconfigu") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "Ieexplorer") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "statuscuurent") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "Envinfo") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "domains") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "users") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "ShareandResource") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "policies") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "eventlog") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "services") Or (TvwActionStandard.SelectedNode.Parent.ImageKey = "regedit") Then
			_isActionPaneVisible = False
			tmrAction.Start()
			Refresh()
			
			' Dispatch uses the node's own Tag. Example: a node with Tag "domainrpt" and Name "x"
			' sets _currentFilter to "x" before MnuNewDomains_Click. The node named "domainrpt"
			' itself leaves the filter empty.
			Select Case TvwActionStandard.SelectedNode.Tag
				Case "domainrpt"
					If TvwActionStandard.SelectedNode.Name <> "domainrpt" Then
						_currentFilter = TvwActionStandard.SelectedNode.Name
					End If
					MnuNewDomains_Click(eventSender, New System.EventArgs())
				Case "resourcerpt"
					If TvwActionStandard.SelectedNode.Name <> "resourcerpt" Then
						_currentFilter = TvwActionStandard.SelectedNode.Name
					End If
					MnuNewResources_Click(eventSender, New System.EventArgs())
				Case Else
					' Any other tag under these parents only writes a log entry, with severity 0
					' and the listed source names.
					WriteToLog(0, "Error in Action Pane calling methods", "mdiARK", "tvwActionStandard_AfterSelect")
			End Select
			
		Else
			
			Dim frmDirPermissionCreateSinglePermissionObj As Object
			Dim frmDirPermissionCreateObj As frmPermissionReports
			
			frmDirPermissionCreateSinglePermissionObj = Nothing
			
			' Only leaf report nodes go on; a node with children returns before the pane
			' collapses.
			If TvwActionStandard.SelectedNode.GetNodeCount(True) > 0 Then Exit Sub
			
			_isActionPaneVisible = False
			tmrAction.Start()
			
			' The selection object carries the leaf's text, its key and its parent's text to the
			' wizard, and from there to the report window.
			Dim objclsBuiltinReportSelectionInfo As BuiltinReportSelectionInfo
			objclsBuiltinReportSelectionInfo = New BuiltinReportSelectionInfo
			objclsBuiltinReportSelectionInfo.ReportName = TvwActionStandard.SelectedNode.Text
			objclsBuiltinReportSelectionInfo.ReportKey = TvwActionStandard.SelectedNode.Name
			objclsBuiltinReportSelectionInfo.ReportCategory = TvwActionStandard.SelectedNode.Parent.Text
			' Starts as cancelled, so closing the wizard without confirming opens no report
			' window. A report window is opened only when the wizard sets this to False.
			objclsBuiltinReportSelectionInfo.IsDialogCancelled = True
			
			' Nodes under the "permissions" parent get the permission wizard; all other leaves get
			' AccountSelectionForm. Both are held in an Object so the same late-bound properties
			' can be set on either.
			If TvwActionStandard.SelectedNode.Parent.Name = "permissions" Then
				objclsBuiltinReportSelectionInfo.IspermissionReport = True
				frmDirPermissionCreateSinglePermissionObj = New frmBRWizardForPermission
				frmDirPermissionCreateSinglePermissionObj.BRSelectionInfoObject = objclsBuiltinReportSelectionInfo
				frmDirPermissionCreateSinglePermissionObj.IsInputFromActionPane = True
				frmDirPermissionCreateSinglePermissionObj.ShowDialog()
				frmDirPermissionCreateSinglePermissionObj = Nothing
				If objclsBuiltinReportSelectionInfo.IsDialogCancelled = False Then
					frmDirPermissionCreateObj = New frmPermissionReports
					frmDirPermissionCreateObj.BRSelectionInfoObject = objclsBuiltinReportSelectionInfo
					' MdiParent is set before Show, so the report opens as a child inside this
					' window.
					frmDirPermissionCreateObj.MdiParent = Me
					frmDirPermissionCreateObj.Show()
					frmDirPermissionCreateObj.Refresh()
					frmDirPermissionCreateObj.BringToFront()
					' Collect runs only after Show, Refresh and BringToFront, so the window is on
					' screen before collection starts.
					frmDirPermissionCreateObj.Collect(False)
				End If
			Else
				objclsBuiltinReportSelectionInfo.IspermissionReport = False
				' This wizard collects and shows the report itself, so IsDialogCancelled stays True.
				frmDirPermissionCreateSinglePermissionObj = New AccountSelectionForm
				frmDirPermissionCreateSinglePermissionObj.BRSelectionInfoObject = objclsBuiltinReportSelectionInfo
				frmDirPermissionCreateSinglePermissionObj.IsInputFromActionPane = True
				frmDirPermissionCreateSinglePermissionObj.ShowDialog()
				frmDirPermissionCreateSinglePermissionObj = Nothing
				If objclsBuiltinReportSelectionInfo.IsDialogCancelled = False Then
					frmDirPermissionCreateObj = New frmPermissionReports
					frmDirPermissionCreateObj.BRSelectionInfoObject = objclsBuiltinReportSelectionInfo
					frmDirPermissionCreateObj.MdiParent = Me
					frmDirPermissionCreateObj.Show()
					frmDirPermissionCreateObj.Refresh()
					frmDirPermissionCreateObj.BringToFront()
					frmDirPermissionCreateObj.Collect(False)
				End If
			End If
			
			objclsBuiltinReportSelectionInfo = Nothing
			frmDirPermissionCreateObj = Nothing
			frmDirPermissionCreateSinglePermissionObj = Nothing
		End If
	End Sub
	
	''' <summary>
	''' Right-clicking the form's own surface shows the main context menu only when the active MDI
	''' child is not frmDomains or frmResources. With no child open, nothing is shown. intLoopCount
	''' is used only as that yes/no flag.
	''' </summary>
	Private Sub ShowActionContextMenu(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
		Dim intLoopCount As Integer
		
		If e.Button = System.Windows.Forms.MouseButtons.Right Then
			If Not ActiveMdiChild Is Nothing Then
				If ActiveMdiChild.Name = "frmDomains" Then
					intLoopCount = 0
				ElseIf ActiveMdiChild.Name = "frmResources" Then
					intLoopCount = 0
				Else
					intLoopCount = 1
				End If
			Else
				intLoopCount = 0
			End If
			If intLoopCount <> 0 Then
				' SetMenuFor prepares the "Main" menu before it is attached and shown at the click
				' point.
				DomainTreeHelpers.SetMenuFor("Main", 0, 0)
				Me.ContextMenuStrip = mnuContectMenu
				Me.ContextMenuStrip.Show(Me, New System.Drawing.Point(e.X, e.Y))
			End If
		End If
	End Sub
	
	''' <summary>
	''' A single click selects the node and runs the "Color" tree action, the same action Find runs
	''' before it highlights a match.
	''' </summary>
	Private Sub HighlightClickedNode(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TvwActionStandard.NodeMouseClick
		TvwActionStandard.SelectedNode = e.Node
		RunTreeAction(TvwActionStandard, "Color")
	End Sub
	
	''' <summary>
	''' Builds one level of category nodes under the first root node, each holding its report
	''' leaves, from the Reports data source.
	''' </summary>
	Private Sub PopulateReportTree()
		Dim strReportKey As String
		Dim intReportCategoriesCount As Short
		Dim intReportCount As Short
		Dim objNode0 As TreeNode
		Dim objNode1 As TreeNode
		Dim objReports As Reports = New Reports
		objReports.GObj_DataHandler = StartupHelpers.GObj_DataHandler
		Dim strReportCategories() As String = objReports.GetReportCategories
		
		Dim strReportTitles As Object
		Dim strReportName As String
		
		Dim lngReportCategoriesCount As Integer = 0
		For intReportCategoriesCount = lngReportCategoriesCount To UBound(strReportCategories)
			' Each category node uses the lower-cased name as its key and the name as text and
			' image keys. The "BR" tag makes RunSelectedAction ignore it.
			objNode0 = TvwActionStandard.Nodes(0).Nodes.Add(strReportCategories(intReportCategoriesCount).ToLower, strReportCategories(intReportCategoriesCount), strReportCategories(intReportCategoriesCount), strReportCategories(intReportCategoriesCount))
			objNode0.Tag = "BR"
			' GetReportTitles is called with no category argument; the only per-category value set
			' before each call is this GStr_Tab field, so it must be set first.
			StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" + strReportCategories(intReportCategoriesCount)
			strReportTitles = objReports.GetReportTitles
			
			For intReportCount = 0 To UBound(strReportTitles)
				' Each title has the form "Name;Key". Example: "Open Shares;shr1" gives the name
				' "Open Shares" and the key "shr1"; the key is everything after the first ';'. A
				' title with no ';' makes InStr return 0, so the length is -1 and Mid throws.
				strReportName = Mid(strReportTitles(intReportCount), 1, (InStr(strReportTitles(intReportCount), ";") - 1))
				strReportKey = Mid(strReportTitles(intReportCount), (InStr(strReportTitles(intReportCount), ";") + 1))
				objNode1 = objNode0.Nodes.Add(strReportKey, strReportName, "Report", "Report")
				' Leaf nodes carry the report description as their Tag. RunSelectedAction reads
				' the parent's name, not this tag, when it picks the wizard for a leaf.
				objNode1.Tag = objReports.GetReportDescription(strReportKey)
			Next intReportCount
		Next intReportCategoriesCount
		' Expands the root and its first category, which needs GetReportCategories to have
		' returned at least one category.
		TvwActionStandard.Nodes(0).Expand()
		TvwActionStandard.Nodes(0).Nodes(0).Expand()
		
		objReports = Nothing
		strReportTitles = Nothing
		strReportCategories = Nothing
	End Sub
	
	''' <summary>
	''' The pane context menu's Open, Close and Auto Hide items run the same handlers as the tree
	''' double-click, pbClose and pbAutoHide.
	''' </summary>
	Private Sub OnActionNodeActivated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmnuActionOpen.Click
		If Not TvwActionStandard.SelectedNode Is Nothing Then RunSelectedAction(cmdOpen, New System.EventArgs())
	End Sub
	
	Private Sub OnAlertCheckRequested(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmnuActionClose.Click
		LoadActionPaneSettings(Me, New System.EventArgs())
	End Sub
	
	Private Sub OnAutoHideToggleClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmnuActionAutoHide.Click
		cmdAutoHide_Click(pbAutoHide, New System.EventArgs())
	End Sub
	
	''' <summary>
	''' The check mark is synced with _isAutoHide each time the menu opens, because the mode can
	''' change through pbAutoHide without the menu knowing.
	''' </summary>
	Private Sub OnAutoHideMenuOpening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMenuForActonPane.Opening
		If _isAutoHide = True Then
			cmnuActionAutoHide.Checked = True
		Else
			cmnuActionAutoHide.Checked = False
		End If
	End Sub
	
	''' <summary>
	''' Runs a wizard from a menu, choosing it by the sender's Tag. Unlike the tree path it sets
	''' only the category, so ReportName and ReportKey stay unset, and IsInputFromActionPane is
	''' False.
	''' </summary>
	Private Sub OpenBuiltinReport(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim objclsBuiltinReportSelectionInfo As BuiltinReportSelectionInfo
		Dim frmBuiltinReportObj As frmPermissionReports = Nothing
		Dim objDirectoryPermissionCreateSingleObj As Object = Nothing
		
		objclsBuiltinReportSelectionInfo = Nothing
		objclsBuiltinReportSelectionInfo = New BuiltinReportSelectionInfo
		
		' "permission" selects the permission wizard; "resource", "user" and "domain" select
		' AccountSelectionForm with the matching category text.
		Select Case sender.Tag
			Case "permission"
				objclsBuiltinReportSelectionInfo.ReportCategory = "Permissions"
				objclsBuiltinReportSelectionInfo.IspermissionReport = True
			Case "resource"
				objclsBuiltinReportSelectionInfo.ReportCategory = "Shares and Resources"
				objclsBuiltinReportSelectionInfo.IspermissionReport = False
			Case "user"
				objclsBuiltinReportSelectionInfo.ReportCategory = "Users and Groups"
				objclsBuiltinReportSelectionInfo.IspermissionReport = False
			Case "domain"
				objclsBuiltinReportSelectionInfo.ReportCategory = "Domains"
				objclsBuiltinReportSelectionInfo.IspermissionReport = False
			Case Else
				objclsBuiltinReportSelectionInfo = Nothing
		End Select
		objclsBuiltinReportSelectionInfo.IsDialogCancelled = True
		' CObj gives the If operator a common type for the two form classes, so either wizard can
		' be held in the late-bound Object.
		objDirectoryPermissionCreateSingleObj = If(objclsBuiltinReportSelectionInfo.IspermissionReport, New frmBRWizardForPermission, CObj(New AccountSelectionForm))
		objDirectoryPermissionCreateSingleObj.BRSelectionInfoObject = objclsBuiltinReportSelectionInfo
		objDirectoryPermissionCreateSingleObj.IsInputFromActionPane = False
		objDirectoryPermissionCreateSingleObj.ShowDialog()
		objDirectoryPermissionCreateSingleObj = Nothing
		
		' As on the tree path, a report window opens only if the wizard cleared IsDialogCancelled.
		If objclsBuiltinReportSelectionInfo.IsDialogCancelled = False Then
			frmBuiltinReportObj = New frmPermissionReports
			frmBuiltinReportObj.BRSelectionInfoObject = objclsBuiltinReportSelectionInfo
			frmBuiltinReportObj.MdiParent = Me
			frmBuiltinReportObj.Show()
			frmBuiltinReportObj.Refresh()
			frmBuiltinReportObj.BringToFront()
			frmBuiltinReportObj.Collect(False)
		End If
		objclsBuiltinReportSelectionInfo = Nothing
		frmBuiltinReportObj = Nothing
		objDirectoryPermissionCreateSingleObj = Nothing
	End Sub
	
	''' <summary>
	''' Only the permission and resource menu items are wired to OpenBuiltinReport here.
	''' </summary>
	Private Sub OnBuiltinReportClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBuiltinPermission.Click, mnuBuiltinResource.Click
		OpenBuiltinReport(sender, e)
	End Sub
	
	''' <summary>
	''' Prepares a new built-in ScheduledTask and opens the Power Export dialog with it. The
	''' sender's Tag picks either the permissions category or the combined domain/user/resource
	''' category, and for the latter the preselected report name.
	''' </summary>
	Private Sub ScheduleReportExport(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim objTaskSetting As ScheduledTask
		' Repaints the main window before the modal dialog opens.
		Me.Refresh()
		objTaskSetting = New ScheduledTask
		objTaskSetting.Mode = "Create"
		objTaskSetting.TaskType = DomainTreeHelpers.TaskType2.TaskTypeBuiltin
		If eventSender.Tag = "builtinpermissionreports" Then
			objTaskSetting.ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS
		Else
			objTaskSetting.ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS
			' A tag other than the three listed leaves SelectedBuiltinReportName as the dialog
			' instance already has it.
			If eventSender.Tag = "builtinresourcereports" Then
				My.Forms.PowerExportForm.SelectedBuiltinReportName = "Shares and Resources"
			ElseIf eventSender.Tag = "builtinuserreports" Then
				My.Forms.PowerExportForm.SelectedBuiltinReportName = "Users and Groups"
			ElseIf eventSender.Tag = "builtindomainreports" Then
				My.Forms.PowerExportForm.SelectedBuiltinReportName = "Domains"
			End If
		End If
		' The task goes through MoveDataForTaskEx with "Temp" before it is given to the dialog.
		DomainTreeHelpers.MoveDataForTaskEx("Temp", objTaskSetting)
		My.Forms.PowerExportForm.gTaskSettings = objTaskSetting
		My.Forms.PowerExportForm.ShowDialog()
		objTaskSetting = Nothing
		' Disposing the default instance means the report name and task set here do not carry over
		' to the next opening.
		My.Forms.PowerExportForm = Nothing
	End Sub
	
	''' <summary>
	''' Opens the scan profile manager with profile type 2, no domain combo box, and "IsMissing" for
	''' both string arguments. The return value is stored in intretval and not read afterwards.
	''' </summary>
	Private Sub OpenScanProfileManager(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ScanProfileManager111.Click
		Dim intretval As Boolean
		Dim enmProgressResult As NTFSManagerCommon.ScanProfileDialogResultEnum
		Dim strJobPermaLink As String = ""
		Dim strTaskName As String = ""
		Dim intProfileType As Integer = 2
		Dim objDomainsToScan As ComboBox = Nothing
		Dim strAtoPMode As String = "IsMissing"
		Dim strAtoPTaskName As String = "IsMissing"
		intretval = DomainTreeHelpers.InvokeScanProfileMgr(intProfileType, enmProgressResult, objDomainsToScan, strAtoPMode, strAtoPTaskName)
	End Sub
	
	''' <summary>
	''' Each press clears the selection. The first press (Tag "Find") searches; later presses step
	''' through the saved matches. Example with 3 matches: Find shows match 0, then Find Next shows
	''' 1 and 2, and the next press finds _findIndex = 3 = Length, wraps to 0 and shows the first
	''' again.
	''' </summary>
	Private Sub FindInActionTree(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFind.Click
		TvwActionStandard.SelectedNode = Nothing
		
		' Empty search text, as mGlob.ISEmpty judges it, does nothing and keeps the current find
		' state.
		If mGlob.ISEmpty(txtFind.Text) Then Exit Sub
		
		If cmdFind.Tag = "Find" Then
			_foundNodes = Nothing
			_findIndex = 0
			RunTreeAction(TvwActionStandard, "Find")
			' _foundNodes was cleared above, so Nothing here means the "Find" action stored no
			' matches.
			If _foundNodes Is Nothing Then
				MessageBox.Show("The following specified text was not found" + vbCrLf + txtFind.Text, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Exit Sub
			End If
			If _foundNodes.Length > 0 Then
				RunTreeAction(TvwActionStandard, "Color")
				_foundNodes(_findIndex).BackColor = Color.DarkBlue
				_foundNodes(_findIndex).ForeColor = Color.White
				' A match is expanded and scrolled into view only if it has a parent; a top-level
				' match is coloured but not scrolled.
				If Not _foundNodes(_findIndex).Parent Is Nothing Then
					_foundNodes(_findIndex).Parent.Expand()
					_foundNodes(_findIndex).EnsureVisible()
				End If
				' The index points at the next match to show, and the Tag switch makes the next
				' press step through the saved results instead of searching again.
				_findIndex = _findIndex + 1
				cmdFind.Tag = "Find Next"
			End If
		Else
			If _findIndex = _foundNodes.Length Then
				_findIndex = 0
				RunTreeAction(TvwActionStandard, "Color")
				_foundNodes(_findIndex).BackColor = Color.DarkBlue
				_foundNodes(_findIndex).ForeColor = Color.White
				If Not _foundNodes(_findIndex).Parent Is Nothing Then
					_foundNodes(_findIndex).Parent.Expand()
					_foundNodes(_findIndex).EnsureVisible()
				End If
				_findIndex = _findIndex + 1
			Else
				RunTreeAction(TvwActionStandard, "Color")
				_foundNodes(_findIndex).BackColor = Color.DarkBlue
				_foundNodes(_findIndex).ForeColor = Color.White
				If Not _foundNodes(_findIndex).Parent Is Nothing Then
					_foundNodes(_findIndex).Parent.Expand()
					_foundNodes(_findIndex).EnsureVisible()
				End If
				_findIndex = _findIndex + 1
			End If
		End If
	End Sub
	
	''' <summary>
	''' Restores the default window colours on every node in the array it is given, undoing a
	''' dark-blue find highlight.
	''' </summary>
	Private Sub ResetNodeColors(ByVal colRecursedNodes() As TreeNode)
		Dim tmpTViwItem As TreeNode
		For Each tmpTViwItem In colRecursedNodes
			tmpTViwItem.BackColor = System.Drawing.SystemColors.Window
			tmpTViwItem.ForeColor = System.Drawing.SystemColors.WindowText
		Next
	End Sub
End Class
End Namespace
