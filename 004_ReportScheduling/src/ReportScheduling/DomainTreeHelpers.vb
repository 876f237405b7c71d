' Fills a Windows Forms TreeView with domain nodes read from a cached domain table, kept either in
' an Access file or in a SQL Server database depending on the configured back end. GetDomains can
' first empty the cached domain and server tables. When the domain table holds no rows, it refills
' the table through an ARKInfo COM object. It then reads the table back and adds a node for each
' domain not already in the tree. DomainNodeKey builds the lookup key, so it must stay in step
' with how GetDomains renames nodes.
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Module DomainTreeHelpers
#Region "Constants"
    ''' <summary>
    ''' Serves both as the emptiness check and as the read query when the back end is an Access
    ''' file.
    ''' </summary>
    Public Const NTFS_MDB_DOMAIN_QUERY As String = "Select * from [tblDomains]"
#End Region
#Region "Public Functions"

    Public Function GetDomains(ByRef ATree As System.Windows.Forms.TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
        'PURPOSE:   Populates Domains to ATree. Loads recordset from mdb file mainDB.
        '           Basic Step: Load recordsets to tblServers and tblDomains
        'IN:        ATree As System.Windows.Forms.TreeView
        '           ABOnlyDomains As Boolean - Gets the domains. Not the domains' servers
        '           ABWithRoot As Boolean - Adds the domains under the first node of the treeview
        'OUT:       ATree As System.Windows.Forms.TreeView - Populated
        '           GetDomains As Boolean 
        'REQ:       mdb file must exists or user must have rights to open it on shared computers

        Const CstSub As String = "GetDomains"

        On Error GoTo Error_Handler

        Dim RecordSet, Connection As Object
        ' Starts as a detached node so objDomainNode is never Nothing when the first row's domain
        ' is already in the tree.
        Dim objDomainNode As New TreeNode
        Dim objServers As Object
        Dim SQLStr As String = String.Empty
        Dim objSQLConn As Object = Nothing
        Dim rs As Object = Nothing

        Connection = Nothing
        RecordSet = Nothing
        Dim bFound As Boolean = False
        Dim bRecordsetOpen As Boolean = False
        GetDomains = True

        ' Clearing both cached tables makes the HasData check below find no rows, so a forced call
        ' always rebuilds the domain list before reading it.
        If ABForced Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap("tblDomains", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
                Zap("tblServers", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
                SQLStr = NTFS_MDB_DOMAIN_QUERY
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ZapSQLTable("[MainDBtblDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                ZapSQLTable("[MainDBtblServers]", "NTFSSecurityManager-" & My.Computer.Name, "")
                SQLStr = "Select * from [MainDBtblDomains]"
            End If
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                SQLStr = NTFS_MDB_DOMAIN_QUERY
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                SQLStr = "Select * from [MainDBtblDomains]"
            End If
        End If

        ' The second argument is the SQL connection name or the list file path, matching the
        ' active back end; only an empty table triggers the refill.
        If Not HasData(SQLStr, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL, "NTFSSecurityManager-" & My.Computer.Name, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True))) Then
            ' The refresh time is recorded only for the "greencomputer" picture.
            If AStr_SelPict = "greencomputer" Then _
              TreeLastRefreshed = Now()
            objServers = CreateObject("NTFSManagerSupport.ARKInfo")
            objServers.ErrorLogFileName = NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objServers.IsMDB = True
            Else
                objServers.IsMDB = False
                ' The condition 1=2 returns no rows but keeps the table's column layout. That
                ' empty recordset is handed to ARKInfo as its SQL target. If it cannot be opened,
                ' the function returns False before the tree is touched.
                If Not GetSQLRecordSet(objSQLConn, rs, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") Then
                    GetDomains = False
                    Exit Function
                End If
                objServers.rsSQLConnct = rs
            End If
            ' The list file path is passed in both modes; in SQL mode the rows go through the
            ' recordset assigned above.
            objServers.GetDomainList(NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True))
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' The refill recordset and connection are needed only while ARKInfo writes, so
                ' they are closed before the read below reopens the table.
                CloseRecordsetEx(rs)
                CloseDBConnectionEx(objSQLConn)
            End If
            objServers = Nothing
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            Connection = CreateObject("ADODB.Connection")
            RecordSet = CreateObject("ADODB.Recordset")

            ' bFound records whether the connection opened and bRecordsetOpen whether the query
            ' did; rows are read only when both are True.
            bFound = OpenConnection(Connection, StartupHelpers.GObj_DataHandler.DbName("DomainList"))

            ' A forward-only, read-only cursor is enough, because the loop makes a single pass and
            ' never edits rows.
            If bFound Then _
              bRecordsetOpen = OpenRecordSet( _
                        RecordSet, _
                        NTFS_MDB_DOMAIN_QUERY, _
                        Connection, _
                        CursorType.adOpenForwardOnly, _
                        LockType.adLockReadOnly)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            bFound = OpenDBConnectionEx(Connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("DomainList"))

            If bFound Then _
              bRecordsetOpen = OpenRecordsetEx(Connection, RecordSet, "Select * from [MainDBtblDomains]")
        End If

        If bFound Then
            If bRecordsetOpen Then
                Do While Not RecordSet.EOF
                    If ABWithRoot Then
                        ' A node is added under its bare name and may be renamed further down, so
                        ' the check goes through DomainNodeKey. For example, domain CORP on
                        ' frmChooseComputers is added with key CORP and renamed to DCORP. On the
                        ' next call the key DCORP is found, and the domain is skipped.
                        If Not ATree.Nodes(0).Nodes.ContainsKey(DomainNodeKey(ATree, ABOnlyDomains, RecordSet("Domain Name").Value)) Then
                            objDomainNode = ATree.Nodes(0).Nodes.Add(RecordSet("Domain Name").Value, RecordSet("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        End If
                    Else
                        If Not ATree.Nodes.ContainsKey(DomainNodeKey(ATree, ABOnlyDomains, RecordSet("Domain Name").Value)) Then
                            objDomainNode = ATree.Nodes.Add(RecordSet("Domain Name").Value, RecordSet("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        End If
                    End If
                    If Not ABOnlyDomains Then
                        ' The torch-image placeholder child marks the domain as expandable until
                        ' its computers are loaded. The key check stops repeated calls from adding
                        ' a second one.
                        If Not objDomainNode.Nodes.ContainsKey("Searching computers...") Then
                            objDomainNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If
                        If ATree.FindForm.Name = "frmChooseComputers" Then objDomainNode.Name = "D" & objDomainNode.Text
                    Else
                        objDomainNode.Name = objDomainNode.Text
                    End If
                    RecordSet.MoveNext()
                Loop
            End If
        End If

' The normal end and the error path both arrive here. Each close call matches the active back end,
' and in SQL mode the refill objects are closed again in case an error came before their first
' close.
Error_Handler_Exit:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(RecordSet, True)
            CloseConnection(Connection)
        Else
            CloseRecordsetEx(RecordSet)
            CloseDBConnectionEx(Connection)
            CloseRecordsetEx(rs)
            CloseDBConnectionEx(objSQLConn)
        End If
        Exit Function

Error_Handler:
        ' Logs the error with this routine's name, marks the result as failed, and resumes at the
        ' cleanup label so the open objects are still closed.
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", CstSub)
        GetDomains = False
        Resume Error_Handler_Exit

    End Function

    ''' <summary>
    ''' Returns "D" plus the name only when computers are also loaded and the tree sits on
    ''' frmChooseComputers, the same case in which GetDomains renames the node. Otherwise it returns
    ''' the bare domain name.
    ''' </summary>
    Private Function DomainNodeKey(ByVal ATree As System.Windows.Forms.TreeView, ByVal ABOnlyDomains As Boolean, ByVal AName As String) As String
        If Not ABOnlyDomains AndAlso ATree.FindForm.Name = "frmChooseComputers" Then Return "D" & AName
        Return AName
    End Function

#End Region

End Module
End Namespace
