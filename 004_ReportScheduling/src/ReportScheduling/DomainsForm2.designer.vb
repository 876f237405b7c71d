Namespace ReportScheduling
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DomainsForm2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
            If Disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If

            End If
            MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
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
    Public WithEvents tbrTools As System.Windows.Forms.ToolStrip
    Public WithEvents PannelRes As System.Windows.Forms.PictureBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DomainsForm2))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbrTools = New System.Windows.Forms.ToolStrip()
        Me.refreshex = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button2 = New System.Windows.Forms.ToolStripSeparator()
        Me.preview = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button4 = New System.Windows.Forms.ToolStripSeparator()
        Me.print = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button6 = New System.Windows.Forms.ToolStripSeparator()
        Me.export = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button8 = New System.Windows.Forms.ToolStripSeparator()
        Me.filter = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button10 = New System.Windows.Forms.ToolStripSeparator()
        Me.customize = New System.Windows.Forms.ToolStripButton()
        Me.ToolBarSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.email = New System.Windows.Forms.ToolStripButton()
        Me.find = New System.Windows.Forms.ToolStripButton()
        Me.txtFind = New System.Windows.Forms.ToolStripTextBox()
        Me.lblfind = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.PannelRes = New System.Windows.Forms.PictureBox()
        Me.PnlStrip = New System.Windows.Forms.Panel()
        Me.CmdAddDomain = New System.Windows.Forms.Button()
        Me.LblFilter = New System.Windows.Forms.Label()
        Me.LblStatus = New System.Windows.Forms.Label()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.MnuContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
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
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.FraBack = New System.Windows.Forms.Panel()
        Me.FraDescription = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.Grd1 = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fraBanner = New System.Windows.Forms.Panel()
        Me.PnlStatus = New System.Windows.Forms.TableLayoutPanel()
        Me.lblGenerate = New System.Windows.Forms.Label()
        Me.lblDcStatus = New System.Windows.Forms.Label()
        Me.lblFiltered = New System.Windows.Forms.Label()
        Me.tabMode = New System.Windows.Forms.TabControl()
        Me.diskshare = New System.Windows.Forms.TabPage()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.tvwEnterprise = New System.Windows.Forms.TreeView()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.tbrTools.SuspendLayout()
        CType(Me.PannelRes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlStrip.SuspendLayout()
        Me.MnuContextMenu.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.FraBack.SuspendLayout()
        Me.FraDescription.SuspendLayout()
        CType(Me.Grd1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraBanner.SuspendLayout()
        Me.PnlStatus.SuspendLayout()
        Me.tabMode.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbrTools
        '
        Me.tbrTools.BackColor = System.Drawing.SystemColors.Control
        Me.tbrTools.CanOverflow = False
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.refreshex, Me._tbrTools_Button2, Me.preview, Me._tbrTools_Button4, Me.print, Me.ToolStripSeparator4, Me.ToolStripSeparator3, Me.ToolStripButton2, Me.ToolStripSeparator2, Me.ToolStripButton1, Me._tbrTools_Button6, Me.export, Me._tbrTools_Button8, Me.filter, Me._tbrTools_Button10, Me.customize, Me.ToolBarSeparator11, Me.email, Me.find, Me.txtFind, Me.lblfind, Me.ToolStripSeparator1})
        Me.tbrTools.Location = New System.Drawing.Point(0, 0)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.Size = New System.Drawing.Size(667, 25)
        Me.tbrTools.TabIndex = 7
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
        Me.preview.Size = New System.Drawing.Size(75, 22)
        Me.preview.Tag = "preview"
        Me.preview.Text = "Print/Preview"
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
        Me.print.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.print.ToolTipText = "Print"
        Me.print.Visible = False
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator4.Visible = False
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator3.Visible = False
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.ForeColor = System.Drawing.Color.Red
        Me.ToolStripButton2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(75, 22)
        Me.ToolStripButton2.Tag = "preview"
        Me.ToolStripButton2.Text = "Print/Preview"
        Me.ToolStripButton2.ToolTipText = "Preview"
        Me.ToolStripButton2.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator2.Visible = False
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.ForeColor = System.Drawing.Color.Red
        Me.ToolStripButton1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(49, 22)
        Me.ToolStripButton1.Tag = "refresh"
        Me.ToolStripButton1.Text = "Refresh"
        Me.ToolStripButton1.ToolTipText = "Refresh"
        Me.ToolStripButton1.Visible = False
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
        'ToolBarSeparator11
        '
        Me.ToolBarSeparator11.Name = "_tbrTools_Button11"
        Me.ToolBarSeparator11.Size = New System.Drawing.Size(6, 25)
        '
        'email
        '
        Me.email.ForeColor = System.Drawing.Color.Red
        Me.email.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.email.Name = "email"
        Me.email.Size = New System.Drawing.Size(39, 22)
        Me.email.Tag = "email"
        Me.email.Text = "E-mail"
        Me.email.ToolTipText = "E-Mail"
        '
        'find
        '
        Me.find.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.find.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.find.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.find.ImageTransparentColor = System.Drawing.Color.Magenta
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
        'lblfind
        '
        Me.lblfind.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.lblfind.Name = "lblfind"
        Me.lblfind.Size = New System.Drawing.Size(27, 22)
        Me.lblfind.Text = "Find"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'PannelRes
        '
        Me.PannelRes.BackColor = System.Drawing.SystemColors.Control
        Me.PannelRes.Cursor = System.Windows.Forms.Cursors.SizeWE
        Me.PannelRes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PannelRes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PannelRes.Location = New System.Drawing.Point(178, -2)
        Me.PannelRes.Name = "PannelRes"
        Me.PannelRes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PannelRes.Size = New System.Drawing.Size(1, 345)
        Me.PannelRes.TabIndex = 4
        Me.PannelRes.TabStop = False
        '
        'PnlStrip
        '
        Me.PnlStrip.Controls.Add(Me.CmdAddDomain)
        Me.PnlStrip.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnlStrip.Location = New System.Drawing.Point(0, 288)
        Me.PnlStrip.Name = "pnlStrip"
        Me.PnlStrip.Size = New System.Drawing.Size(172, 27)
        Me.PnlStrip.TabIndex = 15
        '
        'CmdAddDomain
        '
        Me.CmdAddDomain.Image = CType(resources.GetObject("cmdAddDomain.Image"), System.Drawing.Image)
        Me.CmdAddDomain.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CmdAddDomain.Location = New System.Drawing.Point(73, 3)
        Me.CmdAddDomain.Name = "cmdAddDomain"
        Me.CmdAddDomain.Size = New System.Drawing.Size(98, 23)
        Me.CmdAddDomain.TabIndex = 0
        Me.CmdAddDomain.Text = "Add Domains"
        Me.CmdAddDomain.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CmdAddDomain.UseVisualStyleBackColor = True
        '
        'LblFilter
        '
        Me.LblFilter.AutoSize = True
        Me.LblFilter.Location = New System.Drawing.Point(497, 3)
        Me.LblFilter.Name = "lblFilter"
        Me.LblFilter.Size = New System.Drawing.Size(48, 14)
        Me.LblFilter.TabIndex = 6
        Me.LblFilter.Text = "Filtered :"
        '
        'LblStatus
        '
        Me.LblStatus.AutoSize = True
        Me.LblStatus.Location = New System.Drawing.Point(230, 3)
        Me.LblStatus.Name = "lblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(41, 14)
        Me.LblStatus.TabIndex = 5
        Me.LblStatus.Text = "Status:"
        '
        'lblBanner
        '
        Me.lblBanner.AutoSize = True
        Me.lblBanner.BackColor = System.Drawing.Color.Transparent
        Me.lblBanner.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblBanner.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBanner.Location = New System.Drawing.Point(4, 2)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBanner.Size = New System.Drawing.Size(42, 14)
        Me.lblBanner.TabIndex = 4
        Me.lblBanner.Text = "Testing"
        '
        'MnuContextMenu
        '
        Me.MnuContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuPopupRefresh, Me.MnuPopupSep1, Me.MnuPopupPreview, Me.MnuPopupSep2, Me.MnuPopupCustomize, Me.MnuPopupFilter, Me.MnuPopupSep3, Me.MnuPopupExport, Me.MnuPopupSep4, Me.MnuPopupPowerExport, Me.MnuPopupSep5})
        Me.MnuContextMenu.Name = "mnuContectMenu"
        Me.MnuContextMenu.Size = New System.Drawing.Size(165, 166)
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
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.FraBack)
        Me.Panel2.Controls.Add(Me.Panel5)
        Me.Panel2.Controls.Add(Me.Panel4)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Controls.Add(Me.tbrTools)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(667, 343)
        Me.Panel2.TabIndex = 14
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
        Me.FraBack.Location = New System.Drawing.Point(175, 28)
        Me.FraBack.Name = "FraBack"
        Me.FraBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraBack.Size = New System.Drawing.Size(492, 315)
        Me.FraBack.TabIndex = 14
        '
        'FraDescription
        '
        Me.FraDescription.BackColor = System.Drawing.SystemColors.Control
        Me.FraDescription.Controls.Add(Me.lblDescription)
        Me.FraDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.FraDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraDescription.Location = New System.Drawing.Point(98, 98)
        Me.FraDescription.Name = "FraDescription"
        Me.FraDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraDescription.Size = New System.Drawing.Size(316, 41)
        Me.FraDescription.TabIndex = 5
        Me.FraDescription.Visible = False
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(6, 14)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(359, 19)
        Me.lblDescription.TabIndex = 6
        Me.lblDescription.Text = "[No data found]"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Grd1
        '
        Me.Grd1.AllowUserToAddRows = False
        Me.Grd1.AllowUserToResizeRows = False
        Me.Grd1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grd1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
        Me.Grd1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grd1.Location = New System.Drawing.Point(0, 45)
        Me.Grd1.Name = "Grd1"
        Me.Grd1.ReadOnly = True
        Me.Grd1.RowHeadersVisible = False
        Me.Grd1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Grd1.Size = New System.Drawing.Size(492, 270)
        Me.Grd1.TabIndex = 19
        '
        'Column1
        '
        Me.Column1.HeaderText = "Column1"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Width = 239
        '
        'Column2
        '
        Me.Column2.HeaderText = "Column2"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Width = 239
        '
        'fraBanner
        '
        Me.fraBanner.BackColor = System.Drawing.SystemColors.Info
        Me.fraBanner.Controls.Add(Me.PnlStatus)
        Me.fraBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraBanner.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraBanner.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraBanner.Location = New System.Drawing.Point(0, 25)
        Me.fraBanner.Name = "fraBanner"
        Me.fraBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraBanner.Size = New System.Drawing.Size(492, 20)
        Me.fraBanner.TabIndex = 18
        '
        'PnlStatus
        '
        Me.PnlStatus.ColumnCount = 3
        Me.PnlStatus.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 63.8961!))
        Me.PnlStatus.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 36.1039!))
        Me.PnlStatus.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 161.0!))
        Me.PnlStatus.Controls.Add(Me.lblGenerate, 0, 0)
        Me.PnlStatus.Controls.Add(Me.lblDcStatus, 1, 0)
        Me.PnlStatus.Controls.Add(Me.lblFiltered, 2, 0)
        Me.PnlStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlStatus.Location = New System.Drawing.Point(0, 0)
        Me.PnlStatus.Name = "pnlStatus"
        Me.PnlStatus.RowCount = 1
        Me.PnlStatus.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.PnlStatus.Size = New System.Drawing.Size(492, 20)
        Me.PnlStatus.TabIndex = 10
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
        Me.lblGenerate.Size = New System.Drawing.Size(205, 20)
        Me.lblGenerate.TabIndex = 4
        Me.lblGenerate.Text = "Generated on :"
        Me.lblGenerate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDcStatus
        '
        Me.lblDcStatus.AutoSize = True
        Me.lblDcStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDcStatus.Location = New System.Drawing.Point(214, 0)
        Me.lblDcStatus.Name = "lblDcStatus"
        Me.lblDcStatus.Size = New System.Drawing.Size(113, 20)
        Me.lblDcStatus.TabIndex = 5
        Me.lblDcStatus.Text = "Status:"
        Me.lblDcStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFiltered
        '
        Me.lblFiltered.AutoSize = True
        Me.lblFiltered.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFiltered.Location = New System.Drawing.Point(333, 0)
        Me.lblFiltered.Name = "lblFiltered"
        Me.lblFiltered.Size = New System.Drawing.Size(156, 20)
        Me.lblFiltered.TabIndex = 6
        Me.lblFiltered.Text = "Filtered :"
        Me.lblFiltered.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tabMode
        '
        Me.tabMode.Controls.Add(Me.diskshare)
        Me.tabMode.Dock = System.Windows.Forms.DockStyle.Top
        Me.tabMode.Location = New System.Drawing.Point(0, 0)
        Me.tabMode.Name = "tabMode"
        Me.tabMode.SelectedIndex = 0
        Me.tabMode.Size = New System.Drawing.Size(492, 25)
        Me.tabMode.TabIndex = 14
        '
        'diskshare
        '
        Me.diskshare.Location = New System.Drawing.Point(4, 23)
        Me.diskshare.Name = "diskshare"
        Me.diskshare.Size = New System.Drawing.Size(484, 0)
        Me.diskshare.TabIndex = 2
        Me.diskshare.Tag = "diskshare"
        Me.diskshare.Text = " Shares"
        Me.diskshare.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel5.Location = New System.Drawing.Point(172, 28)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(3, 315)
        Me.Panel5.TabIndex = 10
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.tvwEnterprise)
        Me.Panel4.Controls.Add(Me.PnlStrip)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel4.Location = New System.Drawing.Point(0, 28)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(172, 315)
        Me.Panel4.TabIndex = 9
        '
        'tvwEnterprise
        '
        Me.tvwEnterprise.CausesValidation = False
        Me.tvwEnterprise.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwEnterprise.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwEnterprise.HideSelection = False
        Me.tvwEnterprise.Indent = 20
        Me.tvwEnterprise.ItemHeight = 20
        Me.tvwEnterprise.Location = New System.Drawing.Point(0, 0)
        Me.tvwEnterprise.Name = "tvwEnterprise"
        Me.tvwEnterprise.Size = New System.Drawing.Size(172, 288)
        Me.tvwEnterprise.TabIndex = 17
        '
        'Panel3
        '
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 25)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(667, 3)
        Me.Panel3.TabIndex = 8
        '
        'DomainsForm2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(667, 343)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.PannelRes)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "frmDomains"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultBounds
        Me.Tag = "Domains"
        Me.Text = "Domains"
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        CType(Me.PannelRes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlStrip.ResumeLayout(False)
        Me.MnuContextMenu.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.FraBack.ResumeLayout(False)
        Me.FraDescription.ResumeLayout(False)
        CType(Me.Grd1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraBanner.ResumeLayout(False)
        Me.PnlStatus.ResumeLayout(False)
        Me.PnlStatus.PerformLayout()
        Me.tabMode.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolBarSeparator11 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents email As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents txtFind As System.Windows.Forms.ToolStripTextBox
    Public WithEvents find As System.Windows.Forms.ToolStripButton
    Public WithEvents lblfind As System.Windows.Forms.ToolStripLabel
    Public WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents LblFilter As System.Windows.Forms.Label
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Friend WithEvents MnuContextMenu As System.Windows.Forms.ContextMenuStrip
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
    Friend WithEvents CmdAddDomain As System.Windows.Forms.Button
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents PnlStrip As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Public WithEvents FraBack As System.Windows.Forms.Panel
    Public WithEvents FraDescription As System.Windows.Forms.Panel
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents Grd1 As System.Windows.Forms.DataGridView
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents fraBanner As System.Windows.Forms.Panel
    Friend WithEvents PnlStatus As System.Windows.Forms.TableLayoutPanel
    Public WithEvents lblGenerate As System.Windows.Forms.Label
    Public WithEvents lblDcStatus As System.Windows.Forms.Label
    Public WithEvents lblFiltered As System.Windows.Forms.Label
    Public WithEvents tabMode As System.Windows.Forms.TabControl
    Public WithEvents diskshare As System.Windows.Forms.TabPage
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Public WithEvents tvwEnterprise As System.Windows.Forms.TreeView
End Class
End Namespace
