' Holds tree-filling helpers for the scheduling screens. One fills a domain with its computers: it
' looks up the domain's servers in the back-end store (an MDB list file or a SQL database), asks a
' COM helper to enumerate the domain first if nothing is stored, and then adds domain controller
' and workstation nodes to a TreeView. The other reads saved scan profiles and their user accounts
' into a tree. Both key nodes by strings so that repeated calls reuse existing nodes instead of
' adding duplicates.
#Region "Imports"
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Data.OleDb
Imports System.Security.AccessControl
Imports System.Security.Principal

Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32
Imports Pelvera.Windows.Application
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports NTFSManagerCommon

#End Region

Namespace ReportScheduling
#Region "Module - DomainTreeHelpers"
Partial Module DomainTreeHelpers

#Region "Declaretions"

    ''' <summary>
    ''' Tag given to each account node under a scan profile, so other tree code can tell those nodes
    ''' apart from server and domain nodes.
    ''' </summary>
    Public Const SEPERATOR As String = "*$^&@"

#Region "Constants used in filling the domain profile tree"

    ''' <summary>
    ''' Key of the top-level node that groups every scan profile when the profile tree is built
    ''' without a root node.
    ''' </summary>
    Public Const SCANPROFILE_USER_ROOT As String = "SCANUSERROOT"


#End Region

