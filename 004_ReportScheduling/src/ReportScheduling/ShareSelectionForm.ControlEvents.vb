' Lays out the share-selection dialog and turns the checks in the enterprise treeview into the
' list of selected items. PopulateSelectedTree walks the sibling nodes under a parent and, through
' AddCheckedHostNodes, their host children, filling tvwSelected. For domain reports on the mode
' page, checked domains and checked hosts also set per-report scan options through
' ApplyDomainScanOptions. Host selections are written to the host-list table by
' ReplaceDomainHostList, which replaces that domain's rows. All of this reads the shared
' gobjReportInfo, and two form fields record whether a domain or a host was picked.
#Region "Imports"

Imports Microsoft.VisualBasic.Compatibility
#End Region

Namespace ReportScheduling
Partial Friend Class ShareSelectionForm
    Inherits System.Windows.Forms.Form

#Region "DECLARATIONS"

#End Region

#Region "Form Controls' Events"

    ''arranges the Form's treeview and scan option controls for the current report and step
    Private Sub ApplyLayoutForReport(ByVal pblnFlag1 As Boolean, ByVal pblnFlag2 As Boolean, ByVal pblnAdjustLayout As Boolean)
        ' Only step 2 of the four listed reports, outside operation mode, gets the compact layout.
        ' The scan controls are hidden, addstrip moves up into their place, and the enterprise
        ' tree fills the space down to FraSeparator and across to the right edge, keeping 100-twip
        ' margins.
        If pblnAdjustLayout Then
            If Not gobjReportInfo.OperationMode Then
                If gobjReportInfo.ReportID = "Report222" Or gobjReportInfo.ReportID = "Report223" Or gobjReportInfo.ReportID = "Report224" Or gobjReportInfo.ReportID = "Report225" Then
                    If gobjReportInfo.Currentstep = 2 Then
                        optScanOption0.Visible = False
                        optScanOption1.Visible = False
                        cboScanProfiles.Visible = False
                        cmdNewProfile.Visible = False
                        cmdEditProfile.Visible = False
                        tvwEnterprise.Left = CInt(VB6.TwipsToPixelsX(100))
                        addstrip.Top = optScanOption0.Top
                        tvwEnterprise.Top = addstrip.Bottom
                        tvwEnterprise.Height = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraSeparator.Top) - (VB6.PixelsToTwipsY(tvwEnterprise.Top) + 100)))
                        tvwEnterprise.Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - (VB6.PixelsToTwipsX(tvwEnterprise.Left) + 100)))
                    End If
                End If
            End If
        End If
        ' This runs whether or not the layout is adjusted, so search reports never show Apply To.
        If gobjReportInfo.IsSearchReport Then cmdApplyTo.Visible = False
    End Sub

    Private Sub OnRefreshRequested(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScanProfiles.SelectedIndexChanged
        ' Changing the profile only refreshes the scan buttons; no selection state changes here.
        UpdateScanButtons()
    End Sub

    ''handles Apply To button Click Event
    Private Sub OnOpenApplyToDialog(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyTo.Click
        ' The dialog gets this form's apply-to tree and the report's source tree before it is
        ' shown modally, so it works on the same TreeView objects.
        My.Forms.SelectReportsForm.gApplyToReportsTree = tvwApplyToReports
        My.Forms.SelectReportsForm.gSourceTree = gobjReportInfo.ReportsTreeview
        My.Forms.SelectReportsForm.ShowDialog()
    End Sub

    ''handles Cancel Button Click Event.
    Private Sub OnCancelClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Setting DialogResult before Close lets the caller tell a cancel apart from an accepted
        ' selection.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub PopulateSelectedTree(ByRef pobjParentNode As System.Object, ByRef pblnIsModePage As Boolean)
        ''the procedure updates SELECTED TREEVIEW by clearing the objects
        ''and again adding the selected objects from ENTERPRISE TREEVIEW.
        tvwSelected.Nodes.Clear()
        Dim lobjComputersNode As TreeNode
        ' The parent must have at least one child, or Nodes(0) throws. The loop then follows
        ' NextNode through every sibling of that first child.
        lobjComputersNode = pobjParentNode.Nodes(0)
        If gobjReportInfo.IsDomainReport Then
            While Not lobjComputersNode Is Nothing
                If pblnIsModePage Then
                    If lobjComputersNode.Checked Then
                        ' A checked domain on the mode page counts as a whole-domain pick, so it
                        ' is given scan mode 0. An unchecked domain falls through to its
                        ' individually checked hosts.
                        _domainTrustWarningShown = True
                        tvwSelected.Nodes.Add(lobjComputersNode.Name, lobjComputersNode.Text)
                        ApplyDomainScanOptions(tvwApplyToReports, (lobjComputersNode.Text), 0)
                    Else
                        AddCheckedHostNodes(lobjComputersNode, pblnIsModePage)
                    End If
                Else
                    If lobjComputersNode.Checked Then tvwSelected.Nodes.Add(lobjComputersNode.Name, lobjComputersNode.Text)
                End If
                lobjComputersNode = lobjComputersNode.NextNode
            End While
        Else
            ' A value of -1 means no limit on how many servers can be picked. Any other value
            ' takes only the tree's current selection, which must not be Nothing.
            If gobjReportInfo.MaximumServerSelection = -1 Then
                While Not lobjComputersNode Is Nothing
                    If lobjComputersNode.Checked Then
                        If lobjComputersNode.GetNodeCount(False) > 0 Then
                            ' A first child keyed "torch" marks a node whose computers are not
                            ' loaded yet. It is filled and its children take the parent's check
                            ' state, so the host scan below sees real nodes.
                            If lobjComputersNode.FirstNode.ImageKey = "torch" Then
                                DomainTreeHelpers.FillTreeWithComputersEX(tvwEnterprise, lobjComputersNode, False, "unchecked", "", True)
                                DomainTreeHelpers.SetChildNodes(lobjComputersNode, lobjComputersNode.Checked)
                            End If
                        End If

                        If lobjComputersNode.GetNodeCount(False) > 0 Then AddCheckedHostNodes(lobjComputersNode, pblnIsModePage)
                    Else
                        If lobjComputersNode.GetNodeCount(False) > 0 Then
                            ' An unchecked node that is still unloaded is skipped, because it has
                            ' no real hosts to check.
                            If lobjComputersNode.FirstNode.ImageKey <> "torch" Then
                                AddCheckedHostNodes(lobjComputersNode, pblnIsModePage)
                            End If
                        End If
                    End If
                    lobjComputersNode = lobjComputersNode.NextNode
                End While
            Else

                tvwSelected.Nodes.Add(tvwEnterprise.SelectedNode.Name, tvwEnterprise.SelectedNode.Text)
            End If
        End If
    End Sub

    Private Sub ApplyDomainScanOptions(ByRef peNode As Object, ByRef pstrDomainName As String, ByRef pintScanMode As Short)
        Dim lintChildCount As Short
        Dim lstrImagKey As String
        Dim lintCounter As Short


        ' An empty tree gives -1 here, so the loop runs zero times. The counter is a Short, which
        ' limits this to 32767 nodes.
        lintChildCount = peNode.Nodes.Count - 1
        For lintCounter = 0 To lintChildCount
            ' The node's Name, not its image key, is passed as the report key. The "Domains-Trust"
            ' entry is left out.
            lstrImagKey = peNode.Nodes(lintCounter).Name
            If lstrImagKey <> "Domains-Trust" Then
                DomainTreeHelpers.SetDomainScanOption(pstrDomainName, pintScanMode, lstrImagKey, "", True)
            End If
        Next lintCounter
    End Sub

    Private Sub AddCheckedHostNodes(ByRef pobjComputerNode As TreeNode, ByRef pblnIsModePage As Boolean)
        Dim lblnDomainAdded As Boolean
        Dim lobjHostNode As TreeNode
        Dim lcolHosts As New Collection
        ' Hosts sit under the first child of the computer or domain node, so the walk starts at
        ' that grandchild and follows its siblings.
        lobjHostNode = pobjComputerNode.Nodes(0).FirstNode
        lblnDomainAdded = False
        While Not lobjHostNode Is Nothing
            If lobjHostNode.Checked Then
                _hasSelectedHostNode = True
                If gobjReportInfo.IsDomainReport And pblnIsModePage Then
                    ' For domain reports on the mode page only the first checked host is listed,
                    ' standing in for the domain. Otherwise each checked host gets its own entry.
                    If Not lblnDomainAdded Then
                        tvwSelected.Nodes.Add(lobjHostNode.Name, lobjHostNode.Text)
                        lblnDomainAdded = True
                    End If
                Else
                    tvwSelected.Nodes.Add(lobjHostNode.Name, lobjHostNode.Text)
                End If
                ' This keeps the text after the first backslash, so "DOM\PC1" gives "PC1". A name
                ' with no backslash is kept whole, because InStr returns 0 and Mid starts at 1.
                lcolHosts.Add(Mid(lobjHostNode.Name, InStr(lobjHostNode.Name, "\") + 1))
            End If
            lobjHostNode = lobjHostNode.NextNode
        End While
        If pblnIsModePage And gobjReportInfo.IsDomainReport Then
            If lcolHosts.Count > 0 Then
                ' The domain's stored host list is replaced first, then every apply-to report is
                ' switched to scan mode 1, meaning specific hosts.
                ReplaceDomainHostList((pobjComputerNode.Text), lcolHosts)
                ApplyDomainScanOptions(tvwApplyToReports, (pobjComputerNode.Text), 1)
            End If
        End If
    End Sub

    Private Sub ReplaceDomainHostList(ByRef pstrDomainName As String, ByRef pcolHosts As Collection)
        Dim lblnConnected As Boolean
        Dim lobjConnection As Object = Nothing
        Dim lobjRecordset As Object = Nothing
        lblnConnected = False
        Dim lblnRecordsetOpened As Boolean = False
        Dim lstrTablePrefix As String = String.Empty
        ' The connection and the table prefix depend on the back end. Only SQL uses a prefix, and
        ' an unrecognised back end leaves lblnConnected False, so nothing is written.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            lobjConnection = CreateObject("ADODB.Connection")
            lblnConnected = mGlob.OpenConnection(lobjConnection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            If lblnConnected Then
                lobjRecordset = CreateObject("ADODB.Recordset")
                ' The condition "1=2" opens the table with no rows, giving an empty recordset that
                ' is used only to append.
                lblnRecordsetOpened = mGlob.OpenRecordSet(lobjRecordset, "Select * from tblDomainSummaryHostsList where 1=2", lobjConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
            End If
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            lblnConnected = mGlob.OpenDBConnectionEx(lobjConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            lstrTablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            If lblnConnected Then lblnRecordsetOpened = mGlob.OpenRecordsetEx(lobjConnection, lobjRecordset, "Select * from [" & lstrTablePrefix & "tblDomainSummaryHostsList] where 1=2")
        End If
        If lblnConnected Then
            Dim lstrDomainValue As String = If(pstrDomainName, "")
            Dim lobjCommand As Object = CreateObject("ADODB.Command")
            lobjCommand.ActiveConnection = lobjConnection
            ' The domain is passed as an ADO input parameter (202 is adVarWChar, 1 is
            ' adParamInput), and a Nothing name is sent as "".
            lobjCommand.CommandText = "Delete from [" & lstrTablePrefix & "tblDomainSummaryHostsList] where [Domain Name] = ?"
            lobjCommand.Parameters.Append(lobjCommand.CreateParameter("DomainName", 202, 1, Math.Max(1, Len(lstrDomainValue)), lstrDomainValue))
            lobjCommand.Execute(, , mGlob.adExecuteNoRecords)
            If lblnRecordsetOpened Then
                ' The collection is 1-based. Removing item 1 after each insert drains it, so the
                ' caller's collection is empty afterwards.
                While pcolHosts.Count <> 0
                    lobjRecordset.AddNew()
                    lobjRecordset("Domain Name") = pstrDomainName
                    lobjRecordset("Host Name") = pcolHosts(1)
                    lobjRecordset.Update()
                    pcolHosts.Remove(1)
                End While
                ' The recordset and the connection are closed with the helper that matches the
                ' back end that opened them.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(lobjRecordset, True)
                Else
                    mGlob.CloseRecordsetEx(lobjRecordset)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(lobjConnection)
            Else
                mGlob.CloseDBConnectionEx(lobjConnection)
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
