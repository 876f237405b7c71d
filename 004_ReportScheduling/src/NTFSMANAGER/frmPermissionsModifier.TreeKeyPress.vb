' Handles the Enter key on the folder tree and fills the account grids for the chosen share,
' folder or file. Enter resets the view, disables the form's buttons and resolves the server and
' domain of the node's path into _currentUncPath. It then starts the "EnumerateAccounts" process,
' which OnStatusProcessStarted routes to EnumerateAccountsForPath. That method sets
' IsErrorFreeStatus and ErrorDescription, which the key handler reads right after the call. The
' rest of the handler toggles checkbox images, expands server nodes into shares and keeps
' _checkedNodeCount. The file also builds the domain and share-profile tree and the basic and
' advanced permission grids for a selected account.
Imports NTFSManagerCommon
Imports Pelvera.Windows.Application.UI
Imports System.Security.Principal
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmPermissionsModifier

    Inherits System.Windows.Forms.Form


#Region " Variable "

#End Region


#Region " Tree Keypress "

    ''' <summary>
    ''' Acts only on Enter and marks that key handled, so the tree does no default processing of it.
    ''' One Enter can do up to three things in order: run account enumeration for share or folder
    ''' nodes, flip a checkbox image, and adjust _checkedNodeCount.
    ''' </summary>
    Private Sub HandleTreeKeyPress(ByVal e As Object, ByVal m As System.Windows.Forms.KeyPressEventArgs) Handles FolderTree.KeyPress

        If m.KeyChar = Chr(System.Windows.Forms.Keys.Enter) Then
            m.Handled = True

            Dim ActiveNode As Windows.Forms.TreeNode = FolderTree.SelectedNode
            Dim strservername As String = String.Empty
            Dim strdefaultdomainname As String = String.Empty
            Dim strdistinguishedname As String = String.Empty
            Dim objAllTrusts As Object = Nothing
            Dim errMessage As String = ""
            Dim intchk As Short
            Try

                ' The buttons are turned back on only on the success paths below. If the server,
                ' the domain or the enumeration step fails, or the domain comes back empty, they
                ' stay disabled until later code enables them again.
                ResetViewState()

                AuxiliaryButtonFive.Enabled = False
                AuxiliaryButtonFour.Enabled = False
                CancelButton2.Enabled = False
                BrowseButton.Enabled = False
                RefreshButton.Enabled = False
                SearchButton.Enabled = False
                OkButton.Enabled = False
                SubfolderCheckBox.Enabled = False

                SubfolderCheckBox.Checked = False

                ' A share node not tagged "ScanShares" keeps its UNC path in Text. Its connection
                ' target is built from the great-grandparent and parent texts; for example, "CORP"
                ' and "SRV01" give "CORP\SRV01". A node with fewer than three ancestors throws
                ' here, and the Catch below logs it.
                If (ActiveNode.ImageKey = "shares" And Not ActiveNode.Tag = "ScanShares") Then
                    _currentUncPath = ActiveNode.Text

                    ' Connect to the network resource

                    ProcessshareinputandConnect(ActiveNode.Parent.Parent.Parent.Text & "\" & ActiveNode.Parent.Text, True, ActiveNode, True)

                    ' Enumeration starts only when the server name parses from the path, the
                    ' domain lookup succeeds and the default domain is not empty. Otherwise the
                    ' handler falls through to the checkbox logic with the grids left cleared.
                    If (mGlob.GetComputerNameFromUncPath(_currentUncPath, strservername) = True) Then
                        If (mGlob.GetComputerDomainName(strservername, Nothing, Nothing, True, Me.Handle.ToInt32, strdefaultdomainname, strdistinguishedname, objAllTrusts) = True) Then
                            If Not (mGlob.ISEmpty(strdefaultdomainname)) Then
                                statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)

                                If IsErrorFreeStatus = True Then

                                    FillAccountGridWithDelegate(SecondaryGrid, ResultsGrid)

                                    AuxiliaryButtonFive.Enabled = True
                                    ResultsGrid.Show()
                                    SecondaryGrid.Show()
                                    AuxiliaryButtonFour.Enabled = True
                                    CancelButton2.Enabled = True
                                    OkButton.Enabled = True
                                    BrowseButton.Enabled = True
                                    RefreshButton.Enabled = True
                                    SearchButton.Enabled = True
                                    SubfolderCheckBox.Enabled = True
                                Else
                                    ' This branch shows a fixed denial text, while the folder
                                    ' branch below shows the recorded error. Exit Sub skips the
                                    ' checkbox handling and the panel refresh.
                                    MsgBox("Access is denied", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                ElseIf (ActiveNode.ImageKey = "Folder" Or ActiveNode.ImageKey = "Openfolder" Or ActiveNode.ImageKey = "File" Or ActiveNode.Tag = "ScanShares") Then


                    ' Folder, file and scanned-share nodes keep their full path in the node key
                    ' (Name), not in the displayed Text.
                    _currentUncPath = ActiveNode.Name
                    If (mGlob.GetComputerNameFromUncPath(_currentUncPath, strservername) = True) Then
                        If (mGlob.GetComputerDomainName(strservername, Nothing, Nothing, True, Me.Handle.ToInt32, strdefaultdomainname, strdistinguishedname, objAllTrusts) = True) Then
                            If Not (mGlob.ISEmpty(strdefaultdomainname)) Then
                                statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)

                                If IsErrorFreeStatus = True Then
                                    FillAccountGridWithDelegate(SecondaryGrid, ResultsGrid)
                                    AuxiliaryButtonFive.Enabled = True
                                    AuxiliaryButtonFour.Enabled = True
                                    CancelButton2.Enabled = True
                                    BrowseButton.Enabled = True
                                    OkButton.Enabled = True
                                    RefreshButton.Enabled = True
                                    SearchButton.Enabled = True
                                    SubfolderCheckBox.Enabled = True
                                Else
                                    ' ErrorDescription holds the message that
                                    ' EnumerateAccountsForPath added when its Catch ran, together
                                    ' with setting IsErrorFreeStatus to False.
                                    MsgBox(ErrorDescription.Item(0), MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                    Exit Sub
                                End If
                            End If

                        End If


                    End If

                End If

                ' This flag stops only the checkbox part; any enumeration above has already run by
                ' this point.
                If (_ignoreKeyboardInput = True) Then
                    Exit Sub
                End If

                ' When either option flag is set, this Enter only clears both flags. The node's
                ' checkbox image is left unchanged until the next Enter.
                If ActiveNode.ImageKey = "unchecked1" Or ActiveNode.ImageKey = "checked1" Then
                    If (_allowInheritance = True) Then
                        _allowInheritance = False
                        _applyToChildren = False
                        Exit Sub
                    ElseIf (_applyToChildren = True) Then
                        _applyToChildren = False
                        _allowInheritance = False
                        Exit Sub
                    End If
                End If

                ' Reassigns the selection so that the image writes below land on the node the key
                ' was pressed on.
                FolderTree.SelectedNode = ActiveNode

                ' Checkbox state for these nodes lives in the image keys. The node's Checked
                ' property is not changed here, yet the count logic further down reads Checked.
                If (ActiveNode.ImageKey = "unchecked1") Then
                    FolderTree.SelectedNode.ImageKey = "checked1"
                    FolderTree.SelectedNode.SelectedImageKey = "checked1"
                ElseIf (ActiveNode.ImageKey = "checked1") Then
                    FolderTree.SelectedNode.ImageKey = "unchecked1"
                    FolderTree.SelectedNode.SelectedImageKey = "unchecked1"
                End If

                'If the server node is clicked and we don't have disk shares under it,
                ' add the disk shares automatically
                If (ActiveNode.Tag = "server" Or (ActiveNode.Tag = "scanserver" And ActiveNode.ImageKey = "checked1")) Then
                    ' A "server" node whose first child carries the "#SHARE#" tag still shows
                    ' placeholder children. Both placeholder keys are removed before the real
                    ' shares are loaded. The path is grandparent text plus node text, so domain
                    ' "CORP" and server "SRV01" give "CORP\SRV01".
                    If (ActiveNode.GetNodeCount(False) > 0) Then
                        If (ActiveNode.Tag = "server" And ActiveNode.FirstNode.Tag = "#SHARE#") Then
                            If (ActiveNode.Nodes.ContainsKey("#SHARE#")) Then
                                ActiveNode.Nodes.Item("#SHARE#").Remove()
                            End If
                            If (ActiveNode.Nodes.ContainsKey("#USER_NAME#")) Then
                                ActiveNode.Nodes("#USER_NAME#").Remove()
                            End If
                            My.Forms.MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & ActiveNode.Text & "' ..."
                            ProcessManualUserServerInput((ActiveNode.Parent.Parent.Text & "\" & ActiveNode.Text), False, ActiveNode, False)
                            ' Lets the status label repaint with the searching message before it
                            ' is cleared on the next line.
                            Application.DoEvents()
                            My.Forms.MainForm.MessageLabel.Text = ""
                        End If
                    End If
                    ' Scanned servers are detected by a first child tagged "#USER_NAME#". Their
                    ' path uses the direct parent's text rather than the grandparent's, and the
                    ' last argument passed is True instead of False.
                    If (ActiveNode.Tag = "scanserver") Then

                        If (ActiveNode.GetNodeCount(False) > 0) Then
                            If (ActiveNode.FirstNode.Tag = "#USER_NAME#") Then
                                If (ActiveNode.Nodes.ContainsKey("#SHARE#")) Then
                                    ActiveNode.Nodes.Item("#SHARE#").Remove()
                                End If
                                If (ActiveNode.Nodes.ContainsKey("#USER_NAME#")) Then
                                    ActiveNode.Nodes("#USER_NAME#").Remove()
                                End If


                                My.Forms.MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & ActiveNode.Text & "' ..."
                                ProcessManualUserServerInput((ActiveNode.Parent.Text & "\" & ActiveNode.Text), False, ActiveNode, True)
                                Application.DoEvents()
                                My.Forms.MainForm.MessageLabel.Text = ""
                            End If
                        End If
                    End If
                End If

                ' Only a checked root scan node passes itself to
                ' TraverseEachServerNodeAndEnumerateShares.
                If (ActiveNode.Tag = "rootscan" And ActiveNode.ImageKey = "checked1") Then
                    'find the disk shares
                    TraverseEachServerNodeAndEnumerateShares(ActiveNode)
                End If

                ' Handles nodes that are not checkbox-image nodes and are not tagged DC, WKC or
                ' scanserver. A "greencomputer" node resets the count to 1, and any other such
                ' node lowers it by one; for example, a count of 3 becomes 2. The early exit skips
                ' the panel refresh.
                If (Not (ActiveNode.ImageKey = "unchecked" Or ActiveNode.ImageKey = "checked") And ActiveNode.Tag <> "DC" And ActiveNode.Tag <> "WKC" And ActiveNode.Tag <> "scanserver" And Not (ActiveNode.ImageKey = "unchecked1" Or ActiveNode.ImageKey = "checked1")) Then

                    If (ActiveNode.ImageKey = "greencomputer") Then
                        _checkedNodeCount = 1
                    Else
                        _checkedNodeCount -= 1
                    End If

                    Exit Sub

                ElseIf (ActiveNode.GetNodeCount(False) = 0) Then

                    ' Leaf nodes change the count by exactly one, following the Checked property.
                    ' The parent's checkbox image is refreshed only when domain selection is
                    ' allowed in gobjReportInfo.
                    If (gobjReportInfo.AllowDomainSelection = True) Then
                        DomainTreeHelpers.SetParentNodeChkImage(ActiveNode)
                    End If

                    If (ActiveNode.Checked = True) Then
                        _checkedNodeCount += 1
                    Else
                        _checkedNodeCount -= 1
                    End If

                Else

                    ' For server nodes, the checkbox image is copied to the immediate children
                    ' only, not to deeper levels. Only ImageKey changes, so a child's
                    ' SelectedImageKey keeps its old value.
                    If (gobjReportInfo.AllowDomainSelection = True) Then

                        If (ActiveNode.Tag = "server" Or ActiveNode.Tag = "scanserver") Then
                            If (ActiveNode.ImageKey = "checked1") Then

                                If (ActiveNode.Nodes.Count > 0) Then
                                    Dim child As TreeNode

                                    For Each child In ActiveNode.Nodes
                                        If (child.ImageKey = "unchecked1") Then
                                            child.ImageKey = "checked1"
                                        End If
                                    Next child
                                End If
                            ElseIf (ActiveNode.ImageKey = "unchecked1") Then

                                If (ActiveNode.Nodes.Count > 0) Then
                                    Dim child As TreeNode

                                    For Each child In ActiveNode.Nodes
                                        If (child.ImageKey = "checked1") Then
                                            child.ImageKey = "unchecked1"
                                        End If
                                    Next child
                                End If

                            End If

                        End If

                    End If


                    ' Counts immediate children only. A checked node with 4 children adds 4, and
                    ' an unchecked one subtracts 4. More than 32767 children would overflow the
                    ' Short conversion, which is then caught and logged.
                    intchk = CShort(ActiveNode.GetNodeCount(False))
                    If (ActiveNode.Checked = True) Then
                        _checkedNodeCount += intchk
                    Else
                        _checkedNodeCount -= intchk
                    End If

                End If

                MainPanel.Refresh()

            Catch ex As Exception
                ' Inside a Catch, VB fills the Err object from the caught exception, so its number
                ' and description describe this failure. The log entry is filed under the name
                ' "tvwEnterprise_Keypress".
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwEnterprise_Keypress")

            End Try


        End If

    End Sub

#End Region


#Region "Tree Mouse Click"

    Private Sub HandleTreeMouseEvent(ByVal e As Object, ByVal m As System.Windows.Forms.MouseEventArgs) Handles FolderTree.MouseClick

    End Sub

#End Region


#Region " "

    ''' <summary>
    ''' Resolves the server and domain of the given path and reports when they cannot be determined.
    ''' </summary>
    ''' <param name="strpath">string which specify the path of any shared folder</param>

    Private Sub ShowShareEnumerationError(ByVal strpath As String)
        ' Repeats the server and domain lookup of the key handler but only reports problems; it
        ' shows nothing when a non-empty domain is found.
        Dim strservername As String = String.Empty
        Dim strdefaultdomainname As String = String.Empty
        Dim strdistinguishedname As String = String.Empty
        Dim objAllTrusts As Object = Nothing
        Dim errMessage As String = ""

        ' When the server name cannot be parsed from the path, no message is shown at all.
        If (mGlob.GetComputerNameFromUncPath(strpath, strservername) = True) Then
            If (mGlob.GetComputerDomainName(strservername, Nothing, Nothing, True, Me.Handle.ToInt32, strdefaultdomainname, strdistinguishedname, objAllTrusts) = True) Then

                If Not (mGlob.ISEmpty(strdefaultdomainname)) Then

                Else
                    MsgBox("Unable to Enumerate the Share Directory list.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                End If

            Else
                ' On a failed lookup, objAllTrusts is read as an indexed collection whose element
                ' 1 holds the error text. The generic message is used when the lookup leaves it
                ' Nothing.
                errMessage = "An unknown error occurred."
                If Not IsNothing(objAllTrusts) Then
                    errMessage = objAllTrusts(1)
                    objAllTrusts = Nothing
                End If

                MsgBox("Unable to Enumerate the Shares Folder list." & vbCrLf & vbCrLf & _
                    "The following error occurred while connecting to " & Trim(strservername) & ":" & vbCrLf & errMessage, MsgBoxStyle.Exclamation, "NTFS Security Manager")

            End If

        Else
        End If
    End Sub

    ''' <summary>
    ''' Runs as the "EnumerateAccounts" process and reports back only through IsErrorFreeStatus and
    ''' ErrorDescription. A path that is neither a directory nor a file loads nothing but still
    ''' counts as error-free. A Nothing path leaves the previous grids and share data untouched.
    ''' </summary>
    Private Sub EnumerateAccountsForPath(ByVal strpath As String)
        Try
            IsErrorFreeStatus = True
            ErrorDescription.Clear()
            If Not strpath Is Nothing Then
                shareEnum.Clear()
                Selectedpath.Clear()
                Selectedpath.Add(strpath)

                ResultsGrid.Rows.Clear()
                SecondaryGrid.Rows.Clear()

                ' Clears Err before and after the loaders, so the Catch below reports only an
                ' error raised by this enumeration.
                Err.Clear()

                If System.IO.Directory.Exists(strpath) = True Then
                    LoadUsersForDirectory(strpath)
                ElseIf System.IO.File.Exists(strpath) Then
                    LoadUsersForFile(strpath)
                End If
                Err.Clear()

            End If


        Catch ex As System.Exception
            ' Setting the status to False here, together with adding the description, is what
            ' makes the key handler show ErrorDescription.Item(0).
            IsErrorFreeStatus = False
            ErrorDescription.Add(Err.Description)
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateAccounts")
        End Try
    End Sub


    ''' <summary>
    ''' Routes each named process to its worker: "LoadAccounts" fills the tree, "EnumerateAccounts"
    ''' uses _currentUncPath and "Allowinheritance" uses _accountName. Callers must set those fields
    ''' before starting the process. Any other name only switches on the marquee.
    ''' </summary>
    Private Sub OnStatusProcessStarted(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles statusupdater.ProcessStart
        statusupdater.MarqueeStyle = True
        Dim processname As String = e.ProcessName

        If processname = "LoadAccounts" Then
            LoadAvailableDomains()
        ElseIf (processname = "EnumerateAccounts") Then
            EnumerateAccountsForPath(_currentUncPath)
        ElseIf (processname = "Allowinheritance") Then
            AllowInheritedPermission(_accountName)
        End If
    End Sub

    ''' <summary>
    ''' Adds the "SCAN SHARE" root once and one child per saved profile under the shared key
    ''' "ShareList". Each profile gets a "#FOLDER#" placeholder child. When the profile lookup
    ''' fails, a single explanatory child is added instead. When it succeeds with an empty list,
    ''' nothing is added.
    ''' </summary>
    Private Sub LoadSavedShareProfiles(ByRef tvwscan As System.Windows.Forms.TreeView)

        Dim objNode As TreeNode
        Dim objNode1 As TreeNode
        Dim SelectedProfiles As String
        Dim slist As New List(Of String)
        Dim i As Integer = 0
        Dim sharewmi As Long = 0

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try
            If (DomainTreeHelpers.GetSavedShareProfiles(slist) = True) Then

                If slist.Count > 0 Then
                    If Not (tvwscan.Nodes.ContainsKey("SCAN SHARE")) Then
                        tvwscan.Nodes.Add("SCAN SHARE", "Scan Profiles (Shares)")
                        tvwscan.Nodes.Item("SCAN SHARE").ImageKey = "dots"
                        tvwscan.Nodes.Item("SCAN SHARE").SelectedImageKey = "dots"
                        tvwscan.Nodes.Item("SCAN SHARE").NodeFont = New System.Drawing.Font("Tahoma", 8, FontStyle.Bold)
                        tvwscan.Nodes("SCAN SHARE").Text = tvwscan.Nodes("SCAN SHARE").Text & ""
                    End If
                    For Each SelectedProfiles In slist

                        If tvwscan.Nodes.ContainsKey("SCAN SHARE") Then
                            ' Every profile node uses the same key, so lookups by "ShareList" only
                            ' ever find the first one; profiles are told apart by their text.
                            objNode = tvwscan.Nodes.Item("SCAN SHARE").Nodes.Add("ShareList", SelectedProfiles)
                            objNode.ImageKey = "ShareList"
                        End If
                        If Not (objNode.Nodes.ContainsKey("#FOLDER#")) Then
                            objNode1 = objNode.Nodes.Add("#FOLDER#", "Folder")
                            objNode1.Tag = "#FOLDER#"
                        End If
                    Next
                End If

            Else
                objNode = tvwscan.Nodes.Add("SCAN SHARE", "Scan Profiles (Shares)")
                objNode.ImageKey = "dots"
                objNode.SelectedImageKey = "dots"
                objNode.NodeFont = New System.Drawing.Font("Tahoma", 8, FontStyle.Bold)
                objNode.Text = objNode.Text & ""

                ' This bold default-font assignment replaces the Tahoma font set a few lines
                ' above.
                objNode.NodeFont = New System.Drawing.Font(Windows.Forms.Control.DefaultFont, FontStyle.Bold)
                objNode.Nodes.Add("Share", "<No Share Profile found. Configure using Scan Profiles Manager.>")

                objNode.Nodes.Item("Share").ImageKey = "dots"
                objNode.Nodes.Item("Share").SelectedImageKey = "dots"

            End If
            ' Expands the root on FolderTree rather than on the tree passed in; the two are the
            ' same when LoadAvailableDomains calls this.
            If FolderTree.Nodes.ContainsKey("SCAN SHARE") Then
                FolderTree.Nodes.Item("SCAN SHARE").Expand()
            End If
        Catch ex As System.Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSavedShareProfiles")
        Finally
            ' Restores the cursor even when loading throws.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Builds a fresh SearchInfo for this load, so the AllowDomainSelection value here may differ
    ''' from gobjReportInfo, which the key handler reads. With domain selection, nodes start with
    ''' "unchecked" images and share profiles are inserted between scan-profile computers and
    ''' domains. Without it, "computers" images are used and no share profiles are added. Local
    ''' drives always come last.
    ''' </summary>
    Private Sub LoadAvailableDomains()
        Dim rptobjinfo As New SearchInfo
        mGlob.IsInputAlreadyGiven = True
        rptobjinfo.IsPermissionsReport = True
        rptobjinfo.ReportID = mGlob.REPORT_ID
        rptobjinfo.EnableApplyToOption = False
        rptobjinfo.OperationMode = True
        rptobjinfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        My.Forms.MainForm.MessageLabel.Text = "Loading available domains..."
        If rptobjinfo.AllowDomainSelection = True Then
            DomainTreeHelpers.FillTreeWithScanProfileComputersWithDomains(FolderTree, rptobjinfo.LoadOnlyDomain, False, "unchecked", False, True)
            LoadSavedShareProfiles(FolderTree)
            DomainTreeHelpers.FillTreeWithDomainsEXWithSeperator(FolderTree, rptobjinfo.LoadOnlyDomain, False, "unchecked", False)
            PopulateLocalDrives(FolderTree)
        Else
            DomainTreeHelpers.FillTreeWithScanProfileComputersWithDomains(FolderTree, rptobjinfo.LoadOnlyDomain, True, "computers", False, True)
            DomainTreeHelpers.FillTreeWithDomainsEXWithSeperator(FolderTree, rptobjinfo.LoadOnlyDomain, False, "computers", False)
            PopulateLocalDrives(FolderTree)
        End If
    End Sub


    Private Sub HandleAccountsAfterSelect(ByVal e As Object, ByVal m As TreeViewEventArgs)
        Dim Node As TreeNode = m.Node
        Dim acount As String
        Try
            SelectedAccount.Clear()
            ' Skips nodes with more than one descendant at any depth and the "Advanced
            ' Permissions" node, so only single accounts fill a grid.
            If Not (Node.GetNodeCount(True) > 1 Or String.Equals(Node.Text, "Advanced Permissions", StringComparison.InvariantCultureIgnoreCase)) Then
                If IsNothing(Node.Parent) Then
                    ' A root-level account gets the basic grid and an empty lstindex. A child
                    ' entry gets the advanced grid, and its ImageIndex, stored in _retryCount, is
                    ' passed with the account text to ShowMatchingShare.
                    _retryCount = Node.ImageIndex
                    acount = Node.Text
                    lstindex.Clear()
                    SelectedAccount.Clear()
                    InitializeBasicPermissionGrid()
                Else
                    _retryCount = Node.ImageIndex
                    acount = Node.Text
                    lstindex.Clear()
                    lstindex.Add(_retryCount)
                    SelectedAccount.Clear()
                    InitializeAdvancedPermissionGrid()
                    ShowMatchingShare(acount, _retryCount)
                End If
            End If
        Catch ex As System.Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvAccounts_Afterselect")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Walks shareEnum.Shares from last to first and acts on each entry whose account name matches
    ''' exactly, case-sensitively, and whose SID is equal. For every match it records the entry
    ''' index in lstindex and SelectedAccount, shows the bottom panel and applies that entry's
    ''' rights. Errors are logged as "GetSecurityinfoBasic".
    ''' </summary>
    Private Sub FindSharesForAccount(ByVal inputaccountname As String, ByVal insid As SecurityIdentifier)
        Try

            For i As Integer = shareEnum.Shares.Length - 1 To 0 Step -1
                If String.Equals(inputaccountname, shareEnum.Shares(i).AccountName) Then
                    If (insid = shareEnum.Shares(i).Sidvalue) Then
                        lstindex.Add(shareEnum.Shares(i).Index)
                        SelectedAccount.Add(shareEnum.Shares(i).Index, shareEnum.Shares(i).AccountName)
                        BottomPanel.BringToFront()
                        BottomPanel.Show()
                        ApplyRightsToTarget(shareEnum.Shares(i).sharepath, shareEnum.Shares(i).Permissions, shareEnum.Shares(i).AccessType, shareEnum.Shares(i).Isinherited, shareEnum.Shares(i).inheritanceflag, shareEnum.Shares(i).Propagationflag)
                    End If
                End If
            Next i

        Catch ex As System.Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSecurityinfoBasic")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Builds six basic-right rows. Each row starts with the same icon, image index 2, in both icon
    ''' columns and "Uncheck" in both state columns.
    ''' </summary>
    Private Sub InitializeBasicPermissionGrid()
        GrantsGrid.Rows.Clear()
        Dim strper As String() = {"Full Control", "Modify", "Read and Execute (List folder contents)", "Read", "Write", "Special permissions"}

        With GrantsGrid
            For Each strperm As String In strper
                .Rows.Add(strperm, IconImageList.Images.Item(2), IconImageList.Images.Item(2), "Uncheck", "Uncheck")
            Next
        End With
    End Sub

    ''' <summary>
    ''' Builds the nineteen rows of the advanced grid. The six basic rights come first, then the
    ''' thirteen indented individual rights, which sit under the "Special permissions" row.
    ''' </summary>
    Private Sub InitializeAdvancedPermissionGrid()
        Try
            ThirdGrid.Rows.Clear()
            Dim strper As String() = {"Full Control", "Modify", "Read and Execute (List folder contents)", "Read", "Write", "Special permissions", "    Traverse Folder/Execute File", "    List Folder/Read Data", "    Read Attributes", "    Read Extended Attributes", "    Create Files/Write Data", _
                "    Create Folders/Append Data", "    Write Attributes", "    Write Extended Attributes", "    Delete Subfolders and Files", "    Delete", "    Read Permissions", "    Change Permissions", "    Take Ownership"}

            With ThirdGrid
                For Each strperm As String In strper
                    If Not String.Equals(strperm, "Special permissions", StringComparison.InvariantCultureIgnoreCase) Then
                        .Rows.Add(strperm, IconImageList.Images.Item(2), IconImageList.Images.Item(2), "Uncheck", "Uncheck")
                    Else
                        ' The "Special permissions" row gets only its label, leaving its icon and
                        ' state cells empty so it reads as a heading.
                        .Rows.Add(strperm)
                    End If
                Next
                ' Deselects the cell that adding rows made current. If there is no current cell
                ' this throws, and the Catch logs it, which also skips the default option below.
                .CurrentCell.Selected = False
            End With

            ' Resets the apply-to choice for each newly built grid.
            cmboxRightsOption.Text = "This folder, subfolders and files"
        Catch ex As System.Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InitializeAdvancedPermissionGridview")
        End Try

    End Sub


#End Region

End Class

End Namespace
