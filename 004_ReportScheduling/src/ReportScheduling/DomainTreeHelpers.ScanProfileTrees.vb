' Fills WinForms tree views with saved scan profiles. One routine builds a profile, domain and
' computer hierarchy from the module's profile, domain and computer lookups. The other lists share
' profiles as a flat set under a single root. Both set the shared Processing flag while they work
' and clear DomainProfileName before reading profiles. Every node is keyed by its own text, so
' calling either routine again on a filled tree adds only the nodes that are missing.
Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Serves as both the key and the Tag of the placeholder child under each computer node, so
    ''' that child can be found with Nodes(USER_TAG) or recognised by its Tag.
    ''' </summary>
    Public Const USER_TAG As String = "#USER_NAME#"

    ''' <summary>
    ''' Scan Profile scan
    ''' </summary>
    Public Sub FillTreeWithScanProfileComputersWithDomains(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False, Optional ByRef ShowLine As Boolean = False)
        ' Builds the computer tree by passing each profile from GetSavedProfiles through
        ' GetDomainListForScanProfile and then GetComputerListForScanProfile. i is a Short, so
        ' profile indexes are limited to 32767.
        Dim i As Short

        Dim nodRoot As New TreeNode()
        Dim nod_Child As New TreeNode()
        Dim nodSCANRoot As TreeNode
        Dim Users As Object
        Dim NetScanProfiles As Object = Nothing


        Dim DomainList As Object
        Dim ComputerLabel As Object
        Dim ComputerList As Object
        Dim k As Integer

        ' The wait cursor, the window-update lock on the owning form and the Processing flag are
        ' all undone in the Finally block, so an exception in the lookups does not leave the form
        ' frozen or flagged as busy.
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        Processing = True
        Try

            ' Only a forced fill starts from an empty tree; otherwise existing nodes stay, and the
            ' ContainsKey checks below skip anything already present.
            If AB_Forced Then
                ATTreeView.Nodes.Clear()
            End If
            ATTreeView.ImageList = My.Forms.MainForm.img16by16
            If ABWithRoot = True Then
                ' AddRootTreeNode fills nodRoot with the root node, and the styling below runs
                ' only when it reports success; on the chooser form the root is captioned
                ' Enterprise.
                If AddRootTreeNode(ATTreeView, StartupHelpers.GObj_DataHandler.GStr_Resource, nodRoot, "net") Then
                    If ATTreeView.FindForm.Name = "frmChooseComputers" Then
                        nodRoot.Text = "Enterprise"
                    End If
                    nodRoot.ForeColor = SystemColors.Highlight
                    nodRoot.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                    ' Reassigning the text after NodeFont is changed makes the node re-measure its
                    ' label, so the bold caption is not clipped.
                    nodRoot.Text = nodRoot.Text + String.Empty
                End If
            End If
            ' Clears the shared profile name before any profile is read.
            DomainProfileName = String.Empty

            If ShowLine Then
                If Not ATTreeView.Nodes.ContainsKey("SCANROOTSlash") Then
                    ' The header node is keyed SCANROOTSlash, and both the profile nodes and the
                    ' empty-list placeholder below are reached through this key.
                    ATTreeView.Nodes.Add("SCANROOTSlash", "Scan Profiles (Computers)") : ATTreeView.Nodes("SCANROOTSlash").ImageKey = "dots" : ATTreeView.Nodes("SCANROOTSlash").SelectedImageKey = "dots"
                    ATTreeView.Nodes("SCANROOTSlash").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                    ATTreeView.Nodes("SCANROOTSlash").Text = ATTreeView.Nodes("SCANROOTSlash").Text + String.Empty

                End If
            End If
            ' GetSavedProfiles fills NetScanProfiles by reference; a success that returns Nothing
            ' means no profiles exist, and the placeholder is then added once.
            If GetSavedProfiles(NetScanProfiles) = True Then
                If NetScanProfiles Is Nothing Then
                    If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then ATTreeView.Nodes("SCANROOTSlash").Nodes.Add("SCANROOTempty", "<No Profile found. Configure using Scan Profiles Manager.>") : ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ImageKey = "dots" : ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").SelectedImageKey = "dots"

                End If

            ' UBound gives the last index, so three profiles make i run from 0 to 2; a Nothing
            ' list gives -1 and the loop body never runs.
            For i = 0 To If(NetScanProfiles Is Nothing, -1, UBound(NetScanProfiles))
                    ' The ByRef outputs are reset on each pass, so a failed lookup cannot leave
                    ' the previous profile's domains, computers or users in place.
                    DomainList = Nothing : ComputerLabel = Nothing : ComputerList = Nothing : Users = Nothing
                    Dim ProfilName As String = String.Empty
                    ProfilName = NetScanProfiles(i)
                    ' The domain list comes first, and each domain is then walked to fetch its
                    ' computers and users.
                    If GetDomainListForScanProfile(ProfilName, DomainList, ComputerLabel) = True Then
                        If Not IsNothing(DomainList) Then
                            For j = 0 To UBound(DomainList)
                                If GetComputerListForScanProfile(ProfilName, DomainList(j), ComputerList, Users) = True Then
                                    If Not IsNothing(ComputerList) Then
                                        For k = 0 To UBound(ComputerList)
                                            ' Nodes are created only when ABWithRoot is False.
                                            If ABWithRoot = False Then
                                                If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey(NetScanProfiles(i)) Then
                                                    nodSCANRoot = ATTreeView.Nodes("SCANROOTSlash").Nodes.Add(NetScanProfiles(i), NetScanProfiles(i), AStr_SelPict, AStr_SelPict)
                                                End If

                                                ' Domain nodes are keyed by domain name within their
                                                ' own profile, so the same domain under two profiles
                                                ' gives two separate nodes.
                                                If Not ATTreeView.Nodes("SCANROOTSlash").Nodes(NetScanProfiles(i)).Nodes.ContainsKey(DomainList(j)) Then
                                                    ATTreeView.Nodes("SCANROOTSlash").Nodes(NetScanProfiles(i)).Nodes.Add(DomainList(j), DomainList(j))
                                                End If
                                                If Not ATTreeView.Nodes("SCANROOTSlash").Nodes(NetScanProfiles(i)).Nodes(DomainList(j)).Nodes.ContainsKey(ComputerList(k)) Then
                                                    nod_Child = New TreeNode
                                                    ' Computer nodes are keyed by name within their
                                                    ' domain, and the Tag scanserver marks each one as a
                                                    ' computer taken from a scan profile.
                                                    nod_Child = ATTreeView.Nodes("SCANROOTSlash").Nodes(NetScanProfiles(i)).Nodes(DomainList(j)).Nodes.Add(ComputerList(k), ComputerList(k))
                                                    nod_Child.Tag = "scanserver"
                                                    ' The placeholder child makes the computer node
                                                    ' expandable before any users are attached to it.
                                                    nod_Child.Nodes.Add(USER_TAG, "Searching for users.....") : nod_Child.Nodes(USER_TAG).Tag = USER_TAG

                                                End If
                                            End If
                                        Next k
                                    End If
                                End If
                            Next j
                        End If
                    End If
                Next
            Else
                ' When GetSavedProfiles fails and returns no list, the same single placeholder is
                ' shown as for an empty result.
                If NetScanProfiles Is Nothing Then
                    If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then ATTreeView.Nodes("SCANROOTSlash").Nodes.Add("SCANROOTempty", "<No Profile found. Configure using Scan Profiles Manager.>") : ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ImageKey = "dots" : ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").SelectedImageKey = "dots"

                End If
            End If

            If ABWithRoot = True Then
                ' In a single-line If, the statements after the colon are also conditional, so the
                ' root is selected only when nodRoot is set.
                If Not nodRoot Is Nothing Then nodRoot.Expand() : ATTreeView.SelectedNode = nodRoot
            Else
                If ATTreeView.Nodes.ContainsKey("SCANROOTSlash") Then ATTreeView.Nodes("SCANROOTSlash").Expand()
            End If
        Finally
            ' Runs on both success and exception; LockWindowUpdate(0) releases the update lock
            ' taken at the start.
            Processing = False
            LockWindowUpdate(0)
            Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Scan Profile scan
    ''' </summary>
    Public Sub FillTreeWithScanProfileforFolders(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "Shares", Optional ByRef AB_Forced As Boolean = False, Optional ByRef ShowLine As Boolean = False)
        ' Lists share profiles as direct children of a Custom root node captioned Scan Profiles
        ' (Shares), with no domain or computer levels beneath them.
        Dim i As Short
        Dim nodRoot As New TreeNode()
        Dim nod_Child As New TreeNode()
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim NetScanProfiles As Object = Nothing


        Processing = True
        ATTreeView.ImageList = My.Forms.MainForm.img16by16
        DomainProfileName = String.Empty
        ' On success with a list, the root is created once, and each profile is added under it,
        ' keyed by name and shown with the ShareProfile image.
        If GetSavedShareProfiles(NetScanProfiles) = True Then
            If Not NetScanProfiles Is Nothing Then
                If Not ATTreeView.Nodes.ContainsKey("Custom") Then
                    nodRoot = ATTreeView.Nodes.Add("Custom", "Scan Profiles (Shares)")
                    nodRoot.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                End If
                For i = 0 To UBound(NetScanProfiles)
                    Dim ProfilName As String = String.Empty
                    ProfilName = NetScanProfiles(i)
                    If ATTreeView.Nodes.ContainsKey("Custom") Then
                        If Not ATTreeView.Nodes("Custom").Nodes.ContainsKey(ProfilName) Then
                            nodRoot = ATTreeView.Nodes("Custom").Nodes.Add(ProfilName, ProfilName, "ShareProfile", "ShareProfile")
                        End If
                    End If
                Next
            End If
        Else
            ' On failure with no list, only the Custom root is created; the loop bound of -1 means
            ' no profile nodes are added.
            If NetScanProfiles Is Nothing Then
                If Not ATTreeView.Nodes.ContainsKey("Custom") Then
                    nodRoot = ATTreeView.Nodes.Add("Custom", "Scan Profiles (Shares)")
                    nodRoot.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                End If
                For i = 0 To If(NetScanProfiles Is Nothing, -1, UBound(NetScanProfiles))
                    Dim ProfilName As String = String.Empty
                    ProfilName = NetScanProfiles(i)
                    If ATTreeView.Nodes.ContainsKey("Custom") Then
                        If Not ATTreeView.Nodes("Custom").Nodes.ContainsKey(ProfilName) Then
                            nodRoot = ATTreeView.Nodes("Custom").Nodes.Add(ProfilName, ProfilName, "ShareProfile", "ShareProfile")
                        End If
                    End If
                Next
            End If
        End If

        If ABWithRoot = True Then
            ' nodRoot holds whichever node was assigned last, either the root or a profile child,
            ' and that node is the one expanded and selected.
            If Not nodRoot Is Nothing Then nodRoot.Expand() : ATTreeView.SelectedNode = nodRoot
        Else
            If ATTreeView.Nodes.ContainsKey("Custom") Then ATTreeView.Nodes("Custom").Expand()
        End If


        ' Makes sure the Custom root exists and adds any profile still missing; because each add
        ' is guarded by ContainsKey, profiles added above are not repeated.
        If Not ATTreeView.Nodes.ContainsKey("Custom") Then
            nodRoot = ATTreeView.Nodes.Add("Custom", "Scan Profiles (Shares)")
            nodRoot.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
        End If
        For i = 0 To If(NetScanProfiles Is Nothing, -1, UBound(NetScanProfiles))
            Dim ProfilName As String = String.Empty
            ProfilName = NetScanProfiles(i)
            If ATTreeView.Nodes.ContainsKey("Custom") Then
                If Not ATTreeView.Nodes("Custom").Nodes.ContainsKey(ProfilName) Then
                    nodRoot = ATTreeView.Nodes("Custom").Nodes.Add(ProfilName, ProfilName, "ShareProfile", "ShareProfile")
                End If
            End If
        Next




        ' Repeats the pass with the same guards, so on a tree that already holds the root and
        ' every profile it changes nothing.
        If Not ATTreeView.Nodes.ContainsKey("Custom") Then
            nodRoot = ATTreeView.Nodes.Add("Custom", "Scan Profiles (Shares)")
            nodRoot.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
        End If
        For i = 0 To If(NetScanProfiles Is Nothing, -1, UBound(NetScanProfiles))
            Dim ProfilName As String = String.Empty
            ProfilName = NetScanProfiles(i)
            If ATTreeView.Nodes.ContainsKey("Custom") Then
                If Not ATTreeView.Nodes("Custom").Nodes.ContainsKey(ProfilName) Then
                    nodRoot = ATTreeView.Nodes("Custom").Nodes.Add(ProfilName, ProfilName, "ShareProfile", "ShareProfile")
                End If
            End If
        Next


        ' Clears the busy flag, releases any window-update lock and restores the normal cursor.
        Processing = False
        LockWindowUpdate(0)
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

End Module
End Namespace
