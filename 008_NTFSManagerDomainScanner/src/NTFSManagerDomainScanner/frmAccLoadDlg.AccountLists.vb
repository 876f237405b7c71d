#Region " Imports "

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Security.AccessControl
Imports System.DirectoryServices
Imports NTFSManagerCommon
Imports NTFSManagerCommon.Constants
Imports NTFSManagerCommon.mGlob
Imports ShareSelection
Imports Pelvera.Windows.Application.UI

#End Region

Namespace NTFSManagerDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

#Region " Class Constants "

#End Region

#Region " Member Variables "

#End Region

#Region " Public Methods "

    Public Sub AddDCAllAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef strServerName As String, ByRef strDBName As String, ByVal IsProfile As Boolean)
        On Error Resume Next

        Dim strQuery As String = String.Empty

        Dim objConn = Nothing
        Dim objRs = Nothing

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & NTFSManagerCommon.mGlob.Quotes("\\" & strServerName)

        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then

            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & NTFSManagerCommon.mGlob.Quotes("\\" & strServerName)

        End If

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

            objConn = CreateObject("ADODB.Connection")
            objRs = CreateObject("ADODB.Recordset")

            If OpenConnection(objConn, strDBName) = True Then

                If OpenRecordSet(objRs, strQuery, objConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockBatchOptimistic) = True Then

                    Do While Not objRs.EOF

                        If _isLoaded = True Then Exit Do

                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & objRs("Account Name").value.ToString)

                        Invoke(New AddNodeToTree(AddressOf AddItem), _
                            New Object() {ReferenceNode, objRs("Account Name").value.ToString, objRs("Account Type").value.ToString, IsProfile})

                        objRs.MoveNext()

                    Loop

                End If

            End If

            CloseConnection(objConn)

        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then

            If OpenDBConnectionEx(objConn, strDBName) = True Then

                If OpenRecordsetEx(objConn, objRs, strQuery) = True Then

                    Do While Not objRs.EOF

                        If _isLoaded = True Then Exit Do

                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & objRs("Account Name").value.ToString)

                        Invoke(New AddNodeToTree(AddressOf AddItem), _
                            New Object() {ReferenceNode, objRs("Account Name").value.ToString, objRs("Account Type").value.ToString, IsProfile})

                        objRs.MoveNext()

                    Loop

                End If

                CloseDBConnectionEx(objConn)

            End If

        End If

    End Sub

    Private Sub AddOrUpdateListViewItem(ByRef o As ListView, ByVal strAccountName As String, ByVal strDescription As String, ByVal Type As String)
        Dim objListItem As ListViewItem = o.Items(strAccountName)
        If objListItem Is Nothing Then objListItem = o.Items.Add(strAccountName, strAccountName, "")

        If objListItem.SubItems.Count > 1 Then
            objListItem.SubItems(1).Text = strDescription
            objListItem.SubItems(1).Tag = Type
        Else

            Dim objSubItem As New ListViewItem.ListViewSubItem

            objSubItem.Text = strDescription
            objSubItem.Tag = Type

            objListItem.SubItems.Insert(1, objSubItem)

        End If

    End Sub

    Public Sub AddAllWksAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef ServerName As String, ByRef strDBName As String, ByVal IsProfile As Boolean)

        On Error Resume Next

        Dim strQuery As String = String.Empty

        Dim objConn = Nothing
        Dim objRs = Nothing

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & NTFSManagerCommon.mGlob.Quotes("\\" & ServerName)

        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then

            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName]= " & NTFSManagerCommon.mGlob.Quotes("\\" & ServerName)

        End If

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

            objConn = CreateObject("ADODB.Connection")
            objRs = CreateObject("ADODB.Recordset")

            If OpenConnection(objConn, strDBName) = True Then

                If OpenRecordSet(objRs, strQuery, objConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockBatchOptimistic) = True Then

                    Do While Not objRs.EOF

                        If _isLoaded = True Then Exit Do

                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & objRs("Account Name").Value.ToString)

                        Invoke(New AddNodeToTree(AddressOf AddItem), _
                            New Object() {ReferenceNode, objRs("Account Name").Value.ToString, objRs("Account Type").Value.ToString, IsProfile})

                        objRs.MoveNext()

                    Loop

                End If

            End If

            CloseConnection(objConn)

        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then

            If OpenDBConnectionEx(objConn, strDBName) = True Then

                If OpenRecordsetEx(objConn, objRs, strQuery) = True Then

                    Do While Not objRs.EOF

                        If _isLoaded = True Then Exit Do

                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & objRs("Account Name").Value.ToString)

                        Invoke(New AddNodeToTree(AddressOf AddItem), _
                            New Object() {ReferenceNode, objRs("Account Name").Value.ToString, objRs("Account Type").Value.ToString, IsProfile})

                        objRs.MoveNext()

                    Loop

                End If

                CloseDBConnectionEx(objConn)

            End If

        End If

    End Sub

    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String)

        On Error Resume Next

        Dim objAdapter As OleDbDataAdapter
        Dim objConn As OleDbConnection

        Dim strQuery As String = String.Empty
        Dim objSqlConn As SqlConnection
        Dim objDataSet As DataSet
        Dim objDataAdapter As SqlDataAdapter

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [tblDCAllAccounts] where [ServerName] in " & _
                    " (" & strServerName & ")"

        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then

            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name] " & _
                    " from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] in " & _
                    " (" & strServerName & ")"

        End If

        objConn = Nothing
        objAdapter = Nothing
        objSqlConn = Nothing

        Dim objDT As New DataTable

        If Not objgrdview.DataSource Is Nothing Then

            objDT = CType(objgrdview.DataSource, DataTable)

        Else
            objgrdview.DataSource() = Nothing
        End If

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

            If ScanUtilities.OpenOLEDBConnection(objConn, strDBName) Then

                objAdapter = New OleDbDataAdapter(strQuery, objConn)
                objDataSet = New DataSet()
                objAdapter.Fill(objDataSet, "ResultTable")

                If objDT IsNot Nothing And objDT.Rows.Count > 0 Then
                    objDataSet.Tables("ResultTable").Merge(objDT)
                End If

                If objDataSet.Tables.Contains("ResultTable") Then objgrdview.DataSource = objDataSet.Tables("ResultTable")

            End If

            ScanUtilities.CloseOLEDBConnection(objConn)

        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then

            If ScanUtilities.OpenSQLConnection(objSqlConn, "", Nothing) Then

                objDataAdapter = New SqlDataAdapter(strQuery, objSqlConn)
                objDataSet = New DataSet

                objDataAdapter.Fill(objDataSet, "ResultTable")

                If objDT IsNot Nothing And objDT.Rows.Count > 0 Then
                    objDataSet.Tables("ResultTable").Merge(objDT)
                End If

                If objDataSet.Tables.Contains("ResultTable") Then objgrdview.DataSource() = objDataSet.Tables("ResultTable")

                objDataAdapter = Nothing

            End If

            ScanUtilities.CloseSQLConnection(objSqlConn, False, Nothing)

        End If

    End Sub

