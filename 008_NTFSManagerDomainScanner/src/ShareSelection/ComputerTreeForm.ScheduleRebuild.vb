' Populates the enterprise computer tree the first time the form is activated and restores earlier
' selections, rewrites per-report schedule rows in the temporary TempScheduleInfo store from two
' report trees, and detects whether a server-type node is checked. Activation reads the shared
' gobjReportInfo to decide what the tree holds and which restore routine runs. Both rebuild
' methods follow one pattern: open an MDB or SQL connection chosen by back end, then for each node
' of the first tree delete its rows keyed by STab, record the host input option, and append one
' row per node of the second tree before closing. HasCheckedServer relies on CheckNodeForServer to
' search the tree depth-first.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSManagerCommon
Imports NTFSManagerCommon.mVariables
Imports NTFSManagerAnalyser

Namespace ShareSelection
Partial Friend Class ComputerTreeForm
	Inherits System.Windows.Forms.Form
	
	Private Sub OnFormActivated(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Activated
		On Error GoTo ErrorHandler
		' _formActivated makes the population run once; later Activated events only pass through
		' the cleanup that resets the window-update lock and cursor.
		If Not _formActivated Then
			_formActivated = True
			Me.Refresh()
			_domainSelectionAllowed = gobjReportInfo.AllowDomainSelection
			' A MaximumServerSelection of -1 sets _isScanRunning, which switches HasCheckedServer
			' from the _checkedNodeCount test to a full tree search.
			_isScanRunning = (gobjReportInfo.MaximumServerSelection = -1)
			Dim strReportName As String
			' When domains are selectable, nodes start with the "unchecked" key and OK becomes the
			' default button; otherwise the "computers" key is used and OK is not the default.
			If gobjReportInfo.AllowDomainSelection Then
				FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False, True)
				FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
				
				Support.SetDefault(cmdOK, True)
			Else
				FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, True, "computers", False, True)
				FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
				Support.SetDefault(cmdOK, False)
			End If
			If _isScanRunning Then
				tvwEnterprise.HideSelection = False
			Else
				tvwEnterprise.HideSelection = False
			End If
			
			' Mid from one past the first "|" keeps the text after the bar, e.g. "A|Weekly" gives
			' "Weekly"; with no bar InStr returns 0 and the whole name is kept.
			If Not gobjReportInfo.IsSearchReport Then
				strReportName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
			Else
				strReportName = gobjReportInfo.TempReportName
			End If
			
			' Profiles are loaded before the host-input branch so LoadSelectedScanProfile below
			' has a filled combo to select from.
			LoadSavedProfiles(Me.cboScanProfiles, CurrentPath("NTFSSecurityManagerErrorLog.Log", True), CurrentPathNew("", True))
			
			' Domain reports restore through LoadScheduleChecks, search reports reselect servers
			' by the full report name, and other reports use RestoreScheduleNodeChecks unless they
			' are permissions reports, which get no restore.
			If _hostInputOption = ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
				If gobjReportInfo.IsDomainReport Then
					LoadScheduleChecks(tvwEnterprise, strReportName, gobjReportInfo.IsStandardReport)
				ElseIf gobjReportInfo.IsSearchReport Then
					SelectServersInTree(tvwEnterprise, gobjReportInfo.ReportName)
				Else
					If Not gobjReportInfo.IsPermissionsReport Then
						RestoreScheduleNodeChecks(tvwEnterprise, strReportName, gobjReportInfo.IsStandardReport)
					End If
				End If
			ElseIf _hostInputOption = ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
				LoadSelectedScanProfile(_scanProfileName, Me.cboScanProfiles)
			End If
			
			' Scrolls the first root into view only when there is more than one root node.
			If tvwEnterprise.Nodes.Count > 1 Then
				tvwEnterprise.Nodes.Item(0).EnsureVisible()
			End If
		End If
		
ExitHandler: 
		' Success and error paths both reach this cleanup, so errors here are ignored to make sure
		' the lock and cursor get reset.
		On Error Resume Next
		LockWindowUpdate(0)
		Cursor.Current = System.Windows.Forms.Cursors.Default
		Exit Sub
