' Holds the form's public properties, its load and activation handlers and the folder tree's
' expand and collapse handlers. The properties are thin wrappers over private fields, and two of
' them share one field, so they read and write the same flag. Expanding a tree node is dispatched
' by the node's ImageKey or Tag: a node that has not been fetched yet carries a marker child such
' as "#FOLDER#" or "#SHARE#", which is removed once its real children are fetched through the
' processing dialog, saved share profiles or server share enumeration. The expand handler sets
' _folderPath and _fallbackFolderPath before each ShowProcessingDialog call, and the collapse and
' expand handlers set _applyToChildren and _allowInheritance to opposite values. The two traversal
' methods walk a subtree depth first and enumerate shares for each node tagged "scanserver".
#Region " Imports "

Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Security.Principal
Imports System.ComponentModel

Imports Pelvera.Windows.Application.UI
Imports NTFSManagerCommon
Imports System.Security.AccessControl
Imports ReportScheduling

#End Region

Namespace NTFSMANAGER
Partial Public Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

#Region " Public Events "

#End Region

#Region " Private Members "
    ''' <summary>
    ''' Designer-created controls are declared WithEvents so that Handles clauses elsewhere in this
    ''' partial class can bind to their events.
    ''' </summary>
    Friend WithEvents NameColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton2 As System.Windows.Forms.Button
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents RightsPanel As System.Windows.Forms.Panel
    Friend WithEvents ListPanel As System.Windows.Forms.Panel
    Friend WithEvents ButtonLayout As System.Windows.Forms.TableLayoutPanel
    Private WithEvents SplitContainer7 As System.Windows.Forms.SplitContainer
    Friend WithEvents AccountColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RightsColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents InheritColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PathColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TypeColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents cmboxRightsOption As System.Windows.Forms.ComboBox
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents SearchButton As System.Windows.Forms.Button
    Friend WithEvents StatusLabel2 As System.Windows.Forms.Label
    Friend WithEvents LineContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents SeparatorLine2 As Microsoft.VisualBasic.PowerPacks.LineShape

    ''' <summary>
    ''' Two progress dialog controllers are kept, the first resolved through the imported namespaces
    ''' and the second qualified explicitly with ReportScheduling.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As ProgressDialogController
    Private WithEvents mobjupdateDialog As ReportScheduling.ProgressDialogController

    ''' <summary>
    ''' IsErrorFreeStatus
    ''' Is the status of the process is successfull
    ''' </summary>
    ''' <value>True|False</value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Public Property IsErrorFreeStatus() As Boolean
        Get
            ' Backed by _isSearching; the setter exits early when the incoming value equals the
            ' stored one, so writing the current value changes nothing.
            Return _isSearching
        End Get
        Set(ByVal value As Boolean)
            If value = _isSearching Then Exit Property
            _isSearching = value
        End Set
    End Property

    ''' <summary>
    ''' ErrorDescription
    ''' If the process fails error description will occur
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Public Property ErrorDescription() As List(Of String)
        Get
            Return _searchResults
        End Get
        Set(ByVal value As List(Of String))
            ' Assigning the very list instance already held is skipped, but Nothing is never
            ' skipped, so assigning Nothing always clears _searchResults.
            If value IsNot Nothing _
            AndAlso value Is _searchResults Then Exit Property
            _searchResults = value
        End Set
    End Property

    ''' <summary>
    ''' IsSearchLoaded
    ''' </summary>
    ''' <value>True | False</value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Public Property IsSearchLoaded() As Boolean
        Get
            ' IsSearchLoaded and IsDirectoryEnumerated both read and write _isInitialized, so
            ' setting either one changes what the other returns.
            Return _isInitialized
        End Get
        Set(ByVal value As Boolean)
            _isInitialized = value
        End Set
    End Property

    ''' <summary>
    ''' IsDirectoryEnumerated
    ''' </summary>
    ''' <value>True | False</value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Public Property IsDirectoryEnumerated() As Boolean
        Get
            ' Shares _isInitialized with IsSearchLoaded; the expand handler clears it before
            ' ShowProcessingDialog and reads it afterwards to decide whether to show the
            ' open-folder icon.
            Return _isInitialized
        End Get
        Set(ByVal value As Boolean)
            _isInitialized = value
        End Set
    End Property
    ''' <summary>
    ''' if IsBasicAccountSelected value is true the selected Search criteria is BasicAccountSearch
    ''' if IsBasicAccountSelected value is False selected Search Criteria is ADvanced Account Search
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IsBasicAccountSelected() As Boolean
        Get
            ' Backed by _hasChanges with no change check, so every assignment is stored.
            Return _hasChanges
        End Get
        Set(ByVal value As Boolean)
            Me._hasChanges = value
        End Set
    End Property
    ''' <summary>
    ''' New Applied Permissions
    ''' </summary>
    ''' <remarks></remarks>

    ''' <summary>
    ''' Selectedpath
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Selectedpath() As List(Of String)
        Get
            ' Backed by _pendingAccounts; the list reference is stored and returned as is, so the
            ' caller and the form share one list.
            Return _pendingAccounts
        End Get
        Set(ByVal value As List(Of String))
            _pendingAccounts = value
        End Set
    End Property
    ''' <summary>
    ''' AllowPermissionList
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AllowPermissionList() As List(Of String)
        Get
            ' Backed by _pendingDenyRights, holding the caller's list reference rather than a
            ' copy.
            Return _pendingDenyRights
        End Get
        Set(ByVal value As List(Of String))
            _pendingDenyRights = value
        End Set
    End Property

    ''' <summary>
    ''' SelectedAccount
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SelectedAccount() As Dictionary(Of Integer, String)
        Get
            ' Backed by _columnNames, a map from integer keys to strings.
            Return _columnNames
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _columnNames = value
        End Set
    End Property
    ''' <summary>
    ''' lstindex
    ''' </summary>
    ''' <remarks></remarks>
    Public Property lstindex() As List(Of Integer)
        Get
            ' Backed by _indexList.
            Return _indexList
        End Get
        Set(ByVal value As List(Of Integer))
            _indexList = value
        End Set
    End Property
    ''' <summary>
    ''' selectedaccountname
    ''' </summary>
    ''' <remarks></remarks>
    Public Property selectedaccountname() As String
        Get
            ' Backed by _selectedSid, a plain string despite the property name.
            Return _selectedSid
        End Get
        Set(ByVal value As String)
            _selectedSid = value
        End Set
    End Property
    ''' <summary>
    ''' selectedaccountSid
    ''' </summary>
    ''' <remarks></remarks>
    Public Property selectedaccountSid() As Security.Principal.SecurityIdentifier
        Get
            ' Backed by _userSid.
            Return _userSid
        End Get
        Set(ByVal value As Security.Principal.SecurityIdentifier)
            _userSid = value
        End Set
    End Property

    ''' <summary>
    ''' SelectedAccountlist
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SelectedAccountlist() As List(Of String)
        Get
            ' Backed by _selectedNames.
            Return _selectedNames
        End Get
        Set(ByVal value As List(Of String))
            _selectedNames = value
        End Set
    End Property

    ''' <summary>
    ''' selectedindex
    ''' </summary>
    ''' <remarks></remarks>
    Public Property selectedindex() As Integer
        Get
            ' Backed by _selectedRowIndex with no range check, so any integer is accepted.
            Return _selectedRowIndex
        End Get
        Set(ByVal value As Integer)
            _selectedRowIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Activated event is handled using the Handles keyword.
    ''' </summary>
    ''' <param name="sender">Sender of the form</param>
    ''' <param name="e">Event which is raised</param>
    ''' <remarks></remarks>
    Private Sub OnToolBarLoaded(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles Me.Activated

        ' Runs on every activation, not only the first, so the toolbar images are reapplied and
        ' the report viewer's data flag is cleared each time the form is activated.
        DomainTreeHelpers.SetToolBarButtonsImage(Me.tbrTools, Me.IconImageList)
        MainForm.SetDataAvailableforReportViewer(False)

    End Sub

    ''' <summary>
    ''' Form_Load event is handled using the Handles keyword.
    ''' </summary>
    ''' <param name="sender">Sender of the form</param>
    ''' <param name="e">Event which is raised</param>
    ''' <remarks></remarks>
    Private Sub OnReportViewLoad(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any error jumps to ErrHandler, which logs it and resumes at LetContinue, so the cleanup
        ' at the end runs on success and failure alike.
        On Error GoTo ErrHandler

        ' Mode flags are reset on each load so that a reopened form starts from the same state.
        _isBasicMode = False
        _isRefreshing = False
        _isConfirmed = False

        ' The table check depends on the configured backend; a value that is neither MDB nor SQL
        ' skips the check entirely.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            GObj_DataHandler.CheckDb("ViewReport")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            GObj_DataHandler.CheckSQLDBTables("ViewReport")
        End If

        ' Domains are loaded first, then ResetViewState empties the grids and disables the action
        ' buttons.
        Me.LoadAvailableDomains()
        Me.ResetViewState()
        Me.DetailPanel.BringToFront()
        Me.DetailPanel.Show()

        ' FilterPanel is brought to front after DetailPanel, so where the two overlap FilterPanel
        ' ends up on top.
        Me.FilterPanel.BringToFront()
        Me.FilterPanel.Show()
        Me.ThirdGrid.Rows.Clear()

LetContinue:
        ' Errors during cleanup are ignored so that the window update call and the cursor reset
        ' both still run.
        On Error Resume Next
        mGlob.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
        Exit Sub

ErrHandler:
        ' Logged under the name Form_Load, after which execution resumes at the cleanup label.
        mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Form_Load")
        Resume LetContinue

    End Sub

    ''' <summary>
    ''' Resets the panels and grids of the view.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetViewState()
        ' Empties all three grids, puts the prompt text in the apply-onto combo box and disables
        ' ButtonsPanel; FilterPanel is brought to front last, so it ends above DetailPanel.
        Me.DetailPanel.BringToFront()
        Me.DetailPanel.Show()
        Me.ResultsGrid.Rows.Clear()
        Me.SecondaryGrid.Rows.Clear()
        Me.FilterPanel.Show()
        Me.FilterPanel.BringToFront()
        Me.ThirdGrid.Rows.Clear()
        Me.cmboxRightsOption.Text = "--Select Applyonto option--"
        Me.ButtonsPanel.Enabled = False
    End Sub

#End Region

#Region " Public Functions "


#End Region
 
#Region " Treeview events "

    ''' <summary>
    ''' Event AfterCollapse is handled using the Handles keyword.
    ''' </summary>
    ''' <param name="sender">Sender of the tree</param>
    ''' <param name="e">Event which is raised</param>
    ''' <remarks></remarks>
    Private Sub UpdateNodeImages(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FolderTree.AfterCollapse
        Dim mtvwNode As TreeNode
        mtvwNode = e.Node
        ' Collapsing sets _applyToChildren True and _allowInheritance False, the reverse of the
        ' values the expand handler sets once it is past its folder, root, share and scan
        ' branches.
        _applyToChildren = True
        _allowInheritance = False

        ' Only an open folder icon is swapped back to the closed one; other icons are left
        ' unchanged.
        If mtvwNode.ImageKey = "Openfolder" Then
            mtvwNode.ImageKey = "Folder"
            mtvwNode.SelectedImageKey = "Folder"
        End If
        If mtvwNode.ImageKey = "RootDir" Then
            mtvwNode.ImageKey = "RootDir"
            mtvwNode.SelectedImageKey = "RootDir"
        End If
    End Sub

    ''' <summary>
    ''' Event AfterExpand is handled using the Handles keyword.
    ''' </summary>
    ''' <param name="sender">Sender of the tree</param>
    ''' <param name="e">Event which is raised</param>
    ''' <remarks>On expanding the parent node, childs will be loaded.</remarks>
    Private Sub OnEnterpriseTreeAfterExpand(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FolderTree.AfterExpand
        Try
            ' Shared fields are cleared first so that a branch which does not set them leaves them
            ' empty rather than holding the previous node's values.
            RootNode = Nothing
            _folderPath = String.Empty
            _fallbackFolderPath = String.Empty

            'Get Server Name
            Dim Servername As String = ""
            Dim DomainName As String = ""
            Dim SIDString As String = ""
            Dim SIDtype As Object = Nothing
            Dim pAccount As String = ""

            RootNode = e.Node
            Dim servernode As String

            ' The trailing backslash is dropped before the computer name is resolved, e.g.
            ' \\SRV01\ becomes \\SRV01.
            servernode = Trim(RootNode.Text)
            If Strings.Right(servernode, 1) = "\" Then
                servernode = Mid(servernode, 1, Len(servernode) - 1)
            End If
            ' Cleared here so that the check after ShowProcessingDialog is True only if the flag
            ' was set again during that call.
            Me.IsDirectoryEnumerated = False
            If RootNode.ImageKey = "Folder" Or RootNode.ImageKey = "File" Then

                'If node is a File nodes or Folder node to expand and show Dummy node then it will show all sub folders and sub files
                'Get node path
                If RootNode.Nodes.ContainsKey("#FOLDER#") Then
                    _folderPath = RootNode.Name
                    _fallbackFolderPath = _folderPath
                    Me.ShowProcessingDialog()
                    If Me.IsDirectoryEnumerated Then
                        RootNode.ImageKey = "Openfolder"
                        RootNode.SelectedImageKey = "Openfolder"
                    End If
                    ' The marker is removed after the dialog returns, so on the next expand the
                    ' Else branch only swaps the icon instead of fetching again.
                    RootNode.Nodes.Item("#FOLDER#").Remove()
                    Exit Sub
                Else
                    ' Already fetched: only the icon changes, and the method returns before the
                    ' inheritance flags further down are touched.
                    RootNode.ImageKey = "Openfolder"
                    RootNode.SelectedImageKey = "Openfolder"
                    Exit Sub
                End If
            End If

            ' A root directory node is fetched only while its first child is still the #FOLDER#
            ' marker, so later expansions skip this branch.
            If RootNode.ImageKey = "RootDir" And RootNode.FirstNode.Tag = "#FOLDER#" Then
                'If node is a Root Dir node to expand and show Dummy node then it will show all Drives with Folders Tag 
                If RootNode.Nodes.ContainsKey("#FOLDER#") Then
                    RootNode.Nodes.Item("#FOLDER#").Remove()
                End If
                ' A torch node labelled Searching folders and files... is shown while the dialog
                ' runs; the key check keeps it from being added twice.
                If RootNode.Nodes.ContainsKey("Searching folders and files...") = False Then
                    RootNode.Nodes.Add("Searching folders and files...", "Searching folders and files...", "torch", "torch")
                End If
                _computerName = RootNode.Text

                ' Compares against the empty string, so the dialog runs only when the node has
                ' text.
                If Not String.Equals(_computerName, String.Empty, StringComparison.InvariantCultureIgnoreCase) Then
                    _folderPath = _computerName
                    _fallbackFolderPath = _folderPath
                    Me.ShowProcessingDialog()
                    ' DoEvents lets the tree repaint and the message label update before the label
                    ' is cleared.
                    System.Windows.Forms.Application.DoEvents()
                    MainForm.MessageLabel.Text = ""
                End If

                ' The torch node is removed only if it is still first among the children and still
                ' carries the torch image.
                If RootNode.Nodes.Count > 0 AndAlso RootNode.Nodes(0).Text = "Searching folders and files..." AndAlso RootNode.Nodes(0).ImageKey = "torch" Then
                    RootNode.Nodes(0).Remove()
                End If
            End If

            ' Share list nodes are filled from saved profile data for the domain named by the node
            ' text, not from a live scan.
            If RootNode.ImageKey = "ShareList" AndAlso RootNode.FirstNode.Tag = "#FOLDER#" Then
                If RootNode.Nodes.ContainsKey("#FOLDER#") Then
                    RootNode.Nodes.Item("#FOLDER#").Remove()
                End If
                _targetDomain = RootNode.Text
                If RootNode.Nodes.ContainsKey("Searching shares...") = False Then
                    RootNode.Nodes.Add("Searching shares...", "Searching shares...", "torch", "torch")
                End If
                If Not String.Equals(_targetDomain, String.Empty, StringComparison.InvariantCultureIgnoreCase) Then
                    Dim shareset As New List(Of ShareDomainWrapper)
                    ' shareset is passed to GetSavedShareFolders and then to AddSharesFromProfile;
                    ' an empty domain name skips both calls.
                    DomainTreeHelpers.GetSavedShareFolders(_targetDomain, shareset)
                    AddSharesFromProfile(shareset)

                End If
                If RootNode.Nodes(0).Text = "Searching shares..." And RootNode.Nodes(0).ImageKey = "torch" Then
                    RootNode.Nodes(0).Remove()
                End If
            End If

            ' Scan share nodes resolve the server from the trimmed node text and then its domain,
            ' and the dialog runs only when a non-empty domain name comes back; in this branch
            ' _fallbackFolderPath keeps the empty value set at the top.
            If RootNode.Tag = "ScanShares" AndAlso RootNode.FirstNode.Tag = "#FOLDER#" Then
                If RootNode.Nodes.ContainsKey("#FOLDER#") Then
                    RootNode.Nodes.Item("#FOLDER#").Remove()
                End If
                If mGlob.GetComputerNameFromUncPath(servernode, Servername) Then
                    If mGlob.GetComputerDomainName(Servername, Nothing, Nothing, True, Me.Handle.ToInt32(), DomainName, SIDString, SIDtype) Then
                        If Not mGlob.ISEmpty(DomainName) Then

                            _folderPath = RootNode.Text
                            Me.ShowProcessingDialog()
                            System.Windows.Forms.Application.DoEvents()
                            MainForm.MessageLabel.Text = ""

                        End If
                    End If
                End If
            End If

            ' For a share node the connection string joins the great-grandparent's text and the
            ' parent's text, e.g. CORP and SRV01 give CORP\SRV01, so the node must sit at least
            ' three levels deep.
            If RootNode.ImageKey = "shares" AndAlso RootNode.FirstNode.Tag = "#FOLDER#" Then

                'If node is a share list node to expand and show then it will search the shares

                If RootNode.Nodes.ContainsKey("#FOLDER#") Then
                    RootNode.Nodes.Item("#FOLDER#").Remove()
                End If
                ProcessshareinputandConnect(RootNode.Parent.Parent.Parent.Text + "\" + RootNode.Parent.Text, True, RootNode, True)
                If mGlob.GetComputerNameFromUncPath(servernode, Servername) Then

                    If mGlob.GetComputerDomainName(Servername, Nothing, Nothing, True, Me.Handle.ToInt32(), DomainName, SIDString, SIDtype) Then
                        If Not mGlob.ISEmpty(DomainName) Then
                            _folderPath = RootNode.Text
                            _fallbackFolderPath = _folderPath
                            Me.ShowProcessingDialog()
                            System.Windows.Forms.Application.DoEvents()
                            MainForm.MessageLabel.Text = ""
                        End If
                    End If
                End If

            End If
            ' Reached by every node except folder and file nodes, which return earlier.
            _allowInheritance = True
            _applyToChildren = False

            ' Nodes with the net image and nodes with no children stop here; the FirstNode checks
            ' that follow need at least one child.
            If RootNode.ImageKey = "net" Then Exit Sub
            If RootNode.Nodes.Count = 0 Then Exit Sub
            ' A first child with the torch image marks a domain whose servers have not been listed
            ' yet.
            If RootNode.FirstNode.ImageKey = "torch" Then
                MainForm.MessageLabel.Text = "Searching servers in '" & RootNode.Text & "' domain..."

                ' _isSharedFolder chooses the fill arguments: False with the unchecked image, or
                ' True with the greencomputer image.
                If _isSharedFolder = True Then
                    DomainTreeHelpers.FillTreeWithComputersEXForShares(Me.FolderTree, RootNode, False, "unchecked", "", True)
                Else
                    DomainTreeHelpers.FillTreeWithComputersEXForShares(Me.FolderTree, RootNode, True, "greencomputer", "", True)
                End If

                System.Windows.Forms.Application.DoEvents()
                MainForm.MessageLabel.Text = ""

                ' The outer test already requires Checked, so the inner test always passes and IIf
                ' yields False; a checked domain node therefore ends up unchecked after its
                ' servers are filled, with _ignoreKeyboardInput cleared first.
                If RootNode.Checked Then
                    If RootNode.Checked Or RootNode.Checked = False Then
                        _ignoreKeyboardInput = False
                        RootNode.Checked = IIf(RootNode.Checked, False, True)
                    End If
                End If
            End If

            ' Server nodes are enumerated only while their first child is the #SHARE# marker, and
            ' the share and user-name markers are both removed before the real shares are fetched.
            If RootNode.Tag = "server" And RootNode.FirstNode.Tag = "#SHARE#" Then

                'If node is a Work station or Server node then it will get all shares under the work station using net view command

                If RootNode.Nodes.ContainsKey("#SHARE#") Then
                    RootNode.Nodes.Item("#SHARE#").Remove()
                End If
                If RootNode.Nodes.ContainsKey("#USER_NAME#") Then
                    RootNode.Nodes.Item("#USER_NAME#").Remove()
                End If

                MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & RootNode.Text & "' ..."

                ' The server path joins the grandparent's text and the node text, e.g. CORP and
                ' SRV01 give CORP\SRV01; the last argument is False here but True for scanserver
                ' nodes.
                ProcessManualUserServerInput(RootNode.Parent.Parent.Text + "\" + RootNode.Text, True, RootNode, False)


                System.Windows.Forms.Application.DoEvents()
                MainForm.MessageLabel.Text = ""
            End If

            ' Unlike the server branch this has no marker check, so a scanserver node is
            ' enumerated on every expand, and its path uses the parent rather than the
            ' grandparent.
            If RootNode.Tag = "scanserver" Then

                'If node is a Work station or Server node then it will get all shares under the work station
                If RootNode.Nodes.ContainsKey("#SHARE#") Then
                    RootNode.Nodes.Item("#SHARE#").Remove()
                End If
                If RootNode.Nodes.ContainsKey("#USER_NAME#") Then
                    RootNode.Nodes.Item("#USER_NAME#").Remove()
                End If
                MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & RootNode.Text & "' ..."

                ProcessManualUserServerInput(RootNode.Parent.Text + "\" + RootNode.Text, True, RootNode, True)


                System.Windows.Forms.Application.DoEvents()
                MainForm.MessageLabel.Text = ""
            End If
            ' Repaints the main panel once, after whichever branches ran.
            Me.MainPanel.Refresh()

        Catch Ex As Exception

            ' A failure in any branch is logged under tvwEnterprise_AfterExpand, and the remaining
            ' steps of the expand are skipped.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwEnterprise_AfterExpand")

        End Try

    End Sub
    ''' <summary>
    ''' This checks only the direct children for the "scanserver" tag. The children of each child
    ''' are then passed to the recursive walk.
    ''' </summary>
    Public Sub TraverseEachServerNodeAndEnumerateShares(ByRef RootNode As TreeNode)
        Try

            ' Exceptions raised anywhere in the recursive walk come back to this Catch, so one
            ' failure stops the rest of the traversal and is logged once.
            If RootNode.Nodes.Count > 0 Then
                For Each subSERVERNODE As TreeNode In RootNode.Nodes
                    If subSERVERNODE.Tag = "scanserver" Then
                        'If node is a Work station or Server node then it will get all shares under the work station
                        If subSERVERNODE.Nodes.ContainsKey("#SHARE#") Then
                            subSERVERNODE.Nodes.Item("#SHARE#").Remove()
                        End If
                        If subSERVERNODE.Nodes.ContainsKey("#USER_NAME#") Then
                            subSERVERNODE.Nodes.Item("#USER_NAME#").Remove()
                        End If
                        MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & subSERVERNODE.Text & "' ..."

                        ' Passes False as the second argument, where the expand handler passes
                        ' True for the same kind of node.
                        ProcessManualUserServerInput(subSERVERNODE.Parent.Text + "\" + subSERVERNODE.Text, False, subSERVERNODE, True)


                        System.Windows.Forms.Application.DoEvents()
                        MainForm.MessageLabel.Text = ""
                    End If
                    ' Children are walked after the server itself has been processed, so the walk
                    ' sees the children that exist once enumeration has finished.
                    For Each SubNode1 As TreeNode In subSERVERNODE.Nodes
                        TraverseSubNodeAndEnumerateShares(SubNode1)
                    Next
                Next
            End If
        Catch Ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "TraverseEachServerNodeAndEnumerateShares")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first walk: each node is processed before its children, and the method has no error
    ''' handling of its own, so exceptions reach the caller's Catch.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateShares(ByRef SubNode As TreeNode)


        If SubNode.Tag = "scanserver" Then
            'If node is a Work station or Server node then it will get all shares under the work station
            If SubNode.Nodes.ContainsKey("#SHARE#") Then
                SubNode.Nodes.Item("#SHARE#").Remove()
            End If
            If SubNode.Nodes.ContainsKey("#USER_NAME#") Then
                SubNode.Nodes.Item("#USER_NAME#").Remove()
            End If
            MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & SubNode.Text & "' ..."

            ' Builds the path from the parent's text and the node text, e.g. parent CORP and node
            ' SRV01 give CORP\SRV01, which requires the node to have a parent.
            ProcessManualUserServerInput(SubNode.Parent.Text + "\" + SubNode.Text, False, SubNode, True)


            System.Windows.Forms.Application.DoEvents()
            MainForm.MessageLabel.Text = ""
        End If
        ' Recursion continues into every child whether or not this node was a scanserver node, so
        ' nested scanserver nodes at any depth are reached.
        If SubNode.Nodes.Count > 0 Then
            For Each SubNode1 As TreeNode In SubNode.Nodes
                TraverseSubNodeAndEnumerateShares(SubNode1)
            Next
        End If
    End Sub

#End Region

End Class
End Namespace
