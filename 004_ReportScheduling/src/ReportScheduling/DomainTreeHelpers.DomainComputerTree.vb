' Fills a WinForms TreeView with domain nodes and their computers, using the application's cached
' domain and server tables in either an MDB list file or a per-machine SQL database.
' FillTreeWithComputersEX reads the connection manager's enumeration mode to choose how computers
' are loaded. Before Active Directory enumeration it sets the server-enumeration credentials, and
' afterwards it marks a domain node as failed when no computers result. PopulateDomainNodes reads
' the domain table, asks a COM helper to rebuild it when the query finds no data, and adds one
' node per domain, optionally with a placeholder child. Both routines share module state such as
' Processing and TreeLastRefreshed.
Imports Pelvera.Common.Win32API.Advapi32.Structures
Imports Pelvera.Common.Win32API.Win32.Structures
Imports Pelvera.NTFSManager
Imports Pelvera.NTFSManager.Common

Imports System
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.InteropServices

Imports System.Windows.Forms


Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.Windows
Imports Pelvera.Windows.Management
Imports Pelvera.Windows.Objects
Imports Pelvera.Windows.Common
Imports Pelvera.Windows.Custom
Imports System.Management

Imports Pelvera.ReportViewer.Manager
Namespace ReportScheduling
Partial Module DomainTreeHelpers

#Region "Member Properties"


    'Variables

#End Region




