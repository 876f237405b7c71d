' Fills a TreeView with the saved scan profiles and, for each profile, the computers in each of
' its domains, while painting is suspended and a wait cursor is shown. Profiles come from
' GetSavedProfiles, domains from GetDomainListForScanProfile, and computers from
' GetComputerListForScanProfile; each call must return True before its result is walked. The
' shared Processing flag is held True during the fill and cleared in the Finally block.
Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Key of the placeholder child under each computer node, so that child can be looked up by
    ''' key.
    ''' </summary>
    Public Const SHARE_TAG As String = "#SHARE#"
    ''' <summary>
    ''' Key of the top-level "Scan Profile (Computers)" node used when no root node is requested.
    ''' </summary>
    Public Const SCANPROFILE_ROOT As String = "SCANROOT"

    ''' <summary>
    ''' Profile and computer nodes are built only when ABWithRoot is False. When it is True, only
    ''' the optional root node is added, expanded and selected. AStr_SelPict is the image key for
    ''' profile nodes.
    ''' </summary>
    Public Sub FillTreeWithScanProfileComputers(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
        Dim i As Short
        Dim nodRoot As New TreeNode
        Dim nodProfile As TreeNode = New TreeNode
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        ' Painting of the whole form stays off until LockWindowUpdate(0) in the Finally block at the
        ' end, which every exit path passes through.
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        Try

            Dim varProfiles As Object = Nothing
            Dim strProfileName As String
            Processing = True
            ' Without AB_Forced the existing nodes stay, and the ContainsKey checks below merge
            ' new entries into them instead of duplicating them.
            If AB_Forced = True Then ATTreeView.Nodes.Clear()
            If ABWithRoot = True Then
                If AddRootTreeNode(ATTreeView, GObj_DataHandler.GStr_Resource, nodRoot, "net") = True Then
                    ' The root is relabelled "Enterprise" only when the tree sits on the form
                    ' named frmChooseComputers.
                    If ATTreeView.FindForm.Name = "frmChooseComputers" Then
                        nodRoot.Text = "Enterprise"
                    End If
                    nodRoot.ForeColor = SystemColors.Highlight
                    nodRoot.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                    nodRoot.Text += String.Empty
                End If
            End If
            DomainProfileName = String.Empty
            If GetSavedProfiles(varProfiles) = True Then
                For i = 0 To UBound(varProfiles) Step 1
                    Dim varComputerList As Object = Nothing
                    Dim varDomainList As Object = Nothing
                    Dim ary_domainNames As Object = Nothing
                    Dim ary_computerNames As Object = Nothing
                    strProfileName = String.Empty
                    strProfileName = varProfiles(i)

                    If GetDomainListForScanProfile(strProfileName, varDomainList, ary_domainNames) = True Then

                        ' A True result can still leave the list as Nothing, and UBound would
                        ' throw on it.
                        If Not IsNothing(varDomainList) = True Then
                            For A As Integer = 0 To UBound(varDomainList) Step 1
                                If GetComputerListForScanProfile(strProfileName, varDomainList(A), varComputerList, ary_computerNames) = True Then
                                    If Not IsNothing(varComputerList) Then
                                        For B = 0 To UBound(varComputerList) Step 1
                                            If ABWithRoot = False Then
                                                If ATTreeView.Nodes.ContainsKey(SCANPROFILE_ROOT) = False Then
                                                    ATTreeView.Nodes.Add(SCANPROFILE_ROOT, "Scan Profile (Computers)")
                                                End If
                                                ' If a profile name repeats, its node is reused, so
                                                ' computers from every domain of that profile gather
                                                ' under a single node.
                                                If ATTreeView.Nodes(SCANPROFILE_ROOT).Nodes.ContainsKey(varProfiles(i)) = False Then
                                                    nodProfile = ATTreeView.Nodes(SCANPROFILE_ROOT).Nodes.Add(varProfiles(i), varProfiles(i), AStr_SelPict, AStr_SelPict)
                                                End If
                                                ' A computer listed in several domains of the same
                                                ' profile gets only one node.
                                                If Not ATTreeView.Nodes(SCANPROFILE_ROOT).Nodes(varProfiles(i)).Nodes.ContainsKey(varComputerList(B)) Then
                                                    Dim nodServer As New TreeNode
                                                    nodServer = ATTreeView.Nodes(SCANPROFILE_ROOT).Nodes(varProfiles(i)).Nodes.Add(varComputerList(B), varComputerList(B))
                                                    With nodServer
                                                        .Tag = "scanserver"
                                                        ' The dummy child makes the node show an expand
                                                        ' glyph before any shares are known.
                                                        .Nodes.Add(SHARE_TAG, "Searching for shares.....")
                                                    End With
                                                End If

                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If

            If ABWithRoot = True Then
                If Not nodRoot Is Nothing Then
                    nodRoot.Expand()
                    ATTreeView.SelectedNode = nodRoot

                End If
            End If

        Finally
            ' Placed in Finally, so the flag, the window lock and the cursor are restored even
            ' when a lookup throws.
            Processing = False

            LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        End Try
    End Sub

End Module

End Namespace
