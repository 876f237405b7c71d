' Fills Windows Forms tree views with a domain's member hosts. The hosts are read from a server
' table held either in an Access MDB file or in a SQL Server DSN, and
' ADConnectionManager.BackEndDatabase chooses which. FillTreeWithComputers_OnlyWORKSTATIONS is the
' entry point. In browser-service mode it calls GetComputersInDomain_OnlyWORKSTATIONS, which first
' has a COM component fill tblServers when the domain has no stored rows. Otherwise it calls
' AddNodes_OnlyWORKSTATIONS, which reads tblADServers after an Active Directory enumeration, after
' deleting the domain's rows, or as stored. Both readers either replace a placeholder child under
' a domain node or rebuild the tree at root level, and the module also handles the evaluation
' print notice and grid-to-DataTable copying for reports.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Security
Imports Microsoft.Win32
Imports NTFSManagerCommon

Namespace ReportScheduling

Partial Module DomainTreeHelpers

#Region "other 2006- 07Global declarations"
#Region "DLL's"

#End Region

#Region "Getting the Computers In a Domain"

    ''' <summary>
    ''' The result is set True before any database work, so it stays True even when a later step is
    ''' logged by lb_Err or the SQL schema recordset cannot be opened. In root mode the domain node
    ''' must already hold a placeholder first child, because that child is relabelled or removed.
    ''' </summary>
    Public Function GetComputersInDomain_OnlyWORKSTATIONS(ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        On Error GoTo lb_Err

        Dim lobj_MainConn As Object = Nothing
        Dim lobj_MainRecordSet As Object = Nothing
        Dim lobj_DirEntryChild As Object
        Dim lobj_TreeNewChildNode As System.Windows.Forms.TreeNode

        Dim lobj_Rs_DSN As Object = Nothing
        Dim lobj_Con_DSN As Object = Nothing
        Dim lbool_ErrCond As Boolean
        Dim lbln_AC As Boolean
        Dim lstr_CurrentItemName As String
        Dim Num As Short

        lobj_Con_DSN = Nothing
        lobj_Rs_DSN = Nothing
        lbln_AC = False

        'if its main node and valid 
        If ABWithRoot And (Not ANodeDomain Is Nothing) Then
            ' The domain name comes from the node text only when ABWithRoot is set and a node is
            ' given. In every other case, including ABWithRoot with a Nothing node,
            ' AStr_DomainName is used.
            lstr_CurrentItemName = ANodeDomain.Text
        Else
            lstr_CurrentItemName = AStr_DomainName
        End If

        GetComputersInDomain_OnlyWORKSTATIONS = True

        'START TO CHECK IF DOMAIN IS PRESENT IN MAIN TABLE
        Dim ls_SelectQuery As String = String.Empty

        'Set Query for Manin Table
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' For MDB the stored NTFS_MDB_COMPUTER_QUERY text is used. SQL builds the query
            ' against tblServers under the MAIN_DB prefix.
            ls_SelectQuery = NTFS_MDB_COMPUTER_QUERY

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ls_SelectQuery = "Select * from [" & MAIN_DB & "tblServers]"

        End If

        ' Single quotes in the domain name are doubled so the literal stays intact, e.g. a'b is
        ' sent as 'a''b'.
        Dim str_Where_Query As String = ls_SelectQuery & " where [Domain Name]='" & Replace(lstr_CurrentItemName, "'", "''") & "'"
        Dim lbol_IsMDB As Boolean = (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB)
        ' The same string is either the MDB file path from CurrentPath or the per-machine DSN
        ' name, which is "NTFSSecurityManager-" plus the computer name.
        Dim lstr_DataSource As String = CStr(IIf(lbol_IsMDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name))

        'Check if Domain Data Exists in Main Table
        If HasData(str_Where_Query, lstr_DataSource) = True Then
            'Domain Data Exists in Main Table
        Else
            'Domain Data does not exist in Main Table

            lobj_DirEntryChild = CreateObject("NTFSManagerSupport.ARKInfo")
            ' The COM enumeration runs only when HasData finds no stored row for the domain. Later
            ' calls for the same domain reuse the stored rows and skip it.
            With lobj_DirEntryChild
                .ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            End With

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                lobj_DirEntryChild.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                lobj_DirEntryChild.IsMDB = False

                ' The condition 1=2 matches no rows, so the recordset carries only the tblServers
                ' column layout and its connection. The component receives it through rsSQLConnct.
                Dim lstr_QueryForField As String = "Select * from [" & MAIN_DB & "tblServers] where 1=2"
                ' If the schema recordset cannot be opened, the function returns at once without
                ' enumerating or touching the tree.
                If GetSQLRecordSet(lobj_Con_DSN, lobj_Rs_DSN, "NTFSSecurityManager-" & My.Computer.Name, lstr_QueryForField) = False Then Exit Function
                lobj_DirEntryChild.rsSQLConnct = lobj_Rs_DSN
            End If

            'Call the Method

            lobj_DirEntryChild.GetComputersInDomain(lstr_CurrentItemName, mGlob.CurrentPath("NTFSManagerMain.lst", True), 0)

            ' The SQL objects used by the component are released straight after the call.
            ' lbl_FunctionExit closes the same variables again.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(lobj_Rs_DSN)
                CloseDBConnectionEx(lobj_Con_DSN)
            End If
            lobj_DirEntryChild = Nothing

        End If

        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            lobj_MainConn = CreateObject("ADODB.Connection")
            lobj_MainRecordSet = CreateObject("ADODB.Recordset")
            OpenConnection(lobj_MainConn, mGlob.CurrentPath("NTFSManagerMain.lst", True))
            ' Only rows whose Server Type is 'Member' become tree nodes, for both back ends.
            OpenRecordSet(lobj_MainRecordSet, "Select * from tblServers where [Domain Name]='" & Replace(lstr_CurrentItemName, "'", "''") & "' and [Server Type]='Member'", lobj_MainConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            ' If the DSN connection fails, no recordset is opened and the EOF read below raises an
            ' error, which lb_Err logs.
            If OpenDBConnectionEx(lobj_MainConn, "NTFSSecurityManager-" & My.Computer.Name) Then
                OpenRecordsetEx(lobj_MainConn, lobj_MainRecordSet, "Select * from [" & MAIN_DB & "tblServers] where [Domain Name]='" & Replace(lstr_CurrentItemName, "'", "''") & "' and [Server Type]='Member'")
            End If
        End If

        Num = 0
        If ABWithRoot And (Not ANodeDomain Is Nothing) Then

            If lobj_MainRecordSet.EOF = True Then
                ' The placeholder child is kept and relabelled rather than removed, so an empty
                ' domain still shows one child with the error icons.
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                GoTo lbl_FunctionExit
            Else
                ' Remove dummy Node
                ANodeDomain.Nodes(0).Remove()

                ' Each host becomes a child keyed "D" + domain text + "\" + host name, with the
                ' host name as its text. For domain DOM and host PC1 the key is DDOM\PC1.
                While Not lobj_MainRecordSet.EOF
                    lobj_TreeNewChildNode = ANodeDomain.Nodes.Add(("D" & ANodeDomain.Text & "\") & lobj_MainRecordSet("Host Name").value, lobj_MainRecordSet("Host Name").value, AStr_SelPict, AStr_SelPict)
                    If ABWithSelectedPicture = True Then
                        lobj_TreeNewChildNode.SelectedImageKey = "greencomputersel"
                    End If
                    lobj_MainRecordSet.MoveNext()

                End While
                'end of while
            End If
        Else
            ' Without a root node the whole tree is cleared and hosts become top-level nodes. An
            ' empty result leaves one message node shown with the domainerror image.
            ATree.Nodes.Clear()
            If lobj_MainRecordSet.EOF = True Then
                ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                While lobj_MainRecordSet.EOF = False
                    lobj_TreeNewChildNode = ATree.Nodes.Add(("D" & lstr_CurrentItemName & "\") & lobj_MainRecordSet("Host Name").Value, lobj_MainRecordSet("Host Name").Value, AStr_SelPict, AStr_SelPict)
                    If ABWithSelectedPicture = True Then
                        lobj_TreeNewChildNode.SelectedImageKey = "greencomputersel"
                    End If
                    lobj_MainRecordSet.MoveNext()
                End While
            End If
        End If

' Normal completion, the empty-domain branch and the error handler all reach this cleanup.
lbl_FunctionExit:

        'close recordset and db
        CloseRecordsetEx(lobj_Rs_DSN)
        CloseDBConnectionEx(lobj_Con_DSN)

        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            CloseRecordset(lobj_MainRecordSet, True)
            CloseConnection(lobj_MainConn)
        Else
            CloseRecordsetEx(lobj_MainRecordSet)
            CloseDBConnectionEx(lobj_MainConn)
        End If

        Exit Function

lb_Err:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomain_OnlyWorkStations")
        ' After logging, execution continues at the cleanup label so connections are still closed.
        Resume lbl_FunctionExit
    End Function


    ''' <summary>
    ''' Chooses how hosts are obtained from ADConnectionManager.EnumerationMode, then fills the tree
    ''' from the stored tables. The Finally block restores the form, cursor and repaint state even
    ''' if a step throws.
    ''' </summary>
    Public Sub FillTreeWithComputers_OnlyWORKSTATIONS(ByRef ATTreeView As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.ImageList = My.Forms.MainForm.img16by16

        ATTreeView.Refresh()
        ' Repainting of the owning form is suppressed while nodes are added. The Finally block
        ' releases it by passing 0.
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        ' Processing is raised for the duration of the fill and cleared in Finally.
        Processing = True
        Try

            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                ' Browser-service mode reads tblServers through the function above, filling it
                ' first if needed.
                GetComputersInDomain_OnlyWORKSTATIONS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then

                Dim lstr_DomainName As String = String.Empty
                If ABWithRoot And (Not ANodeDomain Is Nothing) Then
                    lstr_DomainName = ANodeDomain.Text
                Else
                    lstr_DomainName = AStr_DomainName
                End If
                ' The table prefix is MAIN_DB for SQL only. For MDB it stays empty, and that
                ' branch does not use it.
                Dim lstr_DBPath As Object = String.Empty
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    lstr_DBPath = MAIN_DB
                End If
                Dim lbln_LocalBinding As Boolean = False
                Dim lbln_Result As Boolean = (ADConnectionManager.GetBindingOptions(lstr_DomainName, lbln_LocalBinding, Nothing))

                ' The binding options decide whether this run performs a fresh Active Directory
                ' enumeration or clears the domain's stored rows.
                If lbln_Result Then
                    ' The stored enumeration credentials are emptied before the prompt, so no
                    ' earlier user name or password carries over.
                    ADConnectionManager.ServerEnumUserName = String.Empty
                    ADConnectionManager.ServerEnumPassword = String.Empty

                    Dim lbln_Cancelled As Boolean = False
                    ADConnectionManager.GetBindingCredentials(lstr_DomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, lbln_Cancelled)
                    ' A cancelled credential prompt turns into local binding for the enumeration
                    ' that follows.
                    ADConnectionManager.IsLocalBinding = lbln_Cancelled

                    'Login and Get the Servers
                    ADConnectionManager.ShowStatusEnumeration("enumerate", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

                    ' After ShowStatusEnumeration, the tree is built from tblADServers rows for
                    ' the domain.
                    AddNodes_OnlyWORKSTATIONS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Else

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' When no binding options are returned, the domain's tblADServers rows are
                        ' deleted. The following AddNodes call then finds no hosts and shows the
                        ' empty message.
                        Zap("tblADServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "[Domain Name]=" & Quotes(lstr_DomainName))
                    Else
                        ZapSQLTable("[" & lstr_DBPath & "tblADServers]", "NTFSSecurityManager-" & My.Computer.Name, "[Domain Name]=" & Quotes(lstr_DomainName))
                    End If
                    AddNodes_OnlyWORKSTATIONS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    ' ANodeDomain is read here only when a root domain node is given. The relabelling
                    ' repeats what AddNodes_OnlyWORKSTATIONS applies when the domain has no member
                    ' hosts.
                    If ABWithRoot AndAlso Not ANodeDomain Is Nothing AndAlso ANodeDomain.ImageKey = "domainerror" Then
                        ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                        ANodeDomain.ImageKey = "domainerror"
                        ANodeDomain.FirstNode.ImageKey = "computererror"
                        ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                    End If
                End If

            Else
                ' Any other enumeration mode reads the tblADServers rows already stored, without
                ' refreshing them.
                AddNodes_OnlyWORKSTATIONS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                If ABWithRoot AndAlso Not ANodeDomain Is Nothing AndAlso ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If

        Finally
            ' Every path, including an exception, re-enables the form and clears Processing.
            ATTreeView.FindForm.Enabled = True
            Processing = False

            ' Passing 0 releases the repaint lock taken before the fill.
            LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Reads Member rows for the domain from tblADServers and adds them as tree nodes. Node keys
    ''' and placeholder handling match GetComputersInDomain_OnlyWORKSTATIONS.
    ''' </summary>
    Public Sub AddNodes_OnlyWORKSTATIONS(ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim lobj_objServerList As New Object
        Dim lobj_MainConn As Object = Nothing
        Dim lobj_TreeNewChildNode As System.Windows.Forms.TreeNode
        Dim lobj_MainRecordSet As Object = Nothing
        Dim lint_Action As Short
        Dim lbln_ConnOpen As Boolean = False
        Dim lbln_RecExists As Boolean = False
        Dim lstr_DomainName As String = String.Empty

        Try
            If ABWithRoot And (Not ANodeDomain Is Nothing) Then
                lstr_DomainName = ANodeDomain.Text
            Else
                lstr_DomainName = AStr_DomainName
            End If

            'Open Database

            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                lobj_MainConn = CreateObject("ADODB.Connection")
                lobj_MainRecordSet = CreateObject("ADODB.Recordset")
                ' The opened state is kept so a failed connection skips recordset work entirely.
                lbln_ConnOpen = OpenConnection(lobj_MainConn, mGlob.CurrentPath("NTFSManagerMain.lst", True))
            Else
                lbln_ConnOpen = OpenDBConnectionEx(lobj_MainConn, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If lbln_ConnOpen = False Then
                ' This jumps past the recordset close, since no recordset was opened, straight to
                ' the connection close.
                GoTo lbl_Function_Exit
            End If

            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                lbln_RecExists = OpenRecordSet(lobj_MainRecordSet, "Select * from tblADServers where [Domain Name]='" & Replace(lstr_DomainName, "'", "''") & "' and [Server Type]='Member'", lobj_MainConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            Else
                lbln_RecExists = OpenRecordsetEx(lobj_MainConn, lobj_MainRecordSet, "Select * from [" & MAIN_DB & "tblADServers] where [Domain Name]='" & Replace(lstr_DomainName, "'", "''") & "' and [Server Type]='member'")
            End If

            ' If the recordset could not be opened, the tree is left exactly as it was and no
            ' message node is added.
            If lbln_RecExists Then
                lint_Action = 0
                If ABWithRoot And (Not ANodeDomain Is Nothing) Then

                    If lobj_MainRecordSet.EOF = True Then
                        ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                        ANodeDomain.ImageKey = "domainerror"
                        ANodeDomain.FirstNode.ImageKey = "computererror"
                        ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        ' For an empty domain the recordset and connection are still closed
                        ' through the labels below.
                        GoTo lbl_FunctionExit
                    Else
                        ' Remove dummy Node
                        ANodeDomain.Nodes(0).Remove()

                        While Not lobj_MainRecordSet.EOF
                            lobj_TreeNewChildNode = ANodeDomain.Nodes.Add(("D" & ANodeDomain.Text & "\") & lobj_MainRecordSet("Host Name").value, lobj_MainRecordSet("Host Name").value, AStr_SelPict, AStr_SelPict)
                            If ABWithSelectedPicture = True Then
                                lobj_TreeNewChildNode.SelectedImageKey = "greencomputersel"
                            End If
                            lobj_MainRecordSet.MoveNext()

                        End While

                        'end of while
                    End If
                Else
                    ATree.Nodes.Clear()
                    If lobj_MainRecordSet.EOF = True Then
                        ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                    Else

                        While lobj_MainRecordSet.EOF = False

                            ' At root level the key uses the resolved domain name, because no
                            ' domain node text is available.
                            lobj_TreeNewChildNode = ATree.Nodes.Add((("D" & lstr_DomainName & "\") & lobj_MainRecordSet("Host Name").Value), lobj_MainRecordSet("Host Name").Value, AStr_SelPict, AStr_SelPict)
                            If ABWithSelectedPicture = True Then
                                lobj_TreeNewChildNode.SelectedImageKey = "greencomputersel"
                            End If

                            lobj_MainRecordSet.MoveNext()

                        End While
                    End If
                End If
            End If

lbl_FunctionExit:
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                CloseRecordset(lobj_MainRecordSet, True)
            Else
                CloseRecordsetEx(lobj_MainRecordSet)
            End If

lbl_Function_Exit:
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                CloseConnection(lobj_MainConn)
            Else
                CloseDBConnectionEx(lobj_MainConn)
            End If

        Catch err_Ex As Exception
            ' The exception is logged and not rethrown. The caller sees no error, and the tree
            ' keeps whatever nodes were added before the failure.
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "AddNodes_OnlyWORKSTATIONS")
            ' The labelled cleanup may have been skipped by the exception, so both objects are
            ' released here.
            CloseReportDbObjects(lobj_MainConn, lobj_MainRecordSet)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Only informs the user. The ten-record limit named in the message is not applied here.
    ''' </summary>
    Public Sub ShowEvalMessageForPrint()
        Dim lstr_Message As String = String.Empty
        Try
            If mGlob.GB_FullVersion = False Then
                ' The evaluation expiry text comes first, followed by the record-limit notice on a
                ' new line.
                lstr_Message = mGlob.GStr_EvalExpMesg & vbCrLf & "This evaluation version previews / prints only the first 10 records."
                MessageBox.Show(lstr_Message, "Print", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ShowEvalMessageForPrint")
        End Try
    End Sub

    ''' <summary>
    ''' Copies every grid cell into ResultTable and returns True when the copy runs without an
    ''' exception. Any exception is logged and returns False.
    ''' </summary>
    Public Function SavePermissionDataInTableForReportViwer(ByVal objGrid As DataGridView, ByRef ResultTable As DataTable) As Boolean
        Dim lbln_Success As Boolean = False
        Dim lint_ColumnCount As Integer = 0
        Dim lint_RowCount As Integer = 0
        Dim lobj_Rows As Object = Nothing
        Dim lint_LastRowNo As Integer = 0
        Dim lstr_DBColumnList As String = String.Empty
        Try

            ' Column names are taken from the grid as a single comma-separated string. A header
            ' that itself contains a comma would split into two columns.
            lstr_DBColumnList = PrepareCommaSeparatedColumnsListFromGrid(objGrid, True)

            Dim lstr_ColumnCollection As Object
            lstr_ColumnCollection = lstr_DBColumnList.Split(","c)
            'Create Columns in Datatable
            For Each dgrdColumn As String In lstr_ColumnCollection
                ' Each name is added as a string column. A name already present in ResultTable
                ' raises an exception, which ends the copy with False.
                ResultTable.Columns.Add(dgrdColumn)
            Next
            Dim lobj_NewRow As DataRow
            ' RowCount includes the grid's new-row placeholder when adding rows is allowed, so
            ' that blank row is copied as well.
            For lint_RowCount = 0 To objGrid.RowCount - 1
                Err.Clear()
                lobj_NewRow = ResultTable.NewRow()
                For lint_ColumnCount = 0 To objGrid.ColumnCount - 1
                    ' Cells are copied by position, so the split name list must match the grid's
                    ' column count and order. Fewer names than grid columns cause an index
                    ' exception.
                    lobj_NewRow(lint_ColumnCount) = objGrid.Rows(lint_RowCount).Cells(lint_ColumnCount).Value
                Next
                ResultTable.Rows.Add(lobj_NewRow)

                If Err.Number <> 0 Then
                    lbln_Success = False
                    mGlob.WriteToLog(Err.Number, Err.Description, "frmBuiltinReport", "SaveInsightDataInTableForReportViwer")
                    Exit For
                End If
            Next
            lbln_Success = True

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mglob", "SavePermissionDataInTableForReportViewer")
            lbln_Success = False
        End Try

        ' A caught exception leaves False. A completed loop returns True.
        Return lbln_Success

    End Function

#End Region

#End Region

End Module

End Namespace