#End Region
#Region "-> Function LoadDomainServerNodes"
    ' Purpose : bind user domains into the Treeview.
    '
    ' Inputs  : AtTreeView (TreeView), tndDomain (TreeNode)
    ' Outputs : Nothing
    '
    ' Binds Key as "DC or WKC" for Servers/Workstations.
    '---------------------------------------------------------------
    Private Function LoadDomainServerNodes( _
    ByRef atTreeView As TreeView, _
    ByRef tndDomain As TreeNode, _
    ByRef bcheck As Boolean, _
    ByRef abVal As String, _
    Optional ByRef strDomain As String = "", _
    Optional ByRef abEnum As Boolean = True) As Boolean

        ' Any runtime error jumps to Err_Renamed, which logs it and resumes at Exit_Renamed. The
        ' open connections and recordsets are therefore still closed after a failure.
        On Error GoTo Err_Renamed

        ' objConnect and objRecordSet serve only the ARKInfo enumeration. adoconnect and
        ' adorecnodes serve the read that builds the tree.
        Dim objConnect As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim tempNode As TreeNode
        Dim sServerType As String, sServerNode As String
        Dim domName, sSql As String
        sSql = String.Empty
        Dim sQUERY As String

        Dim adoconnect As Object
        Dim adorecnodes As Object

        ' The result is set to True and never changed, so callers get True even after a logged
        ' error.
        Dim bRetValue As Boolean
        bRetValue = True

        ' With abEnum True and a domain node given, the node's text names the domain. Otherwise
        ' strDomain is used, which lets a caller fill a tree without a domain node.
        If abEnum = True Then
            If Not tndDomain Is Nothing Then
                domName = tndDomain.Text
            Else
                domName = strDomain
            End If
        Else
            domName = strDomain
        End If

        adoconnect = Nothing
        adorecnodes = Nothing

        ' Each back end stores servers in its own table. The MDB query comes from a shared
        ' constant, and SQL reads [MainDBtblServers].
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            sSql = NTFS_MDB_COMPUTER_QUERY
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            sSql = "Select * from [MainDBtblServers]"
        End If

        ' Single quotes are doubled so that a domain name such as O'Neil becomes 'O''Neil' inside
        ' the SQL literal.
        sQUERY = sSql & " where [Domain Name]='" & Replace(domName, "'", "''") & "'"

        Dim ARKObject As Object = Nothing
        ' When the store holds no rows for this domain, it is enumerated now, so the read below
        ' has data to show. HasData gets the list file path for MDB, or the per-machine connection
        ' name for SQL.
        If HasData(sQUERY, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) = False Then
            ARKObject = CreateObject("NTFSManagerSupport.ARKInfo")
            'mentioned in documentation that in case of ARKInfo object, user should set the logpath of ARKInfo object before using it
            ' v 2.1 - If this is not set there will be no loging at all and no messages too 
            ' set this before use
            With ARKObject
                ' The log file must be set before the object is used, or it writes no log and
                ' shows no messages, as the existing note says.
                .ErrorLogFileName = NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            End With

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                ARKObject.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ARKObject.IsMDB = False
                ' The 1=2 condition returns no rows, which gives an open, empty recordset on the
                ' servers table to hand to ARKInfo. If it cannot be opened, the function returns
                ' True before touching the tree.
                If GetSQLRecordSet(objConnect, objRecordSet, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") = False Then
                    Return bRetValue
                End If
                ARKObject.rsSQLConnct = objRecordSet

            End If

            ARKObject.GetComputersInDomain(domName, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), 0)
            ' The enumeration recordset is closed here for SQL. Exit_Renamed closes it again
            ' together with the display recordset.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(objRecordSet)

                CloseDBConnectionEx(objConnect)
            End If

            ARKObject = Nothing

        End If


        ' The rows are re-read, now including any that the enumeration just wrote. MDB uses a
        ' forward-only, read-only recordset, since it is walked once.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            adoconnect = CreateObject("ADODB.Connection")
            adorecnodes = CreateObject("ADODB.Recordset")


            OpenConnection(adoconnect, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True))

            OpenRecordSet(adorecnodes, "Select * from tblServers where [Domain Name]='" & Replace(domName, "'", "''") & "'", adoconnect, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' On SQL, the recordset is opened only if the connection succeeds.
            If OpenDBConnectionEx(adoconnect, "NTFSSecurityManager-" & My.Computer.Name) = True Then
                OpenRecordsetEx(adoconnect, adorecnodes, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(domName, "'", "''") & "'")
            End If

        End If

        ' Fills an existing domain node in place. The else branch below clears the whole tree view
        ' first.
        If abEnum = True And Not tndDomain Is Nothing Then
            With adorecnodes
                ' Expects the domain node to hold a placeholder child already. Its text and icons
                ' are turned into the "none found" message. If there is no such child, FirstNode
                ' is Nothing and the error handler takes over.
                If .EOF() Then
                    tndDomain.FirstNode.Text = "No Servers/Workstations found"
                    tndDomain.ImageKey = "domainerror"
                    tndDomain.FirstNode.ImageKey = "computererror"
                    tndDomain.FirstNode.SelectedImageKey = "computererror"
                Else
                    ' The placeholder child is removed before the real group nodes are added.
                    tndDomain.Nodes(0).Remove()
                    Do Until .EOF()
                        sServerType = .Fields("Server Type").Value.ToString()
                        ' Rows whose Server Type equals DC_KEY go under a domain-controller group
                        ' node. Every other type goes under the workstation group.
                        If sServerType = DC_KEY Then
                            If Not tndDomain Is Nothing Then
                                If Not tndDomain.Nodes.ContainsKey(DC_KEY) Then
                                    tempNode = tndDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                    tempNode.Tag = DC_KEY
                                End If
                                ' Keys are built as "D" + domain + "\" + host name. For domain
                                ' CORP and host FS01 the key is "DCORP\FS01", so a host already in
                                ' the group is skipped.
                                If Not tndDomain.Nodes(DC_KEY).Nodes.ContainsKey("D" & tndDomain.Text & "\" & .Fields("Host Name").Value) Then
                                    sServerNode = "D" & tndDomain.Text & "\" & .Fields("Host Name").Value
                                    ' abVal serves as both the image key and the selected image
                                    ' key, and it also drives the checkbox. "checked" ticks the
                                    ' node, and any other string leaves it clear.
                                    tempNode = tndDomain.Nodes(DC_KEY).Nodes.Add(sServerNode, .Fields("Host Name").Value, abVal, abVal)
                                    tempNode.Checked = (abVal = "checked")
                                    tempNode.Tag = "server"
                                    ' Each server node gets a USER_TAG child that reads "Searching
                                    ' for shares". The child marks the node as not yet expanded,
                                    ' so it shows an expand sign until real content replaces it.
                                    tempNode.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                                    tempNode.Nodes(USER_TAG).ImageKey = USER_TAG
                                    ' bcheck only changes the selected-state icon. It does not
                                    ' affect the check state.
                                    If bcheck = True Then
                                        tempNode.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                ' This cannot run while the outer condition holds, since tndDomain
                                ' is non-null there. It mirrors the flat layout used by the else
                                ' branch.
                                atTreeView.Nodes.Add("D" & domName & "\" & .Fields("Host Name").Value, .Fields("Host Name").Value, abVal, abVal).Tag = "server"
                            End If
                        Else
                            If Not tndDomain Is Nothing Then
                                If Not tndDomain.Nodes.ContainsKey(WK_KEY) Then
                                    tempNode = tndDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                    tempNode.Tag = WK_KEY
                                End If
                                If Not tndDomain.Nodes(WK_KEY).Nodes.ContainsKey("D" & tndDomain.Text & "\" & .Fields("Host Name").Value) Then
                                    sServerNode = "D" & tndDomain.Text & "\" & .Fields("Host Name").Value
                                    tempNode = tndDomain.Nodes(WK_KEY).Nodes.Add(sServerNode, .Fields("Host Name").Value, abVal, abVal)
                                    tempNode.Checked = (abVal = "checked")
                                    tempNode.Tag = "server"
                                    tempNode.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                                    tempNode.Nodes(USER_TAG).ImageKey = USER_TAG
                                    If bcheck = True Then
                                        tempNode.SelectedImageKey = "greencomputersel"
                                    End If

                                End If
                            Else
                                atTreeView.Nodes.Add("D" & domName & "\" & .Fields("Host Name").Value, .Fields("Host Name").Value, abVal, abVal).Tag = "server"
                            End If

                        End If
                        .MoveNext()
                    Loop
                End If
            End With
        Else
            ' Everything in the tree view is removed here, including nodes from other domains.
            atTreeView.Nodes.Clear()
            If adorecnodes.EOF() Then
                ' The empty key and the "domainerror" icon mark an informational node rather than
                ' a server.
                atTreeView.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                Do Until adorecnodes.EOF()
                    sServerType = adorecnodes.Fields("Server Type").Value.ToString()
                    ' Same grouping as above. With a domain node the hosts go under DC/workstation
                    ' groups; without one they are added flat at the tree's top level.
                    If sServerType = DC_KEY Then
                        If Not tndDomain Is Nothing Then
                            If Not tndDomain.Nodes.ContainsKey(DC_KEY) Then
                                tempNode = tndDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                tempNode.Tag = DC_KEY
                            End If
                            If Not tndDomain.Nodes(DC_KEY).Nodes.ContainsKey("D" & tndDomain.Text & "\" & adorecnodes.Fields("Host Name").Value) Then
                                sServerNode = "D" & tndDomain.Text & "\" & adorecnodes.Fields("Host Name").Value
                                tempNode = tndDomain.Nodes(DC_KEY).Nodes.Add(sServerNode, adorecnodes.Fields("Host Name").Value, abVal, abVal)
                                tempNode.Tag = "server"
                                tempNode.Checked = (abVal = "checked")
                                tempNode.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                                tempNode.Nodes(USER_TAG).ImageKey = USER_TAG
                                If bcheck = True Then
                                    tempNode.SelectedImageKey = "greencomputersel"

                                End If

                            End If
                        Else
                            ' Flat nodes use the domain name from strDomain or the node in the
                            ' key, because there is no domain node to read from.
                            atTreeView.Nodes.Add("D" & domName & "\" & adorecnodes.Fields("Host Name").Value, adorecnodes.Fields("Host Name").Value, abVal, abVal).Tag = "server"
                        End If

                    Else
                        If Not tndDomain Is Nothing Then
                            If Not tndDomain.Nodes.ContainsKey(WK_KEY) Then
                                tempNode = tndDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                tempNode.Tag = WK_KEY
                            End If
                            If Not tndDomain.Nodes(WK_KEY).Nodes.ContainsKey("D" & tndDomain.Text & "\" & adorecnodes.Fields("Host Name").Value) Then
                                sServerNode = "D" & tndDomain.Text & "\" & adorecnodes.Fields("Host Name").Value
                                tempNode = tndDomain.Nodes(WK_KEY).Nodes.Add(sServerNode, adorecnodes.Fields("Host Name").Value, abVal, abVal)
                                tempNode.Tag = "server"
                                tempNode.Checked = (abVal = "checked")
                                tempNode.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                                tempNode.Nodes(USER_TAG).ImageKey = USER_TAG
                                If bcheck = True Then
                                    tempNode.SelectedImageKey = "greencomputersel"
                                End If

                            End If
                        Else
                            atTreeView.Nodes.Add("D" & domName & "\" & adorecnodes.Fields("Host Name").Value, adorecnodes.Fields("Host Name").Value, abVal, abVal).Tag = "server"
                        End If
                    End If
                    adorecnodes.MoveNext()
                Loop
            End If

        End If

' Cleanup runs on success and after an error. On SQL it closes both the enumeration pair and the
' display pair, some of which may already be closed or still Nothing.
Exit_Renamed:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(adorecnodes, True)

            CloseConnection(adoconnect)
        Else
            CloseRecordsetEx(objRecordSet)
            CloseDBConnectionEx(objConnect)

            CloseRecordsetEx(adorecnodes)

            CloseDBConnectionEx(adoconnect)
        End If

        Return bRetValue

Err_Renamed:
        ' The error is logged under the labels "mGlob" and "GetComputersInDomainexForUsers", not
        ' under this function's name.
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainexForUsers")
        Resume Exit_Renamed

    End Function
#End Region

#Region "Sub : Fills users with profile"


    '---------------------------------------------------------------
    ' Sub      : FillTreeWithScanProfileUsers
    ' Purpose  : Fills given tree view with scan profile users
    '
    ' Inputs   : ATTreeView ( TreeView ), ABWithRoot (Boolean add root node), AStr_SelPict (image key of profile nodes), AB_Forced (Boolean clear tree first)
    ' Outputs  : Nothing
    '
    '--------------------------------------------------------------
    Public Sub FillTreeWithScanProfileUsers(ByRef ATTreeView As TreeView, _
                                            ByRef ABOnlyDomains As Boolean, _
                                          Optional ByRef ABWithRoot As Boolean = True, _
                                            Optional ByRef AStr_SelPict As String = "computers", _
                                            Optional ByRef AB_Forced As Boolean = False)

        ' RootTN stays a detached node unless AddRootTreeNode succeeds. The later Expand and
        ' select still run on it.
        Dim RootTN As New TreeNode
        Dim DomainTN As New TreeNode
        Dim List_Profiles As New List(Of String)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        ' Painting of the whole form is frozen while nodes are added. LockWindowUpdate(0) at the
        ' end releases it, so every path must reach that call.
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)

        ' Shared flag that stays set while the tree is rebuilt; it is cleared again before
        ' painting resumes.
        Processing = True

        ' Without AB_Forced, existing nodes stay, and the key checks below stop profiles and
        ' accounts from being added twice.
        If AB_Forced = True Then ATTreeView.Nodes.Clear()
        If ABWithRoot = True Then
            If AddRootTreeNode(ATTreeView, StartupHelpers.GObj_DataHandler.GStr_Resource, RootTN, "net") = True Then
                ' The root node takes its label from the shared resource string, except on the
                ' computer-chooser form, where it reads "Enterprise".
                If ATTreeView.FindForm.Name = "frmChooseComputers" Then RootTN.Text = "Enterprise"
                RootTN.ForeColor = SystemColors.Highlight
                RootTN.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                With RootTN
                    .Text += String.Empty
                End With
            End If
        End If
        ' The shared selected-profile name is reset on each fill.
        DomainProfileName = String.Empty
        ' Profiles are processed only if reading them succeeds and returns at least one name.
        If GetSavedAccountProfiles(List_Profiles) Then
            If List_Profiles.Count > 0 Then
                For Each sDomainProfile In List_Profiles
                    Dim dictTree As New Dictionary(Of String, List(Of String))
                    ' Each profile's accounts arrive as a dictionary. Only the keys, the account
                    ' names, become nodes here.
                    GetSavedUserAccounts(sDomainProfile, dictTree)
                    ' Nodes are added only when no root was requested. With ABWithRoot True the
                    ' profiles are read but nothing is added for them.
                    If ABWithRoot = False Then
                        If Not ATTreeView.Nodes.ContainsKey(SCANPROFILE_USER_ROOT) Then
                            ATTreeView.Nodes.Add(SCANPROFILE_USER_ROOT, "Scan Profile (Users/Groups)")
                        End If
                        ' The profile's name serves as both key and text. Its image key is
                        ' AStr_SelPict, "computers" by default.
                        If Not ATTreeView.Nodes(SCANPROFILE_USER_ROOT).Nodes.ContainsKey(sDomainProfile) Then
                            DomainTN = ATTreeView.Nodes(SCANPROFILE_USER_ROOT).Nodes.Add(sDomainProfile, sDomainProfile, AStr_SelPict, AStr_SelPict)
                        End If
                        For Each DictKey In dictTree.Keys
                            ' Account nodes are looked up through the profile node's key, so this
                            ' works whether the profile node was just created or already existed.
                            If Not ATTreeView.Nodes(SCANPROFILE_USER_ROOT).Nodes(sDomainProfile).Nodes.ContainsKey(DictKey) Then
                                Dim NameTN As New TreeNode
                                NameTN = ATTreeView.Nodes(SCANPROFILE_USER_ROOT).Nodes(sDomainProfile).Nodes.Add(DictKey, DictKey)
                                NameTN.Tag = SEPERATOR
                                ' Account nodes start with the "unchecked1" image. This image is
                                ' separate from the checkbox state, which is left untouched.
                                NameTN.ImageKey = "unchecked1"
                            End If
                        Next
                    End If

                Next

            End If
        End If
        ' The root is expanded and selected so that the new tree opens showing its top level.
        If ABWithRoot = True Then
            If Not RootTN Is Nothing Then
                RootTN.Expand()
                ATTreeView.SelectedNode = RootTN
            End If
        End If

        ' The flag is cleared and painting is unlocked before the cursor is restored.
        Processing = False
        LockWindowUpdate(0)

        Cursor.Current = Cursors.Default
    End Sub

#End Region


End Module
#End Region
End Namespace
