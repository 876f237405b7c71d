' Turns the checked nodes of a computer tree into the list shown in tvwSelected, and drives the
' dialog's scan-profile buttons and layout. FillSelectedNodes walks the top-level nodes. For
' domain reports with a profile applied, a checked domain is listed whole and gets scan option 0
' through SetDomainScanOptions. An unchecked domain is passed to AddCheckedHosts, which gathers
' its checked hosts, stores them through SaveDomainHosts and sets option 1. The _hasSelectedDomain
' and _hasSelectedHost flags record what was found, and UpdateButtonStates ties OK and Edit
' Profile to the scan option and the selected profile's item data.
#Region "Imports"
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
#End Region
Namespace ShareSelection
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' With applyProfile False this returns True without looking at the tree. Otherwise every
    ''' top-level node whose text is "Domains-Trust" shows its own message and makes the result
    ''' False. treeObject is late-bound, so it only needs a Nodes collection.
    ''' </summary>
    Private Function ValidateCheckedNodes(ByRef treeObject As Object, ByRef applyProfile As Boolean) As Boolean
        Dim isValid As Boolean = True
        If applyProfile = False Then Return isValid
        Dim index As Short
        Dim lastIndex As Short
        lastIndex = treeObject.Nodes.Count - 1
        For index = 0 To lastIndex
            If treeObject.Nodes(index).Text = "Domains-Trust" Then
                MsgBox(("A Scan Profile cannot be applied to " & NTFSManagerCommon.mGlob.Quotes(treeObject.Nodes(index).Text) & " report."), MsgBoxStyle.Information, "NTFS Security Manager")
                isValid = False
            End If
        Next index
        Return isValid

    End Function


    ''' <summary>
    ''' Option 0 always enables OK. Under option 1 with a selected profile, item data of -1 disables
    ''' both OK and Edit Profile, and any other value enables both. With option 1 and no selection,
    ''' the buttons keep whatever state they had.
    ''' </summary>
    Private Sub UpdateButtonStates()
        If optScanOption0.Checked Then
            cmdOK.Enabled = True
        ElseIf optScanOption1.Checked = True AndAlso cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex >= 0 Then
            If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1 Then
                cmdOK.Enabled = False
                cmdEditProfile.Enabled = False
            Else
                cmdOK.Enabled = True
                cmdEditProfile.Enabled = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' The dialog opens in edit mode only for a selected item whose data is not -1, using the
    ''' item's text as the profile name. It also gets an empty profile path, the application folder
    ''' and the error log path. Focus returns to the button only if it is still enabled and visible.
    ''' </summary>
    Private Sub EditProfileClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditProfile.Click
        Dim profilePath As String
        Dim profileName As String = ""
        profilePath = ""
        If cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex >= 0 AndAlso VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
            profileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
            ScanUtilities.InvokeScanProfileDialog(cboScanProfiles, profileName, NTFSManagerDomainScanner.ScanProfile.ScanProfileCreationDispositionEnum.spDispositionEditExisting, profilePath, mGlob.CurrentPathNew("", True), mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), 1)
        End If
        If (cmdEditProfile.Enabled And cmdEditProfile.Visible) Then
            cmdEditProfile.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Create mode always opens the dialog; a valid selected profile's name is passed along,
    ''' otherwise the name is empty.
    ''' </summary>
    Private Sub NewProfileClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNewProfile.Click
        Dim profilePath As String
        Dim profileName As String = ""
        profilePath = ""
        If cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex >= 0 AndAlso VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
            profileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
        End If
        ScanUtilities.InvokeScanProfileDialog(cboScanProfiles, profileName, NTFSManagerDomainScanner.ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew, profilePath, mGlob.CurrentPathNew("", True), mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), 1)
    End Sub


    ''' <summary>
    ''' Acts only when scan options are hidden: it hides them and moves tvwEnterprise up into the
    ''' row they used.
    ''' </summary>
    Private Sub LayoutEnterpriseTree(ByVal isDomainScan As Boolean, ByVal showScanOptions As Boolean)
        If showScanOptions = False Then
            optScanOption0.Visible = False
            optScanOption1.Visible = False
            cboScanProfiles.Visible = False
            cmdNewProfile.Visible = False
            cmdEditProfile.Visible = False
            tvwEnterprise.Left = VB6.TwipsToPixelsX(100)
            tvwEnterprise.Top = optScanOption0.Top
            ' Height runs from the tree's top down to the separator frame, less a 100-twip gap,
            ' worked in twips and converted back. For example, a separator at 4000 twips and a
            ' tree top at 500 gives 3400 twips.
            tvwEnterprise.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraSeparator.Top) - (VB6.PixelsToTwipsY(tvwEnterprise.Top) + 100))
            ' Width is the client width less the left offset and a 100-twip margin. With left at
            ' 100 and a client 6000 twips wide, the tree is 5800 twips wide, with equal margins on
            ' both sides.
            tvwEnterprise.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - (VB6.PixelsToTwipsX(tvwEnterprise.Left) + 100))
        End If
    End Sub

    Private Sub ApplyReportLayout(ByVal isDomainScan As Boolean, ByVal showScanOptions As Boolean, ByVal hideScanOptions As Boolean)

        ' All five conditions must hold: hideScanOptions set, OperationMode False, one of the four
        ' report IDs, and Currentstep 2. The tree then sits below addstrip, which takes over the
        ' option row's top.
        If hideScanOptions AndAlso gobjReportInfo.OperationMode = False AndAlso (gobjReportInfo.ReportID = "Report222" Or gobjReportInfo.ReportID = "Report223" Or gobjReportInfo.ReportID = "Report224" Or gobjReportInfo.ReportID = "Report225") AndAlso gobjReportInfo.Currentstep = 2 Then
            optScanOption0.Visible = False
            optScanOption1.Visible = False
            cboScanProfiles.Visible = False
            cmdNewProfile.Visible = False
            cmdEditProfile.Visible = False
            tvwEnterprise.Left = VB6.TwipsToPixelsX(100)
            addstrip.Top = optScanOption0.Top
            tvwEnterprise.Top = addstrip.Bottom
            tvwEnterprise.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraSeparator.Top) - (VB6.PixelsToTwipsY(tvwEnterprise.Top) + 100))
            tvwEnterprise.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - (VB6.PixelsToTwipsX(tvwEnterprise.Left) + 100))
        End If

        ' Search reports hide Apply To whether or not the options above were collapsed.
        If gobjReportInfo.IsSearchReport Then
            cmdApplyTo.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Each change of profile selection re-runs the button rules, so OK always reflects the current
    ''' item.
    ''' </summary>
    Private Sub OnScanProfileChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboScanProfiles.SelectedIndexChanged
        UpdateButtonStates()
    End Sub

    ''' <summary>
    ''' The Cancel result is set before closing so the caller sees a cancelled dialog.
    ''' </summary>
    Private Sub CancelClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' tvwSelected is rebuilt from empty on each call. The walk starts at Nodes(0) and follows
    ''' NextNode, so the tree needs at least one top-level node.
    ''' </summary>
    Private Sub FillSelectedNodes(ByRef treeObject As Object, ByRef applyProfile As Boolean)
        Dim currentNode As System.Windows.Forms.TreeNode
        tvwSelected.Nodes.Clear()
        currentNode = treeObject.Nodes(0)

        'lets check for the computers which have actually been assigned the SCAN Option
        If gobjReportInfo.IsDomainReport Then
            While Not currentNode Is Nothing
                If applyProfile = True Then
                    If currentNode.Checked = True Then
                        ' A checked domain is listed once, without its hosts.
                        _hasSelectedDomain = True
                        tvwSelected.Nodes.Add(currentNode.Name, currentNode.Text)
                        ' The field goes through an Object local because the parameter is ByRef
                        ' Object; the write-back keeps the field pointing at whatever the callee
                        ' leaves.
                        Dim applyToTree As Object = tvwApplyToReports
                        Dim domainText As String = currentNode.Text
                        SetDomainScanOptions(applyToTree, domainText, 0)
                        tvwApplyToReports = applyToTree
                    Else
                        ' An unchecked domain can still contribute its individually checked hosts.
                        AddCheckedHosts(currentNode, applyProfile)
                    End If
                Else
                    ' Without a profile, only checked domains are listed and hosts are ignored.
                    If currentNode.Checked = True Then
                        tvwSelected.Nodes.Add(currentNode.Name, currentNode.Text)
                    End If
                End If
                currentNode = currentNode.NextNode
            End While
        Else
            'here we scan each node of tvwEnterprise
            'for checked items; if a node is checked, we then look if any of its
            'child nodes are already checked; if any child node is checked 
            'then we check for all of them (checked or unchecked), then take into consideration
            'if none of the child nodes are been assigned the SCAN option

            If gobjReportInfo.MaximumServerSelection = -1 Then
                While Not currentNode Is Nothing
                    If currentNode.Checked Then
                        ' When the first child carries the "torch" key, the children are filled by
                        ' FillTreeWithComputersEX and given the parent's checked state before
                        ' hosts are collected.
                        If currentNode.GetNodeCount(False) > 0 AndAlso currentNode.FirstNode.ImageKey = "torch" Then
                            FillTreeWithComputersEX(tvwEnterprise, currentNode, False, "unchecked", "", True)
                            SetChildNodes(currentNode, currentNode.Checked)
                        End If
                        If currentNode.GetNodeCount(False) > 0 Then AddCheckedHosts(currentNode, applyProfile)
                    ElseIf currentNode.GetNodeCount(False) > 0 Then
                        ' Unchecked nodes whose first child is "torch" are skipped.
                        If currentNode.FirstNode.ImageKey <> "torch" Then AddCheckedHosts(currentNode, applyProfile)
                    End If
                    currentNode = currentNode.NextNode
                End While
            Else
                tvwSelected.Nodes.Add(tvwEnterprise.SelectedNode.Name, tvwEnterprise.SelectedNode.Text)
            End If
        End If

    End Sub


    Private Sub SetDomainScanOptions(ByRef treeObject As Object, ByRef domainName As String, ByRef scanOption As Short)
        Dim index As Short
        Dim nodeName As String
        For index = 0 To treeObject.Nodes.Count - 1
            nodeName = treeObject.Nodes(index).Name
            If nodeName <> "Domains-Trust" Then
                SetDomainScanOption(domainName, scanOption, nodeName, "", True)
            End If
        Next index
    End Sub


    ''' <summary>
    ''' Hosts are read two levels down, starting at the first child of parentNode's first child, so
    ''' parentNode must have a child. Every checked host goes into hostNames.
    ''' </summary>
    Private Sub AddCheckedHosts(ByRef parentNode As System.Windows.Forms.TreeNode, ByRef applyProfile As Boolean)
        Dim hostAdded As Boolean
        Dim hostNames As Microsoft.VisualBasic.Collection

        hostNames = New Microsoft.VisualBasic.Collection
        Dim hostNode As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode
        hostNode = parentNode.Nodes(0).FirstNode
        hostAdded = False
        While Not hostNode Is Nothing

            'lets check for the computers which have actually been assigned the SCAN Option
            If hostNode.Checked Then
                _hasSelectedHost = True
                ' For domain reports with a profile, only the first checked host is listed in
                ' tvwSelected; otherwise each checked host is listed.
                If gobjReportInfo.IsDomainReport And applyProfile Then
                    If hostAdded = False Then
                        tvwSelected.Nodes.Add(hostNode.Name, hostNode.Text)
                        hostAdded = True
                    End If
                Else
                    tvwSelected.Nodes.Add(hostNode.Name, hostNode.Text)
                End If
                ' Keeps the text after the first backslash: "DOM\PC01" gives "PC01". A name with
                ' no backslash stays whole, since InStr returns 0 and Mid then starts at 1.
                hostNames.Add(Mid(hostNode.Name, InStr(hostNode.Name, "\") + 1))
            End If

            hostNode = hostNode.NextNode
        End While

        'lets ensure that there are assigned scan hosts
        If applyProfile And gobjReportInfo.IsDomainReport Then
            ' The table and option 1 are only written when at least one host was checked.
            If hostNames.Count > 0 Then
                'lets fill in the Domain and host names in the table
                SaveDomainHosts(parentNode.Text, hostNames)
                'lets display the names of the hosts in the treeview
                Dim objTempApplyToNode As System.Windows.Forms.TreeView = tvwApplyToReports
                SetDomainScanOptions(objTempApplyToNode, parentNode.Text, 1)
                tvwApplyToReports = objTempApplyToNode
            End If
        End If

    End Sub

    ''' <summary>
    ''' Replaces the stored host list for one domain: existing rows for the domain are deleted, then
    ''' one row per host is inserted. MDB backends use ADODB objects directly, while SQL backends
    ''' use the Ex helpers and a table-name prefix.
    ''' </summary>
    Private Sub SaveDomainHosts(ByRef domainName As String, ByRef hostNames As Collection)
        Dim isConnected As Boolean
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        isConnected = False
        Dim isRecordsetOpen As Boolean = False
        Dim tablePrefix As String = String.Empty
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            isConnected = mGlob.OpenConnection(connection, Me._dataHandler.DbName("TempScheduleInfo"))
            If isConnected Then
                recordset = CreateObject("ADODB.Recordset")
                ' "where 1=2" returns no rows, giving an empty recordset used only for AddNew.
                isRecordsetOpen = mGlob.OpenRecordSet(recordset, "Select * from tblDomainSummaryHostsList where 1=2", connection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
            isConnected = mGlob.OpenDBConnectionEx(connection, Me._dataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = _dataHandler.GetTableResName("TempScheduleInfo")

            If isConnected Then isRecordsetOpen = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" & tablePrefix & "tblDomainSummaryHostsList] where 1=2")
        End If

        If isConnected Then
            Dim deleteCommand As Object = CreateObject("ADODB.Command")
            deleteCommand.ActiveConnection = connection
            deleteCommand.CommandText = "Delete from [" & tablePrefix & "tblDomainSummaryHostsList] where [Domain Name] = ?"
            ' Type 202 is adVarWChar and direction 1 is input. Its size is at least 1, so an empty
            ' domain name still gives a legal parameter size.
            deleteCommand.Parameters.Append(deleteCommand.CreateParameter("DomainName", 202, 1, Math.Max(Len(domainName), 1), domainName))
            ' The delete runs whenever the connection opened, whether or not the recordset did.
            deleteCommand.Execute(, , mGlob.adExecuteNoRecords)

            If isRecordsetOpen = True Then
                ' The caller's collection is emptied as each host is written, always taking item 1
                ' because the collection is 1-based.
                While hostNames.Count <> 0
                    recordset.AddNew()
                    recordset("Domain Name") = domainName
                    recordset("Host Name") = hostNames.Item(1)
                    recordset.Update()
                    hostNames.Remove(1)
                End While
                ' The recordset and connection are closed with the helper that matches the backend
                ' that opened them.
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(recordset, True)
                Else
                    mGlob.CloseRecordsetEx(recordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(connection)
            Else
                mGlob.CloseDBConnectionEx(connection)
            End If
        End If

    End Sub
End Class
End Namespace
