' Builds the tree views that the account-load dialog uses to pick computers. One routine lists
' saved scan profiles, and under each profile the profile's domains and their computers. Another
' routine fills a domain node with computers for share selection, using the enumeration mode that
' is currently configured. Both fill routines follow the same sequence: set the wait cursor, lock
' window redraw, and set Processing to True. Their Finally blocks then undo all three, so an
' exception cannot leave the form frozen or flagged as busy. Two helpers count children whose
' image is "checked1" and walk up from a node through its ancestors.
#Region "Imports Directives"
Imports System.DirectoryServices
Imports Microsoft.Win32
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports NTFSManagerCommon
Imports NTFSAnalyser
Imports ShareSelection
#End Region
'frmLoadAccount
Namespace NTFSManagerDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills ATTreeView with the hierarchy SCANROOTSlash &gt; profile &gt; domain &gt; computer
    ''' &gt; placeholder. Every Add is guarded by ContainsKey, so calling it again without AB_Forced
    ''' adds only nodes that are new. For example, profile "P1" with domain "D1" and computers "C1"
    ''' and "C2" gives the keys P1, then D1, then C1 and C2. Profile, domain and computer nodes are
    ''' created only when ABWithRoot is False. With a root, the profile data is still read but
    ''' nothing is placed under the profiles line.
    ''' </summary>
    Public Sub FillTreeWithScanProfileComputersWithDomains(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False, Optional ByRef ShowLine As Boolean = False)
        Dim II As Short
        Dim TreeNode1 As TreeNode
        Dim TntComputerNode As TreeNode
        Dim TreeNoderoot As New TreeNode
        Dim arrProfile As Object
        Dim arrComputers As Object
        Dim arrDomains As Object
        Dim ArrDomainAdmins As Object
        Dim strProfileName As String
        Dim i, J As Integer

        TreeNode1 = New TreeNode

        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        ' Redraw is suspended on the owning form during the bulk add. It is released with
        ' LockWindowUpdate(0) at the end, on every path.
        NTFSManagerCommon.mGlob.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        arrProfile = Nothing
        Processing = True
        Try
            ' AB_Forced discards everything already in the tree; otherwise existing nodes are kept
            ' and merged with.
            If AB_Forced Then
                ATTreeView.Nodes.Clear()
            End If
            ATTreeView.ImageList = img16by16
            If ABWithRoot Then AddRootTreeNode(ATTreeView, "Users", TreeNoderoot, "net")

            ' The bold "Scan Profiles (Computers)" header is created only when ShowLine is set,
            ' and only once. Later code looks it up by the key SCANROOTSlash.
            If ShowLine Then
                If Not (ATTreeView.Nodes.ContainsKey("SCANROOTSlash")) Then
                    ATTreeView.Nodes.Add("SCANROOTSlash", "Scan Profiles (Computers)")

                    ATTreeView.Nodes.Item("SCANROOTSlash").ImageKey = "dots"
                    ATTreeView.Nodes.Item("SCANROOTSlash").SelectedImageKey = "dots"
                    ATTreeView.Nodes.Item("SCANROOTSlash").NodeFont = New System.Drawing.Font("Tahoma", 8, FontStyle.Bold)
                    With ATTreeView.Nodes.Item("SCANROOTSlash")
                        .Text &= String.Empty
                    End With
                End If
            End If

            Dim arrDomainsUsers As Object
            ' The profile names come back through arrProfile by reference. A True result with
            ' arrProfile still Nothing means no profiles are saved, so a single "No Profile found"
            ' placeholder is shown instead.
            If ScanUtilities.GetSavedProfiles(arrProfile, CurrentPath("NTFSSecurityManagerErrorLog.Log"), RetrieveDataFromConfiguration()) Then
                If arrProfile Is Nothing Then
                    If Not ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then
                        ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Add("SCANROOTempty", "<No Profile found. Configure using Scan Profiles Manager.>")
                        ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Item("SCANROOTempty").ImageKey = "dots"
                        ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Item("SCANROOTempty").SelectedImageKey = "dots"
                    End If
                End If
                ' UBound is used because the profile, domain and computer lists arrive as untyped
                ' arrays. Each loop therefore runs from 0 to the last index inclusive.
                If Not IsNothing(arrProfile) Then
                    For II = 0 To UBound(arrProfile)
                        ' These by-reference outputs are reset before each profile. If a lookup
                        ' leaves them untouched, the values from the previous profile must not be
                        ' reused.
                        arrDomains = Nothing
                        arrDomainsUsers = Nothing
                        ArrDomainAdmins = Nothing
                        arrComputers = Nothing
                        strProfileName = String.Empty
                        strProfileName = arrProfile(II)

                        ' Fills arrDomains, and the list of domain administrators, for this
                        ' profile. If the call returns False, the profile gets no domains or
                        ' computers.
                        If ScanUtilities.GetDomainListForScanProfile(strProfileName, arrDomains, ArrDomainAdmins, RetrieveDataFromConfiguration, CurrentPath("NTFSSecurityManagerErrorLog.Log")) Then
                            If Not IsNothing(arrDomains) Then
                                For i = 0 To UBound(arrDomains)
                                    ' Returns the computers of one profile and domain pair in
                                    ' arrComputers. The same array is overwritten for each domain
                                    ' in turn.
                                    If ScanUtilities.GetComputerListForScanProfile(strProfileName, arrDomains(i), arrComputers, arrDomainsUsers, RetrieveDataFromConfiguration, CurrentPath("NTFSSecurityManagerErrorLog.Log")) Then
                                        If Not IsNothing(arrComputers) Then
                                            For J = 0 To UBound(arrComputers)
                                                If ABWithRoot = False Then
                                                    If Not ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.ContainsKey(arrProfile(II)) Then
                                                        TntComputerNode = ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Add(arrProfile(II), arrProfile(II), AStr_SelPict, AStr_SelPict)
                                                    End If

                                                    ''ADD domains
                                                    If Not ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Item(arrProfile(II)).Nodes.ContainsKey(arrDomains(i)) Then
                                                        ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Item(arrProfile(II)).Nodes.Add(arrDomains(i), arrDomains(i))

                                                    End If
                                                    ' The computer is keyed by its name within its
                                                    ' domain node, so the same computer can appear under
                                                    ' different domains or profiles.
                                                    If Not (ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Item(arrProfile(II)).Nodes(arrDomains(i)).Nodes.ContainsKey(arrComputers(J))) Then
                                                        Dim ComputerNode As New TreeNode
                                                        ComputerNode = ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Item(arrProfile(II)).Nodes(arrDomains(i)).Nodes.Add(arrComputers(J), arrComputers(J))
                                                        ' The "scanserver" tag marks the node as a computer
                                                        ' that came from a scan profile.
                                                        ' SetParentNodeChkImage tests for this same value.
                                                        ComputerNode.Tag = "scanserver"
                                                        ' A child keyed and tagged USER_TAG gives the
                                                        ' computer an expand sign before any users are
                                                        ' loaded under it.
                                                        ComputerNode.Nodes.Add(USER_TAG, "Searching for users.....")
                                                        ComputerNode.Nodes.Item(USER_TAG).Tag = USER_TAG
                                                    End If
                                                End If
                                            Next J
                                        End If ' arrComputers
                                    End If 'GetComputerListForScanProfile
                                Next i
                            End If 'arrDomains
                        End If 'GetDomainListForScanProfile
                    Next II
                End If
            Else
                ' This is the same empty-profile placeholder as in the success branch, shown when
                ' GetSavedProfiles returns False and leaves no profile array.
                If arrProfile Is Nothing Then
                    If Not ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then
                        ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Add("SCANROOTempty", "<No Profile found. Configure using Scan Profiles Manager.>")
                        ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Item("SCANROOTempty").ImageKey = "dots"
                        ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Item("SCANROOTempty").SelectedImageKey = "dots"
                    End If

                End If
            End If 'Profile found
            ' With a root, the "Users" root node is expanded and selected. Without one, only the
            ' scan-profiles line is expanded, and only if ShowLine created it.
            If ABWithRoot Then
                If Not TreeNoderoot Is Nothing Then
                    TreeNoderoot.Expand()
                    ATTreeView.SelectedNode = TreeNoderoot
                End If
            Else
                If ATTreeView.Nodes.ContainsKey("SCANROOTSlash") Then
                    ATTreeView.Nodes.Item("SCANROOTSlash").Expand()
                End If
            End If

        Finally
            Processing = False
            NTFSManagerCommon.mGlob.LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Starts from the parent of ANode and climbs to the top node. At each ancestor it compares
    ''' that ancestor's child count with the number of children whose image is "checked1". A node
    ''' with no parent returns immediately.
    ''' </summary>
    Public Sub SetParentNodeChkImage(ByRef ANode As TreeNode)
        Dim tParent As TreeNode
        If ANode.Parent Is Nothing Then Exit Sub
        If ANode.ImageKey = "checked1" And Not ANode.ImageKey = "checked1" Then Exit Sub


        tParent = ANode.Parent
        While Not tParent Is Nothing
            If tParent.GetNodeCount(False) = GetChildchkImgCount(tParent) Then
                If tParent.Tag = "server" Or tParent.Tag = "scanserver" Then
                End If
            Else
                If tParent.Tag = "server" Or tParent.Tag = "scanserver" Then
                End If
            End If
            tParent = tParent.Parent
        End While
    End Sub

    ''' <summary>
    ''' Walks the direct children through FirstNode and NextNode and counts those whose ImageKey is
    ''' "checked1". The node passed in must have at least one child, because FirstNode is read
    ''' before any check. The Short result limits the count to 32767.
    ''' </summary>
    Public Function GetChildchkImgCount(ByRef ANode As TreeNode) As Short
        Dim TotalChecked As Short
        Dim tChildNode As TreeNode
        tChildNode = ANode.FirstNode
        Do
            If tChildNode.ImageKey = "checked1" Then
                TotalChecked += 1
            End If
            tChildNode = tChildNode.NextNode
        Loop Until tChildNode Is Nothing
        GetChildchkImgCount = TotalChecked
    End Function

    ''' <summary>
    ''' Loads the computers of one domain under ANodeDomain for share selection. Under
    ''' BrowserService enumeration the work is handed to FillDomainComputers. Under ActiveDirectory
    ''' enumeration, stored binding settings and credentials are resolved first, and
    ''' ComputerTreeForm.AddNodesForShares then fills the nodes.
    ''' </summary>
    Public Sub FillTreeWithComputersEXForShares(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim StrDomainName As String
        Dim BlnUsingProfile As Boolean

        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        NTFSManagerCommon.mGlob.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        Processing = True
        Try
            If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.BrowserService Then
                FillDomainComputers(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

            ElseIf ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then

                ' The domain name comes from the node's text only when a root is in use and a node
                ' was passed. Otherwise the caller must supply AStr_DomainName.
                If ABWithRoot And Not ANodeDomain Is Nothing Then
                    StrDomainName = ANodeDomain.Text
                Else
                    StrDomainName = AStr_DomainName
                End If

                ' GetBindingOptions reports whether binding settings exist for this domain. If
                ' they do, the shared credentials are cleared so that no values from an earlier
                ' domain carry over. GetBindingCredentials then fills them by reference.
                If ADConnectionManager.GetBindingOptions(StrDomainName) Then
                    ADConnectionManager.ServerEnumUserName = String.Empty
                    ADConnectionManager.ServerEnumPassword = String.Empty
                    BlnUsingProfile = False
                    ' BlnUsingProfile is an output of GetBindingCredentials. It becomes
                    ' IsLocalBinding before ShowStatusEnumeration runs with these credentials.
                    ADConnectionManager.GetBindingCredentials(StrDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, BlnUsingProfile)
                    ADConnectionManager.IsLocalBinding = BlnUsingProfile
                    ADConnectionManager.ShowStatusEnumeration("enumerateex", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    ShareSelection.ComputerTreeForm.AddNodesForShares(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Else
                    ' With no binding options, the rows of tblADServers in NTFSManagerMain.lst are
                    ' matched by the quoted domain name, using the filter passed to Zap. The nodes
                    ' are then built without credentials.
                    mGlob.Zap("tblADServers", CurrentPath("NTFSManagerMain.lst"), "[Domain Name]=" & NTFSManagerCommon.mGlob.Quotes(StrDomainName))
                    ShareSelection.ComputerTreeForm.AddNodesForShares(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    ' AddNodesForShares can mark the domain node "domainerror". In that case its
                    ' first child is relabeled with the error icons to say that nothing was found.
                    ' This requires the domain node to have at least one child at this point.
                    If ANodeDomain.ImageKey = "domainerror" Then
                        ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                        ANodeDomain.ImageKey = "domainerror"
                        ANodeDomain.FirstNode.ImageKey = "computererror"
                        ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                    End If
                End If

            ElseIf ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Or ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                ShareSelection.ComputerTreeForm.AddNodesForShares(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                If ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If

            ' The owning form is re-enabled on the normal path. The Finally block only resets
            ' Processing, the redraw lock and the cursor.
            ATTreeView.FindForm.Enabled = True
        Finally
            Processing = False
            NTFSManagerCommon.mGlob.LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        End Try
    End Sub

End Class

End Namespace
