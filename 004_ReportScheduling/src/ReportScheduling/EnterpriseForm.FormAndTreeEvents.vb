' Drives the enterprise host-selection dialog. On load it sets the server tree, the description
' text and the scan-option radio buttons from the shared gobjReportInfo, and it picks the first
' host input option. The radio handlers enable either the tree or the scan-profile controls and
' keep _hostInputOption in step. A domain's servers are filled when the domain is expanded. Every
' check change, whether from the mouse, the keyboard or code, goes through HandleNodeCheck, which
' keeps _checkedNodeCount current and, where allowed, updates parent and child check states; while
' _isLoadingHosts is True that handler does nothing. LoadScheduledHosts reads a saved schedule
' from the database and re-checks the matching domains or servers through the same lookups and
' check handling.
#Region "Imports"

Imports VB = Microsoft.VisualBasic
Imports System.Collections.Generic
Imports Microsoft.VisualBasic.Compatibility

#End Region

Namespace ReportScheduling
Partial Friend Class EnterpriseForm

    Inherits System.Windows.Forms.Form


#Region "Constants - Private"

#End Region


#Region "Module - Level Declarations"

    'Report Info

#End Region

#Region "Form Events"

    Private Sub InitializeHostSelection(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' These flags are reset first because setting a radio button below raises
        ' OnScanOptionChanged, which must see _isLoaded as False so that it does not move focus
        ' during load.
        _isLoaded = False
        _domainNodeSelected = False
        _anySelected = False

        Dim strTempReportName As String

        ' Default and shared-folder selection use check boxes without images. User-and-group
        ' selection turns off check boxes and uses the main form's 16x16 image list, which fits
        ' its one-server description.
        If gobjReportInfo.HostSelectionDescriptionType = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection Then
            lblDescription.Text = "Select one or more domains. Click on the Apply To button in order to apply the same list of domains for all the selected Reports."

            tvwEnterprise.CheckBoxes = True
            tvwEnterprise.ImageList = Nothing
        ElseIf gobjReportInfo.HostSelectionDescriptionType = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection Then
            lblDescription.Text = "Select a server to view available users and groups."
            tvwEnterprise.CheckBoxes = False
            tvwEnterprise.ImageList = My.Forms.MainForm.img16by16
        ElseIf gobjReportInfo.HostSelectionDescriptionType = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection Then
            lblDescription.Text = HelpSelectServerShares
            tvwEnterprise.CheckBoxes = True
            tvwEnterprise.ImageList = Nothing
        End If


        ' The extra guidance is added only when the report is both a domain report and a standard
        ' report.
        If gobjReportInfo.IsDomainReport And gobjReportInfo.IsStandardReport Then
            lblDescription.Text = lblDescription.Text & " To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."
        End If

        If gobjReportInfo.EnableApplyToOption Then
            ' Apply To needs at least two nodes in the shared reports tree. With one node, or when
            ' the option is off, it stays disabled.
            cmdApplyTo.Enabled = (gobjReportInfo.ReportsTreeview.Nodes.Count > 1)
        Else
            cmdApplyTo.Enabled = False
        End If

        ConfigureScanOptions(gobjReportInfo.IsDomainReport, gobjReportInfo.IsStandardReport, gobjReportInfo.IsPermissionsReport)

        If gobjReportInfo.IsSearchReport = False Then
            ' Takes the text after the first '|'. For 'Audit|Shares', InStr gives 6 and Mid starts
            ' at 7, which gives 'Shares'. With no '|', InStr gives 0, Mid starts at 1, and the
            ' whole name is kept.
            strTempReportName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
        Else
            strTempReportName = gobjReportInfo.TempReportName
        End If

        ' OperationMode decides which lookup supplies the stored host input option. Both lookups
        ' are also passed _hostInputValue and _hostInputInfo.
        If gobjReportInfo.OperationMode = False Then

            _hostInputOption = GetReportHostInputOption(strTempReportName, String.Empty, True, _
                                                        _hostInputValue, _hostInputInfo)

        Else

            _hostInputOption = GetPermissionReportHostInputOption(strTempReportName, _
                                                                  _hostInputValue, _hostInputInfo)

        End If

        ' Any option other than from-network selects optScanOption1. Checking a button raises
        ' OnScanOptionChanged, which then updates the enabled controls and _hostInputOption.
        If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
            optScanOption0.Checked = True
        Else
            optScanOption1.Checked = True
        End If


        ' The add toolstrip is shown only under Active Directory enumeration with the network
        ' option. After load, OnScanOptionChanged changes only its Enabled state.
        If NTFSManagerCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory And optScanOption0.Checked = True Then
            addstrip.Visible = True
        Else
            addstrip.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Once the dialog closes, drops the reference to the reports tree that the shared
    ''' gobjReportInfo holds.
    ''' </summary>
    Private Sub ReleaseReportsTree(ByVal eventSender As Object, ByVal eventArgs As FormClosedEventArgs) Handles Me.FormClosed
        gobjReportInfo.ReportsTreeview = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' Both radio buttons share this handler. It fires for the button being cleared as well as for
    ''' the one being set, and only the checked sender does the work below. The sender is used
    ''' late-bound, so Checked and TabIndex are resolved at run time.
    ''' </summary>
    Private Sub OnScanOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optScanOption1.CheckedChanged, optScanOption0.CheckedChanged

        Dim Index As Short

        If eventSender.Checked Then

            Index = eventSender.TabIndex

            ' TabIndex selects the mode. A value of 0 enables the server tree, 2 enables the
            ' scan-profile combo and its buttons, and any other value disables both.
            tvwEnterprise.Enabled = (Index = 0)

            cboScanProfiles.Enabled = (Index = 2)


            cmdNewProfile.Enabled = (Index = 2)
            cmdEditProfile.Enabled = (Index = 2)


            If Index = 2 Then
                _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile
            Else
                ' For indexes other than 2, the TabIndex itself is stored as the enum value, so a
                ' TabIndex of 0 becomes option 0. The buttons' TabIndex values must therefore stay
                ' aligned with the enum values.
                _hostInputOption = Index
            End If

            ' Focus moves only when _isLoaded is True, so the radio button set by the Load handler
            ' does not take focus.
            If _isLoaded Then

                If Index = 0 Then
                    If tvwEnterprise.Enabled Then tvwEnterprise.Focus()
                ElseIf Index = 2 Then
                    If cboScanProfiles.Enabled Then cboScanProfiles.Focus()
                End If

            End If

            UpdateButtonStates()

        End If

        ' Runs for both the cleared and the checked button, so the add toolstrip follows
        ' optScanOption0 after every change.
        If NTFSManagerCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory And optScanOption0.Checked = True Then
            addstrip.Enabled = True
        Else
            addstrip.Enabled = False
        End If

    End Sub

    Private Sub OnDomainNodeExpand(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand

        Dim objNode As System.Windows.Forms.TreeNode = eventArgs.Node

        ' Servers are filled on demand. A domain whose first child carries the 'torch' key is
        ' filled when it is expanded, while nodes keyed 'net' are left unchanged.
        If objNode.ImageKey = "net" Then

        ElseIf objNode.FirstNode.ImageKey = "torch" Then

            My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & objNode.Text & "' domain..."

            ' _fillUnchecked chooses how new server nodes are added: unchecked with the
            ' 'unchecked' key, or passing True with the 'greencomputer' key.
            If _fillUnchecked Then
                DomainTreeHelpers.FillTreeWithComputersForEnterPrise(tvwEnterprise, objNode, False, "unchecked", "", True)
            Else
                DomainTreeHelpers.FillTreeWithComputersForEnterPrise(tvwEnterprise, objNode, True, "greencomputer", "", True)
            End If

            ' DoEvents lets pending window messages, such as the status label repaint, be
            ' processed before the label is cleared.
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.MessageLabel.Text = ""

            ' An already checked domain stays checked and is passed through HandleNodeCheck so the
            ' newly filled servers get the same child, parent and count handling; _isLoadingHosts
            ' is cleared so that call is not skipped.
            If objNode.Checked Then
                If objNode.Checked Or (Not objNode.Checked) Then
                    _isLoadingHosts = False
                    objNode.Checked = True
                    HandleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(objNode, Windows.Forms.MouseButtons.None, 0, 0, 0))

                End If

            End If
        End If

    End Sub

#Region "Treeview - Methods"

    Private Sub OnTreeKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown

        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000


        ' The key code decides whether this key press is ignored. The result also serves as the
        ' gate that HandleNodeCheck checks.
        _isLoadingHosts = IgnoreKeyboardInputForNodeSelection(KeyCode)


        If _isLoadingHosts = False Then

            KeyCode = 0
            ' The selected node's Checked is flipped so that HandleNodeCheck handles the new
            ' state. It is then flipped back, which leaves Checked as it was before the key press.
            tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked = True, False, True)
            HandleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
            tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked = True, False, True)
        End If

    End Sub

    Private Sub OnTreeMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwEnterprise.MouseDown

        ' MouseButtons.Right is &H200000, which divided by &H100000 gives 2, so a right click sets
        ' _isLoadingHosts and the NodeMouseClick that follows is ignored. Left is &H100000, which
        ' gives 1 and clears the gate.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)

        _isLoadingHosts = (Button = 2)

    End Sub

    ''' <summary>
    ''' Handles mouse clicks, and also calls from code that pass a built event. It keeps
    ''' _checkedNodeCount in step with the tree. When domain selection is allowed, it pushes the
    ''' state down to child nodes and up to the parent.
    ''' </summary>
    Private Sub HandleNodeCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        ' Any runtime error moves on to the next statement instead of leaving the handler.
        On Error Resume Next

        Dim ChildCounter As Short

        With eventArgs.Node

            If _isLoadingHosts Then Exit Sub

            tvwEnterprise.SelectedNode = eventArgs.Node

            ' Nodes not keyed 'unchecked' or 'checked' skip the child and parent logic. A
            ' 'greencomputer' node sets the count to 1, and any other key lowers it by one.
            If .ImageKey <> "unchecked" And .ImageKey <> "checked" Then
                If .ImageKey = "greencomputer" Then
                    _checkedNodeCount = 1
                Else
                    _checkedNodeCount = _checkedNodeCount - 1
                End If
                Exit Sub
            End If

            ' A leaf adds or removes exactly one from the count, according to its new Checked
            ' state.
            If .GetNodeCount(False) = 0 Then

                If gobjReportInfo.AllowDomainSelection Then

                    DomainTreeHelpers.SetParentNode((eventArgs.Node))
                End If

                If (.Checked) Then
                    _checkedNodeCount = _checkedNodeCount + 1
                Else
                    _checkedNodeCount = _checkedNodeCount - 1
                End If

            Else

                If gobjReportInfo.AllowDomainSelection Then
                    ' For a node with children, the count moves by the number SetChildNodes
                    ' returns; for example, a return of 4 on a checked domain raises the count by
                    ' 4. If domain selection is off, ChildCounter stays 0 and the count is
                    ' unchanged.
                    ChildCounter = DomainTreeHelpers.SetChildNodes((eventArgs.Node), eventArgs.Node.Checked)

                    ' A root node has no parent to update.
                    If Not eventArgs.Node.Parent Is Nothing Then
                        DomainTreeHelpers.SetParentNode((eventArgs.Node))
                    End If

                End If

                If .Checked = True Then
                    _checkedNodeCount = _checkedNodeCount + ChildCounter
                Else
                    _checkedNodeCount = _checkedNodeCount - ChildCounter
                End If
            End If

        End With

    End Sub
#End Region


#Region "Treeview - Privates"

    ''' <summary>
    ''' Searches only the top-level nodes, starting at the first root, for an exact text match, and
    ''' acts on the first match. The tree must have at least one root node. With the flag False the
    ''' node is only expanded, which can fill its servers through OnDomainNodeExpand; with True it
    ''' is checked and counted.
    ''' </summary>
    Private Sub CheckNodeByName(ByRef mstrScheduledSource As String, _
                    Optional ByRef mblnIgnoreScheduledDocument As Boolean = False)

        Dim blnLoopIsContinue As Boolean
        Dim achildFirstNode As System.Windows.Forms.TreeNode

        achildFirstNode = tvwEnterprise.Nodes.Item(0)
        blnLoopIsContinue = True

        Do While (blnLoopIsContinue) And (Not achildFirstNode Is Nothing)

            If achildFirstNode.Text = mstrScheduledSource Then

                If Not mblnIgnoreScheduledDocument Then

                    achildFirstNode.Expand()

                Else

                    ' Clearing and then setting Checked ensures the node ends checked, whatever
                    ' its earlier state, before the count is updated.
                    achildFirstNode.Checked = False
                    achildFirstNode.Checked = True
                    HandleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(achildFirstNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If

                blnLoopIsContinue = False

            End If

            achildFirstNode = achildFirstNode.NextNode

        Loop

    End Sub

    ''' <summary>
    ''' Uses the same search as CheckNodeByName, but with the flag False the node is expanded and
    ''' then checked. Because Checked is set after Expand, the expand handler sees the node as
    ''' unchecked and skips its re-check step.
    ''' </summary>
    Private Sub ExpandAndCheckNodeByName(ByRef mstrScheduledSource As String, _
                    Optional ByRef mblnIgnoreScheduledDocument As Boolean = False)

        Dim blnLoopIsContinue As Boolean
        Dim achildFirstNode As System.Windows.Forms.TreeNode

        achildFirstNode = tvwEnterprise.Nodes.Item(0)
        blnLoopIsContinue = True

        Do While (blnLoopIsContinue) And (Not achildFirstNode Is Nothing)

            If achildFirstNode.Text = mstrScheduledSource Then

                If Not mblnIgnoreScheduledDocument Then

                    achildFirstNode.Expand()
                    achildFirstNode.Checked = True

                Else

                    achildFirstNode.Checked = False
                    achildFirstNode.Checked = True
                    HandleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(achildFirstNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If

                blnLoopIsContinue = False

            End If

            achildFirstNode = achildFirstNode.NextNode

        Loop

    End Sub

    ''Setting the Schedule information into the Treview

    Private Sub LoadScheduledHosts(ByRef objTreeView As Object, ByVal strScheduleTab As String, _
                    ByVal blnDomainSchedule As Boolean)

        ' Applies one saved schedule, named by strScheduleTab, to the tree. Errors do not stop the
        ' routine because each failing statement is skipped, and the host lookup below depends on
        ' this when a node is not found.
        On Error Resume Next

        Dim blnScheduleSourceStatus As Boolean
        Dim intScanOption As Short
        Dim objConnection As Object = Nothing
        Dim objSchedRecordSet As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim blnScheduleDestinationStatus As Boolean, blnOpenRecordsetStatus As Boolean
        Dim objNode As System.Windows.Forms.TreeNode = Nothing

        blnScheduleSourceStatus = False
        blnScheduleDestinationStatus = False
        blnOpenRecordsetStatus = False

        Dim strName As String
        Dim strQuery As String

        Dim strTablePrefix As String = String.Empty

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Tree redraw is suspended for the whole routine. Since errors never cause an early exit,
        ' LockWindowUpdate(0) and the default cursor at the end always restore it.
        LockWindowUpdate(Me.Handle.ToInt32)

        ' An MDB back end opens an ADODB connection directly. Any other back end uses
        ' OpenDBConnectionEx and needs the resource table prefix on every table name.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnection = VB.CreateObject("ADODB.Connection")
            blnScheduleSourceStatus = OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        Else
            blnScheduleSourceStatus = OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If


        If blnScheduleSourceStatus Then

            strQuery = "Select * from [" & strTablePrefix & "tblSchedules]" & " where [STab] = " & Quotes(strScheduleTab)


            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objSchedRecordSet = VB.CreateObject("ADODB.Recordset")
                blnScheduleDestinationStatus = OpenRecordSet(objSchedRecordSet, strQuery, objConnection, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)
            Else
                blnScheduleDestinationStatus = OpenRecordsetEx(objConnection, objSchedRecordSet, strQuery)
            End If

            If blnScheduleDestinationStatus Then

                ' Clears the gate so that the HandleNodeCheck calls made during the load are not
                ' skipped.
                _isLoadingHosts = False

                If Not objSchedRecordSet.EOF Then

                    If blnDomainSchedule Then 'Schedule Information About Domain

                        Do While Not objSchedRecordSet.EOF

                            ' A scan option of 0 means the whole domain was scheduled, so the
                            ' domain node itself is checked. Any other value replays the
                            ' individual hosts stored for that domain.
                            intScanOption = GetDomainScanOption(objSchedRecordSet("Src Name").Value, strScheduleTab, "", True)

                            Select Case intScanOption
                                Case 0

                                    CheckNodeByName(objSchedRecordSet("Src Name").Value, True)

                                Case Else

                                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                        objRecordSet = VB.CreateObject("ADODB.Recordset")
                                        blnOpenRecordsetStatus = OpenRecordSet(objRecordSet, "Select [Domain Name], [Host Name] from tblDomainSummaryHostsList where [Domain Name] = " & _
                                                        Quotes(objSchedRecordSet("Src Name").Value), objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                                    Else
                                        blnOpenRecordsetStatus = OpenRecordsetEx(objConnection, objRecordSet, "Select [Domain Name], [Host Name] from [" & strTablePrefix & "tblDomainSummaryHostsList]" & _
                                                 " where [Domain Name] = " & Quotes(objSchedRecordSet("Src Name").Value))
                                    End If

                                    If blnOpenRecordsetStatus Then
                                        Do While Not objRecordSet.EOF

                                            'Find Scan Target
                                            strName = "D" & objRecordSet("Domain Name").Value & "\" 'HostPrefix 
                                            strName = strName & objRecordSet("Host Name").Value

                                            objNode = Nothing
                                            ' When Find returns an empty array, indexing it raises
                                            ' an error that is skipped. objNode then stays
                                            ' Nothing, and the domain is expanded instead, which
                                            ' can add its host nodes.
                                            objNode = objTreeView.Nodes.Find(strName, True)(0)
                                            If objNode IsNot Nothing Then
                                                objNode.Checked = False
                                            Else
                                                CheckNodeByName(objRecordSet("Domain Name").Value, False)
                                            End If

                                            ' Inverts the found node's state, so a node cleared
                                            ' above ends checked. HandleNodeCheck then updates the
                                            ' count and the related nodes.
                                            tvwEnterprise.Nodes.Find(strName, True)(0).Checked = (IIf(tvwEnterprise.Nodes.Find(strName, True)(0).Checked = False, True, False))

                                            HandleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(strName, True)(0), Windows.Forms.MouseButtons.None, 0, 0, 0))

                                            objRecordSet.MoveNext()
                                        Loop

                                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                            CloseRecordset(objRecordSet, True)
                                        Else
                                            CloseRecordsetEx(objRecordSet)
                                        End If
                                    End If

                            End Select

                            objSchedRecordSet.MoveNext()

                        Loop

                    Else               'Schedule Information About Servers.
                        Do While Not objSchedRecordSet.EOF

                            ' Server schedules store server names, which are matched against the
                            ' root nodes and checked directly.
                            CheckNodeByName(objSchedRecordSet("Src Name").Value, True)
                            objSchedRecordSet.MoveNext()
                        Loop

                    End If

                End If

                ' The schedule recordset is closed only if it was opened, and the connection only
                ' if it was opened.
                CloseRecordset(objSchedRecordSet, True)

            End If

            CloseConnection(objConnection)

        End If


        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub


#End Region


End Class
End Namespace
