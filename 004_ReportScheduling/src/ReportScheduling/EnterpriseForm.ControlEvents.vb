' Handles the enterprise form's control events and turns its tree selections into scheduling data.
' Profile buttons and combo changes open the scan profile dialog or refresh button states. Layout
' helpers hide the profile controls and stretch the tree when they are not needed.
' PopulateSelectedNodes clears and refills tvwSelected by walking each root node of the given
' tree. For checked children it calls AddCheckedChildNodes, which can write the domain's host
' names through SaveDomainHosts and then set scan options through AddDomainNodesToTree, raising
' the _domainNodeSelected and _anySelected flags along the way.
#Region "Imports Section"

Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSManagerCommon

#End Region

Namespace ReportScheduling
Partial Friend Class EnterpriseForm
    Inherits System.Windows.Forms.Form

#Region "Variable declaration"

#Region "Private Variables"
#End Region

#End Region

#Region "Handles Calling From controls Section"

    ''' <summary>
    ''' Opens the scan profile dialog in create-new mode, seeded with the selected profile's name
    ''' when there is one, or an empty name otherwise.
    ''' </summary>
    Private Sub ShowScanProfileDialog(ByVal eventSender As System.Object, _
                                    ByVal eventArgs As System.EventArgs) Handles cmdNewProfile.Click
        Dim strProfilePath  As String
        Dim strProfileName  As String = ""
        strProfilePath = ""

        ' The checks are nested so GetItemData is only called with a valid index, and an item
        ' whose data is -1 still leaves the name empty.
        If cboScanProfiles.Items.Count > 0 Then
            If Not (cboScanProfiles.SelectedIndex < 0) Then
                If Not (GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1) Then
                    strProfileName = (GetItemString(cboScanProfiles, _
                                      cboScanProfiles.SelectedIndex))
                End If
            End If
        End If
        DomainTreeHelpers.InvokeScanProfileDialog(cboScanProfiles, strProfileName, _
                                NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionCreateNew, _
                                strProfilePath, 1)
    End Sub

    Private Sub LayoutEnterpriseOnly(ByVal byval_blnShowProfile As Boolean, _
                                                ByVal byval_blnIsEnterPrise As Boolean)
        ' Only the non-enterprise case changes the layout, by hiding every profile control and
        ' giving the tree their space.
        If byval_blnIsEnterPrise = False Then
            optScanOption0.Visible = False
            optScanOption1.Visible = False
            cboScanProfiles.Visible = False
            cmdNewProfile.Visible = False
            cmdEditProfile.Visible = False
            ' Margins are worked in twips and converted back to pixels. If FraSeparator.Top is
            ' 3000 twips and the tree top is 300 twips, the height becomes 3000 - (300 + 100) =
            ' 2600 twips, leaving a 100-twip gap above the separator.
            tvwEnterprise.Left = TwipsToPixelsX(100)
            tvwEnterprise.Top = optScanOption0.Top
            tvwEnterprise.Height = TwipsToPixelsY(PixelsToTwipsY(FraSeparator.Top) - (PixelsToTwipsY(tvwEnterprise.Top) + 100))
            tvwEnterprise.Width = TwipsToPixelsX(PixelsToTwipsX(Me.ClientRectangle.Width) - (PixelsToTwipsX(tvwEnterprise.Left) + 100))
        End If
    End Sub

    Private Sub ConfigureScanOptions(ByVal byval_blnShowProfile As Boolean, _
                                ByVal byval_blnShowEnterPrise As Boolean, _
                                    ByVal byval_blnShowSelect As Boolean)
        '// Adjust the controls to beautify the additional information
        '// repaint the control on the status of the user request
        If byval_blnShowSelect Then
            ' The profile controls are hidden only when selection is shown, OperationMode is
            ' false, the report ID is one of the four listed, and the current step is 2.
            If Not gobjReportInfo.OperationMode Then
                If gobjReportInfo.ReportID = "Report222" Or _
                    gobjReportInfo.ReportID = "Report223" Or _
                    gobjReportInfo.ReportID = "Report224" Or _
                    gobjReportInfo.ReportID = "Report225" Then

                    If gobjReportInfo.Currentstep = 2 Then
                        optScanOption0.Visible = False
                        optScanOption1.Visible = False
                        cboScanProfiles.Visible = False
                        cmdNewProfile.Visible = False
                        cmdEditProfile.Visible = False
                        tvwEnterprise.Left = TwipsToPixelsX(100)
                        ' addstrip takes the row freed by the hidden option buttons, so the tree
                        ' starts at its Bottom rather than at optScanOption0.Top as in
                        ' LayoutEnterpriseOnly.
                        addstrip.Top = optScanOption0.Top
                        tvwEnterprise.Top = addstrip.Bottom
                        tvwEnterprise.Height = TwipsToPixelsY(PixelsToTwipsY(FraSeparator.Top) - (PixelsToTwipsY(tvwEnterprise.Top) + 100))
                        tvwEnterprise.Width = TwipsToPixelsX(PixelsToTwipsX(Me.ClientRectangle.Width) - (PixelsToTwipsX(tvwEnterprise.Left) + 100))
                    End If
                End If
            End If
        End If

        '// Handle for Audit Search
        If gobjReportInfo.IsSearchReport Then
            ' Search reports hide Apply To whatever the other flags are.
            cmdApplyTo.Visible = False
        End If
    End Sub

    Private Sub HandleReloadRequest(ByVal eventSender As System.Object, _
                                                ByVal eventArgs As System.EventArgs) _
                                                Handles cboScanProfiles.SelectedIndexChanged
        ' Any change of the selected profile re-evaluates the button states.
        UpdateButtonStates()
    End Sub

    Private Sub OpenApplyToDialog(ByVal eventSender As System.Object, _
                                ByVal eventArgs As System.EventArgs) Handles cmdApplyTo.Click
        ' Both trees must be assigned to SelectReportsForm before ShowDialog, because that form
        ' works on the references it receives here.
        My.Forms.SelectReportsForm.gApplyToReportsTree = tvwApplyToReports
        My.Forms.SelectReportsForm.gSourceTree = gobjReportInfo.ReportsTreeview
        My.Forms.SelectReportsForm.ShowDialog()
    End Sub

    Private Sub OnCancelClicked(ByVal eventSender As System.Object, _
                                ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    '// Populates the apply to field with corresponding values both for Local and AD reports
    Private Sub PopulateSelectedNodes(ByRef o_trvSelReport As Object, _
                                    ByRef bln_EnterPrise As Boolean)
        Dim tvwNode As TreeNode

        ' Clearing first keeps repeated calls from stacking duplicate entries in tvwSelected.
        tvwSelected.Nodes.Clear()

        tvwNode = o_trvSelReport.Nodes(0)

        '// Add Computers for Enterprise Reports
        '// Domains are added for Domain reports.
        If gobjReportInfo.IsDomainReport Then
            ' For domain reports in enterprise mode, a checked root is added as a whole and its
            ' scan option is set with apply value 0. An unchecked root is searched for checked
            ' children instead, which may save hosts and use apply value 1. Outside enterprise
            ' mode, only checked roots are added.
            Do While Not (tvwNode Is Nothing)
                If bln_EnterPrise = True Then
                    If tvwNode.Checked = True Then
                        _domainNodeSelected = True
                        tvwSelected.Nodes.Add(tvwNode.Name, tvwNode.Text)
                        AddDomainNodesToTree(tvwApplyToReports, (tvwNode.Text), 0)
                    Else
                        AddCheckedChildNodes(tvwNode, bln_EnterPrise)
                    End If
                Else
                    If tvwNode.Checked = True Then
                        tvwSelected.Nodes.Add(tvwNode.Name, tvwNode.Text)
                    End If
                End If
                tvwNode = tvwNode.NextNode
            Loop
        Else
            ' When MaximumServerSelection is -1, every root is walked. Otherwise only
            ' tvwEnterprise.SelectedNode is added, so a node must be selected.
            If gobjReportInfo.MaximumServerSelection = -1 Then
                Do While Not (tvwNode Is Nothing)
                    If tvwNode.Checked Then
                        If (tvwNode.GetNodeCount(False) > 0) Then
                            ' When the first child carries the "torch" image key, the node is
                            ' filled with computers first and its children take the parent's
                            ' checked state, so AddCheckedChildNodes then finds them checked.
                            If (tvwNode.FirstNode.ImageKey = "torch") Then
                                DomainTreeHelpers.FillTreeWithComputersForEnterPrise(tvwEnterprise, tvwNode, False, "unchecked", "", True)
                                DomainTreeHelpers.SetChildNodes(tvwNode, tvwNode.Checked)
                            End If
                        End If
                        AddCheckedChildNodes(tvwNode, bln_EnterPrise)
                    Else
                        ' An unchecked root is searched only when its first child is not the
                        ' "torch" node, so a node that has not been filled adds nothing.
                        If (tvwNode.GetNodeCount(False) > 0) Then
                            If (Not (tvwNode.FirstNode.ImageKey = "torch")) Then
                                AddCheckedChildNodes(tvwNode, bln_EnterPrise)
                            End If
                        End If
                    End If
                    tvwNode = tvwNode.NextNode
                Loop
            Else
                tvwSelected.Nodes.Add(tvwEnterprise.SelectedNode.Name, tvwEnterprise.SelectedNode.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calls SetDomainScanOption once for each root node of the tree except "Domains-Trust".
    ''' Despite its name, bytValue carries the domain text.
    ''' </summary>
    Private Sub AddDomainNodesToTree(ByRef o_trvSrcReportsTree As Object, _
                                    ByRef bytValue As String, _
                                        ByRef bytApplyToValue As Short)
        Dim intIndex As Short
        Dim strDomainName As String

        ' intIndex is a Short, so the node count must stay within Short range.
        For intIndex = 0 To o_trvSrcReportsTree.Nodes.Count - 1
            strDomainName = o_trvSrcReportsTree.Nodes(intIndex).Name
            If strDomainName <> "Domains-Trust" Then
                DomainTreeHelpers.SetDomainScanOption(bytValue, bytApplyToValue, strDomainName, "", True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects the checked children of one node. For domain reports in enterprise mode, only the
    ''' first checked child is added to tvwSelected, guarded by blnIsDomain, but every checked child
    ''' still goes into the host collection.
    ''' </summary>
    Private Sub AddCheckedChildNodes(ByRef o_trvNode As TreeNode, _
                                    ByRef bln_EnterPrise As Boolean)
        Dim trvChildNode As TreeNode
        Dim objCollection As New Collection
        Dim blnIsDomain As Boolean

        trvChildNode = o_trvNode.FirstNode
        blnIsDomain = False
        Do While Not (trvChildNode Is Nothing)
            If trvChildNode.Checked = True Then
                ' Set as soon as any child is checked, and never reset here.
                _anySelected = True
                If gobjReportInfo.IsDomainReport And bln_EnterPrise Then
                    If Not blnIsDomain Then
                        If (bln_EnterPrise = True) Then
                            tvwSelected.Nodes.Add(trvChildNode.Name, trvChildNode.Text)
                            blnIsDomain = True
                        End If
                    End If
                Else
                    tvwSelected.Nodes.Add(trvChildNode.Name, trvChildNode.Text)
                End If
                ' Keeps the text after the first backslash, so "CORP\HOST1" gives "HOST1". A name
                ' without a backslash gives InStr 0 and Mid from 1, which keeps the whole name.
                objCollection.Add(Mid(trvChildNode.Name, InStr(trvChildNode.Name, "\") + 1))
            End If
            trvChildNode = trvChildNode.NextNode
        Loop
        ' Hosts are saved, and the scan option is set with 1, only when at least one child was
        ' checked.
        If bln_EnterPrise And gobjReportInfo.IsDomainReport Then
            If objCollection.Count > 0 Then
                SaveDomainHosts((o_trvNode.Text), objCollection)
                AddDomainNodesToTree(tvwApplyToReports, (o_trvNode.Text), 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces the stored host list of one domain in tblDomainSummaryHostsList. The connection and
    ''' recordset are opened with the MDB or SQL helpers that match the back end. The domain's old
    ''' rows are deleted and one row per host is added. If the back end is neither MDB nor SQL, no
    ''' connection opens and nothing is written.
    ''' </summary>
    Private Sub SaveDomainHosts(ByRef byval_strDomainName As String, _
                                ByRef byvar_objHostsList As Collection)
        Dim objJetConDBase As Object = Nothing
        Dim objDBRecordset As Object = Nothing
        Dim blnIsDBConnectOpen As Boolean
        Dim blnIsTablePopulated As Boolean
        ' Stays empty for MDB, so the bracketed Delete names the plain table. For SQL it holds the
        ' prefix returned by GetTableResName.
        Dim strDatabaseObject As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objJetConDBase = CreateObject("ADODB.Connection")
            blnIsDBConnectOpen = mGlob.OpenConnection(objJetConDBase, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            If blnIsDBConnectOpen Then
                objDBRecordset = CreateObject("ADODB.Recordset")
                ' The "where 1=2" filter opens an empty recordset that still has the table's
                ' columns, ready for AddNew without reading any rows.
                blnIsTablePopulated = mGlob.OpenRecordSet(objDBRecordset, "Select * from tblDomainSummaryHostsList where 1=2", objJetConDBase, _
                                                    DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnIsDBConnectOpen = mGlob.OpenDBConnectionEx(objJetConDBase, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strDatabaseObject = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            If blnIsDBConnectOpen Then
                blnIsTablePopulated = mGlob.OpenRecordsetEx(objJetConDBase, objDBRecordset, "Select * from [" & _
                                                      strDatabaseObject & "tblDomainSummaryHostsList] " & _
                                                      "where 1=2")
            End If
        End If
        If blnIsDBConnectOpen Then
            ' The delete runs even when the recordset failed to open, so the domain's old rows are
            ' removed before any insert.
            objJetConDBase.Execute("Delete from [" & strDatabaseObject & "tblDomainSummaryHostsList] where [Domain Name] = " & mGlob.Quotes(byval_strDomainName), , mGlob.adExecuteNoRecords)

            If blnIsTablePopulated Then
                ' Collection indexes start at 1. Removing item 1 on each pass writes every host
                ' once and leaves the caller's collection empty.
                Do While byvar_objHostsList.Count <> 0
                    objDBRecordset.AddNew()
                    objDBRecordset("Domain Name") = byval_strDomainName
                    objDBRecordset("Host Name") = byvar_objHostsList(1)
                    objDBRecordset.Update()
                    byvar_objHostsList.Remove(1)
                Loop
                ' Each object is closed with the helper that matches the back end that opened it.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objDBRecordset, True)
                Else
                    mGlob.CloseRecordsetEx(objDBRecordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objJetConDBase)
            Else
                mGlob.CloseDBConnectionEx(objJetConDBase)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like SaveDomainHosts but writes an empty Host Name on each row. A list of three
    ''' entries gives three rows for the domain, and RemoveAt(0) leaves the caller's list empty.
    ''' </summary>
    Private Sub SaveDomainWithoutHosts(ByRef byval_strDomainName As String, _
                                                 ByRef byvar_objHostsList As List(Of String))
        Dim objJetConDBase As Object = Nothing
        Dim objDBRecordset As Object = Nothing
        Dim blnIsDBConnectOpen As Boolean
        Dim blnIsTablePopulated As Boolean
        Dim strDatabaseObject As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objJetConDBase = CreateObject("ADODB.Connection")
            blnIsDBConnectOpen = mGlob.OpenConnection(objJetConDBase, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            If blnIsDBConnectOpen Then
                objDBRecordset = CreateObject("ADODB.Recordset")
                blnIsTablePopulated = mGlob.OpenRecordSet(objDBRecordset, "Select * from tblDomainSummaryHostsList where 1=2", objJetConDBase, _
                                                    DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnIsDBConnectOpen = mGlob.OpenDBConnectionEx(objJetConDBase, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strDatabaseObject = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            If blnIsDBConnectOpen Then
                blnIsTablePopulated = mGlob.OpenRecordsetEx(objJetConDBase, objDBRecordset, "Select * from [" & _
                                                      strDatabaseObject & "tblDomainSummaryHostsList] " & _
                                                      "where 1=2")
            End If
        End If
        If blnIsDBConnectOpen Then
            ' Old rows for the domain are cleared first, so a repeated save does not duplicate
            ' them.
            objJetConDBase.Execute("Delete from [" & strDatabaseObject & "tblDomainSummaryHostsList] where [Domain Name] = " & mGlob.Quotes(byval_strDomainName), , mGlob.adExecuteNoRecords)

            If blnIsTablePopulated Then
                Do While byvar_objHostsList.Count <> 0
                    objDBRecordset.AddNew()
                    objDBRecordset("Domain Name") = byval_strDomainName
                    objDBRecordset("Host Name") = ""
                    objDBRecordset.Update()
                    byvar_objHostsList.RemoveAt(0)
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objDBRecordset, True)
                Else
                    mGlob.CloseRecordsetEx(objDBRecordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objJetConDBase)
            Else
                mGlob.CloseDBConnectionEx(objJetConDBase)
            End If
        End If
    End Sub
#End Region
End Class

End Namespace
