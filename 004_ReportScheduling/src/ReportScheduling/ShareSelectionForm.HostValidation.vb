' Lets the share-selection form restore, rebuild and check host selections in its enterprise tree,
' and turns a typed server name into loaded shares. Hosts saved for a task are read from the hosts
' table and replayed into the tree as checks and simulated clicks. The tree can be refilled from
' the forest or from scan-profile computers; whether domain selection is allowed decides the image
' key and whether OK is the default button. Validation walks parent nodes and their children,
' reads checked state from checkboxes or the "checked" image, and gathers checked "server" nodes
' into a name-to-parent dictionary for evaluation lookups. For a typed server, a status-table
' check decides whether credentials are collected and shares enumerated before the shares are
' loaded; every database step branches on an MDB or SQL back end.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.PowerPacks
Imports NTFSManagerCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Imports VB = Microsoft.VisualBasic
Namespace ReportScheduling
Partial Friend Class ShareSelectionForm
	Inherits System.Windows.Forms.Form
	
	'' Public Report Info object to store the selected objects.
	
	Private Sub LoadTaskHostSelection(ByRef objOwner As Object, ByRef strTaskName As String)
		' Any runtime error is skipped and the next statement runs. This includes a host whose key
		' is not found, where Find returns an empty array and (0) fails. One bad row therefore
		' does not stop the load, and the window lock and cursor are still reset at the end.
		On Error Resume Next
		
		Dim blnConnected As Boolean
		Dim objConnection As Object = Nothing
		Dim objRecordset As Object = Nothing
		Dim blnRecordsetOpened As Boolean
		Dim objHostNode As System.Windows.Forms.TreeNode = Nothing
		blnConnected = False
		blnRecordsetOpened = False
		Dim strSqlQuery As String
		Dim strTableResName As String = String.Empty
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		Dim strHostName As String
		' Redrawing of the form is suspended while many nodes change; the matching call with 0
		' near the end releases it.
		mGlob.LockWindowUpdate(Me.Handle.ToInt32)
		
		' MDB opens its own ADODB connection and keeps an empty table prefix; the SQL back end
		' gets its connection from the helper and a table-name prefix for the same resource.
		If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
			objConnection = CreateObject("ADODB.Connection")
			blnConnected = mGlob.OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
		Else
			blnConnected = mGlob.OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
			strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
		End If
		
		If blnConnected Then
			strSqlQuery = "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTaskName)
			If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
				' On MDB a dynamic, pessimistically locked ADODB recordset is opened; on SQL the
				' helper creates the recordset.
				objRecordset = CreateObject("ADODB.Recordset")
				blnRecordsetOpened = mGlob.OpenRecordSet(objRecordset, strSqlQuery, objConnection, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)
			Else
				blnRecordsetOpened = mGlob.OpenRecordsetEx(objConnection, objRecordset, strSqlQuery)
			End If
			
			If blnRecordsetOpened Then
				_isApplying = False
				If Not objRecordset.EOF Then
					Do While Not objRecordset.EOF
						strHostName = String.Empty
						' ToString on a DBNull value gives an empty string, so null and empty host
						' names are both skipped by the test below.
						strHostName = objRecordset("Host Name").value.ToString
						If Not IsDBNull(objRecordset("Host Name").value) And Not String.IsNullOrEmpty(strHostName) Then
							If Not objHostNode Is Nothing Then
								objHostNode.ImageKey = "unchecked"
								objHostNode.SelectedImageKey = "unchecked"
							Else
								' The argument is the text from the second character up to just
								' before the first backslash. For example, "xCORP\SRV1" has its
								' backslash at position 6, so Mid(..., 2, 4) gives "CORP".
								SelectNodeByText(Mid(CStr(objRecordset("Host Name").value), 2, InStr(CStr(objRecordset("Host Name").value), "\") - 2), False)
							End If
							' This forces the node's state on rather than flipping it, so a host
							' already checked before loading stays checked.
							tvwEnterprise.Nodes.Find(Trim(CStr(objRecordset("Host Name").value)), True)(0).Checked = True
							' Nodes.Find matches node names (keys), not display text, at every
							' level. The synthetic click with no mouse button lets the form's
							' click handler react to the newly checked host as it would to a user
							' click.
							OnNodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim(CStr(objRecordset("Host Name").value)), True)(0), System.Windows.Forms.MouseButtons.None, 0, 0, 0))
						End If
						objRecordset.MoveNext()
					Loop
				End If
				
				' Recordset and connection are released by the helper that matches how they were
				' opened.
				If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
					mGlob.CloseRecordset(objRecordset, True)
				Else
					mGlob.CloseRecordsetEx(objRecordset)
				End If
			End If
			
			If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
				mGlob.CloseConnection(objConnection)
			Else
				mGlob.CloseDBConnectionEx(objConnection)
			End If
		End If
		
		mGlob.LockWindowUpdate(0)
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub OnFormLoadNoOp(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
	End Sub
	
	''' <summary>
	''' These empty handlers are wired to the form's KeyDown and MouseDown events, so those events
	''' do nothing on this form.
	''' </summary>
	Private Sub OnTreeKeyDownNoOp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
	End Sub
	
	Private Sub OnTreeMouseDownNoOp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
	End Sub
	
	Private Sub OnAddForestClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
		
		Try
			
			' When forest enumeration returns False, the tree is left as it is.
			If ADConnectionManager.EnumerateDomainsInForest = False Then Exit Sub
			
			' With domain selection allowed, nodes get the "unchecked" image and OK becomes the
			' default button. Otherwise they get "computers" and OK stops being the default.
			If gobjReportInfo.AllowDomainSelection = True Then
				DomainTreeHelpers.FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
				VB6.SetDefault(cmdOK, True)
			Else
				DomainTreeHelpers.FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
				VB6.SetDefault(cmdOK, False)
			End If

		Catch ex As Exception
			' Inside the Catch, Err is filled from the caught exception, so the log receives its
			' number and description.
			mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "tsbmnuAddForest_Click")
		End Try
		
	End Sub
	
	Private Sub OnApplyDomainProfileClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
		DomainTreeHelpers.ApplyDomainProfile(String.Empty, False)
	End Sub
	
	Private Sub OnClearDomainProfileClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
		DomainTreeHelpers.ClearDomainProfile(False)
	End Sub
	
	''' <summary>
	''' Performs the same refill as the forest command, but without the forest enumeration check.
	''' </summary>
	Private Sub RefreshDomainTree(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
		
		If gobjReportInfo.AllowDomainSelection = True Then
			DomainTreeHelpers.FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
			VB6.SetDefault(cmdOK, True)
		Else
			DomainTreeHelpers.FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
			VB6.SetDefault(cmdOK, False)
		End If
		
	End Sub
	
	Private Sub RefreshScanProfileTree(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles AddDomainsButton.Click
		Dim strFirstServerName As String = ""
		Dim blnConnect As Boolean = False
		ADConnectionManager.GetBindingOptions(strFirstServerName, blnConnect, Nothing)
		If gobjReportInfo.AllowDomainSelection = True Then
			' Scan-profile computers with their domains are filled first, then the domain list
			' with a separator. Both use the same image-key and default-button choice as the other
			' refreshes.
			DomainTreeHelpers.FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", True, True)
			DomainTreeHelpers.FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
			VB6.SetDefault(cmdOK, True)
		Else
			DomainTreeHelpers.FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", True, True)
			DomainTreeHelpers.FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
			VB6.SetDefault(cmdOK, False)
		End If
		
	End Sub
	
	''' <summary>
	''' Returns True only when the walk finishes with every checked child found by
	''' LookupEvaluationComputerList and every selected parent's collected servers accepted by
	''' LookupEvaluationListtoSelectedList. It stays False for a null or empty tree, a missing start
	''' node, or any error, which jumps to lhErr and is logged.
	''' </summary>
	Public Function EnumerateAndValidateHostSelection_RT(ByRef objTreeview As System.Windows.Forms.TreeView, ByRef blnHasRootNode As Boolean) As Boolean
		On Error GoTo lhErr
		
		Dim blnHasInaccessableHosts As Boolean
		Dim objCurNode As System.Windows.Forms.TreeNode
		Dim objSubNode As System.Windows.Forms.TreeNode
		Dim blnChecked As Boolean = False
		Dim blnIsHostValid As Boolean = False
		Dim Dic_SelectedComputers As Dictionary(Of String, String) = New Dictionary(Of String, String)
		Dim blnIsHostSelected As Boolean = False
		Dim strParentNode As String
		Dim CurrentNodeText As String = String.Empty
		
		If Not objTreeview Is Nothing Then
			If objTreeview.Nodes.Count > 0 Then
				
				If blnHasRootNode = True Then
					' With a root node, the walk starts at the first child of the second top-level
					' node; otherwise it starts at the first top-level node. In both cases it
					' continues across siblings.
					objCurNode = objTreeview.Nodes(1).FirstNode
				Else
					objCurNode = objTreeview.Nodes(0)
				End If
				
				If Not objCurNode Is Nothing Then
					Do While Not objCurNode Is Nothing
						
						objSubNode = objCurNode.FirstNode
						' A first child with the "torch" image means the children are not loaded,
						' so they are not checked. For a node with no children, objSubNode is
						' Nothing, reading ImageKey raises, and control goes to lhErr.
						If objSubNode.ImageKey <> "torch" Then
							Do While Not objSubNode Is Nothing
								blnChecked = False
								
								' Checked state comes from the checkbox when the tree shows
								' checkboxes, otherwise from the "checked" image key; the parent
								' uses the same rule below.
								If objTreeview.CheckBoxes = True Then
									blnChecked = objSubNode.Checked
								Else
									blnChecked = IIf(objSubNode.ImageKey = "checked", True, False)
								End If
								
								If blnChecked = True Then
									
									If Not objSubNode.Parent Is Nothing Then
										strParentNode = objSubNode.Parent.Text
										CurrentNodeText = objSubNode.Text
										blnIsHostValid = DomainTreeHelpers.LookupEvaluationComputerList(CurrentNodeText)
										If Not blnIsHostValid Then
											blnHasInaccessableHosts = True
											' Exit Do leaves only this inner loop. The parent's
											' own selection is still tested, and the walk
											' continues with the next parent.
											Exit Do
										End If
									End If
								End If
								objSubNode = objSubNode.NextNode
							Loop
						End If
						
						
						blnIsHostSelected = False
						
						If objTreeview.CheckBoxes = True Then
							blnIsHostSelected = objCurNode.Checked
						Else
							blnIsHostSelected = IIf(objCurNode.ImageKey = "checked", True, False)
						End If
						
						If blnIsHostSelected Then
							strParentNode = objCurNode.Text
							' Unloaded children are filled with computers first, so SetChildNodes
							' acts on real computer nodes.
							If objCurNode.FirstNode.ImageKey = "torch" Then
								DomainTreeHelpers.FillTreeWithComputersEX(tvwEnterprise, objCurNode, False, "greencomputer", "", True)
							End If
							DomainTreeHelpers.SetChildNodes(objCurNode, True)
							
							' The dictionary is shared across all parents, and collection scans
							' the whole tvwEnterprise rather than objTreeview, so each check
							' includes servers picked for earlier parents. ContainsKey prevents
							' duplicates, and a rejected list ends the outer walk.
							CollectSelectedEvalServers(tvwEnterprise, Dic_SelectedComputers)
							If Not DomainTreeHelpers.LookupEvaluationListtoSelectedList(Dic_SelectedComputers) Then
								blnHasInaccessableHosts = True
								Exit Do
							End If
						End If
						
						objCurNode = objCurNode.NextNode
					Loop
					
					If blnHasInaccessableHosts = False Then
						EnumerateAndValidateHostSelection_RT = True
					Else
						EnumerateAndValidateHostSelection_RT = False
					End If
				End If
			End If
		End If
		
		Exit Function
lhErr: 
		
		mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "EnumerateAndValidateHostSelection")
	End Function
	
	''' <summary>
	''' Runs the same walk as the _RT version without any lookups, so nothing sets
	''' blnHasInaccessableHosts. It returns True whenever it reaches the final check, even for a
	''' null or empty tree. It keeps the default False only when an error jumps to lhErr.
	''' </summary>
	Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As System.Windows.Forms.TreeView, ByRef blnHasRootNode As Boolean) As Boolean
		On Error GoTo lhErr
		
		Dim blnHasInaccessableHosts As Boolean
		Dim objCurNode As System.Windows.Forms.TreeNode
		Dim objSubNode As System.Windows.Forms.TreeNode
		Dim blnChecked As Boolean = False
		Dim Dic_SelectedComputers As Dictionary(Of String, String) = New Dictionary(Of String, String)
		Dim blnIsHostSelected As Boolean = False
		
		Dim strParentNode As String
		Dim CurrentNodeText As String = String.Empty
		
		If Not objTreeview Is Nothing Then
			If objTreeview.Nodes.Count > 0 Then
				
				If blnHasRootNode = True Then
					objCurNode = objTreeview.Nodes(1).FirstNode
				Else
					objCurNode = objTreeview.Nodes(0)
				End If
				
				If Not objCurNode Is Nothing Then
					Do While Not objCurNode Is Nothing
						
						objSubNode = objCurNode.FirstNode
						If objSubNode.ImageKey <> "torch" Then
							Do While Not objSubNode Is Nothing
								blnChecked = False
								
								If objTreeview.CheckBoxes = True Then
									blnChecked = objSubNode.Checked
								Else
									blnChecked = IIf(objSubNode.ImageKey = "checked", True, False)
								End If
								
								If blnChecked = True Then
									
									If Not objSubNode.Parent Is Nothing Then
										strParentNode = objSubNode.Parent.Text
										CurrentNodeText = objSubNode.Text
									End If
								End If
								objSubNode = objSubNode.NextNode
							Loop
						End If
						
						
						blnIsHostSelected = False
						
						If objTreeview.CheckBoxes = True Then
							blnIsHostSelected = objCurNode.Checked
						Else
							blnIsHostSelected = IIf(objCurNode.ImageKey = "checked", True, False)
						End If
						
						If blnIsHostSelected Then
							strParentNode = objCurNode.Text
						End If
						
						objCurNode = objCurNode.NextNode
					Loop
					
					If blnHasInaccessableHosts = False Then
						EnumerateAndValidateHostSelection = True
					Else
						EnumerateAndValidateHostSelection = False
					End If
				End If
			End If
		End If
		If blnHasInaccessableHosts = False Then
			EnumerateAndValidateHostSelection = True
		Else
			EnumerateAndValidateHostSelection = False
		End If
		
		Exit Function