#Region "AD+NT Domains, Computers"



    ''' <summary>
    ''' Loads the computer nodes for one domain while window redraw is suspended and Processing is
    ''' set. The Finally block re-enables the form, clears Processing, unlocks redraw and resets the
    ''' cursor even if loading throws.
    ''' </summary>
    Public Sub FillTreeWithComputersEX(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim l_str_Domain As String
        Dim blnUseAlternateCredentials As Boolean
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim w As Int32
        ATTreeView.Refresh()
        ' LockWindowUpdate stops the owning form's window from repainting as each node is added.
        ' It must be released with 0 in Finally, or the window stays frozen.
        w = LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32())
        Processing = True
        Try
            If NTFSManagerCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                LoadServerNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            ElseIf NTFSManagerCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                ' The domain name comes from the node text when ABWithRoot is set and a node is
                ' given, and otherwise from AStr_DomainName.
                l_str_Domain = String.Empty
                If ABWithRoot And ANodeDomain Is Nothing = False Then
                    l_str_Domain = ANodeDomain.Text
                Else
                    l_str_Domain = AStr_DomainName
                End If
                blnUseAlternateCredentials = False
                ' Credentials are fetched only when binding options exist for the domain.
                ' Otherwise the cached server rows for that domain are deleted before AddNodes
                ' runs.
                If NTFSManagerCommon.ADConnectionManager.GetBindingOptions(l_str_Domain, blnUseAlternateCredentials, Nothing) = True Then
                    NTFSManagerCommon.ADConnectionManager.ServerEnumUserName = String.Empty
                    NTFSManagerCommon.ADConnectionManager.ServerEnumPassword = String.Empty
                    blnUseAlternateCredentials = False
                    ' These properties are passed ByRef, so VB copies back whatever
                    ' GetBindingCredentials writes. Clearing them first means a call that writes
                    ' nothing leaves them empty instead of holding the previous domain's values.
                    NTFSManagerCommon.ADConnectionManager.GetBindingCredentials(l_str_Domain, NTFSManagerCommon.ADConnectionManager.ServerEnumUserName, NTFSManagerCommon.ADConnectionManager.ServerEnumPassword, blnUseAlternateCredentials)
                    NTFSManagerCommon.ADConnectionManager.IsLocalBinding = blnUseAlternateCredentials
                    NTFSManagerCommon.ADConnectionManager.ShowStatusEnumeration("enumerateex", NTFSManagerCommon.ADConnectionManager.ServerEnumUserName, NTFSManagerCommon.ADConnectionManager.ServerEnumPassword, NTFSManagerCommon.ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Else
                    ' Quotes builds criteria such as [Domain Name]="CORP", so only that domain's
                    ' rows in tblADServers are removed.
                    Zap("tblADServers", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "[Domain Name]=" & Quotes(l_str_Domain))
                    AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    ' When the domain node carries the "domainerror" image after AddNodes, its
                    ' first child is relabelled and given the "computererror" images so the
                    ' failure shows in the tree.
                    If ANodeDomain IsNot Nothing AndAlso ANodeDomain.ImageKey = "domainerror" Then

                        ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                        ANodeDomain.ImageKey = "domainerror"
                        ANodeDomain.FirstNode.ImageKey = "computererror"
                        ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                    End If
                End If
            Else
                ' Any other enumeration mode goes straight to AddNodes, with the same error
                ' marking afterwards.
                AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                If ANodeDomain IsNot Nothing AndAlso ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"

                End If
            End If
        Finally
            ATTreeView.FindForm().Enabled = True
            Processing = False
            w = LockWindowUpdate(0)
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Adds one node per row of the domain table, either at top level or under Nodes(0) when
    ''' ABWithRoot is set. ABRefresh empties the domain and server tables first, which sends the
    ''' code into the rebuild below. ABSkipSearchNode suppresses the placeholder child. Errors are
    ''' logged and control resumes at CleanUp, so the connections are closed on both paths.
    ''' </summary>
    Private Function PopulateDomainNodes(ByRef ATTreeView As TreeView, ByRef ABSkipSearchNode As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABRefresh As Boolean) As Boolean
        On Error GoTo ErrHandler
        Dim blnConnOpen As Boolean
        Dim objARKInfo As Object, objConn As Object, objRs As Object
        Dim objNode As TreeNode = New TreeNode()
        Dim objSQLConn As Object, objSQLRs As Object
        Dim blnRsOpen As Boolean
        Dim strQuery As String = String.Empty
        objSQLConn = Nothing
        objSQLRs = Nothing
        blnConnOpen = False
        blnRsOpen = False
        PopulateDomainNodes = True
        If ABRefresh Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap("tblDomains", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
                Zap("tblServers", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
                strQuery = NTFS_MDB_DOMAIN_QUERY
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' The SQL database name is per machine: "NTFSSecurityManager-" followed by
                ' My.Computer.Name. Empty criteria clear the whole table.
                ZapSQLTable("[MainDBtblDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                ZapSQLTable("[MainDBtblServers]", "NTFSSecurityManager-" & My.Computer.Name, "")
                strQuery = "Select * from [MainDBtblDomains]"
            End If
        Else
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strQuery = NTFS_MDB_DOMAIN_QUERY
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strQuery = "Select * from [MainDBtblDomains]"
            End If
        End If
        ' IIf evaluates both branches, so CurrentPath runs even for SQL. The chosen name is the
        ' database that HasData checks.
        Dim strDbName As String = CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL, "NTFSSecurityManager-" & My.Computer.Name, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True)))
        If Not HasData(strQuery, strDbName) Then
            ' Only loads that use the default "greencomputer" picture stamp TreeLastRefreshed.
            If AStr_SelPict = "greencomputer" Then
                TreeLastRefreshed = Now
            End If
            objARKInfo = CreateObject("NTFSManagerSupport.ARKInfo")
            objARKInfo.ErrorLogFileName = NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objARKInfo.IsMDB = True
            Else
                objARKInfo.IsMDB = False
                ' The "where 1=2" condition matches no rows, so the helper receives an open, empty
                ' recordset over [MainDBtblDomains].
                If Not GetSQLRecordSet(objSQLConn, objSQLRs, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") Then
                    Exit Function
                End If
                objARKInfo.rsSQLConnct = objSQLRs
            End If
            objARKInfo.GetDomainList(NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True))
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase <> mGlob.DatabaseOption.MDB Then
                CloseRecordsetEx(objSQLRs)
                CloseDBConnectionEx(objSQLConn)
            End If
            objARKInfo = Nothing
        End If
        objConn = CreateObject("ADODB.Connection")
        objRs = CreateObject("ADODB.Recordset")
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConn = CreateObject("ADODB.Connection")
            objRs = CreateObject("ADODB.Recordset")
            blnConnOpen = OpenConnection(objConn, StartupHelpers.GObj_DataHandler.DbName("DomainList"))
            If blnConnOpen Then
                ' A forward-only, read-only recordset is enough because the loop reads each row
                ' once.
                blnRsOpen = OpenRecordSet(objRs, NTFS_MDB_DOMAIN_QUERY, objConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            End If
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnConnOpen = OpenDBConnectionEx(objConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("DomainList"))
            If blnConnOpen Then
                blnRsOpen = OpenRecordsetEx(objConn, objRs, "Select * from [MainDBtblDomains]")
            End If
        End If
        If blnConnOpen Then
            If blnRsOpen Then
                Do While Not objRs.EOF
                    If ABWithRoot Then
                        ' Node keys are domain names, so ContainsKey stops a domain from appearing
                        ' twice when the tree is populated again.
                        If Not ATTreeView.Nodes(0).Nodes.ContainsKey(CStr(objRs("Domain Name").Value)) Then
                            objNode = ATTreeView.Nodes(0).Nodes.Add(CStr(objRs("Domain Name").Value), CStr(objRs("Domain Name").Value), AStr_SelPict, AStr_SelPict)
                        End If
                    Else
                        ' For example, "CORP" on frmChooseComputers ends up with the key "DCORP".
                        ' On the next pass the "D" check finds it and the domain is not added
                        ' again.
                        If Not ATTreeView.Nodes.ContainsKey(CStr(objRs("Domain Name").Value)) AndAlso Not ATTreeView.Nodes.ContainsKey("D" & CStr(objRs("Domain Name").Value)) Then
                            ' Without a root the key starts out as the domain name. The rename
                            ' further down may give it a prefix.
                            objNode = ATTreeView.Nodes.Add(CStr(objRs("Domain Name").Value), CStr(objRs("Domain Name").Value), AStr_SelPict, AStr_SelPict)
                        End If
                    End If
                    If Not ABSkipSearchNode Then
                        If Not objNode.Nodes.ContainsKey("Searching computers...") Then
                            ' The placeholder is keyed by its own text, so each domain node gets
                            ' it at most once.
                            objNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If
                        ' Only on the form named frmChooseComputers does the key get the "D"
                        ' prefix; elsewhere it stays the plain domain name.
                        If ATTreeView.FindForm().Name = "frmChooseComputers" Then
                            objNode.Name = "D" & objNode.Text
                        End If
                    Else
                        ' Without the placeholder, the key is reset to the plain domain text,
                        ' which drops any earlier "D" prefix.
                        objNode.Name = objNode.Text
                    End If
                    ' Advancing here is needed to reach EOF; without it the loop would never end.
                    objRs.MoveNext()
                Loop
            End If
        End If
' Execution reaches this point both after normal completion and from ErrHandler. The SQL helper
' objects are closed, and the main connection is closed with the routines that match the back end.
CleanUp:
        CloseRecordsetEx(objSQLRs)
        CloseDBConnectionEx(objSQLConn)
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(objRs, True)
            CloseConnection(objConn)
        Else
            CloseRecordsetEx(objRs)
            CloseDBConnectionEx(objConn)
        End If
        Exit Function
ErrHandler:
        ' The error number and description are written to the application log, then execution
        ' resumes at CleanUp.
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainEx")
        Resume CleanUp
    End Function

#End Region
End Module
End Namespace
