Imports NTFSManagerCommon
Imports NTFSManager.NTFSPermissions
Imports Pelvera.Components
Imports Pelvera.Components.NTFSManager
Imports System.Security.AccessControl
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Pelvera.Win32
Imports Pelvera.Secutiry
Imports Pelvera.NTFSManager
Imports Pelvera.Common
Imports Pelvera.Win32.Security
Imports System.ComponentModel
Imports System.IO
Imports NTFSManager.Export
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic.PowerPacks
Imports Pelvera.Components.SecurityManager
Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports System.Collections.ObjectModel

Namespace NTFSMANAGER
Partial Public Class frmPermissionsModifier
    Inherits Form

#Region "SummaryInfo"
    'Form            : frmPermissionsModifier
    'Purpose         : To Modify any Permissions
#End Region


#Region "Global variable declaration"
#End Region

#Region "Event procedure to search the domain and enumerate the user accounts in the selected domain"
    Private Sub AfterNodeSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles FolderTree.AfterSelect
        ''Input parameters              :Sender As Object , E As TreeViewEventArgs)
        ''Purpose                       :To search the domains according to the specified criteria and the chosen
        ''                               root node(c:\)

        'Specify the node on which the user is clicked  by passing e.node to a node object
        Dim tvwClickedNode As TreeNode = e.Node
        ' Cleared first so a node matching none of the branches leaves no path from the previous
        ' selection.
        _fallbackFolderPath = String.Empty

        Dim mstrComputerName As String = String.Empty
        Dim mstrDomainName As String = String.Empty
        Dim mstrUserName As String = String.Empty
        Dim lngReserved As Object = Nothing
        Dim mstrUncPath As String = ""

        Try
            'Reset the view state and disable the controls until the selected node is processed
            ResetViewState()
            ' Everything starts disabled and is re-enabled only on the success paths below. An
            ' unknown node type, a failed name or domain lookup, an empty domain or an exception
            ' leaves these controls disabled.
            AuxiliaryButtonFive.Enabled = False
            AuxiliaryButtonFour.Enabled = False
            CancelButton2.Enabled = False
            BrowseButton.Enabled = False
            OkButton.Enabled = False
            RefreshButton.Enabled = False
            SearchButton.Enabled = False
            SubfolderCheckBox.Enabled = False
            SubfolderCheckBox.Checked = False
            StatusLabel2.Enabled = False
            StatusLabel2.Text = "Current owner:"

            'Checks whether the selected node is share and also the selected node is not the server category node
            If tvwClickedNode.ImageKey = "shares" And Not tvwClickedNode.Tag = "ScanShares" Then
                'Assigns the text of the selected share node to a variable
                _currentUncPath = tvwClickedNode.Text
                _fallbackFolderPath = _currentUncPath
                ' The account path is the great-grandparent text & "\" & parent text, so a share
                ' node must sit at least three levels deep. Otherwise Parent is Nothing and the
                ' Catch logs the error with the controls still disabled.
                ProcessshareinputandConnect(tvwClickedNode.Parent.Parent.Parent.Text & "\" & tvwClickedNode.Parent.Text, True, tvwClickedNode, True)
                'Get the Computername from share name
                If mGlob.GetComputerNameFromUncPath(_currentUncPath, mstrComputerName) Then
                    'Get the Computer domain of the selected item
                    If mGlob.GetComputerDomainName(mstrComputerName, Nothing, Nothing, True, Handle.ToInt32, mstrDomainName, mstrUserName, lngReserved) Then
                        ' An empty domain skips account loading, but execution still falls through
                        ' to the check handling below.
                        If mGlob.ISEmpty(mstrDomainName) = False Then
                            ' IsErrorFreeStatus is read only after "EnumerateAccounts" has run,
                            ' and the grids and ACL are filled only when it is true.
                            statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)
                            If IsErrorFreeStatus Then
                                FillAccountGridWithDelegate(SecondaryGrid, ResultsGrid)
                                GetACL(_currentUncPath)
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
                                StatusLabel2.Enabled = True
                            Else
                                ' On failure this exits before the check toggling and counting, so
                                ' that selection leaves the check state untouched.
                                MsgBox("Access is denied", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                Exit Sub
                            End If
                        End If
                    End If
                End If
                'Checks whether the selected node is a folder/file or the share scan node
            ElseIf tvwClickedNode.ImageKey = "Folder" Or tvwClickedNode.ImageKey = "Openfolder" Or tvwClickedNode.ImageKey = "File" Or tvwClickedNode.Tag = "ScanShares" Then
                'Assigns the text of the selected folder/file node to a variable
                _currentUncPath = tvwClickedNode.Name
                _fallbackFolderPath = _currentUncPath
                'Get the Computername from selected file/folder name
                If mGlob.GetComputerNameFromUncPath(_currentUncPath, mstrComputerName) Then
                    'Get the Computer domain of the selected item
                    If mGlob.GetComputerDomainName(mstrComputerName, Nothing, Nothing, True, Handle.ToInt32, mstrDomainName, mstrUserName, lngReserved) Then
                        If mGlob.ISEmpty(mstrDomainName) = False Then
                            statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)
                            If IsErrorFreeStatus Then
                                FillAccountGridWithDelegate(SecondaryGrid, ResultsGrid)
                                GetACL(_currentUncPath)
                                _selectedNodePath = tvwClickedNode.FullPath.ToString
                                ' Items under "Local Drives" keep AuxiliaryButtonFive disabled;
                                ' all other enabled states match the share branch.
                                If _selectedNodePath.StartsWith("Local Drives") Then
                                    AuxiliaryButtonFive.Enabled = False
                                Else : AuxiliaryButtonFive.Enabled = True : End If
                                AuxiliaryButtonFour.Enabled = True
                                CancelButton2.Enabled = True
                                BrowseButton.Enabled = True
                                OkButton.Enabled = True
                                RefreshButton.Enabled = True
                                SearchButton.Enabled = True
                                SubfolderCheckBox.Enabled = True
                                StatusLabel2.Enabled = True
                            Else
                                MsgBox(ErrorDescription(0), MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                Exit Sub
                            End If
                        End If
                    End If
                End If
                'selected node can be either system node or root directory node
            ElseIf tvwClickedNode.ImageKey = "System" Or tvwClickedNode.ImageKey = "RootDir" Then
                'Assigns the text of the selected system/root directory node to a variable
                _currentUncPath = tvwClickedNode.Text
                _fallbackFolderPath = _currentUncPath
                'Get the Computername among selected node
                If mGlob.GetComputerNameFromUncPath(_currentUncPath, mstrComputerName) Then
                    'Get the Computer domain of the selected item
                    If mGlob.GetComputerDomainName(mstrComputerName, Nothing, Nothing, True, Handle.ToInt32, mstrDomainName, mstrUserName, lngReserved) Then
                        If mGlob.ISEmpty(mstrDomainName) = False Then
                            statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)
                            If IsErrorFreeStatus Then
                                FillAccountGridWithDelegate(SecondaryGrid, ResultsGrid)
                                GetACL(_currentUncPath)
                                _selectedNodePath = FolderTree.SelectedNode.FullPath.ToString
                                If _selectedNodePath.StartsWith("Local Drives") Then
                                    AuxiliaryButtonFive.Enabled = False
                                Else : AuxiliaryButtonFive.Enabled = True : End If
                                AuxiliaryButtonFour.Enabled = True
                                CancelButton2.Enabled = True
                                BrowseButton.Enabled = True
                                OkButton.Enabled = True
                                RefreshButton.Enabled = True
                                SearchButton.Enabled = True
                                SubfolderCheckBox.Enabled = True
                                StatusLabel2.Enabled = True
                            Else
                                MsgBox(ErrorDescription(0), MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                Exit Sub
                            End If
                            If tvwClickedNode.ImageKey = "RootDir" Then
                                tvwClickedNode.ImageKey = "RootDir"
                                tvwClickedNode.SelectedImageKey = "RootDir"
                            End If
                        End If
                    End If
                End If
            End If

            'If _ignoreKeyboardInput is true then both the event codes and the checking of node check status are vanished
            If _ignoreKeyboardInput Then
                ' The flag keeps the value from the last KeyDown until the next one, so a later
                ' mouse selection also stops here. The path, accounts and ACL above are still
                ' loaded; only the check toggling and counting are skipped.
                Exit Sub
            End If

            'The condition checks whether the node's imagekey is "unchecked1" or "checked1"
            'if it matches then the flags are reset and the procedure is exited
            If tvwClickedNode.ImageKey = "unchecked1" Or tvwClickedNode.ImageKey = "checked1" Then
                ' While either flag is set, a selection of a checkbox-style node only clears both
                ' flags. It does not toggle the image or touch the count.
                If _allowInheritance Then
                    _allowInheritance = False
                    _applyToChildren = False
                    Exit Sub
                ElseIf _applyToChildren Then
                    _applyToChildren = False
                    _allowInheritance = False
                    Exit Sub
                End If
            End If

            ' From here on the code works through FolderTree.SelectedNode, which now refers to the
            ' clicked node.
            FolderTree.SelectedNode = tvwClickedNode
            'The condition checks whether the selected node's imagekey is "unchecked1" and sets
            'its imagekey and selectedimagekey as "checked1"
            If tvwClickedNode.ImageKey = "unchecked1" Then
                ' Each pass through here flips the checkbox image, so selecting the same node
                ' twice restores it.
                FolderTree.SelectedNode.ImageKey = "checked1"
                FolderTree.SelectedNode.SelectedImageKey = "checked1"
                ''Condition is used to check whether the selected node's imagekey is "checked1"
            ElseIf tvwClickedNode.ImageKey = "checked1" Then
                'If yes the selected node's image key and the SelectedImageKey are changed as "unchecked1"
                FolderTree.SelectedNode.ImageKey = "unchecked1"
                FolderTree.SelectedNode.SelectedImageKey = "unchecked1"
            End If

            'The Condition is used to cross check wheter the SelectedNode's Tag value
            'matches with "Server"
            If tvwClickedNode.Tag = "server" Or tvwClickedNode.Tag = "scanserver" And tvwClickedNode.ImageKey = "checked1" Then
                'The Condition checks whether the SelectedNode has Nodes
                If tvwClickedNode.GetNodeCount(False) > 0 Then
                    ' The enclosing test reads as Tag = "server" Or (Tag = "scanserver" And
                    ' ImageKey = "checked1"), because And binds tighter than Or. So a "server"
                    ' node enters whatever its image, and a "scanserver" node enters only when
                    ' checked.
                    If tvwClickedNode.Tag = "server" And tvwClickedNode.FirstNode.Tag = "#SHARE#" Then
                        'The following conditions checks whether the selected node contains 
                        'any node key matches with the value "#SHARE#"
                        If tvwClickedNode.Nodes.ContainsKey("#SHARE#") Then
                            'If yes the selected node's child node that has the key "#SHARE#" will be removed
                            tvwClickedNode.Nodes("#SHARE#").Remove()
                        End If
                        If tvwClickedNode.Nodes.ContainsKey("#USER_NAME#") Then
                            'If yes the selected node's child node that has the key "#USER_NAME#" will be removed
                            tvwClickedNode.Nodes("#USER_NAME#").Remove()
                        End If
                        MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & tvwClickedNode.Text & "' ..."
                        ' For a "server" node the prefix is the grandparent's text; for
                        ' "scanserver" it is the parent's (see the "scanserver" branch below).
                        ' Each relies on its own tree depth.
                        ProcessManualUserServerInput(tvwClickedNode.Parent.Parent.Text & "\" & tvwClickedNode.Text, False, tvwClickedNode, False)
                        ' Lets the status text paint before it is cleared. Other queued events,
                        ' including tree events, can also run during this call.
                        System.Windows.Forms.Application.DoEvents()
                        MainForm.MessageLabel.Text = ""
                    End If
                End If
                ' Reached for a "scanserver" node only when it is "checked1", per the enclosing
                ' test.
                If tvwClickedNode.Tag = "scanserver" Then
                    'The Condition checks whether the SelectedNode has Nodes
                    If tvwClickedNode.GetNodeCount(False) > 0 Then
                        ' Here the placeholder is "#USER_NAME#", and the last argument is True
                        ' rather than False.
                        If tvwClickedNode.FirstNode.Tag = "#USER_NAME#" Then
                            'The following conditions checks whether the selected node contains 
                            'any node key matches with the value "#SHARE#"
                            If tvwClickedNode.Nodes.ContainsKey("#SHARE#") Then
                                'If yes the selected node's child node that has the key "#SHARE#" will be removed
                                tvwClickedNode.Nodes("#SHARE#").Remove()
                            End If
                            If tvwClickedNode.Nodes.ContainsKey("#USER_NAME#") Then
                                'If yes the selected node's child node that has the key "#USER_NAME#" will be removed
                                tvwClickedNode.Nodes("#USER_NAME#").Remove()
                            End If
                            MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & tvwClickedNode.Text & "' ..."
                            ProcessManualUserServerInput(tvwClickedNode.Parent.Text & "\" & tvwClickedNode.Text, False, tvwClickedNode, True)
                            System.Windows.Forms.Application.DoEvents()
                            MainForm.MessageLabel.Text = ""
                        End If
                    End If
                End If

            End If

            'The condition checks whether the root scan node is checked
            If tvwClickedNode.Tag = "rootscan" And tvwClickedNode.ImageKey = "checked1" Then
                'and as well as calls the TraverseEachServerNodeAndEnumerateShares procedure
                TraverseEachServerNodeAndEnumerateShares(tvwClickedNode)

            End If
            'The condition checks weather the selected nodes imagekey is not equal to the value "unchecked" or "checked" or "unchecked1" or "checked1"
            'and the selected node's Tag is not equal to the value "DC" or "WKC" or "scanserver". if it is true the below mentioned statements is processed
            If (tvwClickedNode.ImageKey <> "unchecked" And tvwClickedNode.ImageKey <> "checked") And tvwClickedNode.Tag <> "DC" And tvwClickedNode.Tag <> "WKC" And tvwClickedNode.Tag <> "scanserver" And tvwClickedNode.ImageKey <> "unchecked1" And tvwClickedNode.ImageKey <> "checked1" Then
                'The condition checks weather the selected nodes image key is "greencomputer"
                If tvwClickedNode.ImageKey = "greencomputer" Then
                    ' A "greencomputer" node resets the count to 1, while every other non-checkbox
                    ' node decrements it and exits before the checked-state counting below.
                    _checkedNodeCount = 1
                Else

                    'If no the program control is passed to the next statement and the _checkedNodeCount variable is 
                    'decreemented by 1
                    _checkedNodeCount -= 1
                End If
                'Exit the procedure
                Exit Sub
            End If
            'The condition checks whether the node count is equal to Zero 
            If tvwClickedNode.GetNodeCount(False) = 0 Then

                'Condition check whether the Default options variable of AllowDomainSelected properties is True
                If gobjReportInfo.AllowDomainSelection Then
                    'If yes then pass the node to SetParentNodeChkImage procedure 
                    DomainTreeHelpers.SetParentNodeChkImage(tvwClickedNode)
                End If

                'The condition checks whether the selected node is Checked
                If tvwClickedNode.Checked Then

                    'If yes the _checkedNodeCount value will be incremeted by 1
                    _checkedNodeCount += 1

                Else
                    'If no the program control is passed to the next statement and the _checkedNodeCount variable is 
                    'decreemented by 1
                    _checkedNodeCount -= 1
                End If
                'If node count is not zero the control is passed to the below statements
            Else
                'The condition checks weather the default value for the allowdomainselection property is selected
                If gobjReportInfo.AllowDomainSelection Then

                    'If yes the condition checks whether the selected node tag value matches with the values "server" and "scanserver"
                    If tvwClickedNode.Tag = "server" Or tvwClickedNode.Tag = "scanserver" Then
                        'The Condition check whether the selected node imagekey matches with the value "checked1"
                        If tvwClickedNode.ImageKey = "checked1" Then
                            'If yes then conditions checks whether the node count of the selected node is greater than 0
                            If tvwClickedNode.Nodes.Count > 0 Then

                                ' Only direct children are cascaded, and only ImageKey is changed;
                                ' SelectedImageKey and Checked are left as they were.
                                Dim objChildNode As TreeNode
                                'Itrate each and every nodes in the selected node collection
                                For Each objChildNode In tvwClickedNode.Nodes
                                    'The condition checks there in the selected child nodes if there is any imagekey 
                                    'that matches with the imagekey "unchecked1"
                                    If objChildNode.ImageKey = "unchecked1" Then
                                        'If yes then the corresponding child nodes imagekey is changed as "checked1"
                                        objChildNode.ImageKey = "checked1"
                                    End If

                                Next
                                'Else condition checks whether the selected node's imagekey matches with the imagekey "unchecked1"
                            End If
                        ElseIf tvwClickedNode.ImageKey = "unchecked1" Then
                            'The condition checks whether the selected node's child count is greater than 0
                            If tvwClickedNode.Nodes.Count > 0 Then
                                ' The uncheck cascade mirrors the check cascade above: direct
                                ' children only, ImageKey only.
                                Dim objChildNode As TreeNode
                                'iterate each and every node in the selected node and add it to objark node variable
                                For Each objChildNode In tvwClickedNode.Nodes
                                    'check whether the current nodes imagekey is "checked1"
                                    If objChildNode.ImageKey = "checked1" Then
                                        'if yes change its imagekey as "unchecked1"
                                        objChildNode.ImageKey = "unchecked1"
                                    End If
                                Next
                            End If
                        End If
                    End If


                End If

                'The condition checks whether the selected node is checked or unchecked
                If tvwClickedNode.Checked = True Then
                    ' The count follows TreeNode.Checked, not the "checked1"/"unchecked1" image,
                    ' so the two can differ.
                    _checkedNodeCount += 1
                Else
                    _checkedNodeCount -= 1
                End If
            End If

            MainPanel.Refresh()

        Catch ex As Exception
            ' Every failure is logged without a message box, and the form stays in whatever
            ' enabled state it had reached.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AfterNodeSelect")
        End Try

    End Sub
#End Region

#Region "Mouse events on selected node"
    Private Sub HandleNoOpEvent(ByVal sender As Object, ByVal e As EventArgs) Handles FolderTree.Enter

        ''Input parameters                      : sender,E as object

    End Sub
#End Region

#Region "Space Bar key event on Node"

    Private Sub HandleTreeKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles FolderTree.KeyDown
        'Input parameters                      :Sender As Object, E As System.Windows.Forms.KeyEventArgs

        'Convert the keycode to short variable
        Dim bytKeyCode As Short = CShort(e.KeyCode)
        'Convert the keydata to short variable
        Dim bytShiftValue As Short = e.KeyData \ &H10000
        'Get the flag value from IgnoreKeyboardInputForNodeSelection by passing the keycode
        _ignoreKeyboardInput = mGlob.IgnoreKeyboardInputForNodeSelection(bytKeyCode)
        'If no equal to flase control is passed to the next statment
        If _ignoreKeyboardInput = False AndAlso FolderTree.SelectedNode IsNot Nothing Then
            'Assign bytkeycode value to 0
            bytKeyCode = 0
            'The condition checks whether the selected node's Checked value is True or False
            'if it is true the selected node's checked value is changed as False. if it is 
            'false it is changed as true
            FolderTree.SelectedNode.Checked = IIf(FolderTree.SelectedNode.Checked = True, False, True)
            AfterNodeSelect(FolderTree, New TreeViewEventArgs(FolderTree.SelectedNode, TreeViewAction.Unknown))
            FolderTree.SelectedNode.Checked = IIf(FolderTree.SelectedNode.Checked = True, False, True)
        End If
    End Sub

#End Region

End Class
End Namespace
