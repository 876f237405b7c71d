' Manages the account and folder lists of the export form. It sets up the list view columns and
' copies grid rows into the account lists. Removing an account also deletes its row from the
' temporary schedule table in the active backend, either the MDB file or SQL. Folders are added
' from a typed UNC path or from a tblShares query. Each folder list item is keyed by its lowercase
' path, and the same key indexes a SharedFolderOptions entry in a Collection, so the list columns
' and the stored settings stay in step through AddFolderListItem, the settings dialog and
' UpdateFolderItemSettings.
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSManagerAnalyser
Imports NTFSManagerCommon
Namespace ReportScheduling
Partial Friend Class PowerExportForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Sets both account list views to sorted, detail-view, full-row selection with two columns.
	''' Each column's width is the control's width scaled through twips and back, so a 300-pixel
	''' list gets 180 and 120. Columns are appended, not replaced, so repeated calls add extra
	''' columns.
	''' </summary>
	Private Sub InitializeAccountListViews()
		
		lvwAccountsList.Sort()
		lvwAccountsList.Sorting = SortOrder.Ascending
		
		lvwAccountsList.HideSelection = False
		lvwAccountsList.Sort()
		lvwAccountsList.LabelEdit = False
		lvwAccountsList.View = View.Details
		lvwAccountsList.FullRowSelect = True
		lvwAccountsList.Columns.Add("Account Name")
		lvwAccountsList.Columns.Add("Account Type")
		lvwAccountsList.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwAccountsList.Width) * 0.6)
		lvwAccountsList.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwAccountsList.Width) * 0.4)
		
		lvwSelectedAccounts.Sorting = SortOrder.Ascending
		
		lvwSelectedAccounts.Sort()
		lvwSelectedAccounts.HideSelection = False
		lvwSelectedAccounts.LabelEdit = False
		
		lvwSelectedAccounts.FullRowSelect = True
		lvwSelectedAccounts.View = View.Details
		lvwSelectedAccounts.Columns.Add("Account Name")
		lvwSelectedAccounts.Columns.Add("Account Type")
		
		lvwSelectedAccounts.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.6)
		lvwSelectedAccounts.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.4)
	End Sub
	
	Private Sub RemoveListItemAt(ByRef lvw As System.Windows.Forms.ListView, ByRef index As Integer)
		lvw.Items.RemoveAt(index)
	End Sub
	
	''' <summary>
	''' Adds an item whose key and text both come from cell 0, with cell 1 as the second column. A
	''' Nothing cell value throws at ToString.
	''' </summary>
	Private Sub AddAccountItem(ByRef lvw As System.Windows.Forms.ListView, ByRef row As System.Windows.Forms.DataGridViewRow)
		
		Dim objListItem As System.Windows.Forms.ListViewItem
		objListItem = lvw.Items.Add(row.Cells(0).Value.ToString, row.Cells(0).Value.ToString, "")
		' A freshly added item holds only its own text in SubItems, so the Insert branch is the
		' one that supplies the Account Type column.
		If objListItem.SubItems.Count > 1 Then
			objListItem.SubItems(0).Text = row.Cells(1).Value.ToString
		Else
			objListItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, row.Cells(1).Value.ToString))
		End If
	End Sub
	
	''' <summary>
	''' Same as AddAccountItem, but the item's Tag also carries cell 2 as text. This lets callers
	''' keep a third value that is not shown.
	''' </summary>
	Private Sub AddRowWithTag(ByRef lvw As System.Windows.Forms.ListView, ByRef row As System.Windows.Forms.DataGridViewRow)

		Dim objListItem As System.Windows.Forms.ListViewItem
		objListItem = lvw.Items.Add(row.Cells(0).Value.ToString, row.Cells(0).Value.ToString, "")
		objListItem.Tag = row.Cells(2).Value.ToString

		If objListItem.SubItems.Count > 1 Then
			objListItem.SubItems.Item(0).Text = row.Cells(1).Value.ToString
		Else
			Dim objlv1Subitem As New System.Windows.Forms.ListViewItem.ListViewSubItem
			With objlv1Subitem
				.Text = row.Cells(1).Value.ToString
			End With
			objListItem.SubItems.Insert(1, objlv1Subitem)
		End If
	End Sub
	
	''' <summary>
	''' Runs on the add-account button's click and only refreshes the remove button's enabled state.
	''' </summary>
	Private Sub OnAccountSelectionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddAccntToList.Click
		UpdateRemoveButtonState()
	End Sub
	
	''' <summary>
	''' Removes only the first selected account. Its row in tblAccountsList is deleted before the
	''' list item is removed, matched on the selected report node's Name and the account text.
	''' tvwReports must have a selected node here. If the backend is neither MDB nor SQL, only the
	''' list item is removed.
	''' </summary>
	Private Sub OnRemoveSelectedAccountClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveAccntFromList.Click
		
		If lvwSelectedAccounts.Items.Count > 0 Then
			If lvwSelectedAccounts.SelectedItems.Count > 0 Then
				
				If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
					Zap("tblAccountsList", StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"), "[ReportID] = " & Quotes(tvwReports.SelectedNode.Name) & " And [Account Name] = " & Quotes(lvwSelectedAccounts.SelectedItems(0).Text))
				Else
					If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
						' The SQL table name is the database prefix from SingleSQLDbName joined
						' directly to tblAccountsList inside one pair of brackets.
						ZapSQLTable("[" & StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo") & "tblAccountsList]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"), "[ReportID] = " & Quotes(tvwReports.SelectedNode.Name) & " And [Account Name] = " & Quotes(lvwSelectedAccounts.SelectedItems(0).Text))
					End If
				End If
				
				RemoveListItemAt(lvwSelectedAccounts, lvwSelectedAccounts.SelectedItems(0).Index)
				
				' The last remaining item is selected so that another click can keep removing
				' without the user reselecting.
				If lvwSelectedAccounts.Items.Count > 0 Then
					lvwSelectedAccounts.Items.Item(lvwSelectedAccounts.Items.Count - 1).Selected = True
				End If
			End If
		End If
		
		UpdateRemoveButtonState()
		
	End Sub
	
	''' <summary>
	''' Prepares a folder list with path, sub-folder and level columns at 60/20/20 percent of the
	''' control width. Items are cleared but columns are not, so this should run only once per list.
	''' </summary>
	Private Sub ConfigureFolderListView(ByRef lvw As System.Windows.Forms.ListView)
		
		lvw.Sorting = SortOrder.Ascending
		lvw.Sort()
		lvw.LabelEdit = False
		lvw.FullRowSelect = True
		lvw.HideSelection = False
		lvw.View = View.Details
		lvw.Items.Clear()
		lvw.Columns.Add("Folder Path")
		lvw.Columns.Add("Include sub-folders")
		lvw.Columns.Add("Folder level")
		lvw.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvw.Width) * 0.6)
		lvw.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvw.Width) * 0.2)
		lvw.Columns(2).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvw.Width) * 0.2)
		
	End Sub
	
	''' <summary>
	''' Adds the typed UNC path as a checked folder item. Any runtime error jumps to L0 and is
	''' written to the log.
	''' </summary>
	Private Sub OnAddFolderClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click
		On Error GoTo L0
		
		Dim strComputer As String
		Dim strError As String
		Dim strComputerDomainName As String
		Dim strShortDomain As String
		Dim ADIOG As Object
		Dim strQualifiedShareName As String
		Dim txtPath As String = ""
		
		strComputer = ""
		strComputerDomainName = ""
		strShortDomain = ""
		strQualifiedShareName = ""
		ADIOG = Nothing
		strError = ""
		txtPath = Trim(txtFolderPath.Text)
		' A trailing backslash is dropped so that "\\srv\share\" and "\\srv\share" produce the
		' same key and pass the duplicate check alike.
		If Strings.Right(txtPath, 1) = "\" Then
			txtPath = Mid(txtPath, 1, Len(txtPath) - 1)
		End If
		If Not (IsValidUNCPath(txtPath)) Then
			MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
			Exit Sub
		End If
		If (ListItemPresent(lvwFolders, txtPath)) Then
			MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
			Exit Sub
		End If
		
		' When GB_FullVersion is False, the computer's domain must resolve to a non-empty short
		' domain, or the folder is refused with a message.
		If Not (GB_FullVersion) Then
			If GetComputerNameFromUncPath(txtPath, strComputer) Then
				If Not (GetComputerDomainName(strComputer, vbNullString, vbNullString, True, Me.Handle.ToInt32, strShortDomain, strComputerDomainName, ADIOG)) Then
					strError = "An unknown error occurred."
					If Not (IsNothing(ADIOG)) Then
						' When the lookup fails and returns an error object, the text at index 1
						' replaces the generic message.
						strError = ADIOG(1)
						ADIOG = Nothing
					End If
					MsgBox("Unable to determine domain name to which the computer belongs." & ControlChars.CrLf & ControlChars.CrLf & "The following error occurred while connecting to " & Trim(strComputer) & ":" & ControlChars.CrLf & strError, MsgBoxStyle.Exclamation, "NTFS Security Manager")
					Exit Sub
				ElseIf Not (ISEmpty(strShortDomain)) Then 
				Else
					' Reached when the lookup succeeded but returned an empty short domain name.
					MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
					Exit Sub
				End If
			End If
		End If
		
		' The lookup runs again on every path, including the full version. Return values are
		' ignored, so on failure both names stay empty and the item is added with an empty image
		' key and Tag.
		GetComputerNameFromUncPath(txtPath, strComputer)
		GetComputerDomainName(strComputer, vbNullString, vbNullString, True, Me.Handle.ToInt32, strShortDomain, strComputerDomainName, ADIOG)
		
		If Not (ISEmpty(strShortDomain)) And Not (ISEmpty(strComputerDomainName)) Then
			strQualifiedShareName = String.Empty
			' The qualified name is "D", then the short domain, a backslash and the computer's
			' domain name. For example, "CORP" and "corp.local" give "DCORP\corp.local".
			strQualifiedShareName = "D" & strShortDomain & "\" & strComputerDomainName
			AddFolderListItem(lvwFolders, txtPath, _addedShares, strQualifiedShareName)
		Else
			AddFolderListItem(lvwFolders, txtPath, _addedShares, "")
		End If
		' The item is found by the lowercase key that AddFolderListItem used. If no item was
		' added, the null access jumps to L0.
		lvwFolders.Items.Item(LCase(txtPath)).Checked = True
		UpdateControlStates()
		
		txtFolderPath.Text = vbNullString
		If Not (IsNothing(ADIOG)) Then
			ADIOG = Nothing
		End If
		
		Exit Sub
L0: 
		WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "cmdAddFolder_Click")
	End Sub
	
	''' <summary>
	''' Creates a folder item and its SharedFolderOptions entry, both keyed by the lowercase path.
	''' Under On Error Resume Next a failing statement is skipped and the next one runs. A Nothing
	''' collection makes the call a no-op, and an existing item is left untouched.
	''' </summary>
	Private Sub AddFolderListItem(ByRef lvw As System.Windows.Forms.ListView, ByRef strFolderName As String, ByRef objColl As Collection, ByVal strQualifiedShareName As String)
		On Error Resume Next
		
		If objColl Is Nothing Then
			Exit Sub
		End If
		
		If Not lvw Is Nothing Then
			
			Err.Clear()
			Dim blnIncludeSubfolders As Boolean
			Dim intfolderlevel As Short
			Dim objItem As System.Windows.Forms.ListViewItem
			objItem = lvw.Items.Item(strFolderName) 'Check for the item. If it exists then return the object.
			If objItem Is Nothing Then
				' The qualified share name serves as both the image key and the Tag.
				objItem = lvw.Items.Add(LCase(strFolderName), strFolderName, strQualifiedShareName)
				objItem.Tag = strQualifiedShareName
				
				Err.Clear()
				Dim objShareSetting As New SharedFolderOptions
				objShareSetting.SharedFolderName = strFolderName
				blnIncludeSubfolders = objShareSetting.IncludeSubFolders
				intfolderlevel = objShareSetting.SubFolderLevel
				' A duplicate collection key raises an error that is skipped. The list columns are
				' still filled from the new object's defaults.
				objColl.Add(objShareSetting, LCase(strFolderName))
				objShareSetting = Nothing
				
				If objItem.SubItems.Count > 1 Then
					objItem.SubItems(1).Text = CStr(blnIncludeSubfolders)
				Else
					objItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(blnIncludeSubfolders)))
				End If
				
				' A sub-folder level of 0 is shown as "All". Any other value is shown as its
				' number.
				If intfolderlevel = 0 Then
					If objItem.SubItems.Count > 2 Then
						objItem.SubItems(2).Text = "All"
					Else
						objItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
					End If
				Else
					If objItem.SubItems.Count > 2 Then
						objItem.SubItems(2).Text = CStr(intfolderlevel)
					Else
						objItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(intfolderlevel)))
					End If
				End If
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' Every folder-dependent control is enabled exactly when lvwFolders has at least one item.
	''' </summary>
	Private Sub UpdateControlStates()
		cmdEditFolderSettings.Enabled = IIf(lvwFolders.Items.Count > 0, True, False)
		chkSelectAllFolders.Enabled = IIf(lvwFolders.Items.Count > 0, True, False)
		chkHideIdenticalPermissions.Enabled = IIf(lvwFolders.Items.Count > 0, True, False)
		lblHideIdenticalPerm.Enabled = IIf(lvwFolders.Items.Count > 0, True, False)
		chkIncludeMembership.Enabled = IIf(lvwFolders.Items.Count > 0, True, False)
		chkIncludeSid.Enabled = IIf(lvwFolders.Items.Count > 0, True, False)
		ResetButton.Enabled = IIf(lvwFolders.Items.Count > 0, True, False)
		
	End Sub
	
	Private Sub ToggleFolderCheckStates()
		ModifyListItemCheckState(lvwFolders, False)
	End Sub
	
	''' <summary>
	''' Builds a SharedFolderOptions from the first selected folder row and opens FolderOptionsForm
	''' with it. The options also carry the shared collection and lvwFolders.
	''' </summary>
	Private Sub OnEditFolderSettingsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditFolderSettings.Click
		If lvwFolders.SelectedItems.Count > 0 Then
			Dim objFolderSettings As SharedFolderOptions
			objFolderSettings = New SharedFolderOptions
			objFolderSettings.SharedFolderName = lvwFolders.SelectedItems(0).Text
			objFolderSettings.IncludeSubFolders = CBool(lvwFolders.SelectedItems(0).SubItems(1).Text)
			' Both "All" and "Not Applicable" map back to level 0. Any other text goes through
			' CShort, which throws if the text is not numeric.
			If lvwFolders.SelectedItems(0).SubItems(2).Text = "All" Or lvwFolders.SelectedItems(0).SubItems(2).Text = "Not Applicable" Then
				objFolderSettings.SubFolderLevel = 0
			ElseIf Not IsNothing(Trim(lvwFolders.SelectedItems(0).SubItems(2).Text)) Then 
				objFolderSettings.SubFolderLevel = CShort(lvwFolders.SelectedItems(0).SubItems(2).Text)
			End If
			objFolderSettings.SharedFoldersListCollection = _addedShares
			objFolderSettings.SourceSharedFoldersListview = lvwFolders
			FolderOptionsForm.gSharedFolderInfo = objFolderSettings
			FolderOptionsForm.ShowDialog()
			FolderOptionsForm = Nothing
			objFolderSettings = Nothing
		Else
			MessageBox.Show("Select a folder in the list", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
		End If
	End Sub
	
	''' <summary>
	''' Writes the include flag and level into the item's columns and into the collection entry
	''' under the lowercase key. Include True with level 3 shows "True" and "3", and include False
	''' shows "Not Applicable". A negative level changes neither the level column nor the stored
	''' level. With include False the stored level is also left as it was.
	''' </summary>
	Private Sub UpdateFolderItemSettings(ByRef objItem As System.Windows.Forms.ListViewItem, ByRef strKey As String, ByRef blnIncludeSubfolders As Boolean, ByRef shtFolderLevel As Short, ByRef objSharedFoldersList As Collection)
		
		Dim objNTFSShareInfo As SharedFolderOptions
		
		If Not objItem Is Nothing Then
			' A key missing from the collection raises an error here, because there is no error
			' handler.
			objNTFSShareInfo = objSharedFoldersList.Item(LCase(strKey))
			If objItem.SubItems.Count > 1 Then
				objItem.SubItems(1).Text = CStr(blnIncludeSubfolders)
			Else
				objItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(blnIncludeSubfolders)))
			End If
			If blnIncludeSubfolders Then
				If shtFolderLevel > 0 Then
					If objItem.SubItems.Count > 2 Then
						objItem.SubItems(2).Text = CStr(shtFolderLevel)
					Else
						objItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(shtFolderLevel)))
					End If
					objNTFSShareInfo.SubFolderLevel = shtFolderLevel
				ElseIf shtFolderLevel = 0 Then 
					If objItem.SubItems.Count > 2 Then
						objItem.SubItems(2).Text = "All"
					Else
						objItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
					End If
					objNTFSShareInfo.SubFolderLevel = 0
				End If
			Else
				If Not blnIncludeSubfolders Then
					If objItem.SubItems.Count > 2 Then
						objItem.SubItems(2).Text = "Not Applicable"
					Else
						objItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
					End If
				End If
			End If
			objNTFSShareInfo.IncludeSubFolders = blnIncludeSubfolders
		End If
	End Sub
	
	''' <summary>
	''' Reads every host registered for this report under "Reports-Enumeration-Shares", gathers
	''' per-host domain credentials and passes the list to the Enumerator. blnEOF starts False, so a
	''' failed connection or recordset still calls CollectFolderWithDictionary with an empty list.
	''' </summary>
	Private Sub CollectHostShares(ByRef strRptName As String)
		
		Dim blnEOF As Boolean
		Dim objConnection As Object
		Dim objRst As Object
		Dim objEnumerator As NTFSManagerAnalyser.Enumerator
		Dim intCount As Short
		Dim varhostnames() As String
		Dim strhostname As String
		Dim strDBName As String = String.Empty
		Dim strComputerName As String
		Dim blnOpenRecordset As Boolean
		Dim blnOpenConnection As Boolean
		Dim lst As List(Of DomainUserNameandPasswordInfo)
		
		varhostnames = Nothing
		objConnection = Nothing
		objRst = Nothing
		lst = New List(Of DomainUserNameandPasswordInfo)
		blnOpenConnection = False
		blnOpenRecordset = False
		
		If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
			objConnection = CreateObject("ADODB.Connection")
			blnOpenConnection = OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
			
		ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
			blnOpenConnection = OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
			strDBName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
		End If
		objEnumerator = New Enumerator
		
		If blnOpenConnection Then
			If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
				objRst = CreateObject("ADODB.Recordset")
				objRst.CursorLocation = 3 'set the property to accept the recent changes made in DB
				blnOpenRecordset = OpenRecordSet(objRst, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strRptName) & " And [Enum Object Type] = " & Quotes("Reports-Enumeration-Shares"), objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
			ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then 
				blnOpenRecordset = OpenRecordsetEx_WithLocation(objConnection, objRst, "Select * from [" & strDBName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strRptName) & " And [Enum Object Type] = " & Quotes("Reports-Enumeration-Shares"), CursorLocation.adUseClient)
			End If
			
			If blnOpenRecordset Then
				blnEOF = objRst.EOF
				If Not blnEOF Then
					' The data handler's resource and tab are set before CheckDb or
					' CheckSQLDBTables. The Enumerator gets that same handler.
					StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
					StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
					objEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
					If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
						StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
					ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then 
						StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
					End If
					' A client-side cursor makes RecordCount the real row count, so the array is
					' sized exactly. For example, 4 rows give indices 0 to 3.
					ReDim varhostnames(objRst.recordcount - 1)
				End If
				intCount = -1
				While Not objRst.EOF
					Dim strDomainName As String
					strDomainName = String.Empty
					strhostname = objRst("Host Name").Value
					strDomainName = strhostname
					If InStr(strhostname, "\", CompareMethod.Binary) <> 0 Then strhostname = Mid(strhostname, InStr(strhostname, "\", CompareMethod.Binary) + 1)
					intCount = intCount + 1
					varhostnames(intCount) = strhostname
					strComputerName = String.Empty
					If InStr(strDomainName, "\", CompareMethod.Binary) <> 0 Then strComputerName = Mid(strDomainName, 1, InStr(strDomainName, "\", CompareMethod.Binary) - 1)
					Dim ldm As DomainUserNameandPasswordInfo = New DomainUserNameandPasswordInfo
					ldm = GetComputerDomainNameUserNamePasswordList(strhostname, Me.Handle.ToInt32, strComputerName)
					lst.Add(ldm)
					objRst.MoveNext()
				End While
				
				If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
					CloseRecordset(objRst, True)
				Else
					CloseRecordsetEx(objRst)
				End If
			End If
			If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
				CloseConnection(objConnection)
			Else
				CloseDBConnectionEx(objConnection)
			End If
		End If
		If Not blnEOF Then
			objEnumerator.CollectFolderWithDictionary(lst, False)
		End If
		objEnumerator = Nothing
		varhostnames = Nothing
	End Sub
	
	''' <summary>
	''' Fills lvwFolders, not the lvw argument, with every share whose server is in the report's
	''' host list. Share paths are lowercased, and DomainName becomes the qualified share name.
	''' Errors are skipped, and an empty host list skips the database entirely.
	''' </summary>
	Private Sub LoadServerShares(ByRef lvw As System.Windows.Forms.ListView, ByRef strServerName As String, ByRef strDBName As String, ByRef colFolderNames As Collection, ByVal strTablePrefix As String)
		On Error Resume Next
		Dim blnDBOpen As Boolean
		Dim objConnection As Object
		Dim objRst As Object
		Dim blnRstOpen As Boolean
		Dim strServers As String
		
		objConnection = Nothing
		objRst = Nothing
		blnDBOpen = False
		blnRstOpen = False
		strServers = BuildReportHostList(strServerName)
		If Not ISEmpty(strServers) Then
			If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
				objConnection = CreateObject("ADODB.Connection")
				blnDBOpen = OpenConnection(objConnection, strDBName)
			ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then 
				blnDBOpen = OpenDBConnectionEx(objConnection, strDBName)
			End If
			If blnDBOpen Then
				If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
					objRst = CreateObject("ADODB.Recordset")
					blnRstOpen = OpenRecordSet(objRst, "Select * from [tblShares] where [ServerName] in " & strServers, objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
				ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then 
					blnRstOpen = OpenRecordsetEx(objConnection, objRst, "Select * from [" & strTablePrefix & "tblShares] where [ServerName] in " & strServers)
				End If
				If blnRstOpen Then
					While Not objRst.EOF
						AddFolderListItem(lvwFolders, LCase(objRst("Share Path").Value), colFolderNames, objRst("DomainName").value)
						objRst.MoveNext()
					End While
					If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
						CloseRecordset(objRst, True)
					Else
						CloseRecordsetEx(objRst)
					End If
				End If
				If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
					CloseConnection(objConnection)
				Else
					CloseDBConnectionEx(objConnection)
				End If
			End If
		End If
		' The first folder is selected even when the list already held items before this call.
		If lvwFolders.Items.Count > 0 Then
			lvwFolders.Items.Item(0).Selected = True
		End If
		
	End Sub
End Class
End Namespace
