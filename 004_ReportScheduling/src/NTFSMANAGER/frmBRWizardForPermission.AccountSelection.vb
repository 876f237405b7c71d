' Drives the account-selection step of the permission wizard. It walks host and domain tree views
' for checked nodes and gathers checked computers into a dictionary that maps computer name to
' domain. It then fills lvwSelectedAccounts from account tables in either an Access (MDB) or a SQL
' Server enumeration database. The status updater's ProcessStart event picks the work by process
' name. For "AddAllDCAccounts" it loads the accounts of every key in SelectedDC and then in
' SelectedWk. Both loaders skip names already listed and stop early once the ProcessCancel handler
' sets _cancelRequested. Failures are logged through mGlob.WriteToLog rather than raised to
' callers.
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Windows.Application.DataManagement
Imports Pelvera.Windows.UserActivityTracker
Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Security.AccessControl.Win32
Imports Pelvera.Windows.Security.AccessControl
Imports NTFSManagerCommon
Imports System.Linq
Imports System.Collections.Generic
Imports Pelvera.NTFSManager.Analyser
Imports VB6 = Microsoft.VisualBasic.Compatibility
Imports Pelvera.NTFSManager.DomainScanner
Imports Pelvera.NTFSManager.Common
Imports ReportScheduling
Namespace NTFSMANAGER
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

#Region " Define your variables Here for this Form"

#End Region

#Region " Select Account Form MEthods"

    ''' <summary>
    ''' Walks parent nodes and their immediate children, logging errors through On Error. The result
    ''' comes only from blnChildNodewithchekSelect, which keeps its default False inside this
    ''' method. So a walk that reaches the end returns True. A Nothing tree, an empty tree, a
    ''' missing start node or a trapped error leaves the function at False.
    ''' </summary>
    Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        On Error GoTo Error_Handler
        Dim blnChildNodewithchekSelect As Boolean
        Dim blnChecked As Boolean
        Dim objChildNode As System.Windows.Forms.TreeNode
        Dim objParentNode As System.Windows.Forms.TreeNode
        Dim strHostName As String = String.Empty
        Dim strDomainName As String

        Dim dicUserNames As New Dictionary(Of String, String)

        If Not objTreeview Is Nothing Then
            If objTreeview.Nodes.Count > 0 Then

                ' In root-node mode the walk starts at the first child of Nodes(1), so the tree
                ' needs at least two top-level nodes there; otherwise it starts at Nodes(0) and
                ' its siblings.
                If blnHasRootNode = True Then
                    objParentNode = objTreeview.Nodes(1).FirstNode
                Else
                    objParentNode = objTreeview.Nodes(0)
                End If

                If Not objParentNode Is Nothing Then

                    While Not objParentNode Is Nothing

                        objChildNode = objParentNode.FirstNode

                        ' When a parent's first child carries the "torch" image key, its children
                        ' are not read; only the parent's own check state is looked at below.
                        If Not objChildNode.ImageKey = "torch" Then

                            While Not objChildNode Is Nothing

                                blnChecked = False

                                ' With check boxes shown, "checked" means the node's Checked
                                ' property; without them, an ImageKey of "checked" plays that
                                ' role, and IIf's Object result is converted to Boolean.
                                If objTreeview.CheckBoxes = True Then
                                    blnChecked = objChildNode.Checked
                                Else
                                    blnChecked = IIf(objChildNode.ImageKey = "checked", True, False)
                                End If

                                If blnChecked = True Then

                                    ' Each checked child overwrites these locals, so after the
                                    ' inner loop they hold the last checked host and its parent's
                                    ' text.
                                    If Not objChildNode.Parent Is Nothing Then
                                        strDomainName = objChildNode.Parent.Text

                                        strHostName = objChildNode.Text
                                    End If

                                End If

                                objChildNode = objChildNode.NextNode

                            End While

                        End If

                        blnChecked = False

                        If objTreeview.CheckBoxes = True Then
                            blnChecked = objParentNode.Checked
                        Else
                            blnChecked = IIf(objParentNode.ImageKey = "checked", True, False)
                        End If

                        If blnChecked = True Then
                            strDomainName = objParentNode.Text
                        End If

                        ' NextNode moves along siblings only and returns Nothing after the last
                        ' one, which ends the outer loop.
                        objParentNode = objParentNode.NextNode

                    End While

                    If blnChildNodewithchekSelect = False Then
                        EnumerateAndValidateHostSelection = True
                    Else
                        EnumerateAndValidateHostSelection = False
                    End If

                End If
            End If
        End If
        Exit Function
