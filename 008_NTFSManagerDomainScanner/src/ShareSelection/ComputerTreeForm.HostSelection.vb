' Drives the host-and-share selection tree of the enterprise form. It refills tvwEnterprise from
' domains, a forest or scan profiles, checks the hosts stored for a schedule, and gathers checked
' server nodes into a dictionary of computer name to domain. In each database method,
' ADConnectionManager.BackEndDatabase decides whether late-bound ADODB objects are used for MDB or
' the SQL helpers are used, and whether table names get the prefix from
' _dataHandler.GetTableResName. For a typed server name, ProcessManualUserServerInput asks
' HasUncollectedServers whether tblStatus lacks the server, runs CollectFoldersForEnumeration when
' it does or on refresh, and then loads the shares under a given tree node.
' AddSharesToRespectiveDomain adds each new share node together with a SharedFolderInfo entry in
' the form-level colSharedFoldersInfo collection.
#Region " Option Statements "
Option Strict Off
Option Explicit On
#End Region

#Region " Imports "
Imports System
Imports System.Security.Principal
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports NTFSManagerAnalyser
Imports NTFSManagerCommon
Imports System.DirectoryServices
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
#End Region


Namespace ShareSelection
#Region " ComputerTreeForm Class "
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form


    '*******************************************************************************
    'Procedure Name     : SelectServersInTree
    'Parameters         : objSender [in], ReportName [in]
    'Return Type        : None
    'Date Created       : 04-Jun-2009
    'Purpose            : Select the Servers configured in the Tree for the Schedule
    '*******************************************************************************
    Private Sub SelectServersInTree(ByRef objSender As Object, ByRef ReportName As String)
        ' On the MDB path these late-bound objects are created with CreateObject below; on the SQL
        ' path they are handed to OpenDBConnectionEx and OpenRecordsetEx.
        Dim adoCon As Object = Nothing
        Dim adoRs As Object = Nothing
        ' Both flags are passed to CloseReportDbObjects in the Finally block so that it can tell
        ' which objects were actually opened.
        Dim blnConnectionOpen As Boolean = False
        Dim blnResult As Boolean = False
        Dim tvwNode As TreeNode = Nothing
        Dim strTableResName As String = String.Empty

        Try
            Cursor.Current = Cursors.WaitCursor
            ' Stops redraw of the form while many nodes are expanded and checked; the Finally
            ' block passes 0 to release it, so an exception cannot leave the window frozen.
            Call LockWindowUpdate(Me.Handle.ToInt32)
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                adoCon = CreateObject("ADODB.Connection")
                blnConnectionOpen = OpenConnection(adoCon, _dataHandler.DbName("TempScheduleInfo"))
            Else
                ' Only the SQL backend fetches a table resource name; on MDB it stays empty, so
                ' the query names the bare table.
                blnConnectionOpen = OpenDBConnectionEx(adoCon, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
                strTableResName = _dataHandler.GetTableResName("TempScheduleInfo")
            End If

            If blnConnectionOpen = True Then
                ' Rows are matched on TaskName equal to the given report name, and each row's Host
                ' Name column holds one host.
                Dim strSQL As String = "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(ReportName)
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    adoRs = CreateObject("ADODB.Recordset")
                    blnResult = OpenRecordSet(adoRs, strSQL, adoCon, mGlob.CursorTypeEnum.adOpenDynamic, mGlob.LockTypeEnum.adLockPessimistic)
                Else
                    blnResult = OpenRecordsetEx(adoCon, adoRs, strSQL)
                End If
                If blnResult = True Then
                    _isLoading = False
                    If Not adoRs.EOF Then
                        Do While Not adoRs.EOF
                            Dim ComputerName As String = String.Empty
                            ' Calling ToString on a DBNull value gives an empty string, so the
                            ' test below skips both null and empty host names.
                            ComputerName = adoRs("Host Name").value.ToString
                            If IsDBNull(adoRs("Host Name").value) = False And String.IsNullOrEmpty(ComputerName) = False Then
                                ' tvwNode is not assigned anywhere in this method, so for every
                                ' row the Else branch runs and the host's domain is handled before
                                ' the host node is searched for.
                                If Not tvwNode Is Nothing Then
                                    tvwNode.ImageKey = "unchecked"
                                    tvwNode.SelectedImageKey = "unchecked"
                                Else
                                    Dim strDomainname As String = String.Empty
                                    ' Takes the text between the first character and the first
                                    ' backslash. For "xCORP\PC01", InStr gives 6 and Mid(s, 2, 4)
                                    ' gives "CORP". A host name with no backslash has no domain
                                    ' part, so no domain node is expanded for it.
                                    If InStr(adoRs("Host Name").value, "\") > 1 Then
                                        strDomainname = Mid(adoRs("Host Name").value, 2, InStr(adoRs("Host Name").value, "\") - 2)
                                        ' Runs before the Nodes.Find call below, so the domain
                                        ' node is dealt with first; False is passed as its second
                                        ' argument.
                                        Call Me.ExpandOrCheckDomainNode(strDomainname, False)
                                    End If
                                End If
                                ' Sets the node's Checked state to True. A host that is not in the
                                ' tree is skipped. The lookup searches every tree level for a node
                                ' keyed by the trimmed stored host name.
                                Dim objFoundNodes() As TreeNode = tvwEnterprise.Nodes.Find(Trim(adoRs("Host Name").value), True)
                                ' Only the first match is used. HandleNodeCheckClick receives a
                                ' synthetic click with no button, zero clicks and position 0,0, so
                                ' the stored host goes through the same handling as a user click.
                                If objFoundNodes.Length > 0 Then
                                objFoundNodes(0).Checked = True
                                Call Me.HandleNodeCheckClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(objFoundNodes(0), MouseButtons.None, 0, 0, 0))
                                End If
                            End If
                            ' Advances on every row, including skipped ones, so the loop always
                            ' reaches EOF.
                            adoRs.MoveNext()
                        Loop
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure, such as a failed open or a missing column, is only logged, and the
            ' Finally block still runs.
            Call WriteToLog(Err.Number, Err.Description(), "NTFSMANAGER-Main-frmEnterpriseWithShare", "SelectServersInTreeForSearchReport")
        Finally
            ' On every path, the recordset and connection are closed if they opened, and the
            ' redraw lock is released.
            Call CloseReportDbObjects(adoCon, adoRs, blnConnectionOpen, blnResult)
            Call LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        End Try

    End Sub
    '*******************************************************************************
    'End of Private Sub SelectServersInTree
    '*******************************************************************************


    Private Sub HandlePlaceholderEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
        Catch ex As Exception
        End Try
    End Sub

    Private Sub HandleKeyDownEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
        Catch ex As Exception
        End Try
    End Sub

    Private Sub HandleMouseActivity(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Try


        Catch ex As Exception

        End Try

    End Sub


    '*******************************************************************************
    'Procedure Name     : HandleAddForestClick
    'Parameters         : sender [in] , e [in]
    'Return Type        : It returns nothing 
    'Date Created       : 24-Jul-2009
    '*******************************************************************************
    Private Sub HandleAddForestClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            ' The tree is refilled only when enumeration of the forest's domains succeeds;
            ' otherwise it is left unchanged.
            If ADConnectionManager.EnumerateDomainsInForest() Then
                ' When domains may be selected, nodes get the "unchecked" image key and cmdOK
                ' becomes the default button; otherwise they get "computers" and cmdOK is not the
                ' default.
                If gobjReportInfo.AllowDomainSelection Then
                    FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                    VB6.Support.SetDefault(cmdOK, True)
                Else
                    FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                    VB6.Support.SetDefault(cmdOK, False)
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description(), "NTFSMANAGER-Main-frmEnterpriseWithShare", "tsbmnuAddForest_Click")
        End Try


    End Sub


    Private Sub HandleNoOpEvent(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strMessage As String = String.Empty
    End Sub

    Private Sub HandleIdleEvent(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub ReloadDomainTree(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Performs the same refill as the forest handler, without enumerating the forest first.
        If gobjReportInfo.AllowDomainSelection Then
            FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            VB6.Support.SetDefault(cmdOK, True)
        Else
            FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            VB6.Support.SetDefault(cmdOK, False)
        End If
    End Sub

    Private Sub ReloadScanProfileTree(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddDomainsItem.Click
        Dim strLoginName As String = ""

        ' Runs on AddDomainsItem.Click. Binding options are read first with an empty login name.
        ' Then scan-profile computers with their domains are added, followed by the domains with a
        ' separator, using the same image-key choice as the other reload methods.
        ADConnectionManager.GetBindingOptions(strLoginName, False, Nothing)
        If gobjReportInfo.AllowDomainSelection Then
            FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", True, True)
            FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            VB6.Support.SetDefault(cmdOK, True)
        Else
            FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", True, True)
            FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            VB6.Support.SetDefault(cmdOK, False)
        End If

    End Sub

    '*******************************************************************************
    'Procedure Name     : EnumerateAndValidateHostSelection
    'Parameters         : objTreeview [in]  , blnHasRootNode [in] 
    'Return Type        : Boolean
    'Date Created       : 30-Mar-2009
    'Date Modified      : None
    'Purpose            : It loops through the treeview and validates the nodes that have been selected
    '*******************************************************************************
    Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As System.Windows.Forms.TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        ' Errors jump to ErrRoutine, which logs them and leaves; the function's return value then
        ' keeps its default, False.
        On Error GoTo ErrRoutine
        Dim objRootNodeSub As System.Windows.Forms.TreeNode
        Dim objRootNodeSub2 As System.Windows.Forms.TreeNode

        Dim booChecked As Boolean = False
        Dim objDictionary As New System.Collections.Generic.Dictionary(Of String, String)
        Dim booReturn As Boolean
        Dim Status As String = String.Empty

        booReturn = False

        If Not objTreeview Is Nothing Then
            If objTreeview.Nodes.Count > 0 Then
                ' With a root node, the walk starts at the first child of the second top-level
                ' node; without one, it starts at the first top-level node. Each start node and
                ' its following siblings form the outer level, and their children form the inner
                ' level. With only one top-level node, Nodes(1) fails and ErrRoutine returns
                ' False.
                If blnHasRootNode = True Then
                    objRootNodeSub = objTreeview.Nodes(1).FirstNode
                Else
                    objRootNodeSub = objTreeview.Nodes(0)
                End If
                If Not objRootNodeSub Is Nothing Then
                    Do While Not objRootNodeSub Is Nothing
                        objRootNodeSub2 = objRootNodeSub.FirstNode
                        ' A node whose first child has the image key "torch" has its children
                        ' skipped; otherwise all of its children are walked.
                        If Not objRootNodeSub2 Is Nothing AndAlso objRootNodeSub2.ImageKey <> "torch" Then
                            Do While Not objRootNodeSub2 Is Nothing
                                booChecked = False
                                ' When the tree shows check boxes, a node counts as checked by its
                                ' Checked property; otherwise by the image key "checked".
                                If objTreeview.CheckBoxes = True Then
                                    booChecked = objRootNodeSub2.Checked
                                Else
                                    booChecked = IIf(objRootNodeSub2.ImageKey = "checked", True, False)
                                End If
                                If booChecked = True Then
                                    If Not objRootNodeSub2.Parent Is Nothing Then
                                        Status = objRootNodeSub2.Parent.Text
                                        Status = objRootNodeSub2.Text
                                    End If
                                End If

                                objRootNodeSub2 = objRootNodeSub2.NextNode
                            Loop
                        End If

                        booChecked = False
                        If objTreeview.CheckBoxes = True Then
                            booChecked = objRootNodeSub.Checked
                        Else
                            booChecked = IIf(objRootNodeSub.ImageKey = "checked", True, False)
                        End If
                        If booChecked = True Then
                            Status = objRootNodeSub.Text
                        End If

                        objRootNodeSub = objRootNodeSub.NextNode
                    Loop
                    If Not booReturn Then
                        EnumerateAndValidateHostSelection = True
                    Else
                        EnumerateAndValidateHostSelection = False
                    End If
                End If
            End If
        End If
        ' booReturn stays False throughout, so any walk that finishes without error returns True,
        ' including one over a Nothing or empty tree.
        If Not booReturn Then
            EnumerateAndValidateHostSelection = True
        Else
            EnumerateAndValidateHostSelection = False
        End If
        Exit Function
ErrRoutine:
        Call WriteToLog(Err.Number, Err.Description(), "NTFSMANAGER-Main-frmEnterpriseWithShare", "EnumerateAndValidateHostSelection")

    End Function

    Public Sub CollectSelectedEvalServers(ByRef tvwItems As TreeView, ByRef SelectedComputers As Dictionary(Of String, String))
        Try

            Dim objSelectedNode As System.Windows.Forms.TreeNode
            ' Each top-level node is tested here and then again, with all its descendants, by
            ' SearchSubNodes. Repeated visits are harmless because names already in the dictionary
            ' are skipped.
            For Each objSelectedNode In tvwItems.Nodes
                If objSelectedNode.Checked Then
                    Call AddSelecetedPermisisonstoDictionary(objSelectedNode, SelectedComputers)
                End If
                SearchSubNodes(objSelectedNode, SelectedComputers)
            Next
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "CollectSelectedEvalServers")
        End Try
    End Sub

    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim strComputerName As String = String.Empty
        Dim strNodeType As String = String.Empty
        Dim strDomainName As String = String.Empty

        Try
            ' Only nodes whose Tag equals "server" in any letter case are added. The key is the
            ' node text and the value is the parent's text, or an empty string at the top level.
            ' Example: a checked server "PC01" under "CORP" gives PC01 → CORP. The first entry for
            ' a name wins, so a same-named server under another parent is not added.
            strNodeType = CurrentNode.Tag
            If String.Equals("server", strNodeType, StringComparison.InvariantCultureIgnoreCase) Then
                strComputerName = CurrentNode.Text
                If CurrentNode.Parent IsNot Nothing Then
                    strDomainName = CurrentNode.Parent.Text
                End If
                If Not SelectedComputers.ContainsKey(strComputerName) Then
                    SelectedComputers.Add(strComputerName, strDomainName)
                End If
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "AddSelecetedPermisisonstoDictionary")
        End Try
    End Sub

    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        ' Recurses over the whole subtree. Each child is tested in this loop and again as
        ' PresentNode in its own call, and the dictionary's duplicate check absorbs the repeat. An
        ' exception ends only the current call; it is logged, and the caller carries on with the
        ' next sibling.
        Try
            Dim SubNode As TreeNode
            If PresentNode.Checked Then
                Call AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each SubNode In PresentNode.Nodes
                    If SubNode.Checked Then
                        Call AddSelecetedPermisisonstoDictionary(SubNode, SelectedComputers)
                    End If
                    SearchSubNodes(SubNode, SelectedComputers)
                Next
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "SearchSubNodes")
        End Try

    End Sub

    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As System.Windows.Forms.TreeNode, ByVal ISProfile As Boolean)
        ' Created on first use so that later share loading has a collection to add
        ' SharedFolderInfo entries to.
        If colSharedFoldersInfo Is Nothing Then
            colSharedFoldersInfo = New Collection
        End If
        Dim NodeCount As Short

        ' Replace leaves "255", which converts to the Short 255; since that is above 220, the
        ' block below always runs.
        NodeCount = Replace("Report255", "Report", "")
        If NodeCount > 220 Then
            Dim objList As List(Of String) = New List(Of String)()
            Dim objPathDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)()

            ' The list holds only the one entered server, in the form the caller gave it, for
            ' example "CORP\PC01".
            If Not (objList.Contains(strServerName)) Then
                objList.Add(strServerName)
            End If

            Cursor.Current = Cursors.WaitCursor

            ' Without refresh, collection runs only if the server has no status row yet. With
            ' refresh, it always runs and the refresh flag is passed on. In either case the shares
            ' are then loaded from the Enumerator database under ReferenceNode.
            If blnIsRefresh = False Then
                ' IIf evaluates both database-name calls and then picks the MDB or the SQL name
                ' according to the backend.
                If HasUncollectedServers(objList, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, _dataHandler.DbName("Enumerator"), _dataHandler.SingleSQLDbName("Enumerator")), _dataHandler.GetTableResName("Enumerator")) Then
                    CollectFoldersForEnumeration(objList, False)
                End If
            Else
                Call CollectFoldersForEnumeration(objList, True)
            End If
            Call LoadSharesToTreeView(objList, ReferenceNode, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, _dataHandler.DbName("Enumerator"), _dataHandler.SingleSQLDbName("Enumerator")), _dataHandler.GetTableResName("Enumerator"), True, ISProfile)

            ' The OK button is enabled only while some shared folder is selected in the tree.
            cmdOK.Enabled = IsAnySharedFolderSelectedInTreeview(tvwEnterprise)

            Cursor.Current = Cursors.Default
        End If
    End Sub

    Private Function HasUncollectedServers(ByRef objList As List(Of String), ByRef strReportName As String, ByRef strDB As String, ByVal strTableResName As String) As Boolean

        Dim strSQLString As String = String.Empty
        Dim ISearch As Boolean = False
        Dim strRepoNames As String
        Dim strName As String

        ' Keeps the text after the first hyphen. In "Reports-Enumeration-Shares" the hyphen is at
        ' position 8, so the report name becomes "Enumeration-Shares". With no hyphen, InStr gives
        ' 0 and the whole name is kept.
        strRepoNames = Mid(strReportName, InStr(strReportName, "-") + 1)
        If objList.Count > 0 Then
            ' The MDB database takes no table prefix, so the passed-in prefix is cleared.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                strTableResName = String.Empty
            End If

            For Each it As String In objList
                ' "CORP\PC01" becomes "PC01"; a name with no backslash loses its first character
                ' instead, so "xPC01" also becomes "PC01". The status row is then looked up with
                ' Src equal to "\\PC01".
                If InStr(it, "\") <> 0 Then
                    strName = Mid(it, InStr(it, "\") + 1)
                Else
                    strName = Mid(it, 2)
                End If
                strSQLString = "Select * from [" & strTableResName & "tblStatus]where [Src] = " & Quotes("\\" & strName) & _
                          "  And [ReportName] = " & Quotes(strRepoNames)
                ' The first server with no matching status row ends the loop with True; an empty
                ' list returns False.
                If Not (HasData(strSQLString, strDB)) Then
                    ISearch = True
                    Exit For
                End If
            Next
        End If
        Return ISearch
    End Function

    Private Sub CollectFoldersForEnumeration(ByVal objList As List(Of String), ByVal blnIsRefresh As Boolean)
        Dim objEnumTasks As NTFSManagerAnalyser.Enumerator = Nothing
        Dim objUserList As List(Of DomainUserNameandPasswordInfo)
        Dim objDomainNameUserNameandPwd As DomainUserNameandPasswordInfo
        Dim strArrServerName() As String = Nothing
        Dim strComputerName As String
        Dim strUserServerName As String
        Dim iCount As Int32
        Dim strDomainName As String

        objUserList = New List(Of DomainUserNameandPasswordInfo)()

        ' The resource and tab names are set on the shared data handler before the enumerator is
        ' given it.
        _dataHandler.GStr_Resource = "Reports"
        _dataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objEnumTasks = New NTFSManagerAnalyser.Enumerator
        objEnumTasks.GObj_DataHandler = _dataHandler

        If Not (objList Is Nothing) Then
            If objList.Count > 0 Then
                ReDim strArrServerName(0 To objList.Count - 1)
            End If
            For iCount = 0 To objList.Count - 1
                strComputerName = String.Empty
                strComputerName = objList.Item(iCount).ToString()
                strUserServerName = String.Empty
                strUserServerName = strComputerName

                objDomainNameUserNameandPwd = New DomainUserNameandPasswordInfo()
                ' "CORP\PC01" splits into computer "PC01" and domain "CORP"; a name without a
                ' backslash is used whole, with an empty domain.
                If InStr(strComputerName, "\") <> 0 Then
                    strComputerName = Mid(strComputerName, InStr(strComputerName, "\") + 1)
                End If
                strArrServerName(iCount) = strComputerName

                strDomainName = String.Empty
                If InStr(strUserServerName, "\") <> 0 Then
                    strDomainName = Mid(strUserServerName, 1, InStr(strUserServerName, "\") - 1)
                End If
                ' Gets one credential entry per server, added to objUserList in list order.
                objDomainNameUserNameandPwd = GetComputerDomainNameUserNamePasswordList(strComputerName, Me.Handle.ToInt32, strDomainName)
                objUserList.Add(objDomainNameUserNameandPwd)
            Next

            ' The Enumerator tables are checked for the active backend before collection starts.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                _dataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                _dataHandler.CheckSQLDBTables("Enumerator")
            End If
            ' Collection works from the credential list; strArrServerName is not passed on.
            objEnumTasks.CollectFolderWithDictionary(objUserList, blnIsRefresh)
        End If
        objEnumTasks = Nothing
        strArrServerName = Nothing
    End Sub

    Private Sub AddSharesToRespectiveDomain(ByVal strComputerName As String, ByVal strPathName As String, ByVal strShareName As String, _
                                    ByRef p_MainNode As TreeNode, ByVal IsADProfile As Boolean, ByVal IsResultPage As Boolean)
        Dim strDomainName As String = String.Empty
        Dim strUserservername As String = String.Empty
        Dim IncludeSubFolders As Boolean = False
        Dim SubFolderLevel As Int32 = 0

        Try
            ' IsADProfile decides whether GetDomianName drops the first character of the domain
            ' part.
            strDomainName = GetDomianName(strComputerName, IsADProfile)

            If strPathName.StartsWith("\\") Then
                strUserservername = strPathName.Remove(0, 2)

            End If

            ' Each share is added once per parent node. The node key and its Tag carry the same
            ' fixed prefix, on the share name and on the domain name respectively. New share nodes
            ' start with the "unchecked1" image.
            If Not (p_MainNode.Nodes.ContainsKey("*$^&@" & strShareName)) Then
                p_MainNode.Nodes.Add("*$^&@" & strShareName, strShareName, "unchecked1", "unchecked1")
                p_MainNode.Nodes("*$^&@" & strShareName).Tag = "*$^&@" & strDomainName

                _currentSharedFolder = New SharedFolderInfo()
                _currentSharedFolder.SharedFolderName = strShareName


                IncludeSubFolders = _currentSharedFolder.IncludeSubFolders
                SubFolderLevel = _currentSharedFolder.SubFolderLevel

                ' The SharedFolderInfo is stored under the lowercase share name. If that key
                ' already exists, Add throws after the node has already been added, and the error
                ' is logged.
                colSharedFoldersInfo.Add(_currentSharedFolder, LCase(strShareName))

                _currentSharedFolder = Nothing
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "AddSharestoRespectiveDomain")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text before the first backslash, or the whole name when there is none; with
    ''' blnRemoveFirstName it also drops the first character. Example: "xCORP\PC01" gives "xCORP",
    ''' then "CORP". If the flag is set and that part is empty, Remove throws, the error is logged
    ''' and an empty string is returned.
    ''' </summary>
    Public Function GetDomianName(ByVal strFormattedName As String, ByVal blnRemoveFirstName As Boolean) As String
        Dim strDomainName As String = String.Empty
        Try

            strDomainName = strFormattedName
            If InStr(strDomainName, "\") <> 0 Then
                strDomainName = Mid(strDomainName, 1, InStr(strDomainName, "\") - 1)
            End If
            If blnRemoveFirstName = True Then
                strDomainName = strDomainName.Remove(0, 1)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "GetDomianName")
        End Try
        Return strDomainName
    End Function

End Class
#End Region


End Namespace
