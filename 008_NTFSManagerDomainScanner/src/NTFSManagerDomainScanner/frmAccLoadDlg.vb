Imports NTFSManagerCommon
Imports Pelvera.Windows.Application.UI
Namespace NTFSManagerDomainScanner
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

#Region "declarations"
    ''' <summary>
    ''' Passed to WriteToLog as the module name when the Load handler catches an error.
    ''' </summary>
    Public Const MODULE_NAME As String = "frmAccLoadDlg"
    Public Const ENUMERATION As String = "Enumeration.ark"
    ''' <summary>
    ''' This starts as an empty string, so SelectedOption is Nothing only if a caller assigns it.
    ''' </summary>
    Private _selectedOption As String = String.Empty
    ''' <summary>
    ''' No code in this form reads or writes this flag.
    ''' </summary>
    Private _isDirty As Boolean
    Private _checkedLeafCount As Short
    ''' <summary>
    ''' The collapse handler sets this to True whenever a node drawn with a check image collapses,
    ''' and no handler in this form sets it back to False.
    ''' </summary>
    Private _ignoreCheckChange As Boolean
    ''' <summary>
    ''' The collapse handler resets this to False at the same moment it sets _ignoreCheckChange, so
    ''' the two flags change together.
    ''' </summary>
    Private _skipNextCheck As Boolean
    Public Const SERVER_PROFILE As String = "Load Accounts from Server"
    Public Const SCAN_PROFILE_SERVERS As String = "Load Accounts from a Scan Profile (Computers)"
    Public Const SCAN_PROFILE_USERS As String = "Load Accounts from a Scan Profile (Users/Groups)"
    Public Const SHARE_TAG As String = "#SHARE#"
    Public Const USER_TAG As String = "#USER_NAME#"
    Public Const DC_KEY As String = "DC"
    Public Const WK_KEY As String = "WKC"
    Public Const DC_TEXT As String = "Domain Controllers"
    Public Const WK_TEXT As String = "Servers/Workstations"
    Public Const SCANPROFILE_ROOT As String = "SCANROOT"
    Public Const SCANPROFILE_USER_ROOT As String = "SCANUSERROOT"
    Public Const ROOT_SCAN As String = "rootscan"
    Public Const EMPTY_PROFILE As String = "<No Profile found.>"
    ''' <summary>
    ''' WithEvents lets the form handle this updater's events, but no handler for it is declared in
    ''' this form.
    ''' </summary>
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(True)
    Private _isLoaded As Boolean = False
    Private _isScanProfile As Boolean = False
    ''' <summary>
    ''' This starts as an empty node, so ReferenceTreeNode returns Nothing only if a caller assigns
    ''' it.
    ''' </summary>
    Private _referenceTreeNode As New TreeNode
    ''' <summary>
    ''' Starts as an empty string, so ServerName returns Nothing only if a caller assigns Nothing.
    ''' </summary>
    Private _serverName As String = String.Empty