#End Region

#Region " Register Event Handlers "

    Private Sub OnFormLoadNoOp(ByVal o As Object, ByVal e As EventArgs)

    End Sub

    Private Sub InitializeBindingOptions(ByVal o As Object, ByVal e As EventArgs)

        If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then

            Dim strBindOption As String = ""
            Dim blnIsADBoundToOfflineDomain As Boolean = False
            ADConnectionManager.GetBindingOptions(strBindOption, blnIsADBoundToOfflineDomain, Nothing)

        End If

    End Sub

    Public Shared Sub AddItem(ByVal ReferenceNode As TreeNode, _
                       ByVal values As String, ByVal Type As String, ByVal isProfile As Boolean)
        Try

            If ReferenceNode.Nodes.ContainsKey("*$^&@" & values) = False Then

                ReferenceNode.Nodes.Add("*$^&@" & values, values, "unchecked1", "unchecked1")
                ReferenceNode.Nodes.Item("*$^&@" & values).Tag = "*$^&@" & Type

            End If

        Catch Exp As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddItem")

        End Try

    End Sub

    Private Sub OnSearchButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FindButton.Click

        If String.IsNullOrEmpty(SearchTextBox.Text.Trim()) = False Then
            FindTreeViewItem(SearchTextBox.Text, tvwUserListServers, False)
        End If

    End Sub

    Public Function FindTreeViewItem(ByVal strItemText As String, ByRef tvwItem As TreeView, ByVal blnIgnore As Boolean) As Boolean

        Dim objIteminTree As TreeNode
        Dim bIsitemfound As Boolean = False

        Try

            For Each objIteminTree In tvwItem.Nodes

                If objIteminTree.ImageKey = "checked1" Or objIteminTree.ImageKey = "unchecked1" Or objIteminTree.ImageKey = "users" Then

                    Dim strKey As String = LCase(objIteminTree.Text)

                    If strKey.Contains(LCase(strItemText)) Or strKey.StartsWith(strItemText, StringComparison.InvariantCultureIgnoreCase) Or _
                        (String.Equals(objIteminTree.Text, strItemText, StringComparison.InvariantCultureIgnoreCase)) Then
                        objIteminTree.BackColor = Color.Yellow
                    Else
                        objIteminTree.BackColor = Color.White
                    End If

                End If

                SearchSubNodes(objIteminTree, strItemText, blnIgnore)
                If IsNodeHighlighted(objIteminTree) Then bIsitemfound = True

            Next

        Catch Exp As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindTreeViewItem")

        End Try

        FindTreeViewItem = bIsitemfound

    End Function

    Private Function IsNodeHighlighted(ByVal Node As TreeNode) As Boolean
        If Node.BackColor = Color.Yellow Then Return True
        For Each objChild As TreeNode In Node.Nodes
            If IsNodeHighlighted(objChild) Then Return True
        Next
        Return False
    End Function

    Public Sub SearchSubNodes(ByRef Node As TreeNode, ByVal strSearchText As String, ByVal blnIgnore As Boolean)

        Dim node1 As TreeNode

        Try

            If Node.ImageKey = "checked1" Or Node.ImageKey = "unchecked1" Or Node.ImageKey = "users" Then

                Dim strKey As String = LCase(Node.Text)

                If strKey.Contains(LCase(strSearchText)) Or strKey.StartsWith(strSearchText, StringComparison.InvariantCultureIgnoreCase) Or _
                        (String.Equals(Node.Text, strSearchText, StringComparison.InvariantCultureIgnoreCase)) Then
                    Node.BackColor = Color.Yellow
                Else
                    Node.BackColor = Color.White
                End If

            End If

            If Node.Nodes.Count > 0 Then
                For Each node1 In Node.Nodes

                    SearchSubNodes(node1, strSearchText, blnIgnore)

                Next
            End If

        Catch Exp As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSubNodes")

        End Try

    End Sub

    Private Sub OnClearSearchClick(ByVal sender As System.Object, ByVal e As EventArgs) Handles ClearButton.Click

        SearchTextBox.Clear()
    End Sub

    Private Sub OnHostOptionChanged(ByVal o As Object, ByVal e As EventArgs)

        Try

            Me.tvwUserListServers.Nodes.Clear()

            If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                AddDomainsButton.Visible = True
            Else
                AddDomainsButton.Visible = False
            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboHostOption_SelectedIndexChanged")

        End Try

    End Sub

    Private Sub FillTreeFromDomains(ByVal o As Object, ByVal e As EventArgs) Handles AddDomainsButton.Click

        If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then

            Dim strBindOption As String = ""
            Dim blnIsADBoundToOfflineDomain As Boolean = False
            ADConnectionManager.GetBindingOptions(strBindOption, blnIsADBoundToOfflineDomain, Nothing)

            FillTreeWithScanProfileComputersWithDomains(tvwUserListServers, False, False, _
                            "computers", True, True)

            FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "computers", False)


        End If

    End Sub

#End Region

End Class
End Namespace