Error_Handler:
        ' After logging, the function returns its default False, because the return value is
        ' assigned only just before Exit Function.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "EnumerateAndValidateHostSelection")

    End Function

#End Region

#Region "Allow user to select the users from the HostsAssinged to Users treeview "

    ''' <summary>
    ''' Collects every checked node whose selected image is "greencomputer", at any depth, into
    ''' SelectedComputers. Checked nodes are offered to AddSelecetedPermisisonstoDictionary more
    ''' than once (here and again inside SearchSubNodes). Repeats add nothing because that method
    ''' ignores names already present.
    ''' </summary>
    Public Sub CollectSelectedEvalServers(ByRef tvwItems As TreeView, ByRef SelectedComputers As Dictionary(Of String, String))
        Try

            Dim objNodeItem As TreeNode

            For Each objNodeItem In tvwItems.Nodes
                If (objNodeItem.Checked) Then
                    AddSelecetedPermisisonstoDictionary(objNodeItem, SelectedComputers)
                End If

                SearchSubNodes(objNodeItem, SelectedComputers)

            Next

        Catch ex As Exception
            ' Entries added before an exception stay in the caller's dictionary, since it is
            ' filled in place.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "CollectSelectedEvalServers")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Only nodes whose SelectedImageKey equals "greencomputer" (case-insensitive) are added, keyed
    ''' by node text with the parent's text as value. A top-level node gets an empty domain. The
    ''' first entry for a name wins: "SRV1" under DOMAINA and again under DOMAINB keeps DOMAINA. The
    ''' dictionary's default comparer is case-sensitive, so "srv1" and "SRV1" would both be kept.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))

        Dim strComputerName As String = String.Empty
        Dim strImagetype As String = String.Empty
        Dim strDomainName As String = String.Empty

        Try

            strImagetype = CurrentNode.SelectedImageKey
            If (String.Equals("greencomputer", strImagetype, StringComparison.InvariantCultureIgnoreCase)) Then
                strComputerName = CurrentNode.Text
                If Not CurrentNode.Parent Is Nothing Then
                    strDomainName = CurrentNode.Parent.Text
                End If
                If SelectedComputers.ContainsKey(strComputerName) = False Then
                    SelectedComputers.Add(strComputerName, strDomainName)
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "AddSelecetedPermisisonstoList")
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Depth-first recursion whose depth equals the depth of the tree. Each child is checked here
    ''' and then again as PresentNode in its own call.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))

        Try
            Dim objChildNode As TreeNode

            If (PresentNode.Checked) Then
                AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
            End If

            If PresentNode.Nodes.Count > 0 Then

                For Each objChildNode In PresentNode.Nodes
                    If (objChildNode.Checked) Then
                        AddSelecetedPermisisonstoDictionary(objChildNode, SelectedComputers)
                    End If
                    SearchSubNodes(objChildNode, SelectedComputers)

                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "SearchSubNodes")
        Finally
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Scans only the top-level siblings of tvwSharedFolderListServers and stops at the first node
    ''' whose text equals strHostName. Nodes(0) requires the tree to hold at least one node.
    ''' </summary>
    Private Sub SelectSharedFolderNode(ByRef strHostName As String, Optional ByRef forceExpand As Boolean = False)

        Dim objNode As Windows.Forms.TreeNode
        Dim blnContinue As Boolean

        objNode = tvwSharedFolderListServers.Nodes(0)
        blnContinue = True

        While blnContinue And objNode IsNot Nothing
            If objNode.Text = strHostName Then
                ' Without forceExpand the match is only expanded. With it, Checked is set False
                ' and then True so the node ends checked whatever its prior state, and the click
                ' handler runs with a synthetic click that carries no mouse button.
                If Not forceExpand Then
                    objNode.Expand()
                Else
                    objNode.Checked = False
                    objNode.Checked = True
                    OnSharedFolderNodeClick(tvwSharedFolderListServers, New TreeNodeMouseClickEventArgs(objNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If
                blnContinue = False
            End If
            objNode = objNode.NextNode
        End While

    End Sub

    ''' <summary>
    ''' Shows the domain account loader modally. On OK it reads the users from the dialog's own
    ''' tvwUserListServers tree, which must happen before the dialog is disposed.
    ''' </summary>
    Private Sub LoadDomainAccountsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RefreshButton2.Click
        Dim dlgDomainAccounts As NTFSManagerDomainScanner.frmAccLoadDlg
        Dim dlgresult As DialogResult
        dlgDomainAccounts = New NTFSManagerDomainScanner.frmAccLoadDlg

        dlgresult = New DialogResult

        Try
            dlgresult = dlgDomainAccounts.ShowDialog()
            If dlgresult = Windows.Forms.DialogResult.OK Then
                CollectSelectedUsers(dlgDomainAccounts.tvwUserListServers, False, False)
            End If
            dlgDomainAccounts.Dispose()
            dlgDomainAccounts = Nothing
            ' Runs after both OK and cancel so the account buttons reflect the current list.
            UpdateAccountButtons()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "cmdLoadDomainAccounts_Click")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the selected servers only while GroupRadioButton is checked; the button state is
    ''' updated either way.
    ''' </summary>
    Private Sub HandleServerSelectionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            If GroupRadioButton.Checked = True Then
                GetSelectedServers(tvwUserListServers)
            Else
            End If
            UpdateAccountButtons()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "cmdLoadDomainAccounts_Click")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The account loaders test this flag before each record and leave their read loop once it is
    ''' set.
    ''' </summary>
    Private Sub OnProcessCanceling(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessCancelEventArgs) Handles objStatusUpdater.ProcessCancel
        _cancelRequested = True
    End Sub

    ''' <summary>
    ''' Invoked for the "AddItems" process name; its body performs no work, so that process only
    ''' shows the marquee.
    ''' </summary>
    Public Sub AddAllItems()
        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "AddAllItems")
        Finally

        End Try

    End Sub

