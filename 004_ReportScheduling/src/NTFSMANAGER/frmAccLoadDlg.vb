Imports NTFSManagerCommon
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports Pelvera.Windows.Application.UI
Imports NTFSManagerAnalyser
Imports ReportScheduling
Namespace NTFSMANAGER
''' <summary>
''' Dialog that lets the user pick user and group accounts from a tree of scan-profile computers,
''' domains and servers. Load fills tvwUserListServers. Expanding a "server", "scanserver" or
''' "rootscan" node runs an Enumerator that writes the accounts into the "Enumerator" database, then
''' reads them back and adds each one as a child node through AddItem. Check state is kept in the
''' "checked1"/"unchecked1" image keys and toggled by NodeMouseClick, while flags set on expand and
''' collapse make it skip the click that comes with them. OK closes only when AtleastOneItemSelected
''' finds a checked server, profile or account node.
''' </summary>
Public Class frmAccLoadDlg
    ''' <summary>
    ''' Passed to WriteToLog in every catch block so that log entries can be traced to this form.
    ''' </summary>
    Public Const MODULE_NAME As String = "frmAccLoadDlg"
    Private m_SelectedOption As String = String.Empty
    ''' <summary>
    ''' NodeMouseClick returns at once while this is True; AfterExpand clears it before calling that
    ''' handler directly.
    ''' </summary>
    Private SelectAll As Boolean
    ''' <summary>
    ''' Running count adjusted by NodeMouseClick: a leaf adds or subtracts one according to its
    ''' Checked property. Being a Short, it holds values from -32768 to 32767.
    ''' </summary>
    Private g_intNodeCount As Short
    ''' <summary>
    ''' Set True by AfterCollapse and cleared by NodeMouseClick, so the click that lands on a
    ''' collapsing checkbox-image node does not toggle it.
    ''' </summary>
    Private gblnSelectTriggered As Boolean
    ''' <summary>
    ''' Set True by AfterExpand and cleared by NodeMouseClick; it plays the same suppressing role as
    ''' gblnSelectTriggered, but for expansion.
    ''' </summary>
    Private gblnAlertParents As Boolean
    Public Const SERVER_PROFILE As String = "Load Accounts from Server"
    Public Const SCAN_PROFILE_SERVERS As String = "Load Accounts from a Scan Profile (Computers)"
    Public Const SCAN_PROFILE_USERS As String = "Load Accounts from a Scan Profile (Users/Groups)"
    ''' <summary>
    ''' Its ProcessStart event is handled below and dispatched by process name; both account loaders
    ''' report each row they read through OnProcessStatusUpdate.
    ''' </summary>
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(True)
    ''' <summary>
    ''' Checked once per row in both account loaders; when True, the read loop stops and the rows
    ''' already added stay in the tree.
    ''' </summary>
    Private _cancel As Boolean = False
    Private _ISScanProfile As Boolean = False
    Private _ReferenceTreeNode As New TreeNode
    Private _ServerName As String = String.Empty
    ''' <summary>
    ''' Has the same signature as the shared AddItem, so the loaders can pass AddItem to Me.Invoke
    ''' and every node is added on the form's UI thread.
    ''' </summary>
    Public Delegate Sub AddNodeToTree(ByVal RefeNode As TreeNode, ByVal values As String, ByVal Type As String, ByVal isProfile As Boolean)
    ''' <summary>
    ''' Holds the name of the server whose accounts were loaded last. AfterExpand and the traversal
    ''' routines set it before calling a loader, and ProcessStart reads it to repeat that load.
    ''' </summary>
    Public Property ServerName() As String
        Get
            Return _ServerName
        End Get
        Set(ByVal value As String)
            _ServerName = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the node that receives the account children in the last load; ProcessStart passes it
    ''' back to the loaders.
    ''' </summary>
    Public Property ReferenceTreeNode() As TreeNode
        Get
            Return _ReferenceTreeNode
        End Get
        Set(ByVal value As TreeNode)
            _ReferenceTreeNode = value
        End Set
    End Property
    ''' <summary>
    ''' Supplies the IsProfile argument of the loaders when ProcessStart repeats a load; AfterExpand
    ''' sets it True for scan-profile nodes and False for domain servers.
    ''' </summary>
    Public Property ISScanProfile() As Boolean
        Get
            Return _ISScanProfile
        End Get
        Set(ByVal value As Boolean)
            _ISScanProfile = value
        End Set
    End Property
    Public Property SelectedOption() As String
        Get
            Return m_SelectedOption
        End Get
        Set(ByVal value As String)
            m_SelectedOption = value
        End Set
    End Property
    ''' <summary>
    ''' Keeps the dialog open with a message until at least one qualifying node is checked, so
    ''' callers that see DialogResult.OK can rely on a selection.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If AtleastOneItemSelected() = True Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Select at least one user/group account.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Builds the tree in a fixed order: scan-profile computers first, then the domains with a
    ''' separator. OK is then enabled only if something already counts as selected. Any failure is
    ''' logged and the dialog still opens, possibly with a partial tree.
    ''' </summary>
    Private Sub frmAccLoadDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The button that adds domains is offered only when enumeration works against the
            ' local domain.
            If (ADConnectionManager.EnumerationMode = ProfileMode.LocalDomain) Then
                AddDomainsButton.Visible = True
            Else
                AddDomainsButton.Visible = False
            End If
            ' The tree is cleared before filling, so nodes from an earlier load never sit next to
            ' the new ones.
            tvwUserListServers.Nodes.Clear()
            FillTreeWithScanProfileComputersWithDomains(tvwUserListServers, False, False, "computers", True, True)
            FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "computers", False)
            OkButton.Enabled = AtleastOneItemSelected()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmAccLoadDlg_Load")
        End Try
    End Sub
    ''' <summary>
    ''' A collapse is followed by the NodeMouseClick of the same click; raising this flag lets that
    ''' handler swallow the click instead of flipping the check image.
    ''' </summary>
    Private Sub tvwUserListServers_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterCollapse
        gblnSelectTriggered = True
        gblnAlertParents = False
    End Sub
    ''' <summary>
    ''' Loads children lazily when a node is expanded. The node's ImageKey, Tag and first child
    ''' decide the work. A domain with a "torch" placeholder gets its computers; a "server" node
    ''' with a "#SHARE#" placeholder gets its accounts; "scanserver" and "rootscan" nodes get
    ''' accounts from the scan profile. Each account load follows the same order: collect into the
    ''' database first, record ServerName, ReferenceTreeNode and ISScanProfile, then read the rows
    ''' back into the tree.
    ''' </summary>
    Private Sub tvwUserListServers_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand
        Dim objTreeNodeObject As New TreeNode
        Dim NodeText As String
        Dim ServerName As String = String.Empty
        Dim DomainName As String = String.Empty
        objTreeNodeObject = e.Node
        gblnSelectTriggered = False
        gblnAlertParents = True
        ' Nodes whose image is "net" load nothing on expansion.
        If (objTreeNodeObject.ImageKey = "net") Then
        Else
            ' Only nodes that have children can expand, so FirstNode is present here. A first
            ' child with the "torch" image means the domain's computers have not been fetched yet.
            If (objTreeNodeObject.FirstNode.ImageKey = "torch") Then
                MainForm.msg.Text = "Searching servers in '" & objTreeNodeObject.Text & "' domain..."
                FillTreeWithComputersEXForShares(tvwUserListServers, objTreeNodeObject, False, "unchecked", "", True)
                ' Lets the status label repaint with the search text before it is cleared.
                Application.DoEvents()
                MainForm.msg.Text = ""
                ' For a checked domain, the Checked flag is flipped and the click handler is run
                ' directly, so its image and count logic covers the node after its computers are
                ' added. SelectAll is cleared first because the handler returns while it is True.
                If objTreeNodeObject.Checked Then
                    If objTreeNodeObject.Checked Or Not objTreeNodeObject.Checked Then
                        SelectAll = False
                        objTreeNodeObject.Checked = IIf(objTreeNodeObject.Checked = True, False, True)
                        tvwUserListServers_NodeMouseClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(objTreeNodeObject, MouseButtons.None, 0, 0, 0))
                    End If
                End If
            End If
            ' A "server" node whose first child is tagged "#SHARE#" still holds its placeholder.
            ' The placeholder is removed by key, and the ContainsKey test avoids calling Remove on
            ' a missing item.
            If objTreeNodeObject.Tag = "server" And objTreeNodeObject.FirstNode.Tag = "#SHARE#" Then
                If objTreeNodeObject.Nodes.ContainsKey("#SHARE#") = True Then
                    objTreeNodeObject.Nodes.Item("#SHARE#").Remove()
                End If
                MainForm.msg.Text = "Searching shares inServers/Workstations '" & objTreeNodeObject.Text & "' ..."
                If (objTreeNodeObject.Tag = "server") Then
                    NodeText = objTreeNodeObject.Text
                    If (Not objTreeNodeObject.Parent Is Nothing) Then
                        ' A server under a "DC" node takes its domain name from the grandparent.
                        ' CollectUsersAndGroups is called with blnIsDC True and must finish before
                        ' the DC loader reads the rows it wrote.
                        If (objTreeNodeObject.Parent.Tag = "DC") Then
                            If (Not objTreeNodeObject.Parent.Parent Is Nothing) Then
                                DomainName = objTreeNodeObject.Parent.Parent.Text
                                Me.ServerName = NodeText
                                CollectUsersAndGroups(NodeText, DomainName, True)
                                Me.ReferenceTreeNode = objTreeNodeObject
                                Me.ISScanProfile = False
                                ' IIf evaluates both of its arguments, so DbName and
                                ' SingleSQLDbName are both called; the Access file name or the SQL
                                ' Server database name is then chosen by the backend type.
                                AddDCAllAccountsListToListView(objTreeNodeObject, NodeText, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                            Else
                                ' Reached only when the "DC" node has no parent, so DomainName
                                ' stays empty and the accounts are read through the workstation
                                ' table instead.
                                DomainName = String.Empty
                                If (Not objTreeNodeObject.Parent.Parent Is Nothing) Then
                                    DomainName = objTreeNodeObject.Parent.Parent.Text
                                End If
                                CollectAllPrincipalAccounts(DomainName, NodeText, False)
                                Me.ServerName = NodeText
                                Me.ReferenceTreeNode = objTreeNodeObject
                                Me.ISScanProfile = False
                                AddAllWksAccountsListToListView(objTreeNodeObject, NodeText, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                            End If
                        ElseIf (objTreeNodeObject.Parent.Tag = "WKC") Then
                            ' This assigns the local ServerName declared above, not the form
                            ' property; the form property is always written through Me.ServerName.
                            ServerName = String.Empty
                            If (Not objTreeNodeObject.Parent.Parent Is Nothing) Then
                                ServerName = objTreeNodeObject.Parent.Parent.Text
                            End If
                            ' CollectAllPrincipalAccounts uses its first argument for the
                            ' credential lookup and its second as the collect target. Here the
                            ' grandparent text and the node text fill those two roles.
                            CollectAllPrincipalAccounts(ServerName, NodeText, False)
                            Me.ServerName = NodeText
                            Me.ReferenceTreeNode = objTreeNodeObject
                            Me.ISScanProfile = False
                            AddAllWksAccountsListToListView(objTreeNodeObject, NodeText, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                        End If
                    End If
                End If
                Application.DoEvents()
                MainForm.msg.Text = ""
            End If
            ' Scan-profile nodes have a "#USER_NAME#" placeholder, which is removed by key before
            ' real account nodes are added.
            If (objTreeNodeObject.Tag = "scanserver" Or objTreeNodeObject.Tag = "rootscan") Then
                If (objTreeNodeObject.Nodes.ContainsKey("#USER_NAME#") = True) Then
                    objTreeNodeObject.Nodes.Item("#USER_NAME#").Remove()
                End If
                MainForm.msg.Text = "Searching shares inServers/Workstations '" & objTreeNodeObject.Text & "' ..."
                If (objTreeNodeObject.Tag = "scanserver") Then
                    NodeText = objTreeNodeObject.Text
                    If (Not objTreeNodeObject.Parent Is Nothing) Then
                        ' Unlike the domain-server branch above, the domain here is the parent's
                        ' text, one level up. CollectUsersAndGroups is called with blnIsDC False,
                        ' while the rows are still read from the DC table.
                        If (objTreeNodeObject.Parent.Tag = "DC") Then
                            If (Not objTreeNodeObject.Parent Is Nothing) Then
                                DomainName = objTreeNodeObject.Parent.Text
                                Me.ServerName = NodeText
                                CollectUsersAndGroups(NodeText, DomainName, False)
                                Me.ReferenceTreeNode = objTreeNodeObject
                                Me.ISScanProfile = True
                                AddDCAllAccountsListToListView(objTreeNodeObject, NodeText, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                            Else
                                ServerName = String.Empty
                                If (Not objTreeNodeObject.Parent Is Nothing) Then
                                    ServerName = objTreeNodeObject.Parent.Text
                                End If
                                CollectAllPrincipalAccounts(ServerName, NodeText, False)
                                Me.ServerName = NodeText
                                Me.ReferenceTreeNode = objTreeNodeObject
                                Me.ISScanProfile = True
                                AddAllWksAccountsListToListView(objTreeNodeObject, NodeText, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                            End If
                        ElseIf (objTreeNodeObject.Parent.Tag = "WKC") Then
                            DomainName = String.Empty
                            If (Not objTreeNodeObject.Parent Is Nothing) Then
                                DomainName = objTreeNodeObject.Parent.Text
                            End If
                            CollectAllPrincipalAccounts(DomainName, NodeText, False)
                            Me.ServerName = NodeText
                            Me.ReferenceTreeNode = objTreeNodeObject
                            Me.ISScanProfile = True
                            AddAllWksAccountsListToListView(objTreeNodeObject, NodeText, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                        Else
                            DomainName = String.Empty
                            If (Not objTreeNodeObject.Parent Is Nothing) Then
                                DomainName = objTreeNodeObject.Parent.Text
                            End If
                            CollectAllPrincipalAccounts(DomainName, NodeText, False)
                            Me.ServerName = NodeText
                            Me.ReferenceTreeNode = objTreeNodeObject
                            Me.ISScanProfile = True
                            AddAllWksAccountsListToListView(objTreeNodeObject, NodeText, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                        End If
                    End If
                End If
                ' Expanding a "rootscan" node enumerates every "scanserver" beneath it at once,
                ' not only the node that was expanded.
                If (objTreeNodeObject.Tag = "rootscan") Then
                    TraverseEachServerNodeAndEnumerateUsers(objTreeNodeObject)
                End If
                Application.DoEvents()
                MainForm.msg.Text = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Check marks are simulated with image keys rather than the TreeView's own checkboxes. After
    ''' the toggle, the handler re-evaluates OK, fans the new image out to a server's direct
    ''' children and updates the parents through SetParentNodeChkImage. With On Error Resume Next, a
    ''' failing statement is skipped and the handler goes on with the next one.
    ''' </summary>
    Private Sub tvwUserListServers_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick
        Dim g_intServerCount As Short
        Dim objTreeNode As TreeNode
        objTreeNode = e.Node
        On Error Resume Next
        If (SelectAll = True) Then Exit Sub
        ' For checkbox-image nodes, one click after an expand or a collapse is swallowed. Example:
        ' expanding sets gblnAlertParents True, the click that follows returns here and clears
        ' both flags, and the next click then toggles normally.
        If (objTreeNode.ImageKey = "unchecked1") Or (objTreeNode.ImageKey = "checked1") Then
            If (gblnAlertParents = True) Then
                gblnAlertParents = False
                gblnSelectTriggered = False
                Exit Sub
            End If
            If (gblnSelectTriggered = True) Then
                gblnSelectTriggered = False
                gblnAlertParents = False
                Exit Sub
            End If
        End If
        ' The node is selected first because the toggle below writes through SelectedNode.
        tvwUserListServers.SelectedNode = objTreeNode
        ' ImageKey and SelectedImageKey are both switched, so the mark looks the same whether or
        ' not the node is highlighted.
        If (objTreeNode.ImageKey = "unchecked1") Then
            tvwUserListServers.SelectedNode.ImageKey = "checked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "checked1"
        ElseIf (objTreeNode.ImageKey = "checked1") Then
            tvwUserListServers.SelectedNode.ImageKey = "unchecked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "unchecked1"
        End If
        ' OK is recomputed after every toggle, so it tracks the current state of the whole tree.
        OkButton.Enabled = AtleastOneItemSelected()
        ' Checking a "rootscan" node loads accounts for all of its scan servers, so the checked
        ' profile has children to show.
        If (objTreeNode.Tag = "rootscan" And (objTreeNode.ImageKey = "checked1")) Then
            TraverseEachServerNodeAndEnumerateUsers(objTreeNode)
        End If
        ' A leaf has no children to cascade to, so only its ancestors' images are updated and the
        ' count moves by one according to the Checked property, not the image.
        If (objTreeNode.GetNodeCount(False) = 0) Then
            SetParentNodeChkImage(objTreeNode)
            If (objTreeNode.Checked = True) Then
                g_intNodeCount += 1
            Else
                g_intNodeCount -= 1
            End If
        Else
            ' Only the direct children of a server node are switched to the parent's new image.
            ' Only their ImageKey is changed, so grandchildren and the SelectedImageKey of the
            ' children keep their old values.
            If (objTreeNode.Tag = "server" Or objTreeNode.Tag = "scanserver") Then
                Dim subNodes As TreeNode
                If (objTreeNode.ImageKey = "checked1") Then
                    If (objTreeNode.Nodes.Count > 0) Then
                        For Each subNodes In objTreeNode.Nodes
                            If (subNodes.ImageKey = "unchecked1") Then
                                subNodes.ImageKey = "checked1"
                            End If
                        Next
                    End If
                ElseIf (objTreeNode.ImageKey = "unchecked1") Then
                    If (objTreeNode.Nodes.Count > 0) Then
                        For Each subNodes In objTreeNode.Nodes
                            If (subNodes.ImageKey = "checked1") Then
                                subNodes.ImageKey = "unchecked1"
                            End If
                        Next
                    End If
                End If
            End If
            ' A root node has no parent to recompute, so SetParentNodeChkImage is called only
            ' below the root.
            If (Not objTreeNode.Parent Is Nothing) Then
                SetParentNodeChkImage(objTreeNode)
            End If
            If (objTreeNode.Checked = True) Then
                g_intNodeCount += g_intServerCount
            Else
                g_intNodeCount -= g_intServerCount
            End If
        End If
    End Sub
    ''' <summary>
    ''' Walks every root and its descendants depth-first and stops at the first match. A node counts
    ''' only if its image is "checked1" and it is tagged "server", "scanserver", "rootscan",
    ''' "scanuserserver" or with the account prefix that AddItem writes. A checked domain on its own
    ''' therefore does not count. Example: Domain (unchecked) &gt; DC &gt; FS01 (checked1, "server")
    ''' returns True from the recursion.
    ''' </summary>
    Private Function AtleastOneItemSelected() As Boolean
        Dim ObjNode As TreeNode
        Dim Type As String
        Dim blnExists As Boolean
        For Each ObjNode In tvwUserListServers.Nodes
            Type = ObjNode.Tag
            If (ObjNode.ImageKey = "checked1") Then
                If (ObjNode.Tag = "server" Or ObjNode.Tag = "scanserver" Or ObjNode.Tag = "rootscan" Or ObjNode.Tag = "scanuserserver") Or Type.StartsWith("*$^&@") Then
                    Return True
                End If
            End If
            CheckInParentNode(ObjNode, blnExists)
            If blnExists = True Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' blnExists works both as the result and as the signal to stop early: once it is True, every
    ''' level of the recursion exits without visiting the remaining siblings.
    ''' </summary>
    Private Sub CheckInParentNode(ByVal ObjNode As TreeNode, ByRef blnExists As Boolean)
        Dim Type As String
        Dim objNodes As TreeNode
        Type = ObjNode.Tag
        If (ObjNode.ImageKey = "checked1") Then
            If (ObjNode.Tag = "server" Or ObjNode.Tag = "scanserver" Or ObjNode.Tag = "rootscan" Or ObjNode.Tag = "scanuserserver") Or Type.StartsWith("*$^&@") Then
                blnExists = True
                Exit Sub
            End If
        End If
        For Each objNodes In ObjNode.Nodes
            CheckInParentNode(objNodes, blnExists)
            If blnExists = True Then Exit Sub
        Next
    End Sub
    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode)
        Dim SelBkMrk As Short
        Dim AryDCInValidLst As List(Of String)
        ' The text left after "Report" is removed from REPORT_ID is converted implicitly to a
        ' Short. For example, "Report225" gives 225 and passes the > 220 test, while a non-numeric
        ' remainder throws on conversion.
        SelBkMrk = Replace(REPORT_ID, "Report", "")
        If (SelBkMrk > 220) Then
            AryDCInValidLst = New List(Of String)
            If (AryDCInValidLst.Contains(strServerName) = False) Then
                AryDCInValidLst.Add(strServerName)
            End If
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Runs the Enumerator's user and group collection for a single server. GObj_DataHandler's
    ''' resource and tab are set before the Enumerator receives that handler. The Enumerator tables
    ''' are checked according to the backend type, and the domain's stored credentials are looked up
    ''' before the call. Errors are logged under the name "CollectAllUserAndGroupAccounts".
    ''' </summary>
    Private Sub CollectUsersAndGroups(ByVal strServerName As String, ByVal DomainName As String, ByVal blnIsDC As Boolean)
        Dim objEnumeratorObject As Enumerator
        Dim UserName As String
        Dim Password As String
        Try
            GObj_DataHandler.GStr_Resource = "Reports"
            GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            objEnumeratorObject = New Enumerator
            objEnumeratorObject.GObj_DataHandler = GObj_DataHandler
            objEnumeratorObject.ConnectionMGRObject = gobjConnectionMGR
            ' Passes the dialog's window handle to the Enumerator as a 32-bit integer.
            objEnumeratorObject.PermissionsReportFolderNameWindowHandle = Me.Handle.ToInt32
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess) Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.SQLServer) Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            UserName = String.Empty
            Password = String.Empty
            ADConnectionManager.GetUserNamePasswordForDomain(DomainName, UserName, Password)
            ' A user name without a password is dropped, so the Enumerator receives either both
            ' credentials or neither.
            If (String.IsNullOrEmpty(Password) = True) Then
                UserName = String.Empty
            End If
            objEnumeratorObject.CollectUsersAndGroups(strServerName, DomainName, UserName, Password, blnIsDC)
            objEnumeratorObject = Nothing
        Catch objError As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllUserAndGroupAccounts")
        End Try
    End Sub
    Public Sub AddAllItems()
        Try

        Catch objError As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddAllItems")
        End Try
    End Sub
    ''' <summary>
    ''' Runs as a marquee process that cannot be cancelled. "AddAllDCAccounts" and
    ''' "AddAllWKAccounts" repeat the last load by reading ServerName, ReferenceTreeNode and
    ''' ISScanProfile, so those properties must be set before the process starts. Names that are not
    ''' listed do nothing.
    ''' </summary>
    Private Sub objStatusUpdater_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Try
            Dim ProcessName As String = e.ProcessName
            Select Case ProcessName

                Case "AddItems"
                    AddAllItems()

                Case "AddAllDCAccounts"
                    AddDCAllAccountsListToListView(ReferenceTreeNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), ISScanProfile)

                Case "AddAllWKAccounts"
                    AddAllWksAccountsListToListView(ReferenceTreeNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), ISScanProfile)

            End Select
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "objStatusUpdater_ProcessStart")
        End Try
    End Sub
    ''' <summary>
    ''' Copies each source item whose text is not yet in the target, together with the text and tag
    ''' of its second column. Items that are already present are left as they are, so running it
    ''' twice adds nothing new.
    ''' </summary>
    Private Sub AllSelectedEnumAccounts(ByRef SourceLstView As ListView, ByRef TargetLstView As ListView)
        Dim objTargetLstItem As New ListViewItem
        Dim objSource As ListViewItem
        Dim TargetAccName As String = String.Empty
        Dim Tag As String = String.Empty
        Try
            For Each objSource In SourceLstView.Items
                If (ListItemPresent(TargetLstView, objSource.Text) = False) Then
                    objTargetLstItem = TargetLstView.Items.Add(objSource.Text, objSource.Text, "")
                    If (objTargetLstItem.SubItems.Count > 2) Then
                        TargetAccName = objSource.SubItems(1).Text
                        Tag = objSource.SubItems(1).Tag
                        objTargetLstItem.SubItems(0).Text = TargetAccName
                        objTargetLstItem.SubItems(0).Tag = Tag
                    Else
                        Dim SubItem As New ListViewItem.ListViewSubItem
                        TargetAccName = objSource.SubItems(1).Text
                        SubItem.Text = TargetAccName
                        SubItem.Tag = objSource.SubItems(1).Tag
                        objTargetLstItem.SubItems.Insert(1, SubItem)
                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AllSelectedEnumAccounts")
        End Try
    End Sub
    ''' <summary>
    ''' Adds each account as a child node of ReferenceNode rather than as a ListView row. Rows are
    ''' read whose ServerName equals "\\" plus the server, passed through Quotes: server FS01
    ''' matches \\FS01. The Access path uses tblDCAllAccounts in the file strDBName; SQL Server uses
    ''' [strDBName].dbo.[EnumerationtblDCAllAccounts]. With On Error Resume Next, a failed open
    ''' leaves the tree unchanged.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef strServerName As String, ByRef strDBName As String, ByVal IsProfile As Boolean)
        'DESCRIPTION : Load Domain wide accounts.
        'ARGUMENTS   : ReferenceNode,ServerName,BackEndDatabase, strDBName
        On Error Resume Next
        Dim sSQL As String = String.Empty
        Dim dbconn, RS As Object
        dbconn = Nothing
        RS = Nothing
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess) Then
            sSQL = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & Quotes("\\" + strServerName)
        ElseIf (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.SQLServer) Then
            sSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & Quotes("\\" + strServerName)
        End If
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess) Then
            dbconn = CreateObject("ADODB.Connection")
            RS = CreateObject("ADODB.Recordset")
            If OpenConnection(dbconn, strDBName) = True Then
                If OpenRecordSet(RS, sSQL, dbconn, CursorType.adOpenForwardOnly, LockType.adLockBatchOptimistic) = True Then
                    ' The recordset is read forward only. Each row reports its progress, then is
                    ' added through Me.Invoke, which runs AddItem on the UI thread and directly
                    ' when the caller is already on it.
                    Do Until RS.EOF
                        If _cancel Then
                            Exit Do
                        End If
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & RS("Account Name").value.ToString)
                        ' AddItem ignores names that are already under the node, so loading the
                        ' same server again adds no duplicate children.
                        Me.Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, RS("Account Name").value.ToString, RS("Account Type").value.ToString, IsProfile)
                        RS.MoveNext()
                    Loop
                End If
            End If
            ' The Access connection is closed whether or not it opened. In the SQL Server branch
            ' below, the connection is closed only after a successful open.
            CloseConnection(dbconn)
        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.SQLServer Then
            If OpenDBConnectionEx(dbconn, strDBName) = True Then
                If OpenRecordsetEx(dbconn, RS, sSQL) = True Then
                    Do Until RS.EOF
                        If _cancel Then
                            Exit Do
                        End If
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & RS("Account Name").value.ToString)
                        Me.Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, RS("Account Name").value.ToString, RS("Account Type").value.ToString, IsProfile)
                        RS.MoveNext()
                    Loop
                End If
                CloseDBConnectionEx(dbconn)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds a row with FirstColVal as its text and SecColVal as its second column; ThirdColVal is
    ''' stored as that column's Tag, not displayed.
    ''' </summary>
    Private Sub AddAllAccountsListVw(ByRef objTargetLstView As ListView, ByVal FirstColVal As String, ByVal SecColVal As String, ByVal ThirdColVal As String)
        Dim objItem As ListViewItem
        objItem = objTargetLstView.Items.Add(FirstColVal, FirstColVal, "")
        If (objItem.SubItems.Count > 1) Then
            objItem.SubItems(0).Text = SecColVal
            objItem.SubItems(0).Tag = ThirdColVal
        Else
            Dim objNewSubItem2 As New ListViewItem.ListViewSubItem
            objNewSubItem2.Text = SecColVal
            objNewSubItem2.Tag = ThirdColVal
            objItem.SubItems.Insert(1, objNewSubItem2)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors AddDCAllAccountsListToListView but reads tblAllAccounts, or
    ''' EnumerationtblAllAccounts on SQL Server, which is filled by CollectAllPrincipalAccounts. The
    ''' "\\" prefix, the cancel check, the status update and the Invoke of AddItem work the same
    ''' way.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef ServerName As String, ByRef strDBName As String, ByVal IsProfile As Boolean)
        'DESCRIPTION : To add all local system accounts.
        'ARGUMENTS   :  ReferenceNode,ServerName,BackEndDatabase, strDBName

        On Error Resume Next
        Dim sSQL As String = String.Empty
        Dim dbconn, RS As Object
        dbconn = Nothing
        RS = Nothing
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess) Then
            sSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & Quotes("\\" & ServerName)
        ElseIf (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.SQLServer) Then
            sSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName]= " & Quotes("\\" & ServerName)
        End If
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess) Then
            dbconn = CreateObject("ADODB.Connection")
            RS = CreateObject("ADODB.Recordset")
            If OpenConnection(dbconn, strDBName) = True Then
                If OpenRecordSet(RS, sSQL, dbconn, CursorType.adOpenForwardOnly, LockType.adLockBatchOptimistic) = True Then
                    Do Until RS.EOF
                        If _cancel Then
                            Exit Do
                        End If
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & RS("Account Name").value.ToString)
                        Me.Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, RS("Account Name").value.ToString, RS("Account Type").value.ToString, IsProfile)
                        RS.MoveNext()
                    Loop
                End If
            End If
            CloseConnection(dbconn)
        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.SQLServer Then
            If OpenDBConnectionEx(dbconn, strDBName) = True Then
                If OpenRecordsetEx(dbconn, RS, sSQL) = True Then
                    Do Until RS.EOF
                        If _cancel Then
                            Exit Do
                        End If
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & RS("Account Name").value.ToString)
                        Me.Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, RS("Account Name").value.ToString, RS("Account Type").value.ToString, IsProfile)
                        RS.MoveNext()
                    Loop
                End If
                CloseDBConnectionEx(dbconn)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Wraps one target in the parallel arrays that Enumerator.Collect takes. ReDim (Count + 1)
    ''' with Count 0 gives arrays of length two, and only index 0 is filled. Credentials are looked
    ''' up by strServerName, while the DomainName argument becomes the target.
    ''' </summary>
    Private Sub CollectAllPrincipalAccounts(ByVal strServerName As String, ByVal DomainName As String, ByVal blnIsDC As Boolean)
        ' Collect all users and groups based on server or workstation
        Dim arrFeature() As String = Nothing
        Dim arrUserName() As String = Nothing
        Dim arrPassword() As String = Nothing
        Dim Password As String
        Dim UserName As String
        Dim Path As String
        Dim objEnumeratorObject As Enumerator
        Dim Count As Short = 0
        Try
            GObj_DataHandler.GStr_Resource = "Power Search"
            GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            objEnumeratorObject = New Enumerator
            objEnumeratorObject.GObj_DataHandler = GObj_DataHandler
            Count = 0
            ReDim arrFeature(Count + 1)
            ReDim arrUserName(Count + 1)
            ReDim arrPassword(Count + 1)
            Path = DomainName
            ' Only the part after the first backslash is kept: "CORP\FS01" becomes "FS01", and
            ' text without a backslash passes through unchanged.
            If (Not InStr(Path, "\") = 0) Then
                Path = Mid(Path, InStr(Path, "\") + 1)
            End If
            arrFeature(Count) = Path
            UserName = String.Empty
            Password = String.Empty
            ADConnectionManager.GetUserNamePasswordForDomain(strServerName, UserName, Password)
            arrUserName(Count) = UserName
            arrPassword(Count) = Password
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess) Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.SQLServer) Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            objEnumeratorObject.Collect(arrFeature, arrUserName, arrPassword, blnIsDC)
        Catch objError As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllPrincipalAccounts")
        Finally
            objEnumeratorObject = Nothing
            arrFeature = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Binds a DataGridView to DC account rows for several servers. strServerName is placed inside
    ''' IN ( ) as given, so it must already be a quoted, comma-separated list such as '\\A','\\B'.
    ''' Rows already bound to the grid are merged into the new result, so repeated calls add to what
    ''' is shown.
    ''' </summary>
    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        Dim sSQL As String = String.Empty
        Dim adapter As OleDb.OleDbDataAdapter
        Dim sqladapter As SqlClient.SqlDataAdapter
        Dim objconnection As OleDb.OleDbConnection
        Dim sqlconnection As SqlClient.SqlConnection
        Dim objDataset As DataSet
        Dim objDataTable As DataTable
        On Error Resume Next
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess Then
            sSQL = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [tblDCAllAccounts] where [ServerName] in  (" & strServerName & ")"
        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.SQLServer Then
            sSQL = "Select [Account Name],[Account Type],[ServerName] as [Server Name]  from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] in  (" & strServerName & ")"
        End If
        'setting the datasource
        objconnection = Nothing
        adapter = Nothing
        sqlconnection = Nothing
        objDataTable = New DataTable
        ' An existing DataSource is taken as the DataTable to merge, which requires it to convert
        ' to a DataTable.
        If objgrdview.DataSource IsNot Nothing Then
            objDataTable = objgrdview.DataSource
        Else
            objgrdview.DataSource = Nothing
        End If
        If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess) Then
            If OpenOLEDBConnection(objconnection, strDBName) = True Then
                adapter = New OleDb.OleDbDataAdapter(sSQL, objconnection)
                objDataset = New DataSet
                adapter.Fill(objDataset, "ResultTable")
                ' The merge happens only when the old table has rows, so a first load binds the
                ' query result alone.
                If (Not objDataTable Is Nothing) And (objDataTable.Rows.Count > 0) Then
                    objDataset.Tables("ResultTable").Merge(objDataTable)
                End If
                If objDataset.Tables.Contains("ResultTable") Then
                    objgrdview.DataSource = objDataset.Tables("ResultTable")
                Else
                    WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDCAllAccountsListToListView")
                End If
            End If
            CloseOLEDBConnection(objconnection)
        ElseIf (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.SQLServer) Then
            ' The connection opens without a database name; the query qualifies the table with
            ' strDBName instead.
            If OpenSQLConnection(sqlconnection, "") = True Then
                sqladapter = New SqlClient.SqlDataAdapter(sSQL, sqlconnection)
                objDataset = New DataSet
                sqladapter.Fill(objDataset, "ResultTable")
                If (Not objDataTable Is Nothing) And (objDataTable.Rows.Count > 0) Then
                    objDataset.Tables("ResultTable").Merge(objDataTable)
                End If
                If objDataset.Tables.Contains("ResultTable") Then
                    objgrdview.DataSource = objDataset.Tables("ResultTable")
                Else
                    WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDCAllAccountsListToListView")
                End If
                sqladapter = Nothing
            End If
            CloseSQLConnection(sqlconnection, False)
        End If
    End Sub
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub
    ''' <summary>
    ''' No Handles clause wires this handler. In local-domain mode it adds the domains to the tree
    ''' without clearing it first.
    ''' </summary>
    Private Sub cmdRfl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If (ADConnectionManager.EnumerationMode = ProfileMode.LocalDomain) Then
            Dim DomainWithDNPath As String = ""
            Dim blnIsSingleDCPerDomain As Boolean = False
            ADConnectionManager.GetBindingOptions(DomainWithDNPath, blnIsSingleDCPerDomain, Nothing)
            FillTreeWithDomains(tvwUserListServers, False, False, "computers", False)
        End If
    End Sub
    Public Shared Sub AddItem(ByVal ReferenceNode As TreeNode, ByVal values As String, ByVal Type As String, ByVal isProfile As Boolean)
        Try
            If Not ReferenceNode.Nodes.ContainsKey("*$^&@" + values) Then
                ReferenceNode.Nodes.Add("*$^&@" + values, values, "unchecked1", "unchecked1")
                ReferenceNode.Nodes("*$^&@" + values).Tag = "*$^&@" + Type
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddItem")
        End Try
    End Sub
    Private Sub FindButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindButton.Click
        ' A blank or whitespace-only search leaves the highlights as they are.
        If String.IsNullOrEmpty(SearchBox.Text.Trim) = False Then
            FindTreeViewItem(SearchBox.Text, tvwUserListServers)
        End If
    End Sub
    ''' <summary>
    ''' Paints matching nodes yellow and non-matching ones white, but only nodes whose image is
    ''' "checked1", "unchecked1" or "users"; nodes with other images keep their colour. Matching is
    ''' a case-insensitive substring test, which already covers the StartsWith and Equals cases:
    ''' "adm" matches "Domain Admins". SearchSubNodes is then called on each root.
    ''' </summary>
    Public Function FindTreeViewItem(ByVal strItemText As String, ByRef tvwItem As TreeView, Optional ByVal blnIgnore As Boolean = False) As Object
        Dim objTreeNode As TreeNode
        Dim m_blnFound As Boolean = False
        Dim strTempNodeText As String
        Try
            For Each objTreeNode In tvwItem.Nodes
                If (objTreeNode.ImageKey = "checked1") Or (objTreeNode.ImageKey = "unchecked1") Or objTreeNode.ImageKey = "users" Then
                    strTempNodeText = LCase(objTreeNode.Text)
                    If strTempNodeText.Contains(LCase(strItemText)) Or strTempNodeText.StartsWith(strItemText, StringComparison.InvariantCultureIgnoreCase) Or String.Equals(objTreeNode.Text, strItemText, StringComparison.InvariantCultureIgnoreCase) Then
                        objTreeNode.BackColor = Color.Yellow
                    Else
                        objTreeNode.BackColor = Color.White
                    End If
                End If
                SearchSubNodes(objTreeNode, strItemText, blnIgnore)
            Next
        Catch objError As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindTreeViewItem")
        End Try
        Return m_blnFound
    End Function
    ''' <summary>
    ''' Applies the same test to a node and to all of its descendants recursively. Because it also
    ''' tests the node it is given, each root is coloured a second time with the same result.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef Node As TreeNode, ByVal strSearchText As String, ByVal blnIgnore As Boolean)
        Dim strTempNodeText As String
        Dim objTreeSubNode As TreeNode
        Try
            If (Node.ImageKey = "checked1") Or (Node.ImageKey = "unchecked1") Or Node.ImageKey = "users" Then
                strTempNodeText = LCase(Node.Text)
                If strTempNodeText.Contains(LCase(strSearchText)) Or strTempNodeText.StartsWith(strSearchText, StringComparison.InvariantCultureIgnoreCase) Or String.Equals(Node.Text, strSearchText, StringComparison.InvariantCultureIgnoreCase) Then
                    Node.BackColor = Color.Yellow
                Else
                    Node.BackColor = Color.White
                End If
            End If
            If Node.Nodes.Count > 0 Then
                For Each objTreeSubNode In Node.Nodes
                    SearchSubNodes(objTreeSubNode, strSearchText, blnIgnore)
                Next
            End If
        Catch objError As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSubNodes")
        End Try
    End Sub
    Private Sub ClearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        ' Only the text is cleared; the yellow highlights stay until the next search.
        SearchBox.Clear()
    End Sub
    ''' <summary>
    ''' No Handles clause wires this handler. It empties the tree and sets the button's visibility
    ''' without filling the tree again.
    ''' </summary>
    Private Sub cboHostOption_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            tvwUserListServers.Nodes.Clear()
            If (ADConnectionManager.EnumerationMode = ProfileMode.LocalDomain) Then
                AddDomainsButton.Visible = True
            Else
                AddDomainsButton.Visible = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboHostOption_SelectedIndexChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Repeats the two fill calls made by Load, in the same order, but on the existing tree without
    ''' clearing it.
    ''' </summary>
    Private Sub AddDomainsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddDomainsButton.Click
        If (ADConnectionManager.EnumerationMode = ProfileMode.LocalDomain) Then
            Dim DomainWithDNPath As String = ""
            Dim blnIsSingleDCPerDomain As Boolean = False
            ADConnectionManager.GetBindingOptions(DomainWithDNPath, blnIsSingleDCPerDomain, Nothing)
            FillTreeWithScanProfileComputersWithDomains(tvwUserListServers, False, False, "computers", True, True)
            FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "computers", False)
        End If
    End Sub
    ''' <summary>
    ''' Enumerates every direct child tagged "scanserver", choosing the DC or workstation path by
    ''' the tag of its parent, which is RootNode itself. Every child is then searched recursively,
    ''' so nested scan servers are reached too. Errors from any level land in this Try and stop the
    ''' remaining traversal.
    ''' </summary>
    Public Sub TraverseEachServerNodeAndEnumerateUsers(ByRef RootNode As TreeNode)
        Dim objsubNodes As TreeNode
        Dim NodeText As String
        Dim DomainName As String
        Dim ServerName As String
        Try
            If (RootNode.Nodes.Count > 0) Then
                For Each objsubNodes In RootNode.Nodes
                    If (objsubNodes.Tag = "scanserver") Then
                        If Not (objsubNodes.Parent Is Nothing) Then
                            If (objsubNodes.Parent.Tag = "DC") Then
                                If (Not objsubNodes.Parent Is Nothing) Then
                                    NodeText = objsubNodes.Parent.Text
                                    Me.ServerName = objsubNodes.Text
                                    CollectUsersAndGroups(Me.ServerName, NodeText, False)
                                    Me.ReferenceTreeNode = objsubNodes
                                    Me.ISScanProfile = True
                                    AddDCAllAccountsListToListView(objsubNodes, Me.ServerName, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                                Else
                                    DomainName = String.Empty
                                    If (Not objsubNodes.Parent Is Nothing) Then
                                        DomainName = objsubNodes.Parent.Text
                                    End If
                                    CollectAllPrincipalAccounts(DomainName, Me.ServerName, False)
                                    Me.ServerName = Me.ServerName
                                    Me.ReferenceTreeNode = objsubNodes
                                    AddAllWksAccountsListToListView(objsubNodes, Me.ServerName, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                                End If
                            ElseIf (objsubNodes.Parent.Tag = "WKC") Then
                                ServerName = String.Empty
                                If (Not objsubNodes.Parent Is Nothing) Then
                                    ServerName = objsubNodes.Parent.Text
                                End If
                                CollectAllPrincipalAccounts(ServerName, Me.ServerName, False)
                                Me.ServerName = Me.ServerName
                                Me.ReferenceTreeNode = objsubNodes
                                AddAllWksAccountsListToListView(objsubNodes, Me.ServerName, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                            Else
                                ServerName = String.Empty
                                If (Not objsubNodes.Parent Is Nothing) Then
                                    ServerName = objsubNodes.Parent.Text
                                End If
                                CollectAllPrincipalAccounts(ServerName, Me.ServerName, False)
                                Me.ServerName = Me.ServerName
                                Me.ReferenceTreeNode = objsubNodes
                                AddAllWksAccountsListToListView(objsubNodes, Me.ServerName, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                            End If
                        End If
                    End If
                    ' This also recurses into the account nodes just added by the loaders; they
                    ' carry the AddItem prefix in their tags, so they are skipped.
                    For Each objChildNode As TreeNode In objsubNodes.Nodes
                        TraverseSubNodeAndEnumerateUsers(objChildNode)
                    Next
                Next
            End If
        Catch objError As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSharesToTreeView")
        End Try
    End Sub
    ''' <summary>
    ''' Handles one node the way TraverseEachServerNodeAndEnumerateUsers handles its direct
    ''' children, then recurses depth-first into the node's children. It has no Try, so exceptions
    ''' propagate to the calling traversal, where they are logged.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateUsers(ByRef SubNode As TreeNode)
        Dim objsubNodes As TreeNode
        Dim NodeText As String
        Dim DomainName As String
        Dim ServerName As String
        If (SubNode.Tag = "scanserver") Then
            If Not (SubNode.Parent Is Nothing) Then
                If (SubNode.Parent.Tag = "DC") Then
                    If (Not SubNode.Parent Is Nothing) Then
                        NodeText = SubNode.Parent.Text
                        Me.ServerName = SubNode.Text
                        CollectUsersAndGroups(Me.ServerName, NodeText, False)
                        Me.ReferenceTreeNode = SubNode
                        AddDCAllAccountsListToListView(SubNode, Me.ServerName, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                    Else
                        DomainName = String.Empty
                        If (Not SubNode.Parent Is Nothing) Then
                            DomainName = SubNode.Parent.Text
                        End If
                        CollectAllPrincipalAccounts(DomainName, Me.ServerName, False)
                        Me.ServerName = Me.ServerName
                        Me.ReferenceTreeNode = SubNode
                        AddAllWksAccountsListToListView(SubNode, Me.ServerName, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                    End If
                ElseIf (SubNode.Parent.Tag = "WKC") Then
                    ServerName = String.Empty
                    If (Not SubNode.Parent Is Nothing) Then
                        ServerName = SubNode.Parent.Text
                    End If
                    CollectAllPrincipalAccounts(ServerName, Me.ServerName, False)
                    Me.ServerName = Me.ServerName
                    Me.ReferenceTreeNode = SubNode
                    AddAllWksAccountsListToListView(SubNode, Me.ServerName, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                Else
                    ServerName = String.Empty
                    If (Not SubNode.Parent Is Nothing) Then
                        ServerName = SubNode.Parent.Text
                    End If
                    CollectAllPrincipalAccounts(ServerName, Me.ServerName, False)
                    Me.ServerName = Me.ServerName
                    Me.ReferenceTreeNode = SubNode
                    AddAllWksAccountsListToListView(SubNode, Me.ServerName, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.DatabaseType.MSAccess, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                End If
            End If
        End If
        ' The children are read after any accounts have been added under this node, so those
        ' account nodes are visited as well and simply match no tag.
        If (SubNode.Nodes.Count > 0) Then
            For Each objsubNodes In SubNode.Nodes
                TraverseSubNodeAndEnumerateUsers(objsubNodes)
            Next
        End If
    End Sub
End Class
End Namespace
