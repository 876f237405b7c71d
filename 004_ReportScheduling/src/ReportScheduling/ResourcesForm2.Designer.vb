Namespace ReportScheduling
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ResourcesForm2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents FraDescription As System.Windows.Forms.Panel
    Public WithEvents FraBack As System.Windows.Forms.Panel
    Public WithEvents PannelRes As System.Windows.Forms.PictureBox
    Public WithEvents cboScanProfiles As System.Windows.Forms.ComboBox
    Public WithEvents tbrTools As System.Windows.Forms.ToolStrip
    Public WithEvents refreshex As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents preview As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents print As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button6 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents export As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button8 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents filter As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button10 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents customize As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button12 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents exportplus As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button14 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents printplus As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button16 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents favorites As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents applyprofile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents clearprofile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents tabMode As System.Windows.Forms.TabControl
    Public WithEvents folders As System.Windows.Forms.TabPage
    Public WithEvents files As System.Windows.Forms.TabPage
    Public WithEvents printshare As System.Windows.Forms.TabPage
    Public WithEvents diskshare As System.Windows.Forms.TabPage
    Public WithEvents email As System.Windows.Forms.ToolStripButton
    Public WithEvents find As System.Windows.Forms.ToolStripButton
    Public WithEvents txtFind As System.Windows.Forms.ToolStripTextBox
    Public WithEvents lblFind As System.Windows.Forms.ToolStripLabel
    Public WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents fraBanner As System.Windows.Forms.Panel
    Friend WithEvents StatusPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents lblGenerate As System.Windows.Forms.Label
    Friend WithEvents OuterSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents InnerSplit As System.Windows.Forms.SplitContainer
    Public WithEvents Grd1 As System.Windows.Forms.DataGridView
    Friend WithEvents TextColumnOne As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TextColumnTwo As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents lblFiltered As System.Windows.Forms.Label
    Public WithEvents lblDcStatus As System.Windows.Forms.Label
    Friend WithEvents ResourceContextMenu As System.Windows.Forms.ContextMenuStrip
    Public WithEvents MnuPopupRefresh As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuPopupSep1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents MnuPopupPreview As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuPopupSep2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents MnuPopupCustomize As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuPopupFilter As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuPopupSep3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents MnuPopupExport As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuPopupSep4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents MnuPopupPowerExport As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuPopupSep5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents AddDomainButton As System.Windows.Forms.Button
    Public WithEvents tvwEnterprise As System.Windows.Forms.TreeView

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ResourcesForm2))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.FraBack = New System.Windows.Forms.Panel()
        Me.FraDescription = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.Grd1 = New System.Windows.Forms.DataGridView()
        Me.TextColumnOne = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TextColumnTwo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fraBanner = New System.Windows.Forms.Panel()
        Me.StatusPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.lblGenerate = New System.Windows.Forms.Label()
        Me.lblFiltered = New System.Windows.Forms.Label()
        Me.lblDcStatus = New System.Windows.Forms.Label()
        Me.tabMode = New System.Windows.Forms.TabControl()
        Me.diskshare = New System.Windows.Forms.TabPage()
        Me.folders = New System.Windows.Forms.TabPage()
        Me.files = New System.Windows.Forms.TabPage()
        Me.printshare = New System.Windows.Forms.TabPage()
        Me.PannelRes = New System.Windows.Forms.PictureBox()
        Me.cboScanProfiles = New System.Windows.Forms.ComboBox()
        Me.tbrTools = New System.Windows.Forms.ToolStrip()
        Me.refreshex = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button2 = New System.Windows.Forms.ToolStripSeparator()
        Me.preview = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button4 = New System.Windows.Forms.ToolStripSeparator()
        Me.print = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button6 = New System.Windows.Forms.ToolStripSeparator()
        Me.export = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button8 = New System.Windows.Forms.ToolStripSeparator()
        Me.filter = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button10 = New System.Windows.Forms.ToolStripSeparator()
        Me.customize = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button12 = New System.Windows.Forms.ToolStripSeparator()
        Me.favorites = New System.Windows.Forms.ToolStripDropDownButton()
        Me.applyprofile = New System.Windows.Forms.ToolStripMenuItem()
        Me.clearprofile = New System.Windows.Forms.ToolStripMenuItem()
        Me.exportplus = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button14 = New System.Windows.Forms.ToolStripSeparator()
        Me.printplus = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button16 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.email = New System.Windows.Forms.ToolStripButton()
        Me.find = New System.Windows.Forms.ToolStripButton()
        Me.txtFind = New System.Windows.Forms.ToolStripTextBox()
        Me.lblFind = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.OuterSplit = New System.Windows.Forms.SplitContainer()
        Me.InnerSplit = New System.Windows.Forms.SplitContainer()
        Me.tvwEnterprise = New System.Windows.Forms.TreeView()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.AddDomainButton = New System.Windows.Forms.Button()
        Me.ResourceContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MnuPopupRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuPopupSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuPopupPreview = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuPopupSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuPopupCustomize = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuPopupFilter = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuPopupSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuPopupExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuPopupSep4 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuPopupPowerExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuPopupSep5 = New System.Windows.Forms.ToolStripSeparator()
        Me.FraBack.SuspendLayout()
        Me.FraDescription.SuspendLayout()
        CType(Me.Grd1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraBanner.SuspendLayout()
        Me.StatusPanel.SuspendLayout()
        Me.tabMode.SuspendLayout()
        CType(Me.PannelRes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbrTools.SuspendLayout()
        Me.OuterSplit.Panel1.SuspendLayout()
        Me.OuterSplit.Panel2.SuspendLayout()
        Me.OuterSplit.SuspendLayout()
        Me.InnerSplit.Panel1.SuspendLayout()
        Me.InnerSplit.Panel2.SuspendLayout()
        Me.InnerSplit.SuspendLayout()
        Me.BottomPanel.SuspendLayout()
        Me.ResourceContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'FraBack
        '
        Me.FraBack.BackColor = System.Drawing.SystemColors.Control
        Me.FraBack.Controls.Add(Me.FraDescription)
        Me.FraBack.Controls.Add(Me.Grd1)
        Me.FraBack.Controls.Add(Me.fraBanner)
        Me.FraBack.Controls.Add(Me.tabMode)
        Me.FraBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.FraBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FraBack.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraBack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraBack.Location = New System.Drawing.Point(0, 0)
        Me.FraBack.Name = "FraBack"
        Me.FraBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraBack.Size = New System.Drawing.Size(502, 341)
        Me.FraBack.TabIndex = 2
        '
        'FraDescription
        '
        Me.FraDescription.BackColor = System.Drawing.SystemColors.Control
        Me.FraDescription.Controls.Add(Me.lblDescription)
        Me.FraDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.FraDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraDescription.Location = New System.Drawing.Point(124, 152)
        Me.FraDescription.Name = "FraDescription"
        Me.FraDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraDescription.Size = New System.Drawing.Size(305, 41)
        Me.FraDescription.TabIndex = 3
        Me.FraDescription.Visible = False
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(6, 14)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(359, 19)
        Me.lblDescription.TabIndex = 4
        Me.lblDescription.Text = "[No data found]"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Grd1
        '
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Grd1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.Grd1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Grd1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TextColumnOne, Me.TextColumnTwo})
        Me.Grd1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grd1.Location = New System.Drawing.Point(0, 46)
        Me.Grd1.Name = "Grd1"
        Me.Grd1.ReadOnly = True
        Me.Grd1.RowHeadersVisible = False
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Grd1.RowsDefaultCellStyle = DataGridViewCellStyle2
        Me.Grd1.Size = New System.Drawing.Size(502, 295)
        Me.Grd1.TabIndex = 15
        '
        'TextColumnOne
        '
        Me.TextColumnOne.HeaderText = "Column1"
        Me.TextColumnOne.Name = "Column1"
        Me.TextColumnOne.ReadOnly = True
        '
        'TextColumnTwo
        '
        Me.TextColumnTwo.HeaderText = "Column2"
        Me.TextColumnTwo.Name = "Column2"
        Me.TextColumnTwo.ReadOnly = True
        '
        'fraBanner
        '
        Me.fraBanner.BackColor = System.Drawing.SystemColors.Info
        Me.fraBanner.Controls.Add(Me.StatusPanel)
        Me.fraBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraBanner.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraBanner.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraBanner.Location = New System.Drawing.Point(0, 26)
        Me.fraBanner.Name = "fraBanner"
        Me.fraBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraBanner.Size = New System.Drawing.Size(502, 20)
        Me.fraBanner.TabIndex = 14
        '
        'StatusPanel
        '
        Me.StatusPanel.ColumnCount = 3
        Me.StatusPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 51.82482!))
        Me.StatusPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 48.17518!))
        Me.StatusPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 299.0!))
        Me.StatusPanel.Controls.Add(Me.lblGenerate, 0, 0)
        Me.StatusPanel.Controls.Add(Me.lblFiltered, 2, 0)
        Me.StatusPanel.Controls.Add(Me.lblDcStatus, 1, 0)
        Me.StatusPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusPanel.Location = New System.Drawing.Point(0, 0)
        Me.StatusPanel.Name = "pnlStatus"
        Me.StatusPanel.RowCount = 1
        Me.StatusPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.StatusPanel.Size = New System.Drawing.Size(502, 20)
        Me.StatusPanel.TabIndex = 7
        '
        'lblGenerate
        '
        Me.lblGenerate.AutoSize = True
        Me.lblGenerate.BackColor = System.Drawing.Color.Transparent
        Me.lblGenerate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblGenerate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblGenerate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGenerate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblGenerate.Location = New System.Drawing.Point(3, 0)
        Me.lblGenerate.Name = "lblGenerate"
        Me.lblGenerate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblGenerate.Size = New System.Drawing.Size(99, 20)
        Me.lblGenerate.TabIndex = 4
        Me.lblGenerate.Text = "Generated on:"
        Me.lblGenerate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFiltered
        '
        Me.lblFiltered.AutoSize = True
        Me.lblFiltered.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFiltered.Location = New System.Drawing.Point(205, 0)
        Me.lblFiltered.Name = "lblFiltered"
        Me.lblFiltered.Size = New System.Drawing.Size(294, 20)
        Me.lblFiltered.TabIndex = 6
        Me.lblFiltered.Text = "Filtered :"
        Me.lblFiltered.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDcStatus
        '
        Me.lblDcStatus.AutoSize = True
        Me.lblDcStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDcStatus.Location = New System.Drawing.Point(108, 0)
        Me.lblDcStatus.Name = "lblDcStatus"
        Me.lblDcStatus.Size = New System.Drawing.Size(91, 20)
        Me.lblDcStatus.TabIndex = 5
        Me.lblDcStatus.Text = "Status:"
        Me.lblDcStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tabMode
        '
        Me.tabMode.Controls.Add(Me.diskshare)
        Me.tabMode.Controls.Add(Me.folders)
        Me.tabMode.Controls.Add(Me.files)
        Me.tabMode.Controls.Add(Me.printshare)
        Me.tabMode.Dock = System.Windows.Forms.DockStyle.Top
        Me.tabMode.Location = New System.Drawing.Point(0, 0)
        Me.tabMode.Name = "tabMode"
        Me.tabMode.SelectedIndex = 0
        Me.tabMode.Size = New System.Drawing.Size(502, 26)
        Me.tabMode.TabIndex = 9
        '
        'diskshare
        '
        Me.diskshare.Location = New System.Drawing.Point(4, 23)
        Me.diskshare.Name = "diskshare"
        Me.diskshare.Padding = New System.Windows.Forms.Padding(3)
        Me.diskshare.Size = New System.Drawing.Size(494, 0)
        Me.diskshare.TabIndex = 0
        Me.diskshare.Tag = "diskshare"
        Me.diskshare.Text = "  Shares  "
        Me.diskshare.UseVisualStyleBackColor = True
        '
        'folders
        '
        Me.folders.Location = New System.Drawing.Point(4, 23)
        Me.folders.Name = "folders"
        Me.folders.Padding = New System.Windows.Forms.Padding(3)
        Me.folders.Size = New System.Drawing.Size(494, 0)
        Me.folders.TabIndex = 1
        Me.folders.Tag = "folders"
        Me.folders.Text = " Folders"
        Me.folders.UseVisualStyleBackColor = True
        '
        'files
        '
        Me.files.Location = New System.Drawing.Point(4, 23)
        Me.files.Name = "files"
        Me.files.Size = New System.Drawing.Size(494, 0)
        Me.files.TabIndex = 2
        Me.files.Tag = "files"
        Me.files.Text = "Files"
        Me.files.UseVisualStyleBackColor = True
        '
        'printshare
        '
        Me.printshare.Location = New System.Drawing.Point(4, 23)
        Me.printshare.Name = "printshare"
        Me.printshare.Size = New System.Drawing.Size(494, 0)
        Me.printshare.TabIndex = 4
        Me.printshare.Tag = "printshare"
        Me.printshare.Text = "  Printers  "
        Me.printshare.UseVisualStyleBackColor = True
        '
        'PannelRes
        '
        Me.PannelRes.BackColor = System.Drawing.SystemColors.Control
        Me.PannelRes.Cursor = System.Windows.Forms.Cursors.SizeWE
        Me.PannelRes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PannelRes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PannelRes.Location = New System.Drawing.Point(178, 0)
        Me.PannelRes.Name = "PannelRes"
        Me.PannelRes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PannelRes.Size = New System.Drawing.Size(1, 345)
        Me.PannelRes.TabIndex = 1
        Me.PannelRes.TabStop = False
        '
        'cboScanProfiles
        '
        Me.cboScanProfiles.BackColor = System.Drawing.SystemColors.Window
        Me.cboScanProfiles.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboScanProfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScanProfiles.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboScanProfiles.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboScanProfiles.Location = New System.Drawing.Point(274, 2)
        Me.cboScanProfiles.Name = "cboScanProfiles"
        Me.cboScanProfiles.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboScanProfiles.Size = New System.Drawing.Size(199, 22)
        Me.cboScanProfiles.TabIndex = 0
        Me.cboScanProfiles.Visible = False
        '
        'tbrTools
        '
        Me.tbrTools.BackColor = System.Drawing.SystemColors.Control
        Me.tbrTools.CanOverflow = False
        Me.tbrTools.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.refreshex, Me._tbrTools_Button2, Me.preview, Me._tbrTools_Button4, Me.print, Me._tbrTools_Button6, Me.export, Me._tbrTools_Button8, Me.filter, Me._tbrTools_Button10, Me.customize, Me._tbrTools_Button12, Me.favorites, Me.exportplus, Me._tbrTools_Button14, Me.printplus, Me._tbrTools_Button16, Me.ToolStripSeparator1, Me.email, Me.find, Me.txtFind, Me.lblFind, Me.ToolStripSeparator2})
        Me.tbrTools.Location = New System.Drawing.Point(0, 0)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.Size = New System.Drawing.Size(673, 25)
        Me.tbrTools.TabIndex = 10
        '
        'refreshex
        '
        Me.refreshex.ForeColor = System.Drawing.Color.Red
        Me.refreshex.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.refreshex.Name = "refreshex"
        Me.refreshex.Size = New System.Drawing.Size(49, 22)
        Me.refreshex.Tag = "refresh"
        Me.refreshex.Text = "Refresh"
        Me.refreshex.ToolTipText = "Refresh"
        '
        '_tbrTools_Button2
        '
        Me._tbrTools_Button2.Name = "_tbrTools_Button2"
        Me._tbrTools_Button2.Size = New System.Drawing.Size(6, 25)
        '
        'preview
        '
        Me.preview.ForeColor = System.Drawing.Color.Red
        Me.preview.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.preview.Name = "preview"
        Me.preview.Size = New System.Drawing.Size(81, 22)
        Me.preview.Tag = "preview"
        Me.preview.Text = "Print / Preview"
        Me.preview.ToolTipText = "Preview"
        '
        '_tbrTools_Button4
        '
        Me._tbrTools_Button4.Name = "_tbrTools_Button4"
        Me._tbrTools_Button4.Size = New System.Drawing.Size(6, 25)
        '
        'print
        '
        Me.print.ForeColor = System.Drawing.Color.Red
        Me.print.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.print.Name = "print"
        Me.print.Size = New System.Drawing.Size(23, 22)
        Me.print.Tag = "print"
        Me.print.ToolTipText = "Print"
        Me.print.Visible = False
        '
        '_tbrTools_Button6
        '
        Me._tbrTools_Button6.Name = "_tbrTools_Button6"
        Me._tbrTools_Button6.Size = New System.Drawing.Size(6, 25)
        Me._tbrTools_Button6.Visible = False
        '
        'export
        '
        Me.export.ForeColor = System.Drawing.Color.Red
        Me.export.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.export.Name = "export"
        Me.export.Size = New System.Drawing.Size(43, 22)
        Me.export.Tag = "export"
        Me.export.Text = "Export"
        Me.export.ToolTipText = "Export"
        '
        '_tbrTools_Button8
        '
        Me._tbrTools_Button8.Name = "_tbrTools_Button8"
        Me._tbrTools_Button8.Size = New System.Drawing.Size(6, 25)
        '
        'filter
        '
        Me.filter.ForeColor = System.Drawing.Color.Red
        Me.filter.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.filter.Name = "filter"
        Me.filter.Size = New System.Drawing.Size(35, 22)
        Me.filter.Tag = "filter"
        Me.filter.Text = "Filter"
        Me.filter.ToolTipText = "Filter"
        '
        '_tbrTools_Button10
        '
        Me._tbrTools_Button10.Name = "_tbrTools_Button10"
        Me._tbrTools_Button10.Size = New System.Drawing.Size(6, 25)
        '
        'customize
        '
        Me.customize.ForeColor = System.Drawing.Color.Red
        Me.customize.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.customize.Name = "customize"
        Me.customize.Size = New System.Drawing.Size(60, 22)
        Me.customize.Tag = "customize"
        Me.customize.Text = "Customize"
        Me.customize.ToolTipText = "Customize"
        '
        '_tbrTools_Button12
        '
        Me._tbrTools_Button12.Name = "_tbrTools_Button12"
        Me._tbrTools_Button12.Size = New System.Drawing.Size(6, 25)
        '
        'favorites
        '
        Me.favorites.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.applyprofile, Me.clearprofile})
        Me.favorites.ForeColor = System.Drawing.Color.Red
        Me.favorites.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.favorites.Name = "favorites"
        Me.favorites.Size = New System.Drawing.Size(144, 22)
        Me.favorites.Tag = "favorites"
        Me.favorites.Text = "Scan Profiles (Computers)"
        Me.favorites.ToolTipText = "Scan Profiles"
        '
        'applyprofile
        '
        Me.applyprofile.Name = "applyprofile"
        Me.applyprofile.Size = New System.Drawing.Size(157, 22)
        Me.applyprofile.Text = "Apply Profile..."
        '
        'clearprofile
        '
        Me.clearprofile.Name = "clearprofile"
        Me.clearprofile.Size = New System.Drawing.Size(157, 22)
        Me.clearprofile.Text = "Clear Profile"
        '
        'exportplus
        '
        Me.exportplus.ForeColor = System.Drawing.Color.Red
        Me.exportplus.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.exportplus.Name = "exportplus"
        Me.exportplus.Size = New System.Drawing.Size(23, 22)
        Me.exportplus.Tag = "exportplus"
        Me.exportplus.ToolTipText = "Export Plus"
        Me.exportplus.Visible = False
        '
        '_tbrTools_Button14
        '
        Me._tbrTools_Button14.Name = "_tbrTools_Button14"
        Me._tbrTools_Button14.Size = New System.Drawing.Size(6, 25)
        Me._tbrTools_Button14.Visible = False
        '
        'printplus
        '
        Me.printplus.ForeColor = System.Drawing.Color.Red
        Me.printplus.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.printplus.Name = "printplus"
        Me.printplus.Size = New System.Drawing.Size(23, 22)
        Me.printplus.Tag = "printplus"
        Me.printplus.ToolTipText = "Print Plus"
        Me.printplus.Visible = False
        '
        '_tbrTools_Button16
        '
        Me._tbrTools_Button16.Name = "_tbrTools_Button16"
        Me._tbrTools_Button16.Size = New System.Drawing.Size(6, 25)
        Me._tbrTools_Button16.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'email
        '
        Me.email.ForeColor = System.Drawing.Color.Red
        Me.email.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.email.ImageTransparentColor = System.Drawing.Color.White
        Me.email.Name = "email"
        Me.email.Size = New System.Drawing.Size(39, 22)
        Me.email.Tag = "email"
        Me.email.Text = "E-mail"
        Me.email.ToolTipText = "E-mail"
        '
        'find
        '
        Me.find.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.find.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.find.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.find.Name = "find"
        Me.find.Size = New System.Drawing.Size(23, 22)
        Me.find.Tag = "find"
        '
        'txtFind
        '
        Me.txtFind.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.txtFind.Name = "txtFind"
        Me.txtFind.Size = New System.Drawing.Size(100, 25)
        '
        'lblFind
        '
        Me.lblFind.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.lblFind.Name = "lblFind"
        Me.lblFind.Size = New System.Drawing.Size(27, 22)
        Me.lblFind.Text = "Find"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'OuterSplit
        '
        Me.OuterSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OuterSplit.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.OuterSplit.IsSplitterFixed = True
        Me.OuterSplit.Location = New System.Drawing.Point(0, 0)
        Me.OuterSplit.Name = "SplitContainer1"
        Me.OuterSplit.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'OuterSplit.Panel1
        '
        Me.OuterSplit.Panel1.Controls.Add(Me.tbrTools)
        '
        'OuterSplit.Panel2
        '
        Me.OuterSplit.Panel2.Controls.Add(Me.InnerSplit)
        Me.OuterSplit.Size = New System.Drawing.Size(673, 370)
        Me.OuterSplit.SplitterDistance = 25
        Me.OuterSplit.TabIndex = 11
        '
        'InnerSplit
        '
        Me.InnerSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InnerSplit.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.InnerSplit.IsSplitterFixed = True
        Me.InnerSplit.Location = New System.Drawing.Point(0, 0)
        Me.InnerSplit.Name = "SplitContainer2"
        '
        'InnerSplit.Panel1
        '
        Me.InnerSplit.Panel1.Controls.Add(Me.tvwEnterprise)
        Me.InnerSplit.Panel1.Controls.Add(Me.BottomPanel)
        '
        'InnerSplit.Panel2
        '
        Me.InnerSplit.Panel2.Controls.Add(Me.FraBack)
        Me.InnerSplit.Size = New System.Drawing.Size(673, 341)
        Me.InnerSplit.SplitterDistance = 167
        Me.InnerSplit.TabIndex = 0
        '
        'tvwEnterprise
        '
        Me.tvwEnterprise.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwEnterprise.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwEnterprise.HideSelection = False
        Me.tvwEnterprise.Indent = 24
        Me.tvwEnterprise.ItemHeight = 20
        Me.tvwEnterprise.Location = New System.Drawing.Point(0, 0)
        Me.tvwEnterprise.Name = "tvwEnterprise"
        Me.tvwEnterprise.Size = New System.Drawing.Size(167, 340)
        Me.tvwEnterprise.TabIndex = 15
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.AddDomainButton)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 340)
        Me.BottomPanel.Name = "Panel1"
        Me.BottomPanel.Size = New System.Drawing.Size(167, 1)
        Me.BottomPanel.TabIndex = 14
        '
        'AddDomainButton
        '
        Me.AddDomainButton.Image = CType(resources.GetObject("cmdAddDomain.Image"), System.Drawing.Image)
        Me.AddDomainButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.AddDomainButton.Location = New System.Drawing.Point(66, 17)
        Me.AddDomainButton.Name = "cmdAddDomain"
        Me.AddDomainButton.Size = New System.Drawing.Size(10, 10)
        Me.AddDomainButton.TabIndex = 0
        Me.AddDomainButton.Text = "Add Domains"
        Me.AddDomainButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddDomainButton.UseVisualStyleBackColor = True
        Me.AddDomainButton.Visible = False
        '
        'ResourceContextMenu
        '
        Me.ResourceContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuPopupRefresh, Me.MnuPopupSep1, Me.MnuPopupPreview, Me.MnuPopupSep2, Me.MnuPopupCustomize, Me.MnuPopupFilter, Me.MnuPopupSep3, Me.MnuPopupExport, Me.MnuPopupSep4, Me.MnuPopupPowerExport, Me.MnuPopupSep5})
        Me.ResourceContextMenu.Name = "mnuContectMenu"
        Me.ResourceContextMenu.Size = New System.Drawing.Size(165, 166)
        '
        'MnuPopupRefresh
        '
        Me.MnuPopupRefresh.Image = CType(resources.GetObject("MnuPopupRefresh.Image"), System.Drawing.Image)
        Me.MnuPopupRefresh.Name = "MnuPopupRefresh"
        Me.MnuPopupRefresh.Size = New System.Drawing.Size(164, 22)
        Me.MnuPopupRefresh.Text = "&Refresh"
        '
        'MnuPopupSep1
        '
        Me.MnuPopupSep1.Name = "MnuPopupSep1"
        Me.MnuPopupSep1.Size = New System.Drawing.Size(161, 6)
        '
        'MnuPopupPreview
        '
        Me.MnuPopupPreview.Name = "MnuPopupPreview"
        Me.MnuPopupPreview.Size = New System.Drawing.Size(164, 22)
        Me.MnuPopupPreview.Text = "&Print /Preview"
        '
        'MnuPopupSep2
        '
        Me.MnuPopupSep2.Name = "MnuPopupSep2"
        Me.MnuPopupSep2.Size = New System.Drawing.Size(161, 6)
        '
        'MnuPopupCustomize
        '
        Me.MnuPopupCustomize.Name = "MnuPopupCustomize"
        Me.MnuPopupCustomize.Size = New System.Drawing.Size(164, 22)
        Me.MnuPopupCustomize.Text = "&Customize"
        '
        'MnuPopupFilter
        '
        Me.MnuPopupFilter.Name = "MnuPopupFilter"
        Me.MnuPopupFilter.Size = New System.Drawing.Size(164, 22)
        Me.MnuPopupFilter.Text = "&Filter"
        '
        'MnuPopupSep3
        '
        Me.MnuPopupSep3.Name = "MnuPopupSep3"
        Me.MnuPopupSep3.Size = New System.Drawing.Size(161, 6)
        '
        'MnuPopupExport
        '
        Me.MnuPopupExport.Name = "MnuPopupExport"
        Me.MnuPopupExport.Size = New System.Drawing.Size(164, 22)
        Me.MnuPopupExport.Text = "&Export"
        '
        'MnuPopupSep4
        '
        Me.MnuPopupSep4.Name = "MnuPopupSep4"
        Me.MnuPopupSep4.Size = New System.Drawing.Size(161, 6)
        '
        'MnuPopupPowerExport
        '
        Me.MnuPopupPowerExport.Image = CType(resources.GetObject("MnuPopupPowerExport.Image"), System.Drawing.Image)
        Me.MnuPopupPowerExport.Name = "MnuPopupPowerExport"
        Me.MnuPopupPowerExport.Size = New System.Drawing.Size(164, 22)
        Me.MnuPopupPowerExport.Text = "&Scheduled Tasks"
        '
        'MnuPopupSep5
        '
        Me.MnuPopupSep5.Name = "MnuPopupSep5"
        Me.MnuPopupSep5.Size = New System.Drawing.Size(161, 6)
        Me.MnuPopupSep5.Visible = False
        '
        'ResourcesForm2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(673, 370)
        Me.Controls.Add(Me.OuterSplit)
        Me.Controls.Add(Me.PannelRes)
        Me.Controls.Add(Me.cboScanProfiles)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "frmResources"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultBounds
        Me.Tag = "Resource"
        Me.Text = "Resources"
        Me.FraBack.ResumeLayout(False)
        Me.FraDescription.ResumeLayout(False)
        CType(Me.Grd1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraBanner.ResumeLayout(False)
        Me.StatusPanel.ResumeLayout(False)
        Me.StatusPanel.PerformLayout()
        Me.tabMode.ResumeLayout(False)
        CType(Me.PannelRes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.OuterSplit.Panel1.ResumeLayout(False)
        Me.OuterSplit.Panel1.PerformLayout()
        Me.OuterSplit.Panel2.ResumeLayout(False)
        Me.OuterSplit.ResumeLayout(False)
        Me.InnerSplit.Panel1.ResumeLayout(False)
        Me.InnerSplit.Panel2.ResumeLayout(False)
        Me.InnerSplit.ResumeLayout(False)
        Me.BottomPanel.ResumeLayout(False)
        Me.ResourceContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