#End Region

    ''' <summary>
    ''' InitializeComponent must run before any control is touched, because the Load handler and the
    ''' properties rely on the controls it creates.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Form dispose even if disposing the component container
        ' throws.
        Try
            ' When disposing is False the call comes from finalization, so the managed container
            ' is left alone.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccLoadDlg))
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.tvwUserListServers = New System.Windows.Forms.TreeView()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.TopGroupBox = New System.Windows.Forms.GroupBox()
        Me.BottomGroupBox = New System.Windows.Forms.GroupBox()
        Me.FindLabel = New System.Windows.Forms.Label()
        Me.SearchTextBox = New System.Windows.Forms.TextBox()
        Me.FindButton = New System.Windows.Forms.Button()
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.AddDomainsButton = New System.Windows.Forms.Button()
        Me.img16by16 = New System.Windows.Forms.ImageList(Me._components)
        Me.DescriptionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.Location = New System.Drawing.Point(341, 321)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(64, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "&OK"
        '
        'cmdCancel
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(412, 321)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(65, 23)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = "&Cancel"
        '
        'Label5
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(12, 41)
        Me.HintLabel.Name = "Label5"
        Me.HintLabel.Size = New System.Drawing.Size(0, 13)
        Me.HintLabel.TabIndex = 110
        '
        'tvwUserListServers
        '
        Me.tvwUserListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwUserListServers.HideSelection = False
        Me.tvwUserListServers.Indent = 19
        Me.tvwUserListServers.ItemHeight = 20
        Me.tvwUserListServers.Location = New System.Drawing.Point(7, 77)
        Me.tvwUserListServers.Name = "tvwUserListServers"
        Me.tvwUserListServers.Size = New System.Drawing.Size(470, 226)
        Me.tvwUserListServers.TabIndex = 107
        '
        'pnldescription
        '
        Me.DescriptionPanel.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "pnldescription"
        Me.DescriptionPanel.Size = New System.Drawing.Size(481, 38)
        Me.DescriptionPanel.TabIndex = 111
        '
        'Label2
        '
        Me.DescriptionLabel.Location = New System.Drawing.Point(4, 5)
        Me.DescriptionLabel.Name = "Label2"
        Me.DescriptionLabel.Size = New System.Drawing.Size(461, 21)
        Me.DescriptionLabel.TabIndex = 1
        Me.DescriptionLabel.Text = "View and Select Accounts (Users/Groups) available from computers displayed below." &
    vbCrLf & vbCrLf
        '
        'GroupBox2
        '
        Me.TopGroupBox.Location = New System.Drawing.Point(0, 41)
        Me.TopGroupBox.Name = "GroupBox2"
        Me.TopGroupBox.Size = New System.Drawing.Size(555, 3)
        Me.TopGroupBox.TabIndex = 113
        Me.TopGroupBox.TabStop = False
        Me.TopGroupBox.Text = "GroupBox2"
        '
        'GroupBox1
        '
        Me.BottomGroupBox.Location = New System.Drawing.Point(0, 308)
        Me.BottomGroupBox.Name = "GroupBox1"
        Me.BottomGroupBox.Size = New System.Drawing.Size(555, 3)
        Me.BottomGroupBox.TabIndex = 114
        Me.BottomGroupBox.TabStop = False
        Me.BottomGroupBox.Text = "GroupBox1"
        '
        'Label1
        '
        Me.FindLabel.AutoSize = True
        Me.FindLabel.Location = New System.Drawing.Point(15, 324)
        Me.FindLabel.Name = "Label1"
        Me.FindLabel.Size = New System.Drawing.Size(30, 13)
        Me.FindLabel.TabIndex = 115
        Me.FindLabel.Text = "Find:"
        '
        'txtSearch
        '
        Me.SearchTextBox.Location = New System.Drawing.Point(51, 321)
        Me.SearchTextBox.Name = "txtSearch"
        Me.SearchTextBox.Size = New System.Drawing.Size(154, 20)
        Me.SearchTextBox.TabIndex = 116
        '
        'cmdFind
        '
        Me.FindButton.Image = CType(resources.GetObject("cmdFind.Image"), System.Drawing.Image)
        Me.FindButton.Location = New System.Drawing.Point(211, 315)
        Me.FindButton.Name = "cmdFind"
        Me.FindButton.Size = New System.Drawing.Size(32, 29)
        Me.FindButton.TabIndex = 117
        Me.FindButton.UseVisualStyleBackColor = True
        '
        'cmdClear
        '
        Me.ClearButton.Location = New System.Drawing.Point(248, 321)
        Me.ClearButton.Name = "cmdClear"
        Me.ClearButton.Size = New System.Drawing.Size(44, 23)
        Me.ClearButton.TabIndex = 118
        Me.ClearButton.Text = "Cl&ear"
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'tsAdd
        '
        Me.AddDomainsButton.Image = CType(resources.GetObject("tsAdd.Image"), System.Drawing.Image)
        Me.AddDomainsButton.Location = New System.Drawing.Point(377, 51)
        Me.AddDomainsButton.Name = "tsAdd"
        Me.AddDomainsButton.Size = New System.Drawing.Size(100, 23)
        Me.AddDomainsButton.TabIndex = 121
        Me.AddDomainsButton.Text = "Add &Domains"
        Me.AddDomainsButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddDomainsButton.UseVisualStyleBackColor = True
        '
        'img16by16
        '
        Me.img16by16.ImageStream = CType(resources.GetObject("img16by16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.img16by16.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.img16by16.Images.SetKeyName(0, "computers")
        Me.img16by16.Images.SetKeyName(1, "report")
        Me.img16by16.Images.SetKeyName(2, "new")
        Me.img16by16.Images.SetKeyName(3, "refresh1")
        Me.img16by16.Images.SetKeyName(4, "export_old")
        Me.img16by16.Images.SetKeyName(5, "ipsecurity")
        Me.img16by16.Images.SetKeyName(6, "password")
        Me.img16by16.Images.SetKeyName(7, "lockout")
        Me.img16by16.Images.SetKeyName(8, "saasanam")
        Me.img16by16.Images.SetKeyName(9, "key")
        Me.img16by16.Images.SetKeyName(10, "printer")
        Me.img16by16.Images.SetKeyName(11, "print")
        Me.img16by16.Images.SetKeyName(12, "props")
        Me.img16by16.Images.SetKeyName(13, "net1")
        Me.img16by16.Images.SetKeyName(14, "preview_old")
        Me.img16by16.Images.SetKeyName(15, "event")
        Me.img16by16.Images.SetKeyName(16, "net")
        Me.img16by16.Images.SetKeyName(17, "computer")
        Me.img16by16.Images.SetKeyName(18, "user")
        Me.img16by16.Images.SetKeyName(19, "share")
        Me.img16by16.Images.SetKeyName(20, "share1")
        Me.img16by16.Images.SetKeyName(21, "users12")
        Me.img16by16.Images.SetKeyName(22, "close_all")
        Me.img16by16.Images.SetKeyName(23, "minimize_all")
        Me.img16by16.Images.SetKeyName(24, "service")
        Me.img16by16.Images.SetKeyName(25, "restore_all")
        Me.img16by16.Images.SetKeyName(26, "print_setup")
        Me.img16by16.Images.SetKeyName(27, "props1")
        Me.img16by16.Images.SetKeyName(28, "torch")
        Me.img16by16.Images.SetKeyName(29, "computererror")
        Me.img16by16.Images.SetKeyName(30, "stand")
        Me.img16by16.Images.SetKeyName(31, "domainerror")
        Me.img16by16.Images.SetKeyName(32, "custom")
        Me.img16by16.Images.SetKeyName(33, "filter_old")
        Me.img16by16.Images.SetKeyName(34, "filterold1")
        Me.img16by16.Images.SetKeyName(35, "customize")
        Me.img16by16.Images.SetKeyName(36, "exportplus")
        Me.img16by16.Images.SetKeyName(37, "printplus")
        Me.img16by16.Images.SetKeyName(38, "favorites")
        Me.img16by16.Images.SetKeyName(39, "warn")
        Me.img16by16.Images.SetKeyName(40, "clock")
        Me.img16by16.Images.SetKeyName(41, "unchecked1")
        Me.img16by16.Images.SetKeyName(42, "checked1")
        Me.img16by16.Images.SetKeyName(43, "greencomputersel")
        Me.img16by16.Images.SetKeyName(44, "greencomputer")
        Me.img16by16.Images.SetKeyName(45, "dots")
        Me.img16by16.Images.SetKeyName(46, "dotsexp")
        Me.img16by16.Images.SetKeyName(47, "branch_old")
        Me.img16by16.Images.SetKeyName(48, "value")
        Me.img16by16.Images.SetKeyName(49, "error")
        Me.img16by16.Images.SetKeyName(50, "cancelled")
        Me.img16by16.Images.SetKeyName(51, "export1")
        Me.img16by16.Images.SetKeyName(52, "preview1")
        Me.img16by16.Images.SetKeyName(53, "branch")
        Me.img16by16.Images.SetKeyName(54, "systeminfo")
        Me.img16by16.Images.SetKeyName(55, "preview3")
        Me.img16by16.Images.SetKeyName(56, "filter2")
        Me.img16by16.Images.SetKeyName(57, "email")
        Me.img16by16.Images.SetKeyName(58, "find")
        Me.img16by16.Images.SetKeyName(59, "filter1")
        Me.img16by16.Images.SetKeyName(60, "refresh")
        Me.img16by16.Images.SetKeyName(61, "filter")
        Me.img16by16.Images.SetKeyName(62, "export")
        Me.img16by16.Images.SetKeyName(63, "preview")
        Me.img16by16.Images.SetKeyName(64, "Forest")
        Me.img16by16.Images.SetKeyName(65, "checkednew")
        Me.img16by16.Images.SetKeyName(66, "uncheckednew")
        Me.img16by16.Images.SetKeyName(67, "line")
        Me.img16by16.Images.SetKeyName(68, "users")
        '
        'frmAccLoadDlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(481, 347)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.AddDomainsButton)
        Me.Controls.Add(Me.ClearButton)
        Me.Controls.Add(Me.FindButton)
        Me.Controls.Add(Me.SearchTextBox)
        Me.Controls.Add(Me.FindLabel)
        Me.Controls.Add(Me.BottomGroupBox)
        Me.Controls.Add(Me.TopGroupBox)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.Controls.Add(Me.HintLabel)
        Me.Controls.Add(Me.tvwUserListServers)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccLoadDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Accounts"
        Me.DescriptionPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' Unlike the other controls this tree is Public, so code outside the assembly can read its
    ''' nodes after the dialog closes.
    ''' </summary>
    Public WithEvents tvwUserListServers As System.Windows.Forms.TreeView
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents TopGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents BottomGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents FindLabel As System.Windows.Forms.Label
    Friend WithEvents SearchTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FindButton As System.Windows.Forms.Button
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents AddDomainsButton As System.Windows.Forms.Button
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' The key names set in InitializeComponent, such as "computers", "checked1" and "unchecked1",
    ''' are the strings the fill calls and the collapse handler compare against.
    ''' </summary>
    Public WithEvents img16by16 As System.Windows.Forms.ImageList

#Region "Properties"
    Public Property ServerName() As String
        Get
            Return _serverName
        End Get
        Set(ByVal value As String)
            _serverName = value
        End Set
    End Property
    ''' <summary>
    ''' TreeNode is a reference type, so the getter hands back the stored node itself, and changes a
    ''' caller makes to it show up in later reads.
    ''' </summary>
    Public Property ReferenceTreeNode() As TreeNode
        Get
            Return _referenceTreeNode
        End Get
        Set(ByVal value As TreeNode)
            _referenceTreeNode = value
        End Set
    End Property
    ''' <summary>
    ''' A plain backing field that the shown Load, OK and collapse handlers never read.
    ''' </summary>
    Public Property ISScanProfile() As Boolean
        Get
            Return _isScanProfile
        End Get
        Set(ByVal value As Boolean)
            _isScanProfile = value
        End Set
    End Property
    Public Property SelectedOption() As String
        Get
            Return _selectedOption
        End Get
        Set(ByVal value As String)
            _selectedOption = value
        End Set
    End Property