ErrorHandler: 
		' Logs the error number and description under this form's source tag, then resumes at the
		' cleanup.
		WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "Form_Activate")
		Resume ExitHandler
	End Sub
	
	''' <summary>
	''' For the node named "Domains-Trust", deletion and row insertion happen only if
	''' ValidateTrustNodes approved tvwApplyToReports; SaveReportHostInputOption still runs for it.
	''' Storage names are parsed from the result node names.
	''' </summary>
	Private Sub RebuildApplyToSchedules(ByRef tvwReports As Object, ByRef tvwReportsResult As Object, ByRef bApplySameEachDomain As Boolean, ByRef HostInputOption As ReportHostInputOptionEnum, Optional ByVal m_ReportName As String = "", Optional ByVal m_ScanProfileType As NTFSManagerCommon.mVariables.ScanProfileTypeEnum = NTFSManagerCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
		Dim bAllowed, bAllowedByUser, bOpen As Boolean
		Dim lpCnt As Short
		Dim lpCntRes As Short
		Dim objConn As Object = Nothing
		Dim objRs As Object = Nothing
		Dim strSelServer As String
		Dim strSelStorage As String
		Dim bReturn As Boolean = False
		Dim bOpenRes As Boolean = False
		Dim strTempDatabaseName As String = String.Empty
		bAllowed = ValidateTrustNodes(tvwApplyToReports, gobjReportInfo.IsDomainReport)
		' SQL also gets a table-name prefix from GetTableResName that goes inside the brackets of
		' every table reference; MDB uses plain names. If neither back end matches or the open
		' fails, nothing is written.
		If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
			objConn = CreateObject("ADODB.Connection")
			bReturn = OpenConnection(objConn, _dataHandler.DbName("TempScheduleInfo"))
		ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
			bReturn = OpenDBConnectionEx(objConn, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
			strTempDatabaseName = _dataHandler.GetTableResName("TempScheduleInfo")
		End If
		If bReturn Then
			'Open selected Server childs table for reAnalysis
			For lpCnt = 0 To tvwReports.Nodes.Count - 1
				strSelServer = tvwReports.Nodes.Item(lpCnt).Name
				bAllowedByUser = True
				If strSelServer = "Domains-Trust" Then bAllowedByUser = bAllowed
				
				' Rows for this report tab are removed first so the rows appended below replace
				' earlier schedules instead of adding to them.
				If bAllowedByUser Then objConn.Execute("Delete from [" & strTempDatabaseName & "tblSchedules] where [STab] = " & Quotes(strSelServer), , mGlob.adExecuteNoRecords)
				
				SaveReportHostInputOption(strSelServer, Nothing, True, HostInputOption, m_ReportName, m_ScanProfileType)
				
				If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
					objRs = CreateObject("ADODB.Recordset")
					
					' The always-false filter opens an empty recordset that is used just to append
					' rows with the table's columns.
					bOpenRes = OpenRecordSet(objRs, "Select * from tblSchedules" & " where 1=2", objConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic)
				ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
					bOpenRes = OpenRecordsetEx(objConn, objRs, "Select * from [" & strTempDatabaseName & "tblSchedules]" & " where 1=2")
				End If
				If bOpenRes Then
					
					For lpCntRes = 0 To tvwReportsResult.Nodes.Count - 1
						' A node name with no backslash uses the node text; otherwise the
						' characters from the second up to the first backslash are taken, e.g.
						' "xCORP\srv1" has its backslash at 6, so Mid(name, 2, 4) gives "CORP".
						If InStr(tvwReportsResult.Nodes.Item(lpCntRes).Name, "\") = 0 Then
							strSelStorage = tvwReportsResult.Nodes.Item(lpCntRes).Text
						Else
							strSelStorage = Mid(tvwReportsResult.Nodes.Item(lpCntRes).Name, 2, InStr(tvwReportsResult.Nodes.Item(lpCntRes).Name, "\") - 2)
						End If
						
						If bAllowedByUser Then
							' Blank names and the "No Servers/Workstations found" placeholder,
							' compared case-insensitively, produce no row.
							If Not ISEmpty(strSelStorage) And (strSelStorage.ToLower <> "No Servers/Workstations found".ToLower) Then
								objRs.AddNew()
								' With the same-for-each-domain flag, RLevel is the text before
								' the first "-" in the tab name, e.g. "Domains-Trust" gives
								' "Domains", and the host input option is stored; otherwise RLevel
								' is "Reports" and Option is "Selected".
								If bApplySameEachDomain Then
									objRs("Src Name") = strSelStorage
									objRs("RLevel") = Mid(strSelServer, 1, InStr(strSelServer, "-") - 1)
									objRs("STab") = strSelServer
									objRs("Host Input Option") = HostInputOption
								Else
									objRs("Src Name") = strSelStorage
									objRs("RLevel") = "Reports"
									objRs("STab") = strSelServer
									objRs("Option") = "Selected"
								End If
								
								objRs.Update()
							End If
						End If
						
					Next 
					' The recordset is closed once per report node; the connection is closed after
					' the outer loop.
					If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
						bOpen = True
						CloseRecordset(objRs, bOpen)
					Else
						CloseRecordsetEx(objRs)
					End If
				End If
				
			Next 
			If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
				CloseConnection(objConn)
			Else
				CloseDBConnectionEx(objConn)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Does the same per-tab delete and append as RebuildApplyToSchedules, but with no trust check,
	''' and each result node's full name becomes Src Name.
	''' </summary>
	Private Sub RebuildEnterpriseSchedules(ByRef tvwReports As Object, ByRef tvwReportsResult As Object, ByRef bApplySameEachDomain As Boolean, ByRef HostInputOption As ReportHostInputOptionEnum, Optional ByVal m_ReportName As String = "", Optional ByVal m_ScanProfileType As NTFSManagerCommon.mVariables.ScanProfileTypeEnum = NTFSManagerCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
		Dim bOpen As Boolean
		Dim lpCnt As Short
		Dim lpCntRes As Short
		Dim objConn As Object = Nothing
		Dim objRs As Object = Nothing
		Dim strSelServer As String
		Dim strSelStorage As String
		Dim bReturn As Boolean = False
		Dim bOpenRes As Boolean = False
		Dim strTempDatabaseName As String = String.Empty
		If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
			objConn = CreateObject("ADODB.Connection")
			bReturn = OpenConnection(objConn, _dataHandler.DbName("TempScheduleInfo"))
		ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
			bReturn = OpenDBConnectionEx(objConn, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
			strTempDatabaseName = _dataHandler.GetTableResName("TempScheduleInfo")
		End If
		If bReturn Then
			'Open selected Server childs table for reAnalysis
			For lpCnt = 0 To tvwReports.Nodes.Count - 1
				strSelServer = tvwReports.Nodes.Item(lpCnt).Name
				objConn.Execute("Delete from [" & strTempDatabaseName & "tblSchedules] where [STab] = " & Quotes(strSelServer), , mGlob.adExecuteNoRecords)
				
				SaveReportHostInputOption(strSelServer, Nothing, True, HostInputOption, m_ReportName, m_ScanProfileType)
				
				If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
					objRs = CreateObject("ADODB.Recordset")
					
					bOpenRes = OpenRecordSet(objRs, "Select * from tblSchedules" & " where 1=2", objConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic)
				ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
					bOpenRes = OpenRecordsetEx(objConn, objRs, "Select * from [" & strTempDatabaseName & "tblSchedules]" & " where 1=2")
				End If
				If bOpenRes Then
					For lpCntRes = 0 To tvwReportsResult.Nodes.Count - 1
						strSelStorage = tvwReportsResult.Nodes.Item(lpCntRes).Name
						If Not ISEmpty(strSelStorage) And (strSelStorage.ToLower <> "No Servers/Workstations found".ToLower) Then
							objRs.AddNew()
							
							If bApplySameEachDomain Then
								objRs("Src Name") = strSelStorage
								objRs("RLevel") = Mid(strSelServer, 1, InStr(strSelServer, "-") - 1)
								objRs("STab") = strSelServer
								objRs("Host Input Option") = HostInputOption
							Else
								objRs("Src Name") = strSelStorage
								objRs("RLevel") = "Reports"
								objRs("STab") = strSelServer
								objRs("Option") = "Selected"
							End If
							
							objRs.Update()
						End If
					Next 
					If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
						bOpen = True
						CloseRecordset(objRs, bOpen)
					Else
						CloseRecordsetEx(objRs)
					End If
				End If
				
			Next 
			If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
				CloseConnection(objConn)
			Else
				CloseDBConnectionEx(objConn)
			End If
		End If
	End Sub
	
	Private Function HasCheckedServer() As Boolean
		Dim bReturnValue As Boolean
		Dim tvwNode As System.Windows.Forms.TreeNode
		Dim strTag As String
		' While a scan is running, the tree is searched for a checked server-type node; otherwise
		' exactly one checked node counts as a selection.
		If _isScanRunning Then
			For Each tvwNode In tvwEnterprise.Nodes
				strTag = CStr(tvwNode.Tag)
				' A node qualifies when its image key is "checked1" and its tag is server,
				' scanserver or rootscan, or starts with the "*$^&@" marker; other roots are
				' searched recursively.
				If (tvwNode.ImageKey = "checked1") AndAlso (tvwNode.Tag = "server" Or tvwNode.Tag = "scanserver" Or tvwNode.Tag = "rootscan" Or strTag.StartsWith("*$^&@")) Then
					bReturnValue = True
					Exit For
				Else
					CheckNodeForServer(tvwNode, bReturnValue)
					If bReturnValue Then Exit For
				End If
			Next 
		ElseIf _checkedNodeCount = 1 Then 
			bReturnValue = True
		End If
		
		HasCheckedServer = bReturnValue
	End Function
	
	''' <summary>
	''' Depth-first search that sets bSelected and stops descending once a qualifying node is found.
	''' It never sets bSelected back to False, so the caller starts it at False.
	''' </summary>
	Private Sub CheckNodeForServer(ByVal tvwNode As System.Windows.Forms.TreeNode, ByRef bSelected As Boolean)
		Dim strTag As String = CStr(tvwNode.Tag)
		If (tvwNode.ImageKey = "checked1") AndAlso (tvwNode.Tag = "server" Or tvwNode.Tag = "scanserver" Or tvwNode.Tag = "rootscan" Or strTag.StartsWith("*$^&@")) Then
			bSelected = True
		Else
			For Each tvwLevelNode As System.Windows.Forms.TreeNode In tvwNode.Nodes
				CheckNodeForServer(tvwLevelNode, bSelected)
				If bSelected Then
					Exit For
				End If
			Next
		End If
	End Sub
End Class
End Namespace
