Option Strict Off
Option Explicit On
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports ReportScheduling
Namespace NTFSMANAGER
''' <summary>
''' Lets the user pick shared folders from a tree with three levels: domain, server and share. Hosts
''' come from a stored task, from the enterprise selection dialog or from a typed Domain\Computer
''' name. Shares are enumerated into the Enumerator store when a host has no status row, and the
''' tree is then filled from tblShares. The OK button is re-evaluated after check changes and after
''' each load.
''' </summary>
Public Class frmShareFolderSelection

    ''' <summary>
    ''' Module name passed to mGlob.WriteToLog, so log lines written by this form can be told apart
    ''' from others.
    ''' </summary>
    Const C_MODULE As String = "NTFSManager-frmShareFolderSelection"
    ''' <summary>
    ''' Share options keyed by the lower-cased share path, filled by AddSharestoRespectiveDomain as
    ''' share nodes are created. ProcessSpecicUserShareInput replaces it with an empty collection on
    ''' every call, while the other load paths create it only when it is Nothing.
    ''' </summary>
    Public colSharedFoldersInfo As Collection
    ''' <summary>
    ''' Set by trvShares_KeyDown from IgnoreKeyboardInputForNodeSelection and consumed by
    ''' trvShares_NodeMouseClick, which drops one click and clears the flag when it finds it True.
    ''' </summary>
    Dim blnIgnoreKeyboardInput As Boolean = False
    Dim blnUserMode As Boolean = False
    ''' <summary>
    ''' Report context read for the report name, the search state, the host task names and the
    ''' reference list view. cmdAddServer_Click hands this same object to the enterprise dialog.
    ''' </summary>
    Dim m_objReportInfo As New SearchInfo
    ''' <summary>
    ''' The TempReportName and SearchReportName properties read and write these two fields, but
    ''' ProcessSpecicUserShareInput takes its task names from OBJReportInfo instead.
    ''' </summary>
    Dim m_strTempReportName As String = String.Empty
    Dim m_strSearchReportName As String = String.Empty
    ''' <summary>
    ''' Read by cmdAddServer_Click after the enterprise dialog closes; while it is False, the tree
    ''' is reloaded from the report's hosts.
    ''' </summary>
    Dim m_blnHasNetServerEnumExCancelled As Boolean = False
    ''' <summary>
    ''' Scratch holder in AddSharestoRespectiveDomain for the options object of the share being
    ''' added; it is set back to Nothing right after the object goes into colSharedFoldersInfo.
    ''' </summary>
    Dim ObjPowerSharedFoldersInfo As SharedFolderOptions
    ''' <summary>
    ''' Backing field of ReferenceListView; the Load handler reads its checked items from
    ''' OBJReportInfo.ReferenceListView, not from this field.
    ''' </summary>
    Dim m_lvReferenceListView As System.Windows.Forms.ListView

    Public Property ReferenceListView() As System.Windows.Forms.ListView
        Get
            Return m_lvReferenceListView
        End Get
        Set(ByVal value As System.Windows.Forms.ListView)
            m_lvReferenceListView = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the object here also changes what cmdAddServer_Click passes to the enterprise
    ''' dialog and what the load paths read, since all of them go through m_objReportInfo.
    ''' </summary>
    Public Property OBJReportInfo() As SearchInfo
        Get
            Return m_objReportInfo
        End Get
        Set(ByVal value As SearchInfo)
            m_objReportInfo = value
        End Set
    End Property

    Public Property SearchReportName() As String
        Get
            Return m_strSearchReportName
        End Get
        Set(ByVal value As String)
            m_strSearchReportName = value
        End Set
    End Property

    Public Property TempReportName() As String
        Get
            Return m_strTempReportName
        End Get
        Set(ByVal value As String)
            m_strTempReportName = value
        End Set
    End Property

    '   /*Afterchecking a node,if the node has any subnotes it will
    '       get activated ,else it will get deactivated
    '    */

    Private Sub trvShares_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ShareTreeView.AfterCheck
        ' Runs for every check change, including those made in code by the select-all and
        ' propagation routines, so the OK state follows the tree.
        OkButton.Enabled = IsAnySharedFolderSelectedInTreeview(ShareTreeView)
    End Sub

    Private Sub trvShares_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ShareTreeView.KeyDown
        Dim KeyCode As Short = e.KeyCode
        ' KeyData holds the modifier keys in its upper bits; integer division by &H10000 moves
        ' them down, so Shift gives 1, Ctrl gives 2 and Alt gives 4.
        Dim Shift As Short = e.KeyData \ &H10000
        Dim objTreeNode As System.Windows.Forms.TreeNode
        ' Cleared first, so a key that leaves early below never keeps an old True that would
        ' swallow the next click.
        blnIgnoreKeyboardInput = False
        If ShareTreeView.SelectedNode Is Nothing Then Exit Sub
        ' Nodes shown with the "Report" image take no part in check propagation from the keyboard.
        If ShareTreeView.SelectedNode.ImageKey = "Report" Then
            Exit Sub
        End If
        ' IgnoreKeyboardInputForNodeSelection decides from the key code alone; when it returns
        ' True, nothing is toggled here and the next node click is dropped.
        blnIgnoreKeyboardInput = IgnoreKeyboardInputForNodeSelection(KeyCode)
        If Not blnIgnoreKeyboardInput Then

            KeyCode = 0
            objTreeNode = ShareTreeView.SelectedNode

            ' The node is flipped so that SetParentNode and SetChildNodes see the opposite of its
            ' current state. The flip further down restores it, so the node itself ends where it
            ' started while its relatives were set from the flipped state. Each flip raises
            ' AfterCheck.
            objTreeNode.Checked = IIf(objTreeNode.Checked, False, True)
            ' A node without children only updates its ancestors; a node with children pushes its
            ' state down and, if it has a parent, also updates upward.
            If objTreeNode.GetNodeCount(False) = 0 Then
                SetParentNode(objTreeNode)
            Else
                SetChildNodes(objTreeNode, (objTreeNode.Checked))
                If objTreeNode.Parent IsNot Nothing Then
                    SetParentNode(objTreeNode)
                End If
            End If
            objTreeNode.Checked = IIf(objTreeNode.Checked, False, True)

        End If
    End Sub

    '      /* If the item is clicked on any of the subnodes then select all the sub nodes
    '         by enabling the check boxes of all the subnodes*/

    Private Sub trvShares_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles ShareTreeView.NodeMouseClick
        Dim intRetValue As Short
        Dim objTreeNode As System.Windows.Forms.TreeNode = e.Node
        ' A node click that follows a keystroke flagged by IgnoreKeyboardInputForNodeSelection is
        ' dropped once, and the flag is reset.
        If blnIgnoreKeyboardInput Then
            blnIgnoreKeyboardInput = False
            Exit Sub
        End If

        ' Clicking a report node only focuses the tree and selects that node; its check state is
        ' not propagated.
        If objTreeNode.ImageKey = "Report" Then
            ShareTreeView.Focus()
            ShareTreeView.SelectedNode = objTreeNode
            Exit Sub
        End If
        ' Uses the node's Checked value as it stands when the click event runs, without the
        ' temporary flip done in trvShares_KeyDown.
        If objTreeNode.GetNodeCount(False) = 0 Then
            SetParentNode(objTreeNode)
        Else
            intRetValue = SetChildNodes(objTreeNode, (objTreeNode.Checked))
            If objTreeNode.Parent IsNot Nothing Then
                SetParentNode(objTreeNode)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks the root nodes and, for each unchecked root, searches its subtree depth-first with the
    ''' overload below, stopping at the first checked node. For example, an unchecked domain and
    ''' server with one checked share gives True; an empty tree gives False.
    ''' </summary>
    Private Function IsAnySharedFolderSelectedInTreeview(ByRef trvReference As System.Windows.Forms.TreeView) As Boolean
        Dim objTreeNode As System.Windows.Forms.TreeNode
        Dim blnRetValue As Boolean = False

        For Each objTreeNode In trvReference.Nodes
            If objTreeNode.Checked Then
                blnRetValue = True
                Exit For
            Else
                ' The overload tests this root's Checked again (already False) before descending
                ' into its children.
                IsAnySharedFolderSelectedInTreeview(objTreeNode, blnRetValue)
                If blnRetValue Then
                    Exit For
                End If
            End If
        Next objTreeNode

        IsAnySharedFolderSelectedInTreeview = blnRetValue

    End Function

    ''' <summary>
    ''' Recursive helper that reports through the ByRef flag instead of a return value. It returns
    ''' as soon as the flag is True, so later siblings are not visited.
    ''' </summary>
    Private Sub IsAnySharedFolderSelectedInTreeview(ByVal trvReference As System.Windows.Forms.TreeNode, ByRef blnIsAnyFolderSelected As Boolean)

        Dim objTreeNode As System.Windows.Forms.TreeNode
        If trvReference.Checked = True Then
            blnIsAnyFolderSelected = True
            Exit Sub
        Else
            For Each objTreeNode In trvReference.Nodes
                IsAnySharedFolderSelectedInTreeview(objTreeNode, blnIsAnyFolderSelected)
                If blnIsAnyFolderSelected Then
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub frmShareFolderSelection_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' The checks below run only for "Report255" before a saved search is loaded. They stop for
        ' good once IsInputAlreadyGiven is True, which cmdAddServer_Click also sets.
        If m_objReportInfo.ReportName = "Report255" And Not m_objReportInfo.IsSearchLoaded Then
            If IsInputAlreadyGiven Then
                Exit Sub
            End If

            ' Skips while the form is hidden, so the flag can only be set from a visible form.
            If Not Me.Visible Then
                Exit Sub
            End If

            On Error Resume Next
            Dim o As New Object()
            ' An empty tree on activation marks input as given, which makes later activations
            ' return at the first check.
            If ShareTreeView.Nodes.Count = 0 Then
                IsInputAlreadyGiven = True
            End If
        End If

    End Sub

    Private Sub frmShareFolderSelection_Load1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '-----------------------------------------------------------------------------
        ' Procedure :   frmShareFolderSelection_Load
        ' Purpose   :   Load
        '-----------------------------------------------------------------------------

        Try

            ' Expands whatever the tree already holds; ProcessSpecicUserShareInput expands it
            ' again after loading when the report ID is above 220.
            ShareTreeView.ExpandAll()
            ' The tree is filled before the loop below, so the searches there can find share
            ' nodes.
            ProcessSpecicUserShareInput(False)
            ' Without a reference list view there is no earlier selection to restore.
            If (OBJReportInfo.ReferenceListView Is Nothing) Then Exit Sub
            Dim objTreeNode As TreeNode
            Dim strFolderName As String

            For Each objListViewItem As ListViewItem In OBJReportInfo.ReferenceListView.CheckedItems
                objTreeNode = New TreeNode
                strFolderName = String.Empty
                strFolderName = objListViewItem.Text

                ' Share nodes are keyed by the "*$^&@" prefix plus the share path (see
                ' AddSharestoRespectiveDomain), so the list item's text must equal the share path.
                ' The search covers all levels, and only the first match is checked.
                Dim arrFoundNodes() As TreeNode = ShareTreeView.Nodes.Find("*$^&@" & strFolderName, True)
                If arrFoundNodes.Length > 0 Then
                    objTreeNode = arrFoundNodes(0)
                    objTreeNode.Checked = True
                    ' Checking a node in code does not raise NodeMouseClick, so the parent chain
                    ' is updated here explicitly.
                    SetParentNode(objTreeNode)
                End If


            Next objListViewItem
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, C_MODULE, "frmShareFolderSelection_Load")
        End Try

    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OkButton.Click
        ' The caller tells OK from Cancel by DialogResult.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub chkSelectAll_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SelectAllCheckBox.CheckedChanged
        Try
            ' Each Checked assignment made by SelectAllNodes raises AfterCheck, so the OK button
            ' follows the select-all state.
            If SelectAllCheckBox.Checked = True Then
                SelectAllNodes(ShareTreeView, True)
            Else
                SelectAllNodes(ShareTreeView, False)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, C_MODULE, "chkSelectAll_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Sets every root to blnState and recurses through SelectAllSubNodes, so the whole tree ends
    ''' in one state. No SetParentNode or SetChildNodes calls are needed, because every level is set
    ''' directly.
    ''' </summary>
    Public Sub SelectAllNodes(ByRef trvReference As System.Windows.Forms.TreeView, ByVal blnState As Boolean)

        Try
            Dim objTreeNode As TreeNode
            For Each objTreeNode In trvReference.Nodes
                objTreeNode.Checked = blnState
                If objTreeNode.Nodes.Count > 0 Then
                    SelectAllSubNodes(objTreeNode, blnState)
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, C_MODULE, "SelectAllNodes")
        End Try

    End Sub

    '=============================================================================
    ' Procedure :   'SelectAllSubNodes(trvReferenceNode)
    ' Date      :   12/05/2011
    ' Purpose   :   Selects all the child nodes if the parent is selected
    ' Inputs    :   reference Tree view
    ' Outputs   :   none
    '=============================================================================
    Public Sub SelectAllSubNodes(ByRef trvReferenceNode As TreeNode, ByVal blnState As Boolean)
        Dim objTreeNode As TreeNode
        Try
            ' Depth-first: each child is set before its own children. An error is caught by the
            ' call in which it occurs, so the walk resumes with the next sibling at the caller's
            ' level.
            If trvReferenceNode.Nodes.Count > 0 Then
                For Each objTreeNode In trvReferenceNode.Nodes
                    objTreeNode.Checked = blnState
                    SelectAllSubNodes(objTreeNode, blnState)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, C_MODULE, "SelectAllSubNodes")
        End Try

    End Sub

    Private Sub cmdAddServer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddServerButton.Click
        ' On Error Resume Next lets every later step run even if the dialog or a reload raises an
        ' error; such failures are not logged here.
        On Error Resume Next

        ' Setting the flag stops frmShareFolderSelection_Activated from acting when focus returns
        ' from the dialog.
        IsInputAlreadyGiven = True
        m_objReportInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        m_objReportInfo.EnumObjectType = "Reports-Enumeration-Shares"
        ' The dialog receives the same SearchInfo instance as m_objReportInfo, so the action and
        ' enumeration type set just above are visible to it. Anything it writes to that object is
        ' seen by the reload below.
        My.Forms.EnterpriseForm.gobjReportInfo = OBJReportInfo
        My.Forms.EnterpriseForm.ShowDialog()
        ' Assigning Nothing to a My.Forms entry disposes the default instance, so the next access
        ' creates a fresh dialog.
        My.Forms.EnterpriseForm = Nothing

        If Not Me.m_blnHasNetServerEnumExCancelled Then
            ' Search reports load hosts from the task names on OBJReportInfo, and other reports
            ' from the REPORT_ID task. Both calls pass False, so shares are enumerated only for
            ' hosts that have no status row.
            If m_objReportInfo.IsSearchReport Then
                ProcessSpecicUserShareInput(False)
            Else
                ProcessServerShareInput(False)
            End If
        End If

        OkButton.Enabled = IsAnySharedFolderSelectedInTreeview(ShareTreeView)
    End Sub

    '=============================================================================
    ' Procedure :   'LoadDataIntoTRVWReportsRef
    ' Date      :   11/05/2011
    ' Purpose   :   Loads the shares of the given computers into the tree view
    ' Inputs    :   reports reference who required to load the data and report name
    ' Outputs   :   Bool Value
    '=============================================================================
    Private Function LoadDataIntoTRVWReportsRef(ByVal colReference As List(Of String), ByVal TRVWReports As System.Windows.Forms.TreeView, _
                                                ByVal strReportName As String, ByVal strTableRes As String, ByVal blnIsRefresh As Boolean) As Boolean
        ' Turns the host list into a SQL IN list, reads the matching rows of tblShares from the
        ' Enumerator store and adds each row as domain, server and share nodes via
        ' AddSharestoRespectiveDomain. blnIsRefresh is passed on as blnRemoveFirstName. On an
        ' error, it logs and closes both ADO objects.
        LoadDataIntoTRVWReportsRef = False
        Dim blnIsAnyDomainAdded As Boolean = False
        Dim blnIsAnyServerAdded As Boolean = False
        Dim PowerSearchRecordset As Object = Nothing
        Dim rsSharedFoldersList As Object = Nothing

        Dim strDomainName As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim strRequiredHostsForSharesScan As String = String.Empty

        Try
            If colReference IsNot Nothing Then
                If colReference.Count > 0 Then
                    For Each lvItm As String In colReference
                        Dim strHostName As String = lvItm
                        ' Host entries may carry a "DOMAIN\" prefix. Only the part after the first
                        ' backslash is kept, with "\\" put in front to match the ServerName
                        ' format; "DCORP\SRV1" and "SRV2" become \\SRV1 and \\SRV2, each passed
                        ' through Quotes and followed by a comma.
                        If InStr(strHostName, "\") <> 0 Then
                            strHostName = Mid(strHostName, InStr(strHostName, "\") + 1)
                        End If
                        strRequiredHostsForSharesScan = strRequiredHostsForSharesScan & Quotes("\\" & strHostName) & ","
                    Next lvItm
                End If

                ' A Nothing or empty host list skips the query, leaving the tree unchanged.
                If Len(strRequiredHostsForSharesScan) <> 0 Then

                    ' Drops the comma left after the last item by the loop above.
                    If (strRequiredHostsForSharesScan.EndsWith(",")) Then
                        strRequiredHostsForSharesScan = strRequiredHostsForSharesScan.Remove(Len(strRequiredHostsForSharesScan) - 1, 1)
                    End If

                    ' AddSharestoRespectiveDomain adds into this collection, so it must exist
                    ' before the first row is read.
                    If colSharedFoldersInfo Is Nothing Then
                        colSharedFoldersInfo = New Collection
                    End If
                    ' MDB uses a plain ADODB connection and a table name without prefix; SQL goes
                    ' through the Ex helpers and puts strTableRes in front of the table name.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        PowerSearchRecordset = CreateObject("ADODB.Connection")
                        If OpenConnection(PowerSearchRecordset, strReportName) Then
                            rsSharedFoldersList = CreateObject("ADODB.Recordset")
                            If OpenRecordSet(rsSharedFoldersList, "Select * from [tblShares] where [ServerName] in (" & strRequiredHostsForSharesScan & ")", PowerSearchRecordset, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then

                                ' The forward-only, read-only cursor visits each row once, in
                                ' order, and each row is added to the tree as it is read.
                                While (Not rsSharedFoldersList.EOF)
                                    Me.AddSharestoRespectiveDomain(rsSharedFoldersList.Fields("DomainName").Value, rsSharedFoldersList.Fields("ServerName").Value, rsSharedFoldersList.Fields("Share Path").Value, _
                                                                    ReferenceTreeView:=ShareTreeView, blnRemoveFirstName:=blnIsRefresh)
                                    rsSharedFoldersList.MoveNext()
                                End While
                                CloseRecordset(rsSharedFoldersList, True)
                            End If

                            CloseConnection(PowerSearchRecordset)
                        End If
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        If OpenDBConnectionEx(PowerSearchRecordset, strReportName) Then

                            If OpenRecordsetEx(PowerSearchRecordset, rsSharedFoldersList, "Select * from [" & strTableRes & "tblShares] where [ServerName] in (" & strRequiredHostsForSharesScan & ")") Then

                                While (Not rsSharedFoldersList.EOF)
                                    Me.AddSharestoRespectiveDomain(rsSharedFoldersList.Fields("DomainName").Value, rsSharedFoldersList.Fields("ServerName").Value, rsSharedFoldersList.Fields("Share Path").Value, _
                                                                    ReferenceTreeView:=ShareTreeView, blnRemoveFirstName:=blnIsRefresh)
                                    rsSharedFoldersList.MoveNext()
                                End While
                                CloseRecordsetEx(rsSharedFoldersList)
                            End If

                            CloseDBConnectionEx(PowerSearchRecordset)
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, C_MODULE, "")
            ' CloseReportDbObjects releases whichever of the connection and recordset were opened
            ' before the failure.
            mGlob.CloseReportDbObjects(PowerSearchRecordset, rsSharedFoldersList)
        End Try
    End Function

    '=============================================================================
    ' Procedure :   'IsSharedListBuildWithSelectedServers
    ' Date      :   27/04/2011
    ' Purpose   :   Check the shares collection is built with the selected servers.
    ' Inputs    :   task name, report name and database name
    ' Outputs   :   Bool Value
    '=============================================================================
    Private Function IsSharedListBuildWithSelectedServers(ByRef strTaskName As String, ByRef strReportName As String, ByRef strDbName As String) As Boolean
        ' Reads the hosts stored in tblHostsListForObjectEnum of the Power Search store for the
        ' task and report. It returns True at the first host that has no tblStatus row for the
        ' report in strDbName. It returns False when every host has one, when there are no hosts,
        ' or when the store can't be opened.
        Dim blnRetValue As Boolean
        Dim blnHasData As Boolean
        Dim objPowerSearchRecordset As Object = Nothing
        Dim rsPowerSearchRecordset As Object = Nothing
        blnHasData = False
        Dim blnHostHasData As Boolean = False
        blnRetValue = False
        Dim strTempHost As String
        Dim strResName As String = String.Empty
        ' Keeps the text after the first hyphen: "Reports-Enumeration-Shares" gives
        ' "Enumeration-Shares". With no hyphen, InStr returns 0 and Mid from 1 keeps the whole
        ' name.
        Dim strEnumObjType As String = Mid(strReportName, InStr(strReportName, "-") + 1)
        Dim strQuery As String

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objPowerSearchRecordset = CreateObject("ADODB.Connection")
            ' The host list lives in the Power Search store, whereas the status query goes to
            ' strDbName through HasData.
            blnHasData = OpenConnection(objPowerSearchRecordset, GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnHasData = OpenDBConnectionEx(objPowerSearchRecordset, GObj_DataHandler.SingleSQLDbName("Power Search"))
            ' For SQL, the table prefix comes from the Power Search resource and is also used for
            ' the tblStatus query below; for MDB it stays empty.
            strResName = GObj_DataHandler.GetTableResName("Power Search")
        End If

        If blnHasData Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rsPowerSearchRecordset = CreateObject("ADODB.Recordset")
                blnHostHasData = OpenRecordSet(rsPowerSearchRecordset, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " And [Enum Object Type] = " & Quotes(strReportName), objPowerSearchRecordset, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnHostHasData = OpenRecordsetEx(objPowerSearchRecordset, rsPowerSearchRecordset, "Select * from [" & strResName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " And [Enum Object Type] = " & Quotes(strReportName))
            End If

            If blnHostHasData Then
                While (Not rsPowerSearchRecordset.EOF)
                    strTempHost = rsPowerSearchRecordset.Fields("Host Name").Value
                    ' Stored names may be "DOMAIN\HOST"; tblStatus is matched on \\HOST.
                    If InStr(strTempHost, "\") <> 0 Then
                        strTempHost = Mid(strTempHost, InStr(strTempHost, "\") + 1)
                    End If

                    strQuery = "Select * from [" & strResName & "tblStatus] where [Src] = " & Quotes("\\" & strTempHost) & "  And [ReportName] = " & Quotes(strEnumObjType)

                    If Not HasData(strQuery, strDbName) Then
                        blnRetValue = True
                        ' Stops at the first host without a status row; the recordset and
                        ' connection are still closed below.
                        Exit While
                    End If

                    rsPowerSearchRecordset.MoveNext()
                End While

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rsPowerSearchRecordset, True)
                Else
                    CloseRecordsetEx(rsPowerSearchRecordset)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objPowerSearchRecordset)
            Else
                CloseDBConnectionEx(objPowerSearchRecordset)
            End If

        End If 'Blnhasdata

        Return blnRetValue

    End Function

    '=============================================================================
    ' Procedure :   'HostSelChangedForObjectEnumeration_Profile
    ' Date      :   27/04/2011
    ' Purpose   :   gets new hosts information from tables
    ' Inputs    :   taskname ,report name, collection of hosts
    ' Outputs   :   Bool
    '=============================================================================
    Private Function HostSelChangedForObjectEnumeration_Profile(ByVal colReference As List(Of String), _
                                                                ByRef strReportName As String, ByRef strDbName As String, ByRef colHostsTobeScanned As List(Of String), _
                                                                ByVal strTableRes As String) As Boolean
        ' Unlike CheckForReportsData, this checks every host and appends each host without a
        ' tblStatus row once to colHostsTobeScanned. It returns True if at least one host was
        ' missing. Host names are used as given, with no domain part removed. After an error, the
        ' result reflects only the hosts checked so far.
        Dim m_blnIsNotAvailable As Boolean = False

        Try
            m_blnIsNotAvailable = False

            ' strTableRes is ByVal, so clearing it only affects the queries in this call; MDB
            ' tables carry no prefix.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strTableRes = String.Empty

            End If

            Dim strTempHost As String
            ' Same derivation as in IsSharedListBuildWithSelectedServers: the text after the first
            ' hyphen of the report name.
            Dim strEnumObjType As String = Mid(strReportName, InStr(strReportName, "-") + 1)
            Dim strQuery As String

            If colReference.Count > 0 Then
                For Each strTempHost In colReference
                    ' Empty entries are skipped rather than queried as a bare "\\".
                    If Not String.IsNullOrEmpty(strTempHost) Then
                        strQuery = "Select * from [" & strTableRes & "tblStatus] where [Src] = " & Quotes("\\" & strTempHost) & "  And [ReportName] = " & Quotes(strEnumObjType)
                        If Not HasData(strQuery, strDbName) Then
                            m_blnIsNotAvailable = True
                            If Not String.IsNullOrEmpty(strTempHost) Then
                                If Not colHostsTobeScanned.Contains(strTempHost) Then
                                    colHostsTobeScanned.Add(strTempHost)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

            mGlob.WriteToLog(Err().Number, Err().Description, C_MODULE, "HostSelChangedForObjectEnumeration_Profile")
        End Try
        Return m_blnIsNotAvailable
    End Function

    '=============================================================================
    ' Procedure :   'ProcessServerSharesInput
    ' Date      :   02/05/2011
    ' Purpose   :   It collects all negative collection hosts ,if collection is build then realoded the 
    '               collection based on the parameter.
    ' Inputs    :   Isrefresh
    ' Outputs   :   Bool
    '=============================================================================
    Sub ProcessServerShareInput(ByVal blnIsRefresh As Boolean)
        ' REPORT_ID without "Report" is converted to Short implicitly under Option Strict Off, so
        ' "Report210" gives 210. A remainder that is not a number makes this line throw, and
        ' nothing in this method catches it.
        Dim intReportID As Short = Replace(REPORT_ID, "Report", "", 1, -1, CompareMethod.Binary)

        'Making code as compatible to v2.0 reports

        If intReportID < 220 Then
            ' Only IDs below 220 take this path, while ProcessSpecicUserShareInput and
            ' ProcessManualUserServerInput need IDs above 220. An ID of exactly 220 loads nothing
            ' in any of the three.
            Dim colRequiredReports As List(Of String) = New List(Of String)

            ' Hosts come from the task named by REPORT_ID.
            LoadReferenceHosts(REPORT_ID, colRequiredReports)

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' Without refresh, shares are enumerated only when CheckForReportsData finds a host
            ' with no status row. With refresh, they are re-enumerated with the update flag set.
            ' The MDB store is named by DbName and the SQL store by SingleSQLDbName.
            If Not blnIsRefresh Then
                If CheckForReportsData(colRequiredReports, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator")) Then
                    CollectSharedFolders(colRequiredReports)
                End If
            Else
                CollectSharedFolders(colRequiredReports, True)
            End If

            ' The tree is not cleared here; AddSharestoRespectiveDomain skips nodes whose keys
            ' already exist, so a reload only adds new shares.
            LoadDataIntoTRVWReportsRef(colRequiredReports, ShareTreeView, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator"), True)

            ' Uses the DomainTreeHelpers version of the selection check rather than this form's
            ' own overloads.
            OkButton.Enabled = DomainTreeHelpers.IsAnySharedFolderSelectedInTreeview(ShareTreeView)
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ShareTreeView.ExpandAll()
        End If
        Exit Sub

    End Sub

    '=============================================================================
    ' Procedure :   'ProcessSpecicUsershareinput
    ' Date      :   02/05/2011
    ' Purpose   :   populate data from the template file
    ' Inputs    :   Reports reference who required to load the data and report name
    ' Outputs   :   Bool Value
    '=============================================================================
    Public Sub ProcessSpecicUserShareInput(ByVal blnIsRefresh As Boolean)

        ' Replaced with an empty collection on every call, even when the ID test below fails. The
        ' tree is cleared only on refresh, and AddSharestoRespectiveDomain adds to this collection
        ' only when it creates a node. So on a call without refresh, shares already in the tree do
        ' not enter the new collection.
        colSharedFoldersInfo = New Collection
        ' Same implicit conversion as in ProcessServerShareInput: "Report255" gives 255.
        Dim intReportID As Short = Replace(REPORT_ID, "Report", "", 1, -1, CompareMethod.Binary)

        'Making code as compatible to v2.0 reports

        If intReportID > 220 Then
            Dim colRequiredReports As List(Of String) = New List(Of String)

            ' Before a saved search is loaded, the hosts come from the temporary task; after that,
            ' from the saved search's task.
            If Not m_objReportInfo.IsSearchLoaded Then
                LoadReferenceHosts(m_objReportInfo.TempReportName, colRequiredReports)
            Else
                LoadReferenceHosts(m_objReportInfo.SearchReportName, colRequiredReports)
            End If

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' If the report is already generated No need to load it again

            If Not blnIsRefresh Then

                If CheckForReportsData(colRequiredReports, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator")) Then
                    CollectSharedFolders(colRequiredReports)
                End If
            Else
                CollectSharedFolders(colRequiredReports, True)
            End If

            If blnIsRefresh Then
                ' On refresh the tree is emptied and rebuilt from the re-enumerated data, so
                ' checks made before the refresh are lost.
                Me.ShareTreeView.Nodes.Clear()
            End If

            LoadDataIntoTRVWReportsRef(colRequiredReports, ShareTreeView, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator"), True)

            OkButton.Enabled = DomainTreeHelpers.IsAnySharedFolderSelectedInTreeview(ShareTreeView)
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ShareTreeView.ExpandAll()
        End If
        Exit Sub

    End Sub


    '=============================================================================
    ' Procedure :   'LoadReferenceHosts(ByVal strReportName As String, ByRef colReference As collection)
    ' Date      :   02/05/2011
    ' Purpose   :   It collects all the hosts of the given task
    ' Inputs    :   reference collection to store the hosts and report name
    ' Outputs   :   none
    '=============================================================================
    Private Sub LoadReferenceHosts(ByVal strReportName As String, ByRef colReference As List(Of String))
        ' Appends to colReference, without clearing it, the distinct non-empty host names stored
        ' for the task in tblHostsListForObjectEnum of the Power Search store, in row order. If
        ' the store or the recordset can't be opened, the list is left as it was.
        Dim blnHasData As Boolean
        Dim PowerSearchRecorset As Object = Nothing
        Dim rsPowerSearchRecordset As Object = Nothing
        blnHasData = False
        Dim blnHostHasData As Boolean = False
        Dim strResName As String = String.Empty
        Dim strHostName As String
        Dim bln As Boolean
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            PowerSearchRecorset = CreateObject("ADODB.Connection")
            blnHasData = OpenConnection(PowerSearchRecorset, GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnHasData = OpenDBConnectionEx(PowerSearchRecorset, GObj_DataHandler.SingleSQLDbName("Power Search"))
            strResName = GObj_DataHandler.GetTableResName("Power Search")
        End If
        If blnHasData Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rsPowerSearchRecordset = CreateObject("ADODB.Recordset")
                ' The MDB query names the table without brackets or prefix; the SQL query adds the
                ' resource prefix.
                blnHostHasData = OpenRecordSet(rsPowerSearchRecordset, "Select * from tblHostsListForObjectEnum where [TaskName] = " & Quotes(strReportName), PowerSearchRecorset, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)


            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                blnHostHasData = OpenRecordsetEx(PowerSearchRecorset, rsPowerSearchRecordset, "Select * from [" & strResName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strReportName))

            End If

            If blnHostHasData Then
                While (Not rsPowerSearchRecordset.eof)
                    strHostName = String.Empty
                    strHostName = rsPowerSearchRecordset.Fields("Host Name").value
                    ' ISEmpty filters out blank names. Contains compares exactly, so names that
                    ' differ only in case are both kept.
                    If Not ISEmpty(strHostName) Then
                        If Not colReference.Contains(strHostName) Then
                            colReference.Add(strHostName)
                        End If
                    End If
                    rsPowerSearchRecordset.MoveNext()
                End While

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    bln = True
                    CloseRecordset(rsPowerSearchRecordset, bln)

                Else
                    CloseRecordsetEx(rsPowerSearchRecordset)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(PowerSearchRecorset)

            Else
                CloseDBConnectionEx(PowerSearchRecorset)
            End If
        End If
    End Sub

    '=============================================================================
    ' Procedure :   'CheckForReportsData
    ' Purpose   :   Checks whether any of the given hosts has no status for the report
    ' Inputs    :   hosts, report name, database name and table prefix
    ' Outputs   :   Bool Value
    '=============================================================================
    Private Function CheckForReportsData(ByRef colReference As List(Of String), ByRef strReportName As String, ByRef strDbName As String, ByVal strTableRes As String) As Boolean
        ' Returns True at the first host that has no tblStatus row for the report in strDbName,
        ' and callers enumerate shares only then. An empty list gives False, so nothing is
        ' enumerated.
        Dim blnRetValue As Boolean
        Dim strHostName As String
        Dim strQuery As String = String.Empty
        blnRetValue = False
        Dim strEnumObjType As String = Mid(strReportName, InStr(strReportName, "-") + 1)
        If colReference.Count > 0 Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strTableRes = String.Empty
            End If
            For Each strTempHost As String In colReference
                ' A "DOMAIN\HOST" entry keeps the part after the backslash, while an entry without
                ' one loses its first character; "DSRV1" gives "SRV1".
                If InStr(strTempHost, "\") <> 0 Then
                    strHostName = Mid(strTempHost, InStr(strTempHost, "\") + 1)
                Else
                    strHostName = Mid(strTempHost, 2)
                End If
                ' The report is matched by strEnumObjType, such as "Enumeration-Shares" for
                ' "Reports-Enumeration-Shares".
                strQuery = "Select * from [" & strTableRes & "tblStatus]where [Src] = " & Quotes("\\" & strHostName) & "  And [ReportName] = " & Quotes(strEnumObjType)
                If Not HasData(strQuery, strDbName) Then
                    blnRetValue = True
                    Exit For
                End If
            Next
        End If
        Return blnRetValue
    End Function

    '=============================================================================
    ' Procedure :   'CollectSharedFolders(ByVal colReference As List(Of String), Optional ByVal blnUpdateRequired As Boolean = False)
    ' Date      :   02/05/2011
    ' Purpose   :   Makes an enumeration system calls to fetch the shares information from hosts
    ' Inputs    :   references and boo value representing the call of enumeration according to the closing state
    ' Outputs   :   none
    '=============================================================================
    Private Sub CollectSharedFolders(ByVal colReference As List(Of String), Optional ByVal blnUpdaterequired As Boolean = False)
        ' Enumerates the shares of the given hosts with NTFSManagerAnalyser.Enumerator. The
        ' resource and tab are set on the shared data handler first, and the enumerator is then
        ' given that same handler.
        Dim objEnumerator As NTFSManagerAnalyser.Enumerator
        Dim colDomainInfo As List(Of DomainUserNameandPasswordInfo)
        Dim arrComputers() As String = Nothing
        colDomainInfo = New List(Of DomainUserNameandPasswordInfo)
        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objEnumerator = New NTFSManagerAnalyser.Enumerator
        objEnumerator.GObj_DataHandler = GObj_DataHandler
        ' A Nothing list enumerates nothing, while an empty list still reaches
        ' CollectFolderWithDictionary, with an empty credential list.
        If colReference IsNot Nothing Then
            Dim intIndex As Integer
            Dim strDomainName As String
            Dim strComputerName As String
            Dim objDomainInfo As DomainUserNameandPasswordInfo
            Dim strFullName As String
            If colReference.Count > 0 Then
                ReDim arrComputers(colReference.Count - 1)
            End If
            For intIndex = 0 To colReference.Count - 1
                strComputerName = String.Empty
                strComputerName = colReference(intIndex).ToString()
                strFullName = String.Empty
                strFullName = strComputerName
                ' "DCORP\SRV1" splits into computer "SRV1" and domain "DCORP"; a name without a
                ' backslash is all computer name, with an empty domain.
                If InStr(strComputerName, "\") <> 0 Then
                    strComputerName = Mid(strComputerName, InStr(strComputerName, "\") + 1)
                End If
                arrComputers(intIndex) = strComputerName
                strDomainName = String.Empty
                If InStr(strFullName, "\") <> 0 Then
                    strDomainName = Mid(strFullName, 1, InStr(strFullName, "\") - 1)
                End If
                objDomainInfo = New DomainUserNameandPasswordInfo
                ' Fetches the domain, user name and password entry for the computer, passing this
                ' form's window handle; the object created on the line above is replaced by the
                ' result.
                objDomainInfo = GetComputerDomainNameUserNamePasswordList(strComputerName, Me.Handle.ToInt32(), strDomainName)
                colDomainInfo.Add(objDomainInfo)
            Next
            ' The Enumerator database (MDB) or its tables (SQL) are checked before enumeration
            ' starts.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            ' blnUpdaterequired is True on the refresh paths and False otherwise.
            objEnumerator.CollectFolderWithDictionary(colDomainInfo, blnUpdaterequired)
        End If
        objEnumerator = Nothing
        arrComputers = Nothing

    End Sub

    ''' <summary>
    ''' Adds one tblShares row as domain, server and share nodes. It creates the domain and server
    ''' nodes only when their keys are missing, and adds a SharedFolderOptions entry to
    ''' colSharedFoldersInfo only when the share node is new.
    ''' </summary>
    Private Sub AddSharestoRespectiveDomain(ByVal strDomainName As String, ByVal strServerName As String, ByVal strSharePath As String, ByRef ReferenceTreeView As System.Windows.Forms.TreeView, ByVal blnRemoveFirstName As Boolean)
        Dim blnIncludeSubFolders As Boolean
        Dim intSubFolderLevel As Integer
        Dim strDomain As String = String.Empty
        Dim strServer As String = String.Empty
        blnIncludeSubFolders = False
        intSubFolderLevel = 0
        Try
            ' GetDomianName keeps the text before the first backslash and, when blnRemoveFirstName
            ' is True, drops its first character.
            strDomain = GetDomianName(strDomainName, blnRemoveFirstName)
            ' "\\SRV1" becomes "SRV1". A name without the leading "\\" leaves strServer empty,
            ' giving a server node with an empty key and text.
            If strServerName.StartsWith("\\") Then
                strServer = strServerName.Remove(0, 2)
            End If
            If Not ReferenceTreeView.Nodes.ContainsKey(strDomain) Then
                ReferenceTreeView.Nodes.Add(strDomain, strDomain)
            End If
            If Not ReferenceTreeView.Nodes(strDomain).Nodes.ContainsKey(strServer) Then
                ReferenceTreeView.Nodes(strDomain).Nodes.Add(strServer, strServer)
            End If
            ' The "*$^&@" prefix keeps share keys apart from domain and server keys. The Load
            ' handler and CheckAndMarkTemplateData look shares up by this same prefixed key, which
            ' is also stored in Tag.
            If Not ReferenceTreeView.Nodes(strDomain).Nodes(strServer).Nodes.ContainsKey("*$^&@" & strSharePath) Then
                ReferenceTreeView.Nodes(strDomain).Nodes(strServer).Nodes.Add("*$^&@" & strSharePath, strSharePath).Tag = "*$^&@" & strSharePath
                ObjPowerSharedFoldersInfo = New SharedFolderOptions
                ObjPowerSharedFoldersInfo.SharedFolderName = strSharePath
                blnIncludeSubFolders = ObjPowerSharedFoldersInfo.IncludeSubFolders
                intSubFolderLevel = ObjPowerSharedFoldersInfo.SubFolderLevel
                ' Keyed by the lower-cased path, so paths differing only in case map to one key.
                ' Collection.Add throws on a duplicate key; the Catch logs it, and the node just
                ' added stays in the tree.
                colSharedFoldersInfo.Add(ObjPowerSharedFoldersInfo, LCase(strSharePath))
                ObjPowerSharedFoldersInfo = Nothing
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, C_MODULE, "AddSharestoRespectiveDomain")
        End Try
    End Sub

    ''' <summary>
    ''' "DCORP\SRV1" with True gives "CORP", and "CORP" with False stays "CORP". An empty input with
    ''' True makes Remove throw; the error is logged and the empty string is returned.
    ''' </summary>
    Public Function GetDomianName(ByVal strFormattedName As String, ByVal blnRemoveFirstName As Boolean) As String
        Dim strDomainName As String = String.Empty
        Try
            strDomainName = strFormattedName
            If InStr(strDomainName, "\") <> 0 Then
                strDomainName = Mid(strDomainName, 1, InStr(strDomainName, "\") - 1)
            End If
            If blnRemoveFirstName Then
                strDomainName = strDomainName.Remove(0, 1)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, C_MODULE, "GetDomianName")
        End Try
        Return strDomainName
    End Function

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    ''' <summary>
    ''' Re-enumerates the report's hosts with the update flag, then re-adds a typed computer if the
    ''' text box holds one. That host goes through the path without refresh, so it is enumerated
    ''' only if it has no status row.
    ''' </summary>
    Private Sub cmdRefreshSharesCollection_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RefreshButton.Click
        If m_objReportInfo.IsSearchReport Then
            ProcessSpecicUserShareInput(True)
        Else
            ProcessServerShareInput(True)
        End If
        If Not String.IsNullOrEmpty(txtComputer.Text.Trim()) Then
            cmdAdd_Click(New Object, New System.EventArgs())
        End If
        OkButton.Enabled = IsAnySharedFolderSelectedInTreeview(ShareTreeView)
    End Sub

    '=============================================================================
    ' Procedure :   'CheckAndMarkTemplateData
    ' Date      :   02/05/2011
    ' Purpose   :   Marks the checkboxes to already connected hosts from tabele
    ' Inputs    :   treeview object and taskname
    ' Outputs   :   none
    '=============================================================================
    Private Sub CheckAndMarkTemplateData(ByRef trvReference As System.Windows.Forms.TreeView, ByRef strRequiredTask As String)
        ' Checks the share nodes listed for strRequiredTask in tblSharedFoldersList of the Power
        ' Search store, locating each one by the same "*$^&@" key used when the tree is built. On
        ' Error Resume Next covers the whole routine, so failures are passed over without logging.
        On Error Resume Next
        Dim rsPowerSearchRecordset As Object = Nothing
        Dim PowerSearchRecordset As Object = Nothing
        Dim blnHasData As Boolean = False
        Dim blnHasDataTemp As Boolean = False


        Dim strSharedFolderName As String
        Dim strResName As String = String.Empty

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            PowerSearchRecordset = CreateObject("ADODB.Connection")


            blnHasData = OpenConnection(PowerSearchRecordset, GObj_DataHandler.DbName("Power Search"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnHasData = OpenDBConnectionEx(PowerSearchRecordset, GObj_DataHandler.SingleSQLDbName("Power Search"))
            strResName = GObj_DataHandler.GetTableResName("Power Search")


        End If

        ' For MDB, strResName is empty, so the table name has no prefix.
        Dim strQuery As String = "Select * from [" & strResName & "tblSharedFoldersList] where [TaskName] = " & Quotes(strRequiredTask)


        If blnHasData Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                rsPowerSearchRecordset = CreateObject("ADODB.Recordset")
                blnHasDataTemp = OpenRecordSet(rsPowerSearchRecordset, strQuery, PowerSearchRecordset, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                blnHasDataTemp = OpenRecordsetEx(PowerSearchRecordset, rsPowerSearchRecordset, strQuery)
            End If

            If blnHasDataTemp Then
                While (Not rsPowerSearchRecordset.EOF)
                    strSharedFolderName = rsPowerSearchRecordset.Fields("Folder Path").Value
                    Dim objTreeNode As New TreeNode
                    ' Searches all levels and takes the first match. When nothing matches,
                    ' indexing the empty array fails and Resume Next skips the assignment, so the
                    ' detached node created above is checked instead and the tree is unchanged.
                    objTreeNode = trvReference.Nodes.Find("*$^&@" & strSharedFolderName, True)(0)
                    ' The only AfterCheck handler in this form updates the OK button; parent nodes
                    ' are not adjusted here.
                    objTreeNode.Checked = True

                    rsPowerSearchRecordset.MoveNext()
                End While
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Dim bln As Boolean = True
                    CloseRecordset(rsPowerSearchRecordset, bln)

                Else
                    CloseRecordsetEx(rsPowerSearchRecordset)
                End If


            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(PowerSearchRecordset)
            Else
                CloseDBConnectionEx(PowerSearchRecordset)
            End If

        End If

        ' Passing 0 to LockWindowUpdate releases any window-update lock, letting the tree repaint.
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub
    '*-----------------------------------------------------------------------------
    'Procedure 		:IsValidHostName
    'Date 			:27/11/05
    'Purpose 		:To check whether the hostname contains domain name and servername
    'Parameters		:Server Name
    '*-----------------------------------------------------------------------------
    Function IsValidHostName(ByVal strHostName As String) As Boolean
        ' Accepts exactly "X\Y" with non-empty parts, no spaces and a single backslash.
        ' "CORP\SRV1" passes, while "CORP SRV", "SRV1", "\SRV1", "CORP\" and "CORP\A\B" fail.
        Dim shtPos As Short
        IsValidHostName = False
        shtPos = 0
        If IsNothing(Trim(strHostName)) Then
            'Null String
            IsValidHostName = False
            Exit Function
        End If
        'Presence of any spaces in the name is considered invalid
        shtPos = InStr(strHostName, " ")
        If Not shtPos = 0 Then
            IsValidHostName = False
            Exit Function
        End If
        'Absence of backslash is INVALID
        shtPos = 0
        shtPos = InStr(strHostName, "\")

        If shtPos = 0 Then
            IsValidHostName = False
            Exit Function
        End If
        'Backslash should not be given before and after the host name
        If shtPos = 1 Or shtPos = Len(strHostName) Then
            IsValidHostName = False
            Exit Function
        End If
        'Presence of 2 or more backslashes in the Given Hostname is INVALID
        shtPos = InStr(shtPos + 1, strHostName, "\")
        If Not shtPos = 0 Then
            IsValidHostName = False
            Exit Function
        End If
        'Exact Format-Server name is valid. 
        IsValidHostName = True

    End Function
    '*-----------------------------------------------------------------------------
    'Procedure 		:VerifyInputServerName
    'Date 			:27/11/05
    'Purpose 		:Calls other function which checks the format of the Hostname
    'Parameters		:Server Name
    '*-----------------------------------------------------------------------------
    Function VerifyInputServerName(ByVal strComputerName As String) As Boolean
        ' Returns True only for names IsValidHostName accepts. Otherwise it shows an information
        ' box and moves focus back to the text box if that box is enabled. An error is logged and
        ' gives False.
        Dim strMessage As String = String.Empty
        VerifyInputServerName = False
        Try
            If Not IsValidHostName(strComputerName) Then
                strMessage = "Enter a valid computer name in Domain\Computer format."
                MessageBox.Show(strMessage, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                If txtComputer.Enabled Then
                    txtComputer.Focus()
                End If
            Else
                VerifyInputServerName = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, C_MODULE, "VerifyInputServerName")
        End Try
    End Function

    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        Dim strComputerName As String = String.Empty
        Try
            strComputerName = txtComputer.Text.Trim
            If VerifyInputServerName(strComputerName) Then
                Dim strTemp As String = strComputerName
                ' The validated "CORP\SRV1" becomes "DCORP\SRV1". The server part after the
                ' backslash is unchanged, and every load path here passes True so GetDomianName
                ' drops the first character of the domain names it builds nodes from.
                strTemp = "D" & strTemp
                ProcessManualUserServerInput(strTemp, False)

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, C_MODULE, "cmdAdd_Click")
        End Try
    End Sub

    Private Sub txtComputer_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtComputer.TextChanged
        ' The Add button is usable only while the text box holds non-blank text.
        If Len(Trim(txtComputer.Text)) > 0 Then
            cmdAdd.Enabled = True
        Else
            cmdAdd.Enabled = False
        End If
    End Sub

    Private Sub txtComputer_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtComputer.KeyPress
        ' Upper-cases every typed character by replacing KeyChar; a character whose code is 0 is
        ' marked handled, so it is not inserted.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        KeyAscii = Asc(UCase(Chr(KeyAscii)))
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If

    End Sub

    Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean)
        ' In some cases selection introduced hence for avoiding null ref exception one time check on collection obj req
        If colSharedFoldersInfo Is Nothing Then
            colSharedFoldersInfo = New Collection
        End If
        ' Same implicit conversion of REPORT_ID as in the other load paths; only IDs above 220
        ' continue.
        Dim intReportID As Short = Replace(REPORT_ID, "Report", "", 1, -1, CompareMethod.Binary)

        'Making code as compatible to v2.0 reports

        If intReportID > 220 Then
            ' The single typed host, still carrying the "D" prefix from cmdAdd_Click, becomes the
            ' host list for the same check, enumerate and load steps used by the other paths. The
            ' tree is not cleared, so its shares join those already shown.
            Dim colRequiredReports As New List(Of String)
            If Not colRequiredReports.Contains(strServerName) Then
                colRequiredReports.Add(strServerName)
            End If


            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            'ALREADY REPORT IS LOADED NO NEED TO LOAD AGAIN
            If Not blnIsRefresh Then


                If CheckForReportsData(colRequiredReports, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator")) Then
                    CollectSharedFolders(colRequiredReports)
                End If
            Else
                CollectSharedFolders(colRequiredReports, True)
            End If

            LoadDataIntoTRVWReportsRef(colRequiredReports, ShareTreeView, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator"), True)

            OkButton.Enabled = DomainTreeHelpers.IsAnySharedFolderSelectedInTreeview(ShareTreeView)
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ShareTreeView.ExpandAll()
        End If

        Exit Sub

    End Sub

End Class
End Namespace