#End Region
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' OK is re-checked on click, so the dialog closes with OK only when something is checked.
        ' Otherwise it stays open and shows a hint.
        If HasCheckedServerNode() = True Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            ' Setting DialogResult before Close makes ShowDialog return OK to the caller.
            Me.Close()
        Else
            ' The dialog stays open here, so the user can check a node and press OK again.
            MessageBox.Show("Select at least one user/group account.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        ' The designer also sets this button's DialogResult to Cancel. The explicit close keeps
        ' both paths the same.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Load runs after the constructor and before the form is first shown, so the tree is rebuilt
    ''' each time the dialog is loaded.
    ''' </summary>
    Private Sub FormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Any exception in the mode check or either fill jumps to the Catch, so later steps are
        ' skipped.
        Try

            ' Add Domains is offered only in Enumeration mode and hidden in every other mode.
            If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                Me.AddDomainsButton.Visible = True
            Else
                Me.AddDomainsButton.Visible = False
            End If

            Me.tvwUserListServers.Nodes.Clear()
            ' The tree is cleared first so the two fills below don't stack on leftover nodes.
            ' Scan-profile computers are added before the domains, so they appear first in the
            ' tree.
            FillTreeWithScanProfileComputersWithDomains(Me.tvwUserListServers, False, False, "computers", True, True)
            ' This fill passes the same tree and "computers" image key as the first call, and
            ' differs only in its last argument.
            FillTreeWithDomainsEXWithSeperator(Me.tvwUserListServers, False, False, "computers", False)

            ' OK stays disabled until the tree has at least one checked node. If the fills above
            ' throw, this line is skipped and the button keeps its designer default.
            Me.OkButton.Enabled = HasCheckedServerNode()
        Catch ex As Exception
            ' Load errors are only logged. The dialog still opens with whatever nodes were added
            ' before the failure.
            WriteToLog(Err.Number(), Err.Description(), MODULE_NAME, "frmAccLoadDlg_Load")
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, this handler is wired only to AfterCollapse, not AfterExpand. Each
    ''' collapse of a node drawn with "checked1" or "unchecked1" sets _ignoreCheckChange and clears
    ''' _skipNextCheck.
    ''' </summary>
    Private Sub TreeView_AfterExpandOrCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterCollapse
        ' Or evaluates both comparisons. For example, collapsing a node whose ImageKey is
        ' "checked1" changes both flags, while a node keyed "computers" leaves them as they were.
        If e.Node.ImageKey = "unchecked1" Or e.Node.ImageKey = "checked1" Then
            _ignoreCheckChange = True
            _skipNextCheck = False
        End If
    End Sub
End Class
End Namespace
