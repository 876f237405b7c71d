' Builds tree views of scan profiles and domains for the computer selection form. The first method
' reads the saved scan profiles and, for each one, its domains and then each domain's computers,
' and nests them as profile, domain and server nodes under a bold header node. The second method
' adds an optional Enterprise root and hands domain loading to the loader chosen by the
' enumeration mode. Both methods show a wait cursor, lock window painting and set the shared
' Processing flag before changing the tree, and undo all three at the end.
Namespace ShareSelection
Partial Friend Class ComputerTreeForm
    Inherits Form

    ''' <summary>
    ''' Nodes are keyed by their names and checked with ContainsKey, so calling again without
    ''' AB_Forced adds only the profiles, domains and servers that are not yet shown. AB_Forced
    ''' clears the whole tree first.
    ''' </summary>
    Sub FillTreeWithScanProfileComputersWithDomains(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False, Optional ByRef ShowLine As Boolean = False)
        Dim LStr_PathOfReportConfigFile As String
        Dim LStr_PathOfTheConfigFileOfUser As String
        Dim LRS_Profiles As Object = Nothing
        Dim LRN_Seperator As New TreeNode
        Dim ARN_Root As TreeNode = New TreeNode
        Dim LRN_Server As TreeNode
        Dim LI_profile As Short
        Dim LStr_CurrentProfile As String
        Dim LI_domain As Integer
        Dim LI_server As Integer
        Dim LRS_domains As Object
        Dim LRS_server As Object
        Dim LDV_ComputersRead As Object
        Dim LDV_DomainsRead As Object
        ' The tree is locked against repainting for the whole fill, and the Finally block unlocks
        ' it by passing 0.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ATTreeView.Refresh()
        NTFSManagerCommon.mGlob.LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32)
        LRS_Profiles = Nothing
        NTFSManagerCommon.mGlob.Processing = True
        Try
            If AB_Forced Then
                ATTreeView.Nodes.Clear()
            End If

            ATTreeView.ImageList = Me.img16by16
            ' When a root is added, its return value replaces the empty node made at declaration,
            ' and this is the node expanded and selected at the end.
            If ABWithRoot Then LRN_Seperator = ATTreeView.Nodes.Add("", "Enterprise", "net", "net")
            If ShowLine Then
                ' The key check keeps a single header node when the method is called again.
                If Not ATTreeView.Nodes.ContainsKey("SCANROOTSlash") Then
                    ATTreeView.Nodes.Add("SCANROOTSlash", "Scan Profiles (Computers)")
                    ATTreeView.Nodes.Item("SCANROOTSlash").ImageKey = "dots"
                    ATTreeView.Nodes.Item("SCANROOTSlash").SelectedImageKey = "dots"
                    ATTreeView.Nodes.Item("SCANROOTSlash").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                    ATTreeView.Nodes.Item("SCANROOTSlash").Text = ATTreeView.Nodes.Item("SCANROOTSlash").Text & String.Empty
                End If
            End If

            LStr_PathOfReportConfigFile = NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            LStr_PathOfTheConfigFileOfUser = NTFSManagerCommon.mGlob.CurrentPathNew("", True)
            ' LRS_Profiles is read after this call as the array of profile names. The two paths
            ' are passed in to locate the saved profiles.
            If ScanUtilities.GetSavedProfiles(LRS_Profiles, LStr_PathOfReportConfigFile, LStr_PathOfTheConfigFileOfUser) Then

                ' The placeholder has a fixed key, so it is added at most once however often the
                ' tree is refilled.
                If LRS_Profiles Is Nothing Then
                    If Not ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then
                        ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Add("SCANROOTempty", "<No Profile found. Configure using Scan Profiles Manager.>")
                        ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Item("SCANROOTempty").ImageKey = "dots"
                        ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Item("SCANROOTempty").SelectedImageKey = "dots"
                    End If
                End If


                ' UBound gives the last index, so three profiles are walked as indexes 0, 1 and 2.
                For LI_profile = 0 To CShort(UBound(LRS_Profiles))
                    ' The lists are reset for each profile so that one profile's domains or
                    ' servers do not carry over to the next if a lookup leaves its outputs
                    ' unchanged.
                    LRS_domains = Nothing
                    LRS_server = Nothing
                    LDV_ComputersRead = Nothing
                    LDV_DomainsRead = Nothing
                    LStr_CurrentProfile = String.Empty
                    LStr_CurrentProfile = LRS_Profiles(LI_profile)
                    ' Domains are looked up per profile, and each domain's computers are looked up
                    ' next with the same profile name.
                    If GetDomainListForScanProfile(LStr_CurrentProfile, LRS_domains, LDV_DomainsRead) Then
                        If Not IsNothing(LRS_domains) Then
                            For LI_domain = 0 To UBound(LRS_domains)
                                If GetComputerListForScanProfile(LStr_CurrentProfile, LRS_domains(LI_domain), LRS_server, LDV_ComputersRead) Then
                                    If Not IsNothing(LRS_server) Then
                                        For LI_server = 0 To UBound(LRS_server)
                                            ' Nodes are added only when ABWithRoot is False. With
                                            ' a root, the loops still run but leave the tree
                                            ' unchanged.
                                            If Not ABWithRoot Then
                                                ' The profile node uses the profile name as both key
                                                ' and text, and AStr_SelPict as both its normal and
                                                ' selected image.
                                                If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey(LRS_Profiles(LI_profile)) Then
                                                    ARN_Root = ATTreeView.Nodes("SCANROOTSlash").Nodes.Add(LRS_Profiles(LI_profile), LRS_Profiles(LI_profile), AStr_SelPict, AStr_SelPict)
                                                End If
                                                ' Domain keys only need to be unique within one
                                                ' profile, so a domain listed in two profiles gets a
                                                ' separate node under each.
                                                If Not ATTreeView.Nodes("SCANROOTSlash").Nodes(LRS_Profiles(LI_profile)).Nodes.ContainsKey(LRS_domains(LI_domain)) Then
                                                    ATTreeView.Nodes("SCANROOTSlash").Nodes(LRS_Profiles(LI_profile)).Nodes.Add(LRS_domains(LI_domain), LRS_domains(LI_domain))
                                                End If
                                                ' The server check is scoped to this profile and
                                                ' domain, so the same server can appear under
                                                ' different domains.
                                                If Not ATTreeView.Nodes("SCANROOTSlash").Nodes(LRS_Profiles(LI_profile)).Nodes(LRS_domains(LI_domain)).Nodes.ContainsKey(LRS_server(LI_server)) Then
                                                    LRN_Server = New TreeNode
                                                    LRN_Server = ATTreeView.Nodes("SCANROOTSlash").Nodes(LRS_Profiles(LI_profile)).Nodes(LRS_domains(LI_domain)).Nodes.Add(LRS_server(LI_server), LRS_server(LI_server))
                                                    ' The tag marks the node as a scan-profile server.
                                                    ' The placeholder child makes the TreeView draw an
                                                    ' expand glyph before any users are loaded.
                                                    LRN_Server.Tag = "scanserver"
                                                    LRN_Server.Nodes.Add("#USER_NAME#", "Searching for users.....")
                                                    LRN_Server.Nodes.Item("#USER_NAME#").Tag = "#USER_NAME#"
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next LI_profile
            Else
                ' Reached when GetSavedProfiles returns False. The same single placeholder is
                ' shown if no profile list came back.
                If LRS_Profiles Is Nothing Then
                    If Not ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then
                        ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Add("SCANROOTempty", "<No Profile found. Configure using Scan Profiles Manager.>")
                        ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Item("SCANROOTempty").ImageKey = "dots"
                        ATTreeView.Nodes.Item("SCANROOTSlash").Nodes.Item("SCANROOTempty").SelectedImageKey = "dots"
                    End If
                End If
            End If

            ' With a root, the Enterprise node is expanded and selected. Without one, the header
            ' holding the profiles is expanded instead.
            If ABWithRoot Then
                If Not LRN_Seperator Is Nothing Then
                    LRN_Seperator.Expand()
                    ATTreeView.SelectedNode = LRN_Seperator
                End If
            Else
                If ATTreeView.Nodes.ContainsKey("SCANROOTSlash") Then
                    ATTreeView.Nodes.Item("SCANROOTSlash").Expand()
                End If
            End If
        Finally
            ' This runs in Finally, so the flag, the paint lock and the cursor are restored even
            ' if filling throws.
            NTFSManagerCommon.mGlob.Processing = False
            NTFSManagerCommon.mGlob.LockWindowUpdate(0)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Fills the tree with domains using the configured enumeration mode. Mode 0 uses
    ''' LoadDomainTree and mode 1 uses the AD connection manager. For any other mode, the only
    ''' changes are the optional clear, the image list and the root.
    ''' </summary>
    Sub FillTreeWithDomainsEXWithSeperator(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)

        Dim ARN_Root As TreeNode = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ATTreeView.Refresh()
        ' Painting of the owning form is suppressed until the matching call with 0 at the end.
        NTFSManagerCommon.mGlob.LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32)

        NTFSManagerCommon.mGlob.Processing = True
        If AB_Forced Then
            ATTreeView.Nodes.Clear()
        End If


        ATTreeView.ImageList = Me.img16by16
        ' The domains below go under the tree's first node: this root, once the tree is empty or cleared.
        If ABWithRoot Then ARN_Root = ATTreeView.Nodes.Add("", "Enterprise", "net", "net")
        ' Both loaders get the same arguments as this method. Any mode other than 0 or 1 loads no
        ' domains.
        If NTFSManagerCommon.ADConnectionManager.EnumerationMode = 0 Then
            LoadDomainTree(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        ElseIf NTFSManagerCommon.ADConnectionManager.EnumerationMode = 1 Then
            NTFSManagerCommon.ADConnectionManager.GetADDomainsEXWithSeperator(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        End If

        ' The root is expanded only after the loader has added the domains, so the newly added
        ' children are shown.
        If ABWithRoot AndAlso Not ARN_Root Is Nothing Then
            ARN_Root.Expand()
            ATTreeView.SelectedNode = ARN_Root
        End If

        ' Undoes the setup steps above in reverse order: the flag is cleared, painting is unlocked
        ' and the default cursor is restored.
        NTFSManagerCommon.mGlob.Processing = False
        NTFSManagerCommon.mGlob.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

End Class
End Namespace
