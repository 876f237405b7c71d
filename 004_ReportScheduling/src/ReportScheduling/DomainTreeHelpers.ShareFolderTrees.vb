' Builds TreeView nodes for share reporting and writes the database connection settings. Both Fill
' routines follow one pattern: show a wait cursor, freeze the form's painting, set the
' module-level Processing flag, branch on ADConnectionManager.EnumerationMode, then undo all three
' in a Finally. In Active Directory mode they work out the domain name and load binding
' credentials into ADConnectionManager's shared fields before ShowStatusEnumeration runs. When
' binding options are unavailable, they call Zap on the cached server rows for that domain and
' rebuild the nodes. GetFolders walks directories recursively and calls GetFiles to add the file
' nodes under each folder.
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' The authentication flag is True only when CurrentAuthMode is WindowsAuthentication; the
    ''' server name, user name, enumeration mode and trailing arguments are the same in both
    ''' branches.
    ''' </summary>
    Public Sub SetConfigOptions(ByVal strdatabase As String)
        Try
            ' A missing settings file is written with MDB_DATABASE, and strdatabase is ignored;
            ' only when the file already exists is strdatabase passed on.
            If IO.File.Exists(IO.Path.Combine(NTFSManagerCommon.mGlob.CurrentPath("Settings", True), SQL_SERVER_SETTINGS)) = False Then
                CheckandCreateDatabaseSettings(IO.Path.Combine(NTFSManagerCommon.mGlob.CurrentPath("Settings", True), _
                                                               SQL_SERVER_SETTINGS), MDB_DATABASE, IIf(NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = AuthenticationMode.WindowsAuthentication, True, False),
                                               NTFSManagerCommon.ADConnectionManager.SQLServerName, NTFSManagerCommon.ADConnectionManager.SQLServerUserName, _
                                               NTFSManagerCommon.ADConnectionManager.EnumerationMode, 30, True)
            Else
                CheckandCreateDatabaseSettings(IO.Path.Combine(NTFSManagerCommon.mGlob.CurrentPath("Settings", True), SQL_SERVER_SETTINGS), _
                                               strdatabase, IIf(NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = AuthenticationMode.WindowsAuthentication, True, False),
                                               NTFSManagerCommon.ADConnectionManager.SQLServerName, NTFSManagerCommon.ADConnectionManager.SQLServerUserName, _
                                               NTFSManagerCommon.ADConnectionManager.EnumerationMode, 30, True)
            End If
        Catch ex As Exception
            ' Failures are logged from Err and not rethrown, so the caller cannot tell whether the
            ' settings were written.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SetConfigOptions")
        End Try
    End Sub

#Region "Start Processing"
    Public Sub FillTreewithSubfoldersForShares(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        ' Painting of the whole form is suspended while nodes are added; the Finally passes 0 to
        ' release it, so every exit path unlocks the window.
        LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32)
        Processing = True
        Try
            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                'Called As Sub
                PopulateDomainServers(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                Dim strdomainName As String = String.Empty
                ' Example: with ABWithRoot False and AStr_DomainName "corp", strdomainName is
                ' "corp" whatever the node holds; a Nothing node also falls through to
                ' AStr_DomainName.
                If ABWithRoot = True And Not ANodeDomain Is Nothing Then
                    strdomainName = ANodeDomain.Text
                Else
                    strdomainName = AStr_DomainName
                End If
                'added above one for this nodes should be filled only for the current domain.
                If (ADConnectionManager.GetBindingOptions(strdomainName, False, Nothing)) = True Then
                    ' Both credential fields are reset before the lookup fills them for
                    ' strdomainName.
                    ADConnectionManager.ServerEnumUserName = String.Empty
                    ADConnectionManager.ServerEnumPassword = String.Empty
                    Dim IsLocalMachineBinding As Boolean = False
                    ADConnectionManager.GetBindingCredentials(strdomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, IsLocalMachineBinding)
                    ' The local-binding result is stored on ADConnectionManager before
                    ' ShowStatusEnumeration, which also receives it as an argument.
                    ADConnectionManager.IsLocalBinding = IsLocalMachineBinding
                    ADConnectionManager.ShowStatusEnumeration("enumerateex", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    ' The domain node's text is used as the root directory path; if it is not a
                    ' readable path, GetDirectories throws and GetFolders logs the error.
                    GetFolders(ANodeDomain, ANodeDomain.Text, ATTreeView)
                Else
                    ' The filter compares [Domain Name] with the quoted domain, so only that
                    ' domain's rows in tblADServers are passed to Zap before the nodes are
                    ' rebuilt.
                    Zap("tblADServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "[Domain Name]=" & Quotes(strdomainName))
                    AddNodesForEnterprise(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    ' This relabelling reads FirstNode, so it needs the domain node to have at
                    ' least one child after AddNodesForEnterprise.
                    If ANodeDomain.ImageKey = "domainerror" Then
                        ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                        ANodeDomain.ImageKey = "domainerror"
                        ANodeDomain.FirstNode.ImageKey = "computererror"
                        ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                    End If
                End If
            Else
                'fromNetwork
                GetFolders(ANodeDomain, ANodeDomain.Text, ATTreeView)

                ' Same error relabelling as the Active Directory branch, applied after the
                ' file-system walk.
                If ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If
            ' This line is outside the Finally, so an exception leaves the form's Enabled state as
            ' it was.
            ATTreeView.FindForm().Enabled = True
        Finally
            Processing = False
            LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Public Sub GetFolders(Node As TreeNode, Root As String, Tree As TreeView)

        Try
            ' Sorting by full path makes sibling folders appear in name order under their parent.
            Dim dirs As String() = System.IO.Directory.GetDirectories(Root)
            Array.Sort(dirs)
            For Each dir As String In dirs
                ' Folders with the System attribute are skipped along with their whole subtree.
                ' Each added node's key is the full path, which GetFiles later reads back as
                ' Node.Name.
                Dim d As New System.IO.DirectoryInfo(dir)
                'Dont show the folder if the System Attribute is set
                If Not (d.Attributes And System.IO.FileAttributes.System) = System.IO.FileAttributes.System Then
                    'Create a New Directory Node 
                    Dim n As TreeNode = Node.Nodes.Add(dir, d.Name, "Folder", "Folder")
                    'Recursively Call GetFolders
                    GetFolders(n, dir, Tree)
                End If
            Next
            ' Each recursion level has its own Try, so a subfolder that throws (for example,
            ' access denied) is logged while its parent keeps adding siblings. GetFiles enumerates
            ' Node.Name, so for the top node its key must be a real directory.
            GetFiles(Node)

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "Enumerate Directory")
        End Try
    End Sub

    '-- Add files on Computer to a node
    Public Sub GetFiles(Node As TreeNode)
        '" Enumerate through the files --
        For Each File As String In My.Computer.FileSystem.GetFiles(Node.Name)
            ' This node only holds the file name; Nodes.Add builds a separate node keyed by the
            ' full path, and n itself is never added.
            Dim n As New TreeNode
            n.Text = System.IO.Path.GetFileName(File)

            Node.Nodes.Add(File, n.Text, "File", "File")
        Next
    End Sub

    'Enumerates based on the option set for Enumeration. Creating nodes for shares
    Public Sub FillTreeWithComputersEXForShares(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32)
        Processing = True
        Try
            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                'Called As Sub
                PopulateDomainServers(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                ' Unlike FillTreewithSubfoldersForShares, the Active Directory success path here
                ' adds enterprise nodes rather than walking folders.
                Dim strdomainName As String = ""
                If ABWithRoot = True And Not ANodeDomain Is Nothing Then
                    strdomainName = ANodeDomain.Text
                Else
                    strdomainName = AStr_DomainName
                End If
                'added above one for this nodes should be filled only for the current domain.
                If (ADConnectionManager.GetBindingOptions(strdomainName, False, Nothing)) = True Then
                    ADConnectionManager.ServerEnumUserName = String.Empty
                    ADConnectionManager.ServerEnumPassword = String.Empty
                    Dim IsLocalMachineBinding As Boolean = False
                    ADConnectionManager.GetBindingCredentials(strdomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, IsLocalMachineBinding)
                    ADConnectionManager.IsLocalBinding = IsLocalMachineBinding
                    ADConnectionManager.ShowStatusEnumeration("enumerateex", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    ' Credentials and the local-binding flag are already set on
                    ' ADConnectionManager when AddNodesForEnterprise runs.
                    AddNodesForEnterprise(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Else
                    Zap("tblADServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "[Domain Name]=" & Quotes(strdomainName))
                    AddNodesForEnterprise(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    ' The Nothing check covers callers that pass no domain node and rely on
                    ' AStr_DomainName instead.
                    If ANodeDomain IsNot Nothing AndAlso ANodeDomain.ImageKey = "domainerror" Then
                        ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                        ANodeDomain.ImageKey = "domainerror"
                        ANodeDomain.FirstNode.ImageKey = "computererror"
                        ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                    End If
                End If
            Else
                ' Any enumeration mode other than BrowserService and ActiveDirectory goes straight
                ' to AddNodesForEnterprise.
                AddNodesForEnterprise(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                If ANodeDomain IsNot Nothing AndAlso ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If
            ATTreeView.FindForm().Enabled = True
        Finally
            ' Processing is cleared and painting released even when enumeration throws.
            Processing = False
            LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        End Try
    End Sub

#End Region

End Module
End Namespace
