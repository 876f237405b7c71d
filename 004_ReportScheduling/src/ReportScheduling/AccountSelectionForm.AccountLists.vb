' Handles the account and scope selection on a report scheduling form. It moves accounts between
' an available list and a selected list, and keeps the buttons in step with those lists. It saves
' a report's criteria, accounts and domain or server scope as rows of tblReportConfig that share
' one ReportID. It looks up a domain's controller in the server list, and fills that list first
' when the domain has no rows. It hands the servers under the "shares" or "dc" node of tvwSelected
' to the analyser's enumerator, and reads the collected shares back into the folder list. Database
' work goes through mGlob open and close helpers, which wrap late-bound ADODB objects.
Imports NTFSManagerCommon
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Friend Class AccountSelectionForm
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

    '/// <summary>
    '/// Saving Values and Search criteria Values
    '/// </summary>
    '/// <remarks></remarks>
    Private Sub SaveReportConfig(ByRef strReportID As String, ByRef bSave As Boolean, Optional ByRef DomainOption As Object = Nothing)
        Dim nd As TreeView
        Dim intLoop As Short
        Dim intReptID As Short
        Dim ObjConn As Object
        Dim ObjRS As Object = Nothing
        Dim bState As Boolean
        ObjConn = Nothing
        ObjConn = CreateObject("ADODB.Connection")

        If mGlob.OpenConnection(ObjConn, StartupHelpers.GObj_DataHandler.DbName("Reports")) = True Then
            'Start writing
            ObjRS = CreateObject("ADODB.Recordset")
            ' The recordset opens on the whole table with a dynamic, pessimistic cursor so that
            ' AddNew and Update can append rows. Every row written below carries strReportID, and
            ' one row holds only Name, Detail or Detail1.
            mGlob.OpenRecordSet(ObjRS, "select * from tblReportConfig", ObjConn, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)

            ' When bSave is False, no criteria or account rows are written, but the domain and
            ' server scope below is still saved.
            If bSave Then
                For intLoop = 0 To tvwCriteria1.Nodes.Count - 1
                    If tvwCriteria1.Nodes(intLoop).Checked Then
                        ObjRS.AddNew()
                        ObjRS("Name") = tvwCriteria1.Nodes(intLoop).Text
                        ObjRS("ReportID") = strReportID
                        ObjRS.Update()
                    End If
                Next
                ' strReportID must be "Report" followed by a number within Short range, or CShort
                ' throws. For example "Report105" gives 105, which is 100 or more, so rows come
                ' from tvwAccounts. "Report12" takes them from tvwCriteria2.
                intReptID = CShort(Replace(strReportID, "Report", ""))
                If intReptID < 100 Then
                    nd = tvwCriteria2
                Else
                    nd = tvwAccounts
                End If

                For intLoop = 0 To nd.Nodes.Count - 1
                    If nd.Nodes(intLoop).Checked Then
                        ObjRS.AddNew()
                        If intReptID < 100 Then
                            ObjRS("Detail") = nd.Nodes(intLoop).Text
                        Else
                            ' An account node with an empty Tag keeps its full text. Otherwise the
                            ' text after the first backslash is stored, so "CORP\Admins" is saved
                            ' as "Admins".
                            If nd.Nodes(intLoop).Tag = "" Then
                                ObjRS("Detail") = nd.Nodes(intLoop).Text
                            Else
                                ObjRS("Detail") = Mid(nd.Nodes(intLoop).Text, InStr(nd.Nodes(intLoop).Text, "\") + 1)
                            End If
                        End If

                        ObjRS("ReportID") = strReportID
                        ObjRS.Update()
                    End If
                Next

            End If


            ' With no DomainOption, the scope comes from the tree's check images, starting at
            ' Nodes(0), so the tree needs at least one root node. A checked domain writes one
            ' Detail1 row and its servers are skipped. An unchecked domain writes one row for each
            ' checked server.
            If IsNothing(DomainOption) Then
                Dim nodeDomNode, nodeSrvNode As TreeNode
                nodeDomNode = tvwDomServers.Nodes(0)
                Do While nodeDomNode IsNot Nothing
                    nodeSrvNode = nodeDomNode.FirstNode
                    If nodeDomNode.ImageKey = "checked" Then
                        ObjRS.AddNew()
                        ObjRS("Detail1") = nodeDomNode.Text
                        ObjRS("ReportID") = strReportID
                        ObjRS.Update()
                    Else
                        Do While nodeSrvNode IsNot Nothing
                            If nodeSrvNode.ImageKey = "checked" Then
                                ObjRS.AddNew()
                                ObjRS("Detail1") = nodeSrvNode.Text
                                ObjRS("ReportID") = strReportID
                                ObjRS.Update()
                            End If
                            nodeSrvNode = nodeSrvNode.NextNode
                        Loop
                    End If
                    nodeDomNode = nodeDomNode.NextNode
                Loop
            Else
                ' DomainOption is used as an array. Empty entries are skipped and every backslash
                ' is removed, so "\\SRV1" is stored as "SRV1".
                For intLoop = 0 To UBound(DomainOption)
                    If DomainOption(intLoop) <> "" Then
                        ObjRS.AddNew()
                        ObjRS("Detail1") = Replace(DomainOption(intLoop), "\", "")
                        ObjRS("ReportID") = strReportID
                        ObjRS.Update()
                    End If
                Next
            End If

            bState = True
            mGlob.CloseRecordset(ObjRS, bState)
            mGlob.CloseConnection(ObjConn)
        End If
    End Sub

    ''' <summary>
    ''' Maps the three scope radio buttons to a word. Any state other than the first two buttons
    ''' being checked gives "Single".
    ''' </summary>
    Public Function GetOption() As String

        If optDomServers0.Checked Then
            Return "All"
        ElseIf optDomServers1.Checked Then
            Return "Selected"
        Else
            Return "Single"
        End If

    End Function

    ''' <summary>
    ''' Upper-cases each typed character in place. Only a null character (code 0) is marked handled
    ''' and so dropped.
    ''' </summary>
    Private Sub UpperCaseKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtServerName.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        KeyAscii = CShort(Asc(UCase(Chr(KeyAscii))))
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Returns the Host Name of the first DC row for the domain, or an empty string with a log
    ''' entry when there is none. Single quotes in the name are doubled for the SQL literal, so
    ''' "a'b" becomes "a''b".
    ''' </summary>
    Public Function GetDCName(ByRef strDomainName As String) As String
        Dim strDbNAme, rst As String
        Dim rstObj As Object
        Dim ObjConn As Object = Nothing
        Dim ObjRS As Object = Nothing

        GetDCName = ""

        rst = "Select * from tblServers where [Domain Name]=" & "'" + Replace(strDomainName, "'", "''") + "'"
        strDbNAme = mGlob.CurrentPath("NTFSManagerMain.lst", True)
        ' When the main list file has no servers for this domain, the support component enumerates
        ' the domain's computers into that file before the DC lookup below. Errors from that step
        ' go to the named log file.
        If mGlob.HasData(rst, strDbNAme) = False Then
            rstObj = CreateObject("NTFSManagerSupport.ARKInfo")
            rstObj.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            rstObj.GetComputersInDomain(strDomainName, mGlob.CurrentPath("NTFSManagerMain.lst", True))

            rstObj = Nothing
        End If
        ObjConn = CreateObject("ADODB.Connection")
        ObjRS = CreateObject("ADODB.Recordset")
        'open connection
        If mGlob.OpenConnection(ObjConn, StartupHelpers.GObj_DataHandler.DbName("ServerList")) = True Then
            'reason: server name is referring to the domain name this is making errors when displaying net use shares so getting the dcname only
            ObjRS.CursorLocation = 3
            'open record set
            If mGlob.OpenRecordSet(ObjRS, "Select * from tblServers where [Domain Name]=" & "'" + Replace(strDomainName, "'", "''") + "' and [Server Type] = 'DC'", ObjConn, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic) = True Then
                If (Not ObjRS.EOF) Then
                    ' Only the first matching row is read, so if a domain has several DC rows the
                    ' rest are ignored.
                    GetDCName = ObjRS("Host Name").Value
                Else
                    mGlob.WriteToLog(995, strDomainName & " : Could not find domain controller for this domain.", "frmARKBuiltinReport", "GetDCName")
                End If

                Dim bState As Boolean
                bState = True
                mGlob.CloseRecordset(ObjRS, bState)
            End If

            mGlob.CloseConnection(ObjConn)
        End If

    End Function

    '/// <summary>
    '/// Setting the enable and disable of buttons
    '/// </summary>
    '/// <remarks></remarks>
    Private Sub UpdateButtonStates()

        'Setting cmdAddAccntToList enabled/disabled

        If lvwAccountsList.Items.Count > 0 Then
            cmdAddAccntToList.Enabled = True
            cmdShowAccounts.Enabled = True
            chkUser.Enabled = True
            chkLocalGroup.Enabled = True
            chkGlobalGroup.Enabled = True
        Else
            cmdAddAccntToList.Enabled = False
            cmdShowAccounts.Enabled = False
            chkUser.Enabled = False
            chkLocalGroup.Enabled = False
            chkGlobalGroup.Enabled = False
        End If

        'Setting cmdRemoveAccntFromList enabled/disabled

        If lvwSelectedAccounts.Items.Count > 0 Then
            cmdRemoveAccntFromList.Enabled = True
        Else
            cmdRemoveAccntFromList.Enabled = False
        End If

    End Sub


    '/// <summary></summary>
    '/// <param name="ItemNo"></param>
    Private Sub RemoveListViewItem(ByRef LstView As ListView, ByRef ItemNo As Integer)
        ' ItemNo is a zero-based index into the list's Items, as passed from the selected item's
        ' Index.
        LstView.Items.RemoveAt(ItemNo)
    End Sub


    '/// <summary></summary>
    '/// <param name="ListViewVar"></param>
    '/// <param name="FromListviewItem"></param>
    Private Sub AddItemListToListView(ByRef ListViewVar As ListView, ByRef FromListviewItem As ListViewItem)
        Dim ToListviewItem As System.Windows.Forms.ListViewItem
        ToListviewItem = ListViewVar.Items.Add(FromListviewItem.Name, FromListviewItem.Text, "")
        If ToListviewItem.SubItems.Count > 1 Then
            ToListviewItem.SubItems(1).Text = FromListviewItem.SubItems(1).Text
        Else
            ToListviewItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, FromListviewItem.SubItems(1).Text))
        End If
        ToListviewItem.Selected = True
    End Sub


    '/// <param name="Sender"></param>
    '/// <param name="e"></param>
    '/// <remarks></remarks>
    Private Sub AddSelectedAccount(ByVal Sender As Object, ByVal e As System.EventArgs) Handles cmdAddAccntToList.Click

        If lvwAccountsList.Items.Count > 0 Then
            If lvwAccountsList.SelectedItems.Count > 0 Then
                ' Only the first selected item is moved. ListItemPresent checks the target by
                ' Name, which stops the same account key being added twice.
                If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, lvwAccountsList.SelectedItems(0).Name) Then
                    AddItemListToListView(lvwSelectedAccounts, lvwAccountsList.SelectedItems(0))
                End If
            End If
        End If

        UpdateButtonStates()
        ' Cancel is enabled only while at least one account has been chosen.
        cmdCancel.Enabled = lvwSelectedAccounts.Items.Count > 0

    End Sub

    '/// <param name="Sender"></param>
    '/// <param name="e"></param>
    '/// <remarks></remarks>
    Private Sub RemoveSelectedAccount(ByVal Sender As Object, ByVal e As System.EventArgs) Handles cmdRemoveAccntFromList.Click

        If lvwSelectedAccounts.Items.Count > 0 Then
            If lvwSelectedAccounts.SelectedItems.Count > 0 Then
                ' Removes the first selected row, then selects the last remaining row. This keeps
                ' a selection present for the next remove click.
                RemoveListViewItem(lvwSelectedAccounts, lvwSelectedAccounts.SelectedItems(0).Index)
                If lvwSelectedAccounts.Items.Count > 0 Then lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If
        End If

        UpdateButtonStates()
        cmdCancel.Enabled = lvwSelectedAccounts.Items.Count > 0

    End Sub

    '/// <param name="ListViewVar"></param>
    '/// <param name="DomName"></param>
    '/// <param name="strOption"></param>
    '/// <remarks></remarks>
    Private Sub BuildAccountTypeFilter(ByRef ListViewVar As ListView, ByRef DomName As String, ByRef strOption As String)

        ' On Error Resume Next makes any failing line in this routine be skipped silently.
        On Error Resume Next

        Dim strSelectedUsrGrps As String = ""

        If chkUser.CheckState = CheckState.Checked Then
            ' Builds a comma-separated list of quoted type names from the checked boxes. For
            ' example, User and the local group checked gives 'User','<local group text>', after
            ' the trailing comma is cut below.
            strSelectedUsrGrps = strSelectedUsrGrps & "'User',"
        End If

        If chkGlobalGroup.CheckState = CheckState.Checked Then
            strSelectedUsrGrps = strSelectedUsrGrps & "'" & chkGlobalGroup.Text & "',"

        End If

        If chkLocalGroup.CheckState = CheckState.Checked Then
            strSelectedUsrGrps = strSelectedUsrGrps & "'" & chkLocalGroup.Text & "',"
        End If

        If mGlob.ISEmpty(strSelectedUsrGrps) = False Then
            strSelectedUsrGrps = Strings.Left(strSelectedUsrGrps, Len(strSelectedUsrGrps) - 1)

        End If

        UpdateButtonStates()

    End Sub

    Private Sub ConfigureListViews()

        Me.lvwAccountsList.HideSelection = False
        Me.lvwAccountsList.Sorting = SortOrder.Ascending
        Me.lvwAccountsList.Sort()
        Me.lvwAccountsList.LabelEdit = False
        Me.lvwAccountsList.View = View.Details
        Me.lvwAccountsList.FullRowSelect = True
        Me.lvwAccountsList.Columns.Add("Account Name")
        Me.lvwAccountsList.Columns.Add("Account Type")
        ' Each column width goes through a twips round trip at 60 percent and 40 percent of the
        ' list width. For a 300-pixel list that gives about 180 and 120 pixels.
        Me.lvwAccountsList.Columns(0).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(CDbl(Me.lvwAccountsList.Width)) * 0.6))
        Me.lvwAccountsList.Columns(1).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(CDbl(Me.lvwAccountsList.Width)) * 0.4))

        ' Ascending sorting orders the rows by their first-column text, the account name.
        Me.lvwSelectedAccounts.Sorting = SortOrder.Ascending
        Me.lvwSelectedAccounts.Sort()
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.LabelEdit = False
        Me.lvwSelectedAccounts.FullRowSelect = True
        Me.lvwSelectedAccounts.View = View.Details
        Me.lvwSelectedAccounts.Columns.Add("Account Name")
        Me.lvwSelectedAccounts.Columns.Add("Account Type")
        Me.lvwSelectedAccounts.Columns(0).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(CDbl(Me.lvwSelectedAccounts.Width)) * 0.6))
        Me.lvwSelectedAccounts.Columns(1).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(CDbl(Me.lvwSelectedAccounts.Width)) * 0.4))

    End Sub


    '/// <remarks></remarks>
    Private Sub EnumerateShares()
        Dim nodeLoop As Short
        Dim objEnumerator As Object
        Dim nodSelected As TreeNode
        Dim strComp As String
        Dim nodChild As TreeNode
        Dim strServers() As String = Nothing
        ' Resource and tab are set on the shared data handler before the enumerator receives that
        ' handler.
        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objEnumerator = New NTFSManagerAnalyser.Enumerator()
        objEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        nodSelected = tvwSelected.Nodes("shares")

        If nodSelected IsNot Nothing Then
            If nodSelected.GetNodeCount(False) > 0 Then
                ' The array is sized to the number of direct children of the node. With no
                ' children it stays Nothing, and the loop does not run because FirstNode is
                ' Nothing.
                ReDim strServers(nodSelected.GetNodeCount(False) - 1)
            End If
            nodeLoop = 0
            nodChild = nodSelected.FirstNode
            Do While nodChild IsNot Nothing
                strComp = nodChild.Text
                If InStr(strComp, "\") <> 0 Then
                    ' Only the text after the first backslash is passed on, so "DOMAIN\SRV1"
                    ' becomes "SRV1".
                    strComp = Mid(strComp, InStr(strComp, "\") + 1)
                End If
                strServers(nodeLoop) = strComp
                nodChild = nodChild.NextNode
                nodeLoop = nodeLoop + 1
            Loop
            ' The Enumerator tables are checked for whichever back end is active, MDB or SQL,
            ' before Collect writes to them.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            objEnumerator.Collect(strServers, False)
        End If
        objEnumerator = Nothing
        strServers = Nothing

    End Sub


    '/// <summary></summary>
    '/// <param name="ListViewVar"></param>
    '/// <param name="DomName"></param>
    '/// <param name="colADSIAccounts"></param>
    '/// <remarks></remarks>
    Private Sub LoadShareFolders(ByRef ListViewVar As ListView, ByRef DomName As String, ByRef colADSIAccounts As Collection)

        ' On Error Resume Next lets a failed open or read skip ahead silently, and the folder list
        ' is then left partly filled.
        On Error Resume Next

        Dim ObjConn As Object = Nothing
        Dim ObjRS As Object = Nothing

        Dim nodShares As TreeNode
        Dim strCompareClause As String
        Dim nodChild As TreeNode

        Dim strServerName As String


        strCompareClause = ""
        strServerName = ""
        nodShares = tvwSelected.Nodes("shares")
        If nodShares IsNot Nothing Then
            If nodShares.GetNodeCount(False) > 0 Then
                nodChild = nodShares.FirstNode
                While nodChild IsNot Nothing
                    strServerName = nodChild.Text
                    If InStr(strServerName, "\") <> 0 Then
                        strServerName = Mid(strServerName, InStr(strServerName, "\") + 1)
                    End If
                    ' Each server under the "shares" node becomes the "\\" form of its name passed
                    ' through mGlob.Quotes. The pieces are joined with commas and wrapped in
                    ' parentheses for the IN clause, so two servers give "(" q1 "," q2 ")".
                    strCompareClause = strCompareClause & mGlob.Quotes("\\" & strServerName) & ","
                    nodChild = nodChild.NextNode
                End While
            End If
        End If

        If Len(strCompareClause) <> 0 Then
            strCompareClause = "(" & Strings.Left(strCompareClause, Len(strCompareClause) - 1) & ")"

            ObjConn = CreateObject("ADODB.Connection")

            'open connection
            If mGlob.OpenConnection(ObjConn, DomName) Then
                ObjRS = CreateObject("ADODB.Recordset")
                'open record set
                If mGlob.OpenRecordSet(ObjRS, "Select * from [tblShares] where [ServerName] in " & strCompareClause, ObjConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly) Then

                    Do While Not ObjRS.EOF
                        ' Every matching row's Share Path is added to lvwFolders with the form's
                        ' _folderOptions, in the order the forward-only cursor returns them.
                        AddFolderToList(lvwFolders, ObjRS("Share Path").Value, _folderOptions)
                        ObjRS.MoveNext()
                    Loop

                    Dim bState As Boolean
                    bState = True
                    mGlob.CloseRecordset(ObjRS, bState)
                End If
                mGlob.CloseConnection(ObjConn)
            End If
        End If

    End Sub

    '/// <remarks></remarks>
    Private Sub EnumerateUserGroups()
        Dim nodeLoop As Short
        Dim objEnumerator As Object
        Dim nodSelected As TreeNode
        Dim strComp As String
        Dim nodChild As TreeNode
        Dim strServers() As String = Nothing
        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        ' Follows the same steps as EnumerateShares, but it takes the servers from the "dc" node
        ' and uses a separate tab name, so the enumeration is logged or filed under user groups.
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        objEnumerator = New NTFSManagerAnalyser.Enumerator()
        objEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        nodSelected = tvwSelected.Nodes("dc")

        If nodSelected IsNot Nothing Then
            If nodSelected.GetNodeCount(False) > 0 Then
                ReDim strServers(nodSelected.GetNodeCount(False) - 1)
            End If
            nodeLoop = 0
            nodChild = nodSelected.FirstNode
            Do While nodChild IsNot Nothing
                strComp = nodChild.Text
                If InStr(strComp, "\") <> 0 Then
                    strComp = Mid(strComp, InStr(strComp, "\") + 1)
                End If
                strServers(nodeLoop) = strComp
                nodChild = nodChild.NextNode
                nodeLoop = nodeLoop + 1
            Loop
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            objEnumerator.Collect(strServers, False)
        End If
        objEnumerator = Nothing
        strServers = Nothing
    End Sub

    '/// <summary></summary>
    '/// <param name="colADSIAccounts"></param>
    '/// <remarks></remarks>
    Private Sub ClearCollection(ByRef colADSIAccounts As Collection)

        If colADSIAccounts Is Nothing Then
            Exit Sub
        End If

        Do While colADSIAccounts.Count > 0
            colADSIAccounts.Remove(1)
        Loop

        ' The parameter is ByRef, so this also clears the caller's variable.
        colADSIAccounts = Nothing

    End Sub

End Class
End Namespace
