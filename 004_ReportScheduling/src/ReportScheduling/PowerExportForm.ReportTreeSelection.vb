' Reacts to clicks and keys on the form's report, domain, server and criteria tree views, and
' stores each report's criteria in the TempScheduleInfo database. A right-button press on the
' domain or server tree sets _hasUnsavedChanges, which makes node clicks and double-clicks on
' either tree do nothing until a later non-right press clears it. Checking nodes in tvwReports
' passes the state to children and parents, keeps _categoryIndex as a running count, and
' recomputes whether cmdNext is enabled. SaveReportCriteria gathers saved or default criteria for
' each report, WriteCriteriaRecords writes the rows and refreshes the _pendingFolders entry, and
' LoadReportCriteriaDescription later reads that entry back for display.
Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
Partial Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Enables the settings button only for a leaf, meaning a node with no direct children, and
    ''' looks the description up in _pendingFolders by the node's Name, which is the key
    ''' WriteCriteriaRecords stores under.
    ''' </summary>
    Private Sub SelectCriteriaNode(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwCriteriaSettings.NodeMouseClick
        Dim Nde As System.Windows.Forms.TreeNode = eventArgs.Node
        tvwCriteriaSettings.SelectedNode = Nde
        If (tvwCriteriaSettings.SelectedNode.GetNodeCount(False) = 0) Then
            cmdCriteriaSettings.Enabled = True
        Else
            cmdCriteriaSettings.Enabled = False
        End If
        LoadReportCriteriaDescription(Nde.Name, _pendingFolders)
    End Sub
    ''' <summary>
    ''' _currentNode is reset and given the report name before the lookup; its CriteriaDesc is
    ''' assigned only when a non-blank description is found.
    ''' </summary>
    Private Sub LoadReportCriteriaDescription(ByRef ReportName As String, ByRef CriteriaCollection As Collection)
        On Error Resume Next
        Dim CriteriaDescription As String
        txtCriteriaDesc.Text = "Not Applicable"
        _currentNode.Initialize()
        _currentNode.ReportName = ReportName
        ' A report missing from the collection raises an error that is skipped, so
        ' CriteriaDescription stays empty. That case, and a blank description, both leave "Not
        ' Applicable" shown.
        CriteriaDescription = CriteriaCollection.Item(ReportName).CriteriaDesc
        If (Len(Trim(CriteriaDescription)) > 0) Then
            txtCriteriaDesc.Text = CriteriaDescription
            _currentNode.CriteriaDesc = CriteriaDescription
        End If

    End Sub
    ''' <summary>
    ''' Double-clicking the domain tree runs the same selection logic as the first domain-list
    ''' button, unless the last mouse press on a domain or server tree was the right button.
    ''' </summary>
    Private Sub DomainListButton0Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles tvwDomainReports.DoubleClick
        If (_hasUnsavedChanges) Then Exit Sub
        HandleReportSelection(cmdDomainList0, New System.EventArgs())
    End Sub
    Private Sub NoteRightButtonDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwDomainReports.MouseDown
        ' MouseButtons values are bit flags: Left is &H100000 and Right is &H200000, so integer
        ' division gives 1 for left and 2 for right; only 2 sets the flag, and any other press
        ' clears it.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        _hasUnsavedChanges = (Button = &H2S)
    End Sub
    Private Sub DomainGridNodeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwDomainReports.NodeMouseClick
        Dim Nde As System.Windows.Forms.TreeNode = eventArgs.Node
        ' Standard reports are looked up by the node's display Text and other reports by its Name;
        ' both fill grdDomains with domain hosts.
        If (_hasUnsavedChanges) Then Exit Sub
        If (_isStandardReport) Then
            LoadSelectedHostsForReport(grdDomains, Nde.Text, _isStandardReport, NTFSManagerCommon.ReportHostTypeEnum.ReportHostTypeDomain)
        Else
            LoadSelectedHostsForReport(grdDomains, Nde.Name, _isStandardReport, NTFSManagerCommon.ReportHostTypeEnum.ReportHostTypeDomain)
        End If
    End Sub

    Private Sub DomainListButton1Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles tvwServerReports.DoubleClick
        If (_hasUnsavedChanges) Then Exit Sub
        HandleReportSelection(cmdDomainList1, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Same right-button test as the domain tree's handler, writing the same shared flag; despite
    ''' its name it runs on MouseDown.
    ''' </summary>
    Private Sub NoteRightButtonUp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwServerReports.MouseDown
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        _hasUnsavedChanges = (Button = &H2S)
    End Sub


    Private Sub ServerGridNodeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwServerReports.NodeMouseClick
        Dim Nde As System.Windows.Forms.TreeNode = eventArgs.Node
        If (_hasUnsavedChanges) Then Exit Sub
        ' Both branches pass the node's Name and fill grdServers with computer hosts; only the
        ' flag value forwarded to LoadSelectedHostsForReport differs.
        If (_isStandardReport) Then
            LoadSelectedHostsForReport(grdServers, Nde.Name, _isStandardReport, NTFSManagerCommon.ReportHostTypeEnum.ReportHostTypeComputer)
        Else
            LoadSelectedHostsForReport(grdServers, Nde.Name, _isStandardReport, NTFSManagerCommon.ReportHostTypeEnum.ReportHostTypeComputer)
        End If
    End Sub
    ''' <summary>
    ''' Runs after every checkbox change in tvwReports, including changes the propagation helpers
    ''' make in code, so cmdNext follows the checked state.
    ''' </summary>
    Private Sub ReportTreeAfterSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwReports.AfterCheck
        Dim Cat As ReportCategory = GetSelectedCategory()
        If (Cat = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS) Then
            cmdNext.Enabled = HasCheckedBuiltinNode(tvwReports)
        Else
            cmdNext.Enabled = HasCheckedNode(tvwReports)
        End If
    End Sub
    Private Sub ReportTreeBeforeSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvwReports.BeforeExpand
    End Sub
    Private Sub ReportTreeKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwReports.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Nde As System.Windows.Forms.TreeNode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        ' Cleared on every key press, so a flag left by an earlier key does not suppress a later
        ' mouse click.
        _ignoreNextSelection = False
        If Not tvwReports.SelectedNode Is Nothing Then
            If (tvwReports.SelectedNode.ImageKey <> "Report") Then
                ' When the helper says the key should be ignored, the flag stays True and
                ' ReportTreeNodeCheck skips the next node click once.
                _ignoreNextSelection = IgnoreKeyboardInputForNodeSelection(KeyCode)
                If Not _ignoreNextSelection Then
                    KeyCode = 0
                    Nde = tvwReports.SelectedNode
                    ' The node is toggled first so SetParentNode and SetChildNodes see the state
                    ' the key would produce.
                    Nde.Checked = CBool(IIf(Nde.Checked, False, True))
                    If (Nde.GetNodeCount(False) = 0) Then
                        SetParentNode(Nde)
                    Else
                        SetChildNodes(Nde, (Nde.Checked))
                        If Not Nde.Parent Is Nothing Then SetParentNode(Nde)
                    End If
                    ' Undoes the earlier toggle, so only the parent and children keep the new
                    ' state; e.g. an unchecked folder with three children ends unchecked itself,
                    ' while its children were set to checked.
                    Nde.Checked = CBool(IIf(Nde.Checked, False, True))
                End If
            End If
        End If
    End Sub
    Private Sub ReportTreeNodeCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwReports.NodeMouseClick
        Dim Nde As System.Windows.Forms.TreeNode = eventArgs.Node
        Dim Cnt As Short

        ' Consumes the one-shot flag set by ReportTreeKeyDown.
        If _ignoreNextSelection Then _ignoreNextSelection = False : Exit Sub

        _categoryChanged = True
        ' Nodes whose ImageKey is "Report" are only focused and selected; other nodes pass their
        ' new check state along.
        If (Nde.ImageKey <> "Report") Then
            If (Nde.GetNodeCount(False) = 0) Then
                SetParentNode(Nde)
                If Nde.Checked Then
                    ' For a leaf the count moves by one, e.g. checking it from 2 gives 3 and
                    ' unchecking it gives 1.
                    _categoryIndex = _categoryIndex + 1
                Else
                    _categoryIndex = _categoryIndex - 1
                End If
            Else
                ' For a branch the count moves by the number SetChildNodes returns after applying
                ' the branch's state to its children; a return of 4 on check adds 4.
                Cnt = SetChildNodes(Nde, (Nde.Checked))
                If Not Nde.Parent Is Nothing Then SetParentNode(Nde)
                If Nde.Checked Then
                    _categoryIndex = _categoryIndex + Cnt
                Else
                    _categoryIndex = _categoryIndex - Cnt
                End If
            End If
        Else
            tvwReports.Focus()
            tvwReports.SelectedNode = Nde
        End If
        UpdateNextButtonState()
    End Sub
    Private Sub UpdateNextButtonState()
        Dim Cat As ReportCategory
        ' Steps 2 through 7 always enable cmdNext; step 1 depends on the selection, and any other
        ' step value leaves the button as it was.
        Select Case _currentStep
            Case 2, 3, 4, 5, 6, 7
                cmdNext.Enabled = True
            Case 1
                If Not (_isStandardReport) Then
                    Cat = GetSelectedCategory()
                    ' For non-standard reports the button starts disabled, is enabled outright for
                    ' the permissions category, follows HasCheckedBuiltinNode for the domain user
                    ' resource category, and stays disabled for any other category.
                    cmdNext.Enabled = False
                    If (Cat = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS) Then
                        cmdNext.Enabled = HasCheckedBuiltinNode(tvwReports)
                    ElseIf (Cat = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS) Then
                        cmdNext.Enabled = True
                    End If
                Else
                    cmdNext.Enabled = HasCheckedNode(tvwReports)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Walks only the top-level nodes of the given tree, using late binding because ReportTree is
    ''' an Object.
    ''' </summary>
    Private Sub SaveReportCriteria(ByRef ReportTree As Object)

        Dim CriteriaAvailable1 As Boolean
        Dim Criteria1, Criteria2 As Object
        Dim HasSavedCriteria As Boolean
        Dim DBConn As Object = Nothing
        Dim CriteriaRetOK As Boolean
        Dim NodeIndex, ReportNo As Short
        Dim RID, CriteriaDescription As String
        Dim CriteriaDbName As String
        Dim CRCreated As Boolean
        Dim Criteria1Query As String
        Dim IsPermissionsReport As Boolean
        Dim IsCriteria2Required As Boolean
        Dim ReportObj As Object
        Dim TabPrefix As String = String.Empty

        CriteriaRetOK = False : CRCreated = False

        ' An MDB back end opens an ADODB connection to the TempScheduleInfo file with no table
        ' prefix, and SQL uses OpenDBConnectionEx plus a prefix from GetTableResName; for any
        ' other back end CriteriaRetOK stays False and nothing is saved.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            DBConn = CreateObject("ADODB.Connection")
            CriteriaRetOK = OpenConnection(DBConn, GObj_DataHandler.DbName("TempScheduleInfo"))

        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            CriteriaRetOK = OpenDBConnectionEx(DBConn, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            TabPrefix = GObj_DataHandler.GetTableResName("TempScheduleInfo")

        End If

        If (CriteriaRetOK) Then
            ReportObj = New NTFSManagerAnalyser.Reports()
            ReportObj.GObj_DataHandler = GObj_DataHandler


            For NodeIndex = 0 To ReportTree.Nodes.Count - 1
                RID = ReportTree.Nodes(NodeIndex).Name
                ' Node names must be "Report" followed by a number that fits a Short, or CShort
                ' raises; e.g. "Report150" gives 150, a permissions report (101 to 299), while 300
                ' and above are skipped entirely.
                ReportNo = CShort(Replace(RID, "Report", ""))
                IsPermissionsReport = False
                If ReportNo > 100 And ReportNo < 300 Then IsPermissionsReport = True
                If (ReportNo < 300) Then
                    GObj_DataHandler.GStr_Tab = "Reports-" & RID
                    Criteria1Query = "Select * from [" & TabPrefix & "tblCriteria1] where [ReportID] = " & Quotes(RID)
                    CriteriaDbName = IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                    HasSavedCriteria = HasData(Criteria1Query, CriteriaDbName)


                    ' True exactly when no saved tblCriteria1 row exists and the Reports object's
                    ' defaults are used; WriteCriteriaRecords uses it to decide whether to delete
                    ' old rows and how many entries to insert.
                    CriteriaAvailable1 = Not (HasSavedCriteria)
                    If Not (HasSavedCriteria) Then
                        Criteria1 = VB6.CopyArray(ReportObj.GetCriteria1())
                    Else
                        GetCriteriaSettings(RID, Criteria1, Nothing, "2")
                    End If

                    IsCriteria2Required = False
                    If (ReportObj.IsCriteria2Required(RID)) Then
                        IsCriteria2Required = True
                        If Not HasSavedCriteria Then
                            Criteria2 = VB6.CopyArray(ReportObj.GetCriteria2())
                            If IsPermissionsReport Then
                                ' Default second criteria for permissions reports get ".." put
                                ' before their first entry, e.g. "X" becomes "..X".
                                Criteria2(0) = ".." & Criteria2(0)
                            End If
                        Else
                            GetCriteriaSettings(RID, Nothing, Criteria2, "1")
                        End If
                    End If

                    ' Criteria2 is passed to WriteCriteriaRecords only when the report requires
                    ' it, so tblCriteria2 is written only for those reports.
                    If Not IsCriteria2Required Then
                        CriteriaDescription = ReportObj.GetCriteriaDescription(RID, Criteria1, Criteria2, CriteriaAvailable1)
                        Call WriteCriteriaRecords(DBConn, RID, Criteria1, CriteriaAvailable1, CriteriaDescription, TabPrefix)
                    Else
                        CriteriaDescription = ReportObj.GetCriteriaDescription(RID, Criteria1, Criteria2, CriteriaAvailable1)
                        Call WriteCriteriaRecords(DBConn, RID, Criteria1, CriteriaAvailable1, CriteriaDescription, TabPrefix, Criteria2)
                    End If

                End If
            Next NodeIndex
            ' The connection is closed by the helper matching how it was opened.
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                CloseConnection(DBConn)
            Else
                CloseDBConnectionEx(DBConn)
            End If

            ReportObj = Nothing : Criteria1 = Nothing : Criteria2 = Nothing

        End If
    End Sub
    Private Sub WriteCriteriaRecords(ByRef DBConn As Object, ByRef RID As String, ByRef Criteria1 As Object, ByRef CriteriaAvailable1 As Boolean, ByRef CriteriaDescription As String, ByVal TabPrefix As String, Optional ByRef Criteria2 As Object = Nothing, Optional ByRef CustomListEntries As Object = Nothing)
        ' Errors from any statement are skipped, so a failed delete or insert does not stop the
        ' rest, and the _pendingFolders entry is still refreshed.
        On Error Resume Next
        Dim Criteria1UpperBound, Criteria2UpperBound, Criteria1Index, EntryIndex As Short
        Dim CriteriaEntry As New ExportSettings2

        ' State 0 is ADO's closed state; nothing is written or cached then.
        If (DBConn.state = 0) Then Exit Sub
        ' With defaults both upper bounds are 0, so nothing is deleted and only the first entry of
        ' each array is inserted; e.g. a five-entry default Criteria1 writes just Criteria1(0).
        If (CriteriaAvailable1) Then
            Criteria1UpperBound = 0 : Criteria2UpperBound = 0
        Else
            Criteria1UpperBound = UBound(Criteria1)

            If Not IsNothing(Criteria2) Then Criteria2UpperBound = UBound(Criteria2)
            ' Saved criteria have their old rows deleted first, so the check below finds none and
            ' every entry is rewritten.
            DBConn.Execute("Delete from [" & TabPrefix & "tblCriteria1] where [ReportID] = " & Quotes(RID))
            DBConn.Execute("Delete from [" & TabPrefix & "tblCriteria2] where [ReportID] = " & Quotes(RID))
        End If

        Dim CriteriaQuery As String = "Select [Criteria1] from [" & TabPrefix & "tblCriteria1] where ReportID = " & Quotes(RID)
        Dim CriteriaDbName As String = IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
        Dim HasCriteriaRows As Boolean = HasData(CriteriaQuery, CriteriaDbName)
        ' Inserts happen only when the report has no tblCriteria1 rows, which keeps existing rows
        ' from being duplicated.
        If Not HasCriteriaRows Then
            For Criteria1Index = 0 To Criteria1UpperBound
                DBConn.Execute("Insert into [" & TabPrefix & "tblCriteria1] ([ReportID], [Criteria1]) values(" & Quotes(RID) & "," & Quotes(Criteria1(Criteria1Index)) & ")")
            Next Criteria1Index
        End If


        If Not IsNothing(Criteria2) Then
            If (Criteria2(0) <> "") Then '' Check for first enabled domain
                CriteriaQuery = "Select [Criteria2] from [" & TabPrefix & "tblCriteria2] where ReportID = " & Quotes(RID)
                CriteriaDbName = IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                HasCriteriaRows = HasData(CriteriaQuery, CriteriaDbName)
                If Not HasCriteriaRows Then
                    For EntryIndex = 0 To Criteria2UpperBound
                        DBConn.Execute("Insert into [" & TabPrefix & "tblCriteria2] ([ReportID],[Criteria2]) values(" & Quotes(RID) & "," & Quotes(Criteria2(EntryIndex)) & ")")
                    Next EntryIndex
                End If
            End If
        End If

        If Not IsNothing(CustomListEntries) Then
            If (CustomListEntries(0) <> "") Then '' to check enabled server
                ' Unlike the criteria tables, custom list rows are always deleted and rewritten
                ' when entries are given.
                DBConn.Execute("Delete from [" & TabPrefix & "tbltCustomList] where ReportID = " & Quotes(RID))
                For EntryIndex = 0 To UBound(CustomListEntries)
                    ' Each entry is split at its first "|": "ALPHA|srv1,srv2" gives NodeText
                    ' "ALPHA" and NodeTag "srv1,srv2".
                    Dim SeparatorPos As Short = InStr(CustomListEntries(EntryIndex), "|")
                    Dim NodeText As String = Mid(CustomListEntries(EntryIndex), 1, SeparatorPos - 1) '' Domain Name
                    Dim NodeTag As String = Mid(CustomListEntries(EntryIndex), SeparatorPos + 1) '' Domain Servers
                    DBConn.Execute("Insert into [" & TabPrefix & "tbltCustomList] ([ReportID],[NodeText],[NodeTag]) values(" & Quotes(RID) & "," & Quotes(NodeText) & "," & Quotes(NodeTag) & " )")
                Next EntryIndex
            End If
        End If
        CriteriaEntry.ReportName = RID
        CriteriaEntry.CriteriaDesc = CriteriaDescription
        ' Remove then Add replaces the cached entry keyed by RID; when no entry exists Remove
        ' raises, which is skipped, and Err.Clear keeps that error from lingering.
        ' LoadReportCriteriaDescription reads this entry.
        Err.Clear() : _pendingFolders.Remove(RID)
        Err.Clear() : _pendingFolders.Add(CriteriaEntry, RID)
        CriteriaEntry = Nothing
    End Sub

End Class
End Namespace
