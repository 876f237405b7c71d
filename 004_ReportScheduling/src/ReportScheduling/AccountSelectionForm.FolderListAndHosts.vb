' Manages the shared-folder list and the host tree for report scheduling. Folders enter the
' lvwFolders list view one at a time or from an imported text file of UNC paths. Each folder is
' stored under its lowercased path both as the list item key and as the key of a
' SharedFolderOptions entry in _folderOptions. Checked folders are saved to tblSharedFoldersList
' or passed to the analyser to build a permissions report in the grid. Imports run under a
' ProgressDialogController held in mobjProcessingDialog, with the chosen file in _currentFolder;
' Prepare reads both.
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Friend Class AccountSelectionForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Returns True as soon as one child of objNode has no tblStatus row for this report, and False
	''' when there are no children or all have rows.
	''' </summary>
	Private Function IsReportStatusMissing(ByRef objNode As System.Windows.Forms.TreeNode, ByRef strHostName As String, ByRef objDBPath As String) As Boolean
		Dim blnIsParentNodeAppended As Boolean
		
		blnIsParentNodeAppended = False
		
		Dim objChildNode As System.Windows.Forms.TreeNode
		Dim strReportName As String
		Dim strSQLStatement As String
		
		Dim strServerName As String
		
		' The report name is the text after the first "-", so "Reports-Perm" gives "Perm". With no
		' "-", InStr returns 0 and Mid starts at 1, keeping the whole string.
		strReportName = Mid(strHostName, InStr(strHostName, "-") + 1)
		
		If objNode.GetNodeCount(False) > 0 Then
			objChildNode = objNode.FirstNode
			Do While Not objChildNode Is Nothing
				' "DOMAIN\SRV1" gives "SRV1". Text without a backslash loses only its first
				' character. The name is then matched as "\\SRV1" in [Src].
				If InStr(objChildNode.Text, "\") <> 0 Then
					strServerName = Mid(objChildNode.Text, InStr(objChildNode.Text, "\") + 1)
				Else
					strServerName = Mid(objChildNode.Text, 2)
				End If
				strSQLStatement = "Select * from tblStatus where [Src] = " & Quotes("\\" & strServerName) & "  And [ReportName] = " & Quotes(strReportName)
				If Not HasData(strSQLStatement, objDBPath) Then
					blnIsParentNodeAppended = True
					Exit Do
				End If
				objChildNode = objChildNode.NextNode
			Loop 
		End If
		IsReportStatusMissing = blnIsParentNodeAppended
	End Function
	
	
	''' <summary>
	''' Replaces all saved folders for the report by deleting its rows first and then adding one row
	''' per checked list item. Under Resume Next a failing row is skipped without stopping the loop.
	''' </summary>
	Private Sub SaveSharedFolderList(ByRef objShareFolderListview As System.Windows.Forms.ListView, ByRef strReportID As String, ByRef objFolderCollection As Collection, ByRef strDBPath As String)
		On Error Resume Next
		
		Dim intIndex As Short
		Dim recShareFoldersList As Object = Nothing
		Dim conAccess As Object = Nothing
		Dim objShareFolderInfo As SharedFolderOptions
		
		Zap("tblSharedFoldersList", strDBPath, "[ReportID] = " & Quotes(strReportID))
		
		conAccess = CreateObject("ADODB.Connection")
		If OpenConnection(conAccess, strDBPath) Then
			recShareFoldersList = CreateObject("ADODB.Recordset")
			' The 1=2 filter opens an empty recordset that is used only to append rows with
			' AddNew.
			If OpenRecordSet(recShareFoldersList, "Select * from [tblSharedFoldersList] where 1=2", conAccess, CursorType.adOpenForwardOnly, LockType.adLockOptimistic) Then
				For intIndex = 0 To objShareFolderListview.Items.Count - 1
					Err.Clear()
					If objShareFolderListview.Items(intIndex).Checked Then
						
						Err.Clear()
						' Err is cleared just before the lookup so that a nonzero Err.Number means
						' the item text has no entry in the collection. Such a checked item is not
						' saved.
						objShareFolderInfo = objFolderCollection.Item(objShareFolderListview.Items(intIndex).Text)
						If Err.Number = 0 Then
							
							recShareFoldersList.AddNew()
							Dim strServername As String
							' The server name is the text between the leading "\\" and the next
							' backslash. For "\\srv1\share", InStr finds position 7, so Mid(text,
							' 3, 4) gives "srv1".
							strServername = Mid(objShareFolderListview.Items(intIndex).Text, 3, InStr(3, objShareFolderListview.Items(intIndex).Text, "\") - 3)
							
							
							recShareFoldersList("ServerName") = strServername
							recShareFoldersList("Folder Path") = objShareFolderListview.Items(intIndex).Text
							recShareFoldersList("Include subFolders") = objShareFolderInfo.IncludeSubFolders
							recShareFoldersList("Folder Level") = objShareFolderInfo.SubFolderLevel
							recShareFoldersList("ReportID") = strReportID
							
							recShareFoldersList.Update()
						End If
					End If
				Next 
				CloseRecordset(recShareFoldersList, True)
			End If
			CloseConnection(conAccess)
		End If
	End Sub
	
	''' <summary>
	''' Collects the checked folders, runs the analyser over them with progress shown in the two
	''' text boxes, then loads each folder's query result into the grid.
	''' </summary>
	Private Sub PrepareFolderPermissionsReport(ByRef strReportID As String, ByRef lvwReportSetting As System.Windows.Forms.ListView)
		On Error GoTo L0
		
		Dim intIndex As Short
		Dim lngFolderCount As Integer
		
		Dim objReports As Object = Nothing
		
		Dim blnFirstRun As Boolean
		
		Dim strDBPath As String
		Dim strQuery As String
		
		Dim strUNCFolderPathNames() As Object
		
		Refresh()
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		
		lngFolderCount = 0
		For intIndex = 0 To lvwReportSetting.Items.Count - 1
			If lvwReportSetting.Items(intIndex).Checked Then
				lngFolderCount = lngFolderCount + 1
				' The upper bound equals the count, so the array has one extra trailing slot. For
				' two checked folders, indices 0 and 1 hold paths and index 2 stays empty. The
				' later loop skips that slot through its ISEmpty test.
				ReDim Preserve strUNCFolderPathNames(lngFolderCount)
				strUNCFolderPathNames(lngFolderCount - 1) = lvwReportSetting.Items(intIndex).Text
			End If
		Next 
		
		If lngFolderCount > 0 Then
			
			txtStatus.Visible = True
			
			txtCurrentlyProcessedFolderName.Visible = True
			
			objReports = New NTFSManagerAnalyser.Reports
			objReports.GObj_DataHandler = GObj_DataHandler
			'set tab for data retrieval based on tab user choice
			GObj_DataHandler.GStr_Tab = "Reports" & "-" & tvwInput.SelectedNode.Name
			' The text box handles are given to the analyser so that it can write status and the
			' current folder name into them while Collect runs.
			objReports.PermissionsReportStatusWindowHandle = txtStatus.Handle.ToInt32
			objReports.PermissionsReportFolderNameWindowHandle = txtCurrentlyProcessedFolderName.Handle.ToInt32
			
			objReports.Collect(strReportID, Handle.ToInt32, _collectFlag, , , , strUNCFolderPathNames)
			
			txtCurrentlyProcessedFolderName.Visible = False
			
			txtStatus.Text = "Loading data..."
			strDBPath = GObj_DataHandler.DbName("Reports")
			
			Dim lngCount As Integer
			For lngCount = 0 To UBound(strUNCFolderPathNames)
				' Only the first folder passes True for this flag to FillDGrid; later folders pass
				' False.
				blnFirstRun = lngCount = 0
				
				If Not ISEmpty(Trim(strUNCFolderPathNames(lngCount))) Then
					objReports.PutUNCFolderPathName(CStr(strUNCFolderPathNames(lngCount)))
					strQuery = objReports.Query
					
					FillDGrid(GObj_DataHandler.GGrid, strQuery, strDBPath, objReports.GetGridHeader, False, blnFirstRun)
					
					' These are overwritten on each pass, so they end up holding the last
					' non-empty folder's query and database.
					ReportViewerSQLQuery = strQuery
					ReportDBName = strDBPath
				End If
			Next lngCount
			
			txtStatus.Visible = False
			txtCurrentlyProcessedFolderName.Visible = False
			
			objReports = Nothing
		End If
		
' Both normal completion and the error handler end here, so the cursor is always restored and
' LockWindowUpdate(0) clears any window-update lock.
ExitRoutine: 
		If Not IsNothing(strUNCFolderPathNames) Then
			strUNCFolderPathNames = Nothing
		End If
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		
		LockWindowUpdate(0)
		Exit Sub
L0: 
		Call WriteToLog(Err.Number, Err.Description, "frmARKBuiltinReport", "PrepareFolderPermissionsReport")
		Resume ExitRoutine
	End Sub
	
	''' <summary>
	''' Writes the include-subfolders flag to column 1 and the level to column 2, overwriting
	''' existing subitems or inserting missing ones. It also updates the matching entry found in
	''' _folderOptions by lowercased path.
	''' </summary>
	Private Sub UpdateFolderOptionColumns(ByRef objListItem As System.Windows.Forms.ListViewItem, ByRef strFolderPath As String, ByRef blnIncludeSubFolders As Boolean, ByRef intSubFolderLevel As Short, ByRef objFolderCollection As Collection)
		Dim objFolderInfo As SharedFolderOptions
		If Not objListItem Is Nothing Then
			objFolderInfo = _folderOptions.Item(LCase(strFolderPath))
			
			If objListItem.SubItems.Count > 1 Then
				objListItem.SubItems(1).Text = blnIncludeSubFolders
			Else
				objListItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolders))
			End If
			
			' When subfolders are included, level 0 shows "All" and a positive level shows the
			' number. A negative level changes neither column 2 nor the stored level, but the flag
			' is still stored. When subfolders are excluded, column 2 shows "Not Applicable" and
			' the stored level is left as it was.
			If blnIncludeSubFolders Then
				If intSubFolderLevel > 0 Then
					
					If objListItem.SubItems.Count > 2 Then
						objListItem.SubItems(2).Text = intSubFolderLevel
					Else
						objListItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, intSubFolderLevel))
					End If
					objFolderInfo.SubFolderLevel = intSubFolderLevel
				ElseIf intSubFolderLevel = 0 Then
					
					If objListItem.SubItems.Count > 2 Then
						objListItem.SubItems(2).Text = "All"
					Else
						objListItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
					End If
					objFolderInfo.SubFolderLevel = 0
				End If
			ElseIf Not blnIncludeSubFolders Then
				If objListItem.SubItems.Count > 2 Then
					objListItem.SubItems(2).Text = "Not Applicable"
				Else
					objListItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
				End If
			End If
			objFolderInfo.IncludeSubFolders = blnIncludeSubFolders
			
		End If
	End Sub
	
	''' <summary>
	''' Adds a folder once, keyed by its lowercased path, so paths differing only in case share one
	''' item. A new entry gets a default SharedFolderOptions. Resume Next swallows any error,
	''' including a duplicate key in the collection.
	''' </summary>
	Private Sub AddFolderToList(ByRef objListView As System.Windows.Forms.ListView, ByRef strFolderPath As String, ByRef objFolderCollection As Collection)
		On Error Resume Next
		If Not objListView Is Nothing Then
			Err.Clear()
			Dim objListItem As System.Windows.Forms.ListViewItem
			Dim objFolderInfo As SharedFolderOptions
			Dim blnIncludeSubFolders As Boolean
			Dim intSubFolderLevel As Short
			
			' The string indexer returns Nothing when no item has this key, which is how an
			' existing folder is detected and skipped.
			objListItem = objListView.Items.Item(LCase(strFolderPath))
			If objListItem Is Nothing Then
				objListItem = objListView.Items.Add(LCase(strFolderPath), strFolderPath, "")
				
				Err.Clear()
				objFolderInfo = New SharedFolderOptions
				objFolderInfo.SharedFolderName = strFolderPath
				blnIncludeSubFolders = objFolderInfo.IncludeSubFolders
				intSubFolderLevel = objFolderInfo.SubFolderLevel
				objFolderCollection.Add(objFolderInfo, LCase(strFolderPath), Nothing, Nothing)
				objFolderInfo = Nothing
				
				'Update the subitem
				If objListItem.SubItems.Count > 1 Then
					objListItem.SubItems(0).Text = blnIncludeSubFolders
				Else
					objListItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolders))
				End If
				
				If intSubFolderLevel = 0 Then
					If objListItem.SubItems.Count > 2 Then
						objListItem.SubItems(1).Text = "All"
					Else
						objListItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
					End If
				Else
					If objListItem.SubItems.Count > 2 Then
						objListItem.SubItems(1).Text = intSubFolderLevel
					Else
						objListItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, intSubFolderLevel))
					End If
				End If
			End If
		End If
	End Sub
	
	''' <summary>
	''' The status box is repainted and messages are pumped on each change, so text written during
	''' the long Collect call becomes visible.
	''' </summary>
	Public Sub txtStatus_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.TextChanged
		txtStatus.Refresh()
		System.Windows.Forms.Application.DoEvents()
	End Sub
	
	Public Sub txtStatus_Enter(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtStatus.Enter
		txtStatus.Refresh()
	End Sub
	
	Public Sub txtCurrentlyProcessedFolderName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentlyProcessedFolderName.TextChanged
		txtCurrentlyProcessedFolderName.Refresh()
		System.Windows.Forms.Application.DoEvents()
	End Sub
	
	Public Sub txtCurrentlyProcessedFolderName_Enter(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtCurrentlyProcessedFolderName.Enter
		txtCurrentlyProcessedFolderName.Refresh()
	End Sub
	
	
	''' <summary>
	''' Stores the chosen file in _currentFolder. A cancelled dialog leaves it empty and nothing
	''' runs. Otherwise a progress dialog is shown with this form as its data collector.
	''' </summary>
	Private Sub ImportButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
		On Error GoTo ErrHandler
		
		My.Forms.MainForm.dlgOpen.FileName = ""
		_currentFolder = ""
		If My.Forms.MainForm.dlgOpen.ShowDialog = System.Windows.Forms.DialogResult.OK Then
			_currentFolder = My.Forms.MainForm.dlgOpen.FileName
		End If
		
		If Not ISEmpty(_currentFolder) Then
			
			mobjProcessingDialog = New ProgressDialogController
			mobjProcessingDialog.DialogCaption = "Importing..."
			mobjProcessingDialog.DataCollectorObject = Me
			
			mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialogForm
			mobjProcessingDialog.ShowDialog()
		End If
		Exit Sub
ErrHandler: 
		Call WriteToLog(Err.Number, Err.Description, "frmPowerExport", "cmdImportFolderUNCPathFromFile_Click")
	End Sub
	
	''' <summary>
	''' Runs the import under the progress dialog, then closes the dialog and refreshes the buttons.
	''' If no controller exists, blnSuccess stays False and the failure message is shown.
	''' </summary>
	Public Sub Prepare()
		Dim blnSuccess As Boolean
		
		If Not mobjProcessingDialog Is Nothing Then
			mobjProcessingDialog.ShowCancelButton(False)
			mobjProcessingDialog.SetReportDescription("Processing """ & _currentFolder & """. Please wait...")
			blnSuccess = ImportUNCFolderPathListFromFile(_currentFolder)
			mobjProcessingDialog.CloseDialog()
		End If
		
		UpdateButtonStates2()
		
		If blnSuccess Then
			MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Manager")
		Else
			MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
		End If
	End Sub
	
	''' <summary>
	''' Reads the file with Input, one delimited field at a time, trimming each value and stripping
	''' one trailing backslash, so "\\srv\share\" becomes "\\srv\share". Each valid path is added
	''' and checked. The result is True if at least one valid path was found.
	''' </summary>
	Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
		On Error GoTo L0
		
		Dim intFile As Short
		Dim strFolderUNCPath As String
		Dim blnSuccess As Boolean
		
		strFolderUNCPath = ""
		If Not ISEmpty(strFilePathName) Then
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
			intFile = FreeFile
			FileOpen(intFile, strFilePathName, OpenMode.Input)
			Do While Not EOF(intFile)
				Input(intFile, strFolderUNCPath)
				
				strFolderUNCPath = Trim(strFolderUNCPath)
				
				If Microsoft.VisualBasic.Right(strFolderUNCPath, 1) = "\" Then
					strFolderUNCPath = Mid(strFolderUNCPath, 1, Len(strFolderUNCPath) - 1)
				End If
				If IsValidUNCPath(Trim(strFolderUNCPath)) Then
					If Not mobjProcessingDialog Is Nothing Then
						mobjProcessingDialog.SetReportItemDescription(strFolderUNCPath)
					End If
					AddFolderToList(lvwFolders, strFolderUNCPath, _folderOptions)
					' The lookup uses LCase(Trim(...)), which matches the key AddFolderToList
					' created for the same path.
					lvwFolders.Items.Item(LCase(Trim(strFolderUNCPath))).Checked = True
					blnSuccess = True
				End If
			Loop 
		End If
' FileClose runs only when a file number was taken. After an error the result is False, even
' though any paths already imported remain in the list.
ExitRoutine: 
		If intFile Then
			FileClose(intFile)
		End If
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		
		ImportUNCFolderPathListFromFile = blnSuccess
		Exit Function
L0: 
		Call WriteToLog(Err.Number, Err.Description, "frmPowerExport", "ImportUNCFolderPathListFromFile")
		blnSuccess = False
		Resume ExitRoutine
	End Function
	
	''' <summary>
	''' Column 0 is always merged, and column 1 as well when the second sort column is active.
	''' </summary>
	Private Sub MergeSelectedRowsOnPaint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting
		
		MergeSelectedRow(eventSender, 0, eventArgs)
		
		If gblnSortColumn2 Then
			MergeSelectedRow(eventSender, 1, eventArgs)
		End If
	End Sub
	
	''' <summary>
	''' Returns True only when every checked host and every checked top-level node has its domain
	''' text in the evaluation domain list. With blnHasRootNode, the walk starts at the children of
	''' the second top-level node. A missing or empty tree, or an error, leaves the result False.
	''' </summary>
	Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As System.Windows.Forms.TreeView, ByRef blnHasRootNode As Boolean) As Boolean
		On Error GoTo ErrHandler
		
		Dim objNode As System.Windows.Forms.TreeNode
		Dim objChildNode As System.Windows.Forms.TreeNode
		Dim strDomainName As String
		Dim blnInvalidHost As Boolean
		Dim blnResult As Boolean
		Dim blnHostName As Boolean
		
		blnHostName = False
		blnInvalidHost = False
		
		If objTreeview Is Nothing Then
			GoTo ExitRoutine
		ElseIf objTreeview.Nodes.Count <= 0 Then
			GoTo ExitRoutine
		End If
		If blnHasRootNode Then
			objNode = objTreeview.Nodes.Item(1).FirstNode
		Else
			objNode = objTreeview.Nodes.Item(0)
		End If
		If objNode Is Nothing Then
			GoTo ExitRoutine
		End If
		
		Do While Not objNode Is Nothing
			objChildNode = objNode.FirstNode
			Do While Not objChildNode Is Nothing
				blnResult = False
				' Without checkboxes, the checked state comes from the node's image key "checked".
				If objTreeview.CheckBoxes Then
					blnResult = objChildNode.Checked
				Else
					blnResult = IIf(objChildNode.ImageKey = "checked", True, False)
				End If
				If blnResult Then
					If Not objChildNode.Parent Is Nothing Then
						strDomainName = objChildNode.Parent.Text
						If Not LookupEvaluationDomainList((strDomainName), gvarAppEvaluationDomainList) Then
							blnInvalidHost = True
							' This leaves only the inner loop. The outer loop keeps going, but
							' blnInvalidHost stays True, so the result is still False.
							Exit Do
						End If
					End If
				End If
				objChildNode = objChildNode.NextNode
			Loop 
			blnHostName = False
			If objTreeview.CheckBoxes Then
				blnHostName = objNode.Checked
			Else
				blnHostName = IIf(objNode.ImageKey = "checked", True, False)
			End If
			
			If blnHostName Then
				strDomainName = objNode.Text
				If Not LookupEvaluationDomainList((strDomainName), gvarAppEvaluationDomainList) Then
					blnInvalidHost = True
					Exit Do
				End If
			End If
			objNode = objNode.NextNode
		Loop 
		If Not blnInvalidHost Then
			EnumerateAndValidateHostSelection = True
		Else
			EnumerateAndValidateHostSelection = False
		End If
ExitRoutine: 
		
		Exit Function
ErrHandler: 
		Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-BuiltinReportWizard", "EnumerateAndValidateHostSelection")
		
	End Function
	
	''' <summary>
	''' Finds the first top-level server node whose text matches exactly. It either expands that
	''' node or forces it checked and runs the shared-folder toggle with a synthetic mouse-click
	''' argument.
	''' </summary>
	Private Sub SelectServerNode(ByRef pstrServerName As String, Optional ByRef blnSkipChildNodeExpansion As Boolean = False)
		Dim manageInfoNode As System.Windows.Forms.TreeNode
		Dim blnIsSearchingNode As Boolean
		
		manageInfoNode = tvwSharedFolderListServers.Nodes.Item(0)
		blnIsSearchingNode = True
		Do While blnIsSearchingNode And Not manageInfoNode Is Nothing
			If manageInfoNode.Text = pstrServerName Then
				If Not blnSkipChildNodeExpansion Then
					manageInfoNode.Expand()
				Else
					' The node is unchecked and then checked so that it ends up checked even if it
					' was already checked before the toggle runs.
					manageInfoNode.Checked = False
					manageInfoNode.Checked = True
					ToggleSharedFolderNode(tvwSharedFolderListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(manageInfoNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
				End If
				blnIsSearchingNode = False
			End If
			manageInfoNode = manageInfoNode.NextNode
		Loop 
	End Sub
End Class
End Namespace
