' Manages the report tree on the archive export form: it keeps parent and child check boxes in
' step, keeps a running checked count, and enables the Next button for the current wizard step and
' report category. KeyDown stores in _isNavigating whether a key on a non-report node counts as
' navigation, and the next NodeMouseClick reads that flag and clears it. SaveSelectedReports walks
' the top-level report nodes and takes each report's criteria either from defaults or from the
' TempScheduleInfo database. It passes them to SaveReportCriteria, which rewrites the criteria
' tables and caches one ExportSettings2 per report name in _accountCollection. RenameNodes passes
' each child node to SaveReportSettings.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs after every check change, including the toggles the key handler makes in code. The
    ''' domain user and resource category uses HasCheckedNodeExcludingBuiltin, and every other
    ''' category uses HasCheckedNode.
    ''' </summary>
    Private Sub OnTreeViewSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwReports.AfterCheck
		Select Case GetSelectedCategory()
			Case ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS : cmdNext.Enabled = HasCheckedNodeExcludingBuiltin(tvwReports)
			Case Else : cmdNext.Enabled = HasCheckedNode(tvwReports)
		End Select
	End Sub

    ''' <summary>
    ''' Despite its name, this handles BeforeExpand and does nothing, so no expansion is cancelled.
    ''' </summary>
    Private Sub OnTreeViewBeforeSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvwReports.BeforeExpand
	End Sub

    Private Sub OnTreeViewKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwReports.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim objTreeNode As System.Windows.Forms.TreeNode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Dim arrNodeChecked As Boolean
		' Cleared on each key press and set again only for non-report nodes; OnTreeViewMouseClick
		' reads and clears it.
		_isNavigating = False
        If tvwReports.SelectedNode Is Nothing Then Exit Sub
		' Nodes whose image key is "Report" are left to the tree view's default key handling.
		If Not (tvwReports.SelectedNode.ImageKey = "Report") Then
			_isNavigating = mGlob.IgnoreKeyboardInputForNodeSelection(KeyCode)
			If Not _isNavigating Then
				KeyCode = 0
				'Current Node set as SelectedNode
				objTreeNode = tvwReports.SelectedNode
				'Toggle check box
				With objTreeNode
					' Setting Checked raises AfterCheck, so OnTreeViewSelect re-evaluates the Next
					' button here and again at the second toggle below.
					.Checked = IIf(.Checked, False, True)
					If .GetNodeCount(False) = 0 Then
						DomainTreeHelpers.SetParentNode(objTreeNode)
					Else
						arrNodeChecked = .Checked
						' Children receive the toggled state, and then the parent chain is
						' recomputed from it.
						DomainTreeHelpers.SetChildNodes(objTreeNode, arrNodeChecked)
						'If All Child nodes are checked then checked parent
                        If Not .Parent Is Nothing Then
                            DomainTreeHelpers.SetParentNode(objTreeNode)
                        End If
					End If
					' Toggling back leaves this node's own Checked as it was before the key. Its
					' children and parents keep the state derived from the toggled value.
					.Checked = IIf(.Checked, False, True)
				End With
			End If
		End If
	End Sub

    Private Sub OnTreeViewMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwReports.NodeMouseClick
		Dim TotalChildNodesAffected As Short
		Dim objTreeNode As System.Windows.Forms.TreeNode
		Dim NodeFullyChecked As Boolean
		objTreeNode = eventArgs.Node
		' A click that follows a key which IgnoreKeyboardInputForNodeSelection reported as
		' navigation is consumed once: the flag is cleared and nothing else changes.
		If _isNavigating Then
			_isNavigating = False
			Exit Sub
		Else
			_clickHandled = True
			If Not (objTreeNode.ImageKey = "Report") Then
				If objTreeNode.GetNodeCount(False) = 0 Then
					'If node check box is checked then set check box of its parent nodes also
					DomainTreeHelpers.SetParentNode(objTreeNode)
					'Add or subtract one to the checked count based on value if check box is checked or unchecked
					If objTreeNode.Checked Then
						' A leaf counts as one. For example, checking a leaf moves _checkedCount
						' from 2 to 3, and unchecking it moves the count back to 2.
						_checkedCount = _checkedCount + 1
					Else
						_checkedCount = _checkedCount - 1
					End If
				Else
					'If parent node is checked/unchecked then set check box of all its child nodes in the same way
					NodeFullyChecked = objTreeNode.Checked
					' SetChildNodes returns how many children it changed. If that call returns 4,
					' checking the folder adds 4 to _checkedCount and unchecking it subtracts 4.
					TotalChildNodesAffected = DomainTreeHelpers.SetChildNodes(objTreeNode, NodeFullyChecked)
					'If node has parent node then set check box of all its parent nodes in the same way
                    If Not objTreeNode.Parent Is Nothing Then
                        DomainTreeHelpers.SetParentNode(objTreeNode)
                    End If
					'Add/subtract number of child nodes affected (due to check box state of current node) to/from the checked count as per state of check box of current node
					If objTreeNode.Checked Then
						_checkedCount = _checkedCount + TotalChildNodesAffected
					Else
						_checkedCount = _checkedCount - TotalChildNodesAffected
					End If
				End If
			Else
				' If report node then select it
				tvwReports.Focus()
                ' Clicking a report node only focuses and selects it; the checked count is not
                ' touched.
                tvwReports.SelectedNode = objTreeNode
			End If
			RefreshNextButton()
		End If
	End Sub

    ''' <summary>
    ''' Step 1 depends on the report type and category, steps 2 to 7 always enable Next, and any
    ''' other step leaves the button as it is.
    ''' </summary>
    Private Sub RefreshNextButton()
        Select Case _currentStep
            Case 1
                If Not _isStandardReport Then
                    Dim eCurrentReportCategory As ReportCategory
                    eCurrentReportCategory = GetSelectedCategory()
                    ' Disabled first, so at step 1 any category other than the two below leaves
                    ' Next off.
                    cmdNext.Enabled = False
                    'DOMAIN USER AND RESOURCE
                    If eCurrentReportCategory = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
                        cmdNext.Enabled = HasCheckedNodeExcludingBuiltin(tvwReports)
                    ElseIf eCurrentReportCategory = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                        cmdNext.Enabled = True
                    End If
                Else
                    cmdNext.Enabled = HasCheckedNode(tvwReports)
                End If
            Case 2, 3, 4, 5, 6, 7
                cmdNext.Enabled = True
        End Select
    End Sub

	''' <summary>
	''' For each top-level report node below the 300 id limit, this loads stored or default
	''' criteria, builds the description and calls SaveReportCriteria. It never passes permission
	''' entries, and it returns without saving if the connection cannot be opened.
	''' </summary>
	Private Sub SaveSelectedReports(ByRef tvNode As Object)
		'Need to save the selected criteria in database for each selected report
		Dim bIsCriteria2Required As Boolean
		Dim bHasData As Boolean
		Dim bIsNewReport As Boolean
		Dim bIsPermissionsReports As Boolean
		Dim TopLevelIndex As Short
		Dim iLenOfReportName As Short
		Dim oConnection As Object
		Dim Rpts As Object
		Dim oDescriptionCriteria1 As Object
		Dim oDescriptionCriteria2 As Object
		oConnection = CreateObject("ADODB.Connection")
		Dim sDescriptionCriteria As String
		Dim sReportName As String
		If Not mGlob.OpenConnection(oConnection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")) Then Exit Sub
		Rpts = New NTFSManagerAnalyser.Reports
		Rpts.GObj_DataHandler = StartupHelpers.GObj_DataHandler
		For TopLevelIndex = 0 To tvNode.Nodes.Count - 1
			sReportName = tvNode.Nodes(TopLevelIndex).Name
			'Criteria1: Summary report/login members/group member
			'Criteria2: Member only/Member of child/member of child and Grandchild
			iLenOfReportName = VB.Replace(sReportName, "Report", "")
            bIsPermissionsReports = (iLenOfReportName > 100) And (iLenOfReportName < 300)
			If iLenOfReportName < 300 Then
				'1. Checking if any previous data have settings or not
				StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & sReportName
				' A report counts as new when it has no tblCriteria1 row yet; this also decides
				' below whether defaults or stored settings are used.
				bHasData = mGlob.HasData("Select * from [tblCriteria1] where [ReportID] = " & mGlob.Quotes(sReportName), StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
				bIsNewReport = Not bHasData
				If Not bHasData Then
					'2. Adding/Editing Criteria1
					oDescriptionCriteria1 = VB6.CopyArray(Rpts.GetCriteria1)
				Else
					'Criteria1 values are coming from database
					DomainTreeHelpers.GetCriteriaSettings(sReportName, oDescriptionCriteria1, Nothing, "2")
				End If
				'3. Adding/Editing Criteria2
                bIsCriteria2Required = False
                If Rpts.IsCriteria2Required(sReportName) Then
					bIsCriteria2Required = True
					If Not bHasData Then
						oDescriptionCriteria2 = VB6.CopyArray(Rpts.GetCriteria2)
						If bIsPermissionsReports Then
							' For permissions reports the first default Criteria2 entry gets a
							' ".." prefix; stored settings are used as loaded.
							oDescriptionCriteria2(0) = ".." & oDescriptionCriteria2(0)
						End If
					Else
						'Criteria coming from Database
						DomainTreeHelpers.GetCriteriaSettings(sReportName, Nothing, oDescriptionCriteria2, "1")
					End If
				End If
				'4. GetCriteria Description
				If Not bIsCriteria2Required Then
					' The two branches differ only in whether Criteria2 is passed on to be saved.
					sDescriptionCriteria = Rpts.GetCriteriaDescription(sReportName, oDescriptionCriteria1, oDescriptionCriteria2, bIsNewReport)
					SaveReportCriteria(oConnection, sReportName, oDescriptionCriteria1, bIsNewReport, sDescriptionCriteria, Nothing, Nothing)
				Else
					sDescriptionCriteria = Rpts.GetCriteriaDescription(sReportName, oDescriptionCriteria1, oDescriptionCriteria2, bIsNewReport)
					SaveReportCriteria(oConnection, sReportName, oDescriptionCriteria1, bIsNewReport, sDescriptionCriteria, oDescriptionCriteria2, Nothing)
				End If
			End If
		Next TopLevelIndex
		' One connection serves every report in the loop and is closed once at the end.
		mGlob.CloseConnection(oConnection)
		Rpts = Nothing
        oDescriptionCriteria1 = Nothing
        oDescriptionCriteria2 = Nothing
	End Sub

	''' <summary>
	''' Writes a report's criteria rows and custom list entries, then caches its name and
	''' description in _accountCollection.
	''' </summary>
	Private Sub SaveReportCriteria(ByRef oConnection As Object, ByRef sReportName As String, ByRef oCriteria1 As Object, ByRef bIsNewReport As Boolean, ByRef sCriteriaDescription As String, Optional ByRef oCriteria2 As Object = Nothing, Optional ByRef oPermissionEntries As Object = Nothing)
		' 3 Cases
		' 1. Single
		' 2. Permissions Reports- Members and Child Only
		' 3. Permissions Reports- Members only
		'-----------------------------------------------------------------------------------
		'1. Checking if any previous data have settings or not
		On Error Resume Next
        Dim lCriteria1UpperBound As Short
        Dim lCriteria2UpperBound As Short
        Dim iSeparatorPos As Short
        Dim iIndex As Short
        Dim oTree As New ExportSettings2
		' State 0 is the ADO closed state; nothing is written without an open connection.
		If oConnection.state = 0 Then Exit Sub
		If bIsNewReport Then
			' With both bounds at 0, a new report gets only element 0 of each criteria array
			' inserted.
			lCriteria1UpperBound = 0
            lCriteria2UpperBound = 0
		Else
			'2. Saving Criteria1
			lCriteria1UpperBound = UBound(oCriteria1)
			If Not IsNothing(oCriteria2) Then
				lCriteria2UpperBound = UBound(oCriteria2)
			End If
			' 128 is the ADO option for executing without returning records. Deleting first means
			' the HasData checks below find no rows, so every element is rewritten.
			oConnection.Execute("Delete from tblCriteria1 where [ReportID] = " & mGlob.Quotes(sReportName), , 128)
			oConnection.Execute("Delete from tblCriteria2 where [ReportID] = " & mGlob.Quotes(sReportName), , 128)
		End If
        Dim sCriteria1 As String = "Select [Criteria1] from tblCriteria1 where ReportID = " & mGlob.Quotes(sReportName)
		If Not mGlob.HasData(sCriteria1, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")) Then
			For iIndex = 0 To lCriteria1UpperBound
                oConnection.Execute("Insert into tblCriteria1 ([ReportID], [Criteria1]) values(" & mGlob.Quotes(sReportName) & "," & mGlob.Quotes(oCriteria1(iIndex)) & ")", , 128)
			Next iIndex
		End If
		'3. Saving Criteria2
        If Not IsNothing(oCriteria2) Then
			' An empty first element means no Criteria2 rows are saved.
			If oCriteria2(0) <> "" Then
                sCriteria1 = "Select [Criteria2] from tblCriteria2 where ReportID = " & mGlob.Quotes(sReportName)
                If Not mGlob.HasData(sCriteria1, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")) Then
                    For iIndex = 0 To lCriteria2UpperBound
                        oConnection.Execute("Insert into tblCriteria2 ([ReportID],[Criteria2]) values(" & mGlob.Quotes(sReportName) & "," & mGlob.Quotes(oCriteria2(iIndex)) & ")", , 128)
                    Next iIndex
				End If
			End If
		End If
		'4. Saving Custom List details
		If Not IsNothing(oPermissionEntries) Then
			If oPermissionEntries(0) <> "" Then
				oConnection.Execute("Delete from tbltCustomList where ReportID = " & mGlob.Quotes(sReportName), , 128)
                For iIndex = 0 To UBound(oPermissionEntries)
                    ' Each entry is split at its first "|"; for example, "Users|42" gives node
                    ' text "Users" and node tag "42".
                    iSeparatorPos = InStr(oPermissionEntries(iIndex), "|")
                    Dim sNodeText As String
                    Dim sNodeTag As String
                    sNodeText = Mid(oPermissionEntries(iIndex), 1, iSeparatorPos - 1) ' NodeText
                    sNodeTag = Mid(oPermissionEntries(iIndex), iSeparatorPos + 1) ' NodeTag
                    oConnection.Execute("Insert into tbltCustomList ([ReportID],[NodeText],[NodeTag]) values(" & mGlob.Quotes(sReportName) & "," & mGlob.Quotes(sNodeText) & "," & mGlob.Quotes(sNodeTag) & " )", , 128)
                Next iIndex
			End If
		End If
        oTree.ReportName = sReportName
        oTree.CriteriaDesc = sCriteriaDescription
        Err.Clear()
		' Remove is tried first, and Err.Clear drops its error when the key is absent, so Add
		' never meets a duplicate key and the latest settings replace any earlier entry.
		_accountCollection.Remove(sReportName)
        Err.Clear()
        _accountCollection.Add(oTree, sReportName)
        oTree = Nothing
	End Sub

	'==========================================================================='
	'RenameNodes
	'-----------------------------------------------------------------------------------
    Private Sub RenameNodes(ByRef tvNode As Object, ByRef bSkipNodeText As Boolean, ByRef bIsUpdate As Boolean)
        ' Calls SaveReportSettings for each direct child node by its Name.
        Dim iIndex As Short
		Dim sNodeText As String
		Dim sOriginalName As String
		sNodeText = ""
		sOriginalName = ""
		For iIndex = 0 To tvNode.Nodes.Count - 1
			' When bSkipNodeText is set, empty text and original name are passed for every node.
			If Not bSkipNodeText Then
				sNodeText = tvNode.Nodes(iIndex).Text
				sOriginalName = sNodeText
			End If
            SaveReportSettings(tvNode.Nodes(iIndex).Name, bSkipNodeText, bIsUpdate, sNodeText, sOriginalName)
		Next iIndex
	End Sub
End Class
End Namespace