lhErr: 
		
		mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "EnumerateAndValidateHostSelection")
	End Function
	
	''' <summary>
	''' Gathers checked "server" nodes from the whole tree, depth first. Top-level nodes are tested
	''' here and again at the start of SearchSubNodes, and children are tested both in the loop and
	''' in their own recursive call. The ContainsKey guard in AddSelecetedPermisisonstoDictionary
	''' makes these repeats add nothing.
	''' </summary>
	Sub CollectSelectedEvalServers(ByRef tvwItems As System.Windows.Forms.TreeView, ByRef SelectedComputers As Dictionary(Of String, String))
		
		Try
			For Each eachnode As TreeNode In tvwItems.Nodes
				
				If eachnode.Checked = True Then
					AddSelecetedPermisisonstoDictionary(eachnode, SelectedComputers)
				End If
				SearchSubNodes(eachnode, SelectedComputers)
			Next
		Catch ex As Exception
			mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "CollectSelectedEvalServers")
		End Try
	End Sub
	
	Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
		
		Dim strComputer As String = String.Empty
		Dim Nodetype As String = String.Empty
		Dim strDomainName As String = String.Empty
		
		Try
			' Only nodes tagged "server", in any letter case, are added. The key is the node text
			' and the value is the parent's text, or an empty string for a top-level node; the
			' first entry for a name is kept.
			Nodetype = CurrentNode.Tag
			If String.Equals("server", Nodetype, StringComparison.InvariantCultureIgnoreCase) Then
				strComputer = CurrentNode.Text
				If Not CurrentNode.Parent Is Nothing Then
					strDomainName = CurrentNode.Parent.Text
				End If
				If Not SelectedComputers.ContainsKey(strComputer) Then
					SelectedComputers.Add(strComputer, strDomainName)
				End If
			End If
		Catch ex As Exception
			mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "AddSelecetedPermisisonstoDictionary")
		End Try
	End Sub
	
	Sub SearchSubNodes(ByRef PresentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
		
		Try
			If PresentNode.Checked = True Then
				AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
			End If
			If PresentNode.Nodes.Count > 0 Then
				For Each CurrentNode As TreeNode In PresentNode.Nodes
					
					If CurrentNode.Checked = True Then
						AddSelecetedPermisisonstoDictionary(CurrentNode, SelectedComputers)
					End If
					SearchSubNodes(CurrentNode, SelectedComputers)
				Next
			End If
		Catch ex As Exception
			mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "SearchSubNodes")
		End Try
		
	End Sub
	
	Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode, ByVal ISProfile As Boolean)
		
		Dim colSelectedComputers As Dictionary(Of String, String)
		Dim objServerList As List(Of String)
		If colSharedFoldersInfo Is Nothing Then
			colSharedFoldersInfo = New Collection
		End If
		' The report number is REPORT_ID with "Report" removed. For example, "Report230" gives 230
		' and proceeds, while "Report150" gives 150 and the method does nothing.
		Dim intReportID As Short = CShort(Replace(mGlob.REPORT_ID, "Report", ""))
		
		If intReportID > 220 Then
			objServerList = New List(Of String)
			colSelectedComputers = New Dictionary(Of String, String)
			If objServerList.Contains(strServerName) = False Then
				objServerList.Add(strServerName)
			End If
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
			' On a first load, credentials are collected and shares enumerated only if
			' CheckShareReportStatus finds the server missing from the status table, with False as
			' the remove-existing flag. A refresh always collects, passing True.
			If blnIsRefresh = False Then
				If CheckShareReportStatus(objServerList, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator")) = True Then
					CollectDomainCredentialsForShares(objServerList, False)
				End If
			Else
				CollectDomainCredentialsForShares(objServerList, True)
			End If
			' Shares are loaded under ReferenceNode from the Enumerator database chosen by back
			' end. OK stays enabled only while some shared folder is selected.
			LoadSharesForServers(objServerList, ReferenceNode, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator"), True, ISProfile)
			cmdOK.Enabled = DomainTreeHelpers.IsAnySharedFolderSelectedInTreeview(tvwEnterprise)
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	''' <summary>
	''' Returns True as soon as one server has no tblStatus row for this report, and False when all
	''' servers have rows or the list is empty.
	''' </summary>
	Private Function CheckShareReportStatus(ByRef objSelectedServers As List(Of String), ByRef strResoureceName As String, _
	ByRef strDBName As String, ByVal objResource As String) As Boolean
		
		Dim strSelectedServer As String
		Dim strSqlQuery As String = String.Empty
		Dim blnIsServerEnumerated As Boolean = False
		Dim intServerCount As Integer = objSelectedServers.Count
		' The report name is everything after the first hyphen: "Reports-Enumeration-Shares" gives
		' "Enumeration-Shares". With no hyphen, InStr returns 0 and the whole string is kept.
		Dim strReportName As String = Mid(strResoureceName, InStr(strResoureceName, "-") + 1)
		If intServerCount > 0 Then
			Dim strLocalServerName As String
			' On MDB, table names are unprefixed, so the prefix passed in is dropped.
			If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
				objResource = String.Empty
			End If
			For Each strSelectedServer In objSelectedServers
				' "DOM\SRV" gives "SRV". A name without a backslash is used as it is,
				' e.g. "SRV" gives "SRV". The result is matched as "\\SRV" in Src.
				If Not InStr(strSelectedServer, "\") = 0 Then
					strLocalServerName = Mid(strSelectedServer, InStr(strSelectedServer, "\") + 1)
				Else
					strLocalServerName = strSelectedServer
				End If
				strSqlQuery = "Select * from [" & objResource & "tblStatus]" & "where [Src] = " & mGlob.Quotes("\\" & strLocalServerName) & "  And [ReportName] = " & mGlob.Quotes(strReportName)
				If mGlob.HasData(strSqlQuery, strDBName) = False Then
					blnIsServerEnumerated = True
					Exit For
				End If
			Next
		End If
		
		CheckShareReportStatus = blnIsServerEnumerated
		
		
	End Function
	
	''' <summary>
	''' Builds one credential entry per server and hands the list to an enumerator that shares the
	''' global data handler, after setting that handler's resource and tab. Nothing runs when
	''' objServers is Nothing. An empty list still checks the database and calls the enumerator with
	''' no entries.
	''' </summary>
	Private Sub CollectDomainCredentialsForShares(ByVal objServers As List(Of String), ByVal blnRemoveExisting As Boolean)
		
		Dim strSharedFile As String
		Dim strServerName As String
		Dim strDomainName As String
		Dim objEnumrator As NTFSManagerAnalyser.Enumerator
		Dim ArrObj() As String = Nothing
		Dim expectedAccessInfo As List(Of DomainUserNameandPasswordInfo)
		expectedAccessInfo = New List(Of DomainUserNameandPasswordInfo)
		StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
		StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
		objEnumrator = New NTFSManagerAnalyser.Enumerator
		objEnumrator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
		
		If Not objServers Is Nothing Then
			If objServers.Count > 0 Then
				ReDim ArrObj(objServers.Count - 1)
			End If
			For i As Integer = 0 To objServers.Count - 1 Step 1
				strSharedFile = String.Empty
				strSharedFile = objServers(i).ToString
				strServerName = String.Empty
				strServerName = strSharedFile
				Dim objExpectedAccessInfo As DomainUserNameandPasswordInfo = New DomainUserNameandPasswordInfo
				' An entry "DOM\SRV" is split into computer "SRV" and domain "DOM"; a bare "SRV"
				' keeps the whole name as the computer and an empty domain.
				If Not InStr(strSharedFile, "\") = 0 Then
					strSharedFile = Mid(strSharedFile, InStr(strSharedFile, "\") + 1)
				End If
				ArrObj(i) = strSharedFile
				strDomainName = String.Empty
				If Not InStr(strServerName, "\") = 0 Then
					strDomainName = Mid(strServerName, 1, InStr(strServerName, "\") - 1)
				End If
				' Credentials are looked up per computer and domain, and the form's window handle
				' is passed along.
				objExpectedAccessInfo = DomainTreeHelpers.GetComputerDomainNameUserNamePasswordList(strSharedFile, Me.Handle.ToInt32, strDomainName)
				expectedAccessInfo.Add(objExpectedAccessInfo)
			Next
			' The Enumerator MDB or SQL tables are checked for the active back end before the
			' enumerator runs.
			If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
				StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
			ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
				StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
			End If
			
			objEnumrator.CollectFolderWithDictionary(expectedAccessInfo, blnRemoveExisting)
		End If
		objEnumrator = Nothing
		ArrObj = Nothing
		
	End Sub
	
End Class
End Namespace
