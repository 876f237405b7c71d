' Runs a per-server collection and account listing for every server node marked in a tree view,
' and fills a tree view with domain nodes for this dialog. The two traversal methods walk the tree
' depth-first. Each node tagged "scanserver" has its text and its parent's text passed to Collect,
' the shared form fields ServerName and ReferenceTreeNode are pointed at it, and the
' domain-controller or workstation loader is called. FillTreeWithDomainsEXWithSeperator prepares
' the tree, then hands the work to LoadDomainsIntoTree in browser-service mode or to
' ADConnectionManager in Active Directory mode. LoadDomainsIntoTree reads a cached domain table
' from an MDB file or a SQL back end. It first asks an external COM component to refill that table
' when the table is empty.
Imports Microsoft.VisualBasic
Imports System
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.Security.Principal
Imports NTFSManagerCommon
Imports ShareSelection


Namespace NTFSManagerDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

#Region "Function"

    ''' <summary>
    ''' Handles only the direct children of RootNode itself; deeper levels go through
    ''' TraverseSubNodeAndEnumerateUsers. An exception anywhere in the walk, including inside the
    ''' recursive calls, lands in the single Catch below, so the remaining siblings are not visited.
    ''' </summary>
    Public Sub TraverseEachServerNodeAndEnumerateUsers(ByRef RootNode As TreeNode)
        Try
            If RootNode.Nodes.Count > 0 Then
                ' Only nodes tagged "scanserver" that have a parent are processed. The parent's
                ' Tag chooses the loader: DC_KEY uses the domain-controller loader, while WK_KEY
                ' and any other parent tag use the workstation loader.
                For Each ALSubNode As TreeNode In RootNode.Nodes
                    'Do something with the tree node object
                    If ALSubNode.Tag = "scanserver" Then
                        If Not ALSubNode.Parent Is Nothing Then
                            If ALSubNode.Parent.Tag = DC_KEY Then
                                If Not ALSubNode.Parent Is Nothing Then
                                    Dim StrDomName As String
                                    ' The parent node's text is passed to Collect as the domain,
                                    ' e.g. a server node "SRV1" under a node "CORP" gives
                                    ' Collect("SRV1", "CORP", ...).
                                    StrDomName = ALSubNode.Parent.Text
                                    ServerName = ALSubNode.Text
                                    ' Collect runs before the account loader, and ServerName and
                                    ' ReferenceTreeNode are assigned before the loader is called,
                                    ' so both shared fields already point at this server when it
                                    ' runs.
                                    Collect(ALSubNode.Text, StrDomName, RetrieveDataFromConfiguration(), CurrentPath("NTFSSecurityManagerErrorLog.Log", True))
                                    ReferenceTreeNode = ALSubNode
                                    ' ISScanProfile is set only here, for a domain-controller
                                    ' server that is a direct child of the root. The recursive
                                    ' method never sets it, and nothing in this file resets it.
                                    ISScanProfile = True
                                    ' IIf evaluates both of its arguments, so
                                    ' CurrentPath(ENUMERATION, True) is computed even on a SQL
                                    ' back end. The value passed is the enumeration file path for
                                    ' MDB; otherwise it is a name such as
                                    ' "NTFSSecurityManager-PC01", built from the local computer
                                    ' name.
                                    AddDCAllAccountsListToListView(ALSubNode, ALSubNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), True)
                                Else
                                    Dim StrPrevDom As String = String.Empty
                                    If Not ALSubNode.Parent Is Nothing Then
                                        StrPrevDom = ALSubNode.Parent.Text
                                    End If
                                    Collect(ALSubNode.Text, StrPrevDom, RetrieveDataFromConfiguration(), CurrentPath("NTFSSecurityManagerErrorLog.Log", True))
                                    ServerName = ALSubNode.Text
                                    ReferenceTreeNode = ALSubNode
                                    AddAllWksAccountsListToListView(ALSubNode, ALSubNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), True)
                                End If
                            ElseIf ALSubNode.Parent.Tag = WK_KEY Then
                                Dim StrPrevDom As String = String.Empty
                                If Not ALSubNode.Parent Is Nothing Then
                                    StrPrevDom = ALSubNode.Parent.Text
                                End If
                                Collect(ALSubNode.Text, StrPrevDom, RetrieveDataFromConfiguration(), CurrentPath("NTFSSecurityManagerErrorLog.Log", True))
                                ServerName = ALSubNode.Text
                                ReferenceTreeNode = ALSubNode
                                ' Workstation parents follow the same sequence as the
                                ' domain-controller branch, but they call the workstation loader
                                ' and leave ISScanProfile unchanged.
                                AddAllWksAccountsListToListView(ALSubNode, ALSubNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), True)
                            Else
                                Dim StrPrevDom As String = String.Empty
                                If Not ALSubNode.Parent Is Nothing Then
                                    StrPrevDom = ALSubNode.Parent.Text
                                End If
                                ' A parent tag that is neither DC_KEY nor WK_KEY is handled
                                ' exactly like a workstation parent.
                                Collect(ALSubNode.Text, StrPrevDom, RetrieveDataFromConfiguration(), CurrentPath("NTFSSecurityManagerErrorLog.Log", True))
                                ServerName = ALSubNode.Text
                                ReferenceTreeNode = ALSubNode

                                AddAllWksAccountsListToListView(ALSubNode, ALSubNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), True)
                            End If

                        End If
                    End If
                    ' TraverseSubNodeAndEnumerateUsers tests a node's own tag before it visits the
                    ' node's children, so it is given only the children of this node, which was
                    ' handled above.
                    For Each ALChildNode As TreeNode In ALSubNode.Nodes
                        TraverseSubNodeAndEnumerateUsers(ALChildNode)
                    Next
                Next
            End If
        Catch Exc As Exception
            ' Err.Number and Err.Description hold this exception's details, because a Visual Basic
            ' Catch block also fills the Err object.
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSharesToTreeView")
        End Try
    End Sub


    ''' <summary>
    ''' Pre-order recursion: the node's own tag is tested before its children, so a "scanserver"
    ''' node and every "scanserver" node below it are processed. There is no error handling here, so
    ''' exceptions propagate to the caller. Recursion depth equals the depth of the subtree.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateUsers(ByRef SubNode As TreeNode)
        If SubNode.Tag = "scanserver" Then
            If Not SubNode.Parent Is Nothing Then
                If SubNode.Parent.Tag = DC_KEY Then
                    If Not SubNode.Parent Is Nothing Then
                        Dim StrDomName As String
                        StrDomName = SubNode.Parent.Text
                        ServerName = SubNode.Text
                        Collect(SubNode.Text, StrDomName, RetrieveDataFromConfiguration(), CurrentPath("NTFSSecurityManagerErrorLog.Log", True))
                        ReferenceTreeNode = SubNode
                        ' Unlike the root-level traversal, this method does not set ISScanProfile
                        ' for domain-controller servers found at deeper levels.
                        AddDCAllAccountsListToListView(SubNode, SubNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), True)
                    Else
                        Dim StrPrevDom As String = String.Empty
                        If Not SubNode.Parent Is Nothing Then
                            StrPrevDom = SubNode.Parent.Text
                        End If
                        Collect(SubNode.Text, StrPrevDom, RetrieveDataFromConfiguration(), CurrentPath("NTFSSecurityManagerErrorLog.Log", True))
                        ServerName = SubNode.Text
                        ReferenceTreeNode = SubNode
                        AddAllWksAccountsListToListView(SubNode, SubNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), True)
                    End If
                ElseIf SubNode.Parent.Tag = WK_KEY Then
                    Dim StrPrevDom As String = String.Empty
                    If Not SubNode.Parent Is Nothing Then
                        StrPrevDom = SubNode.Parent.Text
                    End If
                    Collect(SubNode.Text, StrPrevDom, RetrieveDataFromConfiguration(), CurrentPath("NTFSSecurityManagerErrorLog.Log", True))
                    ServerName = SubNode.Text
                    ReferenceTreeNode = SubNode
                    AddAllWksAccountsListToListView(SubNode, SubNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), True)
                Else

                    Dim StrPrevDom As String = String.Empty
                    If Not SubNode.Parent Is Nothing Then
                        StrPrevDom = SubNode.Parent.Text
                    End If
                    Collect(SubNode.Text, StrPrevDom, RetrieveDataFromConfiguration(), CurrentPath("NTFSSecurityManagerErrorLog.Log", True))
                    ServerName = SubNode.Text
                    ReferenceTreeNode = SubNode
                    AddAllWksAccountsListToListView(SubNode, SubNode.Text, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name), True)
                End If

            End If
        End If
        ' Children are visited in tree order after the node's own collection has finished.
        If SubNode.Nodes.Count > 0 Then
            For Each AlSubNode As TreeNode In SubNode.Nodes
                'Do something with the tree node object
                TraverseSubNodeAndEnumerateUsers(AlSubNode)
            Next
        End If
    End Sub


    ' Windows ACL Sub routines to fill the tree and so on
    Public Sub FillTreeWithDomainsEXWithSeperator(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
        ' ABWithRoot decides whether domains are placed under a "Users" root node. AB_Forced
        ' clears the tree, and through LoadDomainsIntoTree it also clears the cached domain
        ' tables. AStr_SelPict is the image key given to the domain nodes.
        Dim AP_Node As TreeNode = Nothing

        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ATTreeView.Refresh()
        ' LockWindowUpdate suspends drawing of the whole form until the LockWindowUpdate(0) near
        ' the end. The tree then repaints once after all nodes are added, instead of after each
        ' one.
        NTFSManagerCommon.mGlob.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)

        Processing = True ' no roots - avoid double click during loading
        ' Without AB_Forced the existing nodes stay, and LoadDomainsIntoTree skips any domain
        ' whose key already exists instead of adding it again.
        If AB_Forced = True Then ATTreeView.Nodes.Clear()

        ATTreeView.ImageList = Me.img16by16

        ' The domains below go under the tree's first node: this root, once the tree is empty or cleared.
        If ABWithRoot Then
            ' AP_Node is checked after loading; if AddRootTreeNode has set it, that node is
            ' expanded and selected.
            AddRootTreeNode(ATTreeView, "Users", AP_Node, "net")
        End If
        ' Only the browser-service and Active Directory modes load anything. Any other
        ' EnumerationMode leaves the tree holding just the optional root.
        If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.BrowserService Then

            LoadDomainsIntoTree(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)

        ElseIf ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then

            ADConnectionManager.GetADDomainsEXWithSeperator(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)

        End If

        If ABWithRoot Then
            If Not AP_Node Is Nothing Then
                AP_Node.Expand()
                ATTreeView.SelectedNode = AP_Node
            End If
        End If
        Processing = False ' no roots - avoid double click during loading


        NTFSManagerCommon.mGlob.LockWindowUpdate(0)

        Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' The result is set to True before any work and never to False, so failures appear only in the
    ''' error log. Under On Error, any runtime error jumps to Anything, which logs it and resumes at
    ''' [CATCH] so the recordsets and connections are still closed.
    ''' </summary>
    Private Function LoadDomainsIntoTree(ByRef ATTreeview As TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef AB_Forced As Boolean) As Boolean
        On Error GoTo Anything
        ' Both variables start as detached nodes. They are replaced only when a node is actually
        ' added, so later statements may act on these nodes or on a node from an earlier record.
        Dim ALX_DomName As TreeNode = New TreeNode()
        Dim ALX_DomNameSep As TreeNode = New TreeNode()

        Dim ISOpenCon As Boolean

        Dim ALrsSQLServers As Object = Nothing
        Dim AlSQLServers As Object = Nothing

        Dim AIis_Open As Boolean = False


        ISOpenCon = False
        LoadDomainsIntoTree = True
        Dim ALstrQuery As String = String.Empty


        ' With AB_Forced, the cached domain and server tables are passed to Zap or ZapSQLTable
        ' before the query is chosen. The HasData check below then decides whether ARKInfo refills
        ' the list.
        If AB_Forced = True Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                Call Zap("tblDomains", CurrentPath("NTFSManagerMain.lst", True), "")
                Call Zap("tblServers", CurrentPath("NTFSManagerMain.lst", True), "")
                ALstrQuery = "Select * from [tblDomains]"
            ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                ZapSQLTable("[MainDBtblDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                ZapSQLTable("[MainDBtblServers]", "NTFSSecurityManager-" & My.Computer.Name, "")
                ALstrQuery = "Select * from [MainDBtblDomains]"
            End If
        Else
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                ALstrQuery = "Select * from [tblDomains]"
            ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                ALstrQuery = "Select * from [MainDBtblDomains]"
            End If
        End If

        ' For SQL the second argument is the connection name; for MDB it is the file path. A table
        ' with no rows triggers a refill through the ARKInfo COM object.
        If Not HasData(ALstrQuery, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL, "NTFSSecurityManager-" & My.Computer.Name, CurrentPath("NTFSManagerMain.lst", True))) Then

            If AStr_SelPict = "greencomputer" Then
                ' The refresh time is recorded only when the "greencomputer" picture is used and a
                ' refill actually happens.
                TreeLastRefreshed = Now()
            End If

            Dim ALObjecInstance As Object = CreateObject("NTFSManagerSupport.ARKInfo")
            With ALObjecInstance
                .ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    .IsMDB = True
                Else
                    .IsMDB = False
                    ' The WHERE 1=2 query returns no rows, giving an empty recordset on
                    ' MainDBtblDomains that is handed to ARKInfo as rsSQLConnct. If it cannot be
                    ' opened, the function exits at once with True.
                    If GetSQLRecordSet(AlSQLServers, ALrsSQLServers, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") = False Then
                        Exit Function
                    End If
                    .rsSQLConnct = ALrsSQLServers
                End If

                ' GetDomainList receives the MDB path on both back ends; with IsMDB False it also
                ' holds the SQL recordset.
                .GetDomainList(CurrentPath("NTFSManagerMain.lst", True))

                If ADConnectionManager.BackEndDatabase <> NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    ' The SQL objects used for the refill are closed here and are passed to the
                    ' close helpers again at [CATCH].
                    CloseRecordsetEx(ALrsSQLServers)
                    CloseDBConnectionEx(AlSQLServers)
                End If

            End With
            ALObjecInstance = Nothing
        End If

        Dim alSupportsConn As Object = CreateObject("ADODB.Connection")
        Dim ALSuppotsRecSet As Object = CreateObject("ADODB.Recordset")

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            alSupportsConn = CreateObject("ADODB.Connection")
            ALSuppotsRecSet = CreateObject("ADODB.Recordset")

            ISOpenCon = OpenConnection(alSupportsConn, CurrentPath("NTFSManagermain.lst", True))
            If ISOpenCon = True Then
                AIis_Open = OpenRecordSet(ALSuppotsRecSet, "Select * from [tblDomains]", alSupportsConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
            ISOpenCon = OpenDBConnectionEx(alSupportsConn, "NTFSSecurityManager-" & My.Computer.Name)
            If ISOpenCon = True Then
                AIis_Open = OpenRecordsetEx(alSupportsConn, ALSuppotsRecSet, "Select * from [MainDBtblDomains]")
            End If
        End If
        ' If either the connection or the recordset fails to open, no domains are added and the
        ' function still returns True.
        If ISOpenCon = True Then
            If AIis_Open = True Then
                Do While Not ALSuppotsRecSet.EOF
                    ' With a root, the "Domains" separator and every domain node are siblings
                    ' under the root at Nodes.Item(0). Without a root, the separator is a
                    ' top-level node and the domains are its children.
                    If ABWithRoot Then

                        If ABWithRoot Then
                            ' ContainsKey compares node Name, so the separator keyed "Slash" is
                            ' created only once per tree, even across repeated loads.
                            If ATTreeview.Nodes.Item(0).Nodes.ContainsKey("Slash") = False Then
                                ALX_DomNameSep = ATTreeview.Nodes.Item(0).Nodes.Add("Slash", "Domains", AStr_SelPict, AStr_SelPict)

                                ALX_DomNameSep.ImageKey = "dots"
                                ALX_DomNameSep.SelectedImageKey = "dots"
                                ALX_DomNameSep.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                                ' Reassigning Text after the bold NodeFont is set makes the tree
                                ' update the node's label, so the label is laid out with the new
                                ' font.
                                ALX_DomNameSep.Text += String.Empty

                            End If
                            ' If a node with this domain's key already exists, ALX_DomName is not
                            ' reassigned. The steps at the end of the loop then apply to whatever
                            ' node it held before: the previous record's domain, or the detached
                            ' node created at the top.
                            If ATTreeview.Nodes.Item(0).Nodes.ContainsKey(ALSuppotsRecSet("Domain Name").Value) = False Then
                                ALX_DomName = ATTreeview.Nodes.Item(0).Nodes.Add(ALSuppotsRecSet("Domain Name").Value, ALSuppotsRecSet("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                            End If



                        Else
                            If ATTreeview.Nodes.ContainsKey("Slash") = False Then
                                ALX_DomNameSep = ATTreeview.Nodes.Add("Slash", "Domains", AStr_SelPict, AStr_SelPict)

                                ALX_DomNameSep.ImageKey = "dots"
                                ALX_DomNameSep.SelectedImageKey = "dots"
                                ALX_DomNameSep.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                                ALX_DomNameSep.Text += String.Empty

                            End If
                            If ATTreeview.Nodes.Item("Slash").Nodes.ContainsKey(ALSuppotsRecSet("Domain Name").Value) = False Then
                                ALX_DomName = ATTreeview.Nodes.Item("Slash").Nodes.Add("", ALSuppotsRecSet("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                            End If
                        End If
                    Else

                        If ATTreeview.Nodes.ContainsKey("Slash") = False Then
                            ALX_DomNameSep = ATTreeview.Nodes.Add("Slash", "Domains", AStr_SelPict, AStr_SelPict)

                            ALX_DomNameSep.ImageKey = "dots"
                            ALX_DomNameSep.SelectedImageKey = "dots"
                            ALX_DomNameSep.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                            ALX_DomNameSep.Text += String.Empty

                        End If

                        If ATTreeview.Nodes("Slash").Nodes.ContainsKey(ALSuppotsRecSet("Domain Name").Value) = False Then
                            ALX_DomName = ATTreeview.Nodes("Slash").Nodes.Add(ALSuppotsRecSet("Domain Name").Value, ALSuppotsRecSet("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        End If
                    End If

                    ' When computers are also wanted, each domain gets one "Searching
                    ' computers..." child with the "torch" image, so the domain shows an expand
                    ' box before any computers are loaded.
                    If ABOnlyDomains = False Then
                        If ALX_DomName.Nodes.ContainsKey("Searching computers...") = False Then
                            ALX_DomName.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If

                        If ATTreeview.FindForm.Name = "frmChooseComputers" Then
                            ' In the frmChooseComputers form the key gains a "D" prefix, e.g.
                            ' domain "CORP" gets the key "DCORP". In other forms the key set at
                            ' Add is kept.
                            ALX_DomName.Name = "D" + ALX_DomName.Text
                        End If
                    Else
                        ' With ABOnlyDomains, the key is reset to the display text.
                        ALX_DomName.Name = ALX_DomName.Text
                    End If

                    ALSuppotsRecSet.MoveNext()
                Loop
            End If
        End If

        ' This expands the separator only if it was created in this call; otherwise it acts on the
        ' detached node. Domains sit under the separator only when there is no root, so only then
        ' does this reveal them.
        ALX_DomNameSep.Expand()


[CATCH]:

        ' [CATCH] runs both after a normal load and after Resume from the handler. On SQL it also
        ' passes the ARKInfo recordset and connection to the close helpers; those were already
        ' closed after a refill, or never opened if no refill was needed.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            Call CloseRecordset(ALSuppotsRecSet, True)
            Call CloseConnection(alSupportsConn)
        Else
            CloseRecordsetEx(ALSuppotsRecSet)
            CloseDBConnectionEx(alSupportsConn)
            CloseRecordsetEx(ALrsSQLServers)
            CloseDBConnectionEx(AlSQLServers)
        End If

        ' Exit Function keeps the normal path from falling into the error handler below.
        Exit Function
Anything:
        Call WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainsEXWithSeperator")
        ' Resume clears the error and continues at [CATCH], so cleanup runs after any error in the
        ' body.
        Resume [CATCH]
    End Function

#End Region

End Class
End Namespace