#Region " Progress Bar Events "

    ''' <summary>
    ''' Disables cancelling and switches to an indeterminate marquee before dispatching on
    ''' e.ProcessName; names other than the two handled cases do nothing.
    ''' </summary>
    Private Sub OnStatusUpdaterProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart

        objStatusUpdater.CanCancel = False
        Dim ComputerName As String

        objStatusUpdater.MarqueeStyle = True

        Try

            Select Case e.ProcessName
                Case "AddItems"
                    AddAllItems()

                Case "AddAllDCAccounts"

                    ' Domain controller accounts load first, then workstation accounts. An account
                    ' name already listed from an earlier server is skipped, so the first server
                    ' read supplies that row.
                    For Each ComputerName In SelectedDC.Keys
                        ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both
                        ' called, but only the MDB or SQL name, according to the back end, is
                        ' passed on.
                        AddDCAllAccountsListToListView(ComputerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next

                    For Each ComputerName In SelectedWk.Keys
                        AddAllWksAccountsListToListView(ComputerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next
            End Select

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "objStatusUpdater_ProcessStart")
        Finally
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Copies source items into the destination by text, skipping any text already present there.
    ''' Each source item must have at least two subitems, because column 1 is read for every copied
    ''' item.
    ''' </summary>
    Private Sub CopyAccountItems(ByRef lstSourceView As ListView, ByRef lstDestView As ListView)
        Dim lstAccountItem As ListViewItem
        Dim lstNewItem As ListViewItem
        Dim blnResult As Boolean
        Dim strDescription As String
        Dim strDefaultValue As String
        Dim lstListViewSubItem As ListViewItem.ListViewSubItem

        lstNewItem = New ListViewItem
        strDescription = String.Empty
        strDefaultValue = String.Empty

        Try
            For Each lstAccountItem In lstSourceView.Items
                blnResult = ListItemPresent(lstDestView, lstAccountItem.Text)
                If blnResult = False Then

                    ' An item created by Items.Add(key, text, imageKey) normally has one subitem
                    ' (its own text), so the usual path is the Else branch.
                    lstNewItem = lstDestView.Items.Add(lstAccountItem.Text, lstAccountItem.Text, "")

                    If lstNewItem.SubItems.Count > 2 Then
                        strDescription = lstAccountItem.SubItems.Item(1).Text
                        strDefaultValue = lstAccountItem.SubItems.Item(1).Tag

                        lstNewItem.SubItems.Item(0).Text = strDescription
                        lstNewItem.SubItems.Item(0).Tag = strDefaultValue
                    Else
                        ' Inserts a second column carrying the source's column 1 text and Tag,
                        ' keeping the description and its stored value together.
                        lstListViewSubItem = New ListViewItem.ListViewSubItem

                        strDescription = lstAccountItem.SubItems.Item(1).Text

                        lstListViewSubItem.Text = strDescription
                        lstListViewSubItem.Tag = lstAccountItem.SubItems.Item(1).Tag
                        lstNewItem.SubItems.Insert(1, lstListViewSubItem)
                    End If

                End If

            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "AllSelectedEnumAccounts")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Loads one domain controller's accounts into lvwSelectedAccounts. On Error Resume Next makes
    ''' any failing statement be skipped and execution continue with the next.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next

        Dim strAllAccounts As String
        Dim rsAllAccounts As Object
        Dim conAllAccounts As Object
        strAllAccounts = String.Empty
        conAllAccounts = Nothing
        rsAllAccounts = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' The stored ServerName includes a UNC prefix, so "FS01" is matched as "\\FS01",
            ' quoted through Quotes.
            strAllAccounts = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' A "]" in the database name is doubled to fit the bracketed identifier: "Enum]X"
                ' becomes "[Enum]]X]".
                strAllAccounts = "Select [Account Name],[Account Type],[ServerName] from [" & Replace(strDBName, "]", "]]") & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
            End If
        End If

        ' The MDB path uses late-bound ADODB objects and a forward-only cursor, which reads each
        ' row once in order.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            conAllAccounts = CreateObject("ADODB.Connection")
            rsAllAccounts = CreateObject("ADODB.Recordset")

            If OpenConnection(conAllAccounts, strDBName) Then
                If OpenRecordSet(rsAllAccounts, strAllAccounts, conAllAccounts, CursorType.adOpenForwardOnly, LockType.adLockBatchOptimistic) = True Then

                    While Not rsAllAccounts.EOF
                        If _cancelRequested Then
                            Exit While
                        End If

                        If ListItemPresent(lvwSelectedAccounts, rsAllAccounts("Account Name").value.ToString) = False Then
                            AddAccountItem(lvwSelectedAccounts, rsAllAccounts("Account Name").value.ToString, rsAllAccounts("Account Type").value.ToString, rsAllAccounts("ServerName").value.ToString)
                            ' The added account is the last item, so it is selected; selections
                            ' build up across rows and servers.
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If

                        rsAllAccounts.MoveNext()
                    End While

                End If
            End If
            ' On the MDB path the connection is closed even when opening failed. The SQL path
            ' closes only a connection that opened.
            CloseConnection(conAllAccounts)
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If OpenDBConnectionEx(conAllAccounts, strDBName) Then
                    If OpenRecordsetEx(conAllAccounts, rsAllAccounts, strAllAccounts) = True Then
                        While Not rsAllAccounts.EOF
                            If _cancelRequested Then
                                Exit While
                            End If

                            If ListItemPresent(lvwSelectedAccounts, rsAllAccounts("Account Name").value.ToString) = False Then
                                AddAccountItem(lvwSelectedAccounts, rsAllAccounts("Account Name").value.ToString, rsAllAccounts("Account Type").value.ToString, rsAllAccounts("ServerName").value.ToString)
                                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                            End If

                            rsAllAccounts.MoveNext()
                        End While
                    End If
                    CloseDBConnectionEx(conAllAccounts)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds an item whose key and text are both the account name. A fresh item normally has one
    ''' subitem, so the Else path inserts a second column holding the account type, with the server
    ''' name in its Tag.
    ''' </summary>
    Private Sub AddAccountItem(ByRef objListView As ListView, ByVal strAccountName As String, ByVal strAccountType As String, ByVal strServerName As String)
        Dim lItem As ListViewItem

        lItem = objListView.Items.Add(strAccountName, strAccountName, "")
        If lItem.SubItems.Count > 1 Then
            lItem.SubItems(0).Text = strAccountType
            lItem.SubItems(0).Tag = strServerName
        Else
            Dim objSubItem As ListViewItem.ListViewSubItem
            objSubItem = New ListViewItem.ListViewSubItem
            objSubItem.Text = strAccountType
            objSubItem.Tag = strServerName
            lItem.SubItems.Insert(1, objSubItem)
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the domain controller loader, but it reads the workstation account tables
    ''' (tblAllAccounts or EnumerationtblAllAccounts) for one server.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)
        On Error Resume Next

        Dim strAllAccounts As String
        Dim rsAllAccounts As Object
        Dim conAllAccounts As Object
        strAllAccounts = String.Empty
        conAllAccounts = Nothing
        rsAllAccounts = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' As with domain controllers, the server is matched with its "\\" prefix, e.g. "WS07"
            ' as "\\WS07".
            strAllAccounts = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & Quotes("\\" & ServerName)
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strAllAccounts = "Select [Account Name],[Account Type],[ServerName] from [" & Replace(strDBName, "]", "]]") & "].dbo.[EnumerationtblAllAccounts] where [ServerName]= " & Quotes("\\" & ServerName)
            End If
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            conAllAccounts = CreateObject("ADODB.Connection")
            rsAllAccounts = CreateObject("ADODB.Recordset")

            If OpenConnection(conAllAccounts, strDBName) Then
                If OpenRecordSet(rsAllAccounts, strAllAccounts, conAllAccounts, CursorType.adOpenForwardOnly, LockType.adLockBatchOptimistic) = True Then

                    While Not rsAllAccounts.EOF
                        If _cancelRequested Then
                            Exit While
                        End If

                        If ListItemPresent(lvwSelectedAccounts, rsAllAccounts("Account Name").value.ToString) = False Then
                            AddAccountItem(lvwSelectedAccounts, rsAllAccounts("Account Name").value.ToString, rsAllAccounts("Account Type").value.ToString, rsAllAccounts("ServerName").value.ToString)
                            ' Selecting the newly appended last item marks every account this
                            ' loader adds, matching the domain controller loader.
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If

                        rsAllAccounts.MoveNext()
                    End While
                End If
            End If
            CloseConnection(conAllAccounts)
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If OpenDBConnectionEx(conAllAccounts, strDBName) Then
                    If OpenRecordsetEx(conAllAccounts, rsAllAccounts, strAllAccounts) = True Then
                        While Not rsAllAccounts.EOF
                            If _cancelRequested Then
                                Exit While
                            End If

                            If ListItemPresent(lvwSelectedAccounts, rsAllAccounts("Account Name").value.ToString) = False Then
                                AddAccountItem(lvwSelectedAccounts, rsAllAccounts("Account Name").value.ToString, rsAllAccounts("Account Type").value.ToString, rsAllAccounts("ServerName").value.ToString)
                                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                            End If

                            rsAllAccounts.MoveNext()
                        End While
                    End If
                    CloseDBConnectionEx(conAllAccounts)
                End If
            End If
        End If
    End Sub

End Class
End Namespace
