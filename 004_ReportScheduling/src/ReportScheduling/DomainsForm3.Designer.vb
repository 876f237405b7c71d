Namespace ReportScheduling
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DomainsForm3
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DomainsForm3))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbrTools = New System.Windows.Forms.ToolStrip
        Me.refreshex = New System.Windows.Forms.ToolStripButton
        Me._tbrTools_Button2 = New System.Windows.Forms.ToolStripSeparator
        Me.preview = New System.Windows.Forms.ToolStripButton
        Me._tbrTools_Button4 = New System.Windows.Forms.ToolStripSeparator
        Me.print = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me._tbrTools_Button6 = New System.Windows.Forms.ToolStripSeparator
        Me.export = New System.Windows.Forms.ToolStripButton
        Me._tbrTools_Button8 = New System.Windows.Forms.ToolStripSeparator
        Me.filter = New System.Windows.Forms.ToolStripButton
        Me._tbrTools_Button10 = New System.Windows.Forms.ToolStripSeparator
        Me.customize = New System.Windows.Forms.ToolStripButton
        Me.ToolbarSeparator11 = New System.Windows.Forms.ToolStripSeparator
        Me.email = New System.Windows.Forms.ToolStripButton
        Me.find = New System.Windows.Forms.ToolStripButton
        Me.txtFind = New System.Windows.Forms.ToolStripTextBox
        Me.lblfind = New System.Windows.Forms.ToolStripLabel
        Me.RightAlignedSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.PannelRes = New System.Windows.Forms.PictureBox
        Me.ReportSplitContainer = New System.Windows.Forms.SplitContainer
        Me.TreeSplitContainer = New System.Windows.Forms.SplitContainer
        Me.tvwEnterprise = New System.Windows.Forms.TreeView
        Me.TreeFooterPanel = New System.Windows.Forms.Panel
        Me.AddDomainButton = New System.Windows.Forms.Button
        Me.FraBack = New System.Windows.Forms.Panel
        Me.FraDescription = New System.Windows.Forms.Panel
        Me.lblDescription = New System.Windows.Forms.Label
        Me.Grd1 = New System.Windows.Forms.DataGridView
        Me.FirstColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SecondColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.fraBanner = New System.Windows.Forms.Panel
        Me.StatusTable = New System.Windows.Forms.TableLayoutPanel
        Me.lblGenerate = New System.Windows.Forms.Label
        Me.lblDcStatus = New System.Windows.Forms.Label
        Me.lblFiltered = New System.Windows.Forms.Label
        Me.tabMode = New System.Windows.Forms.TabControl
        Me.diskshare = New System.Windows.Forms.TabPage
        Me.FilterLabel = New System.Windows.Forms.Label
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.lblBanner = New System.Windows.Forms.Label
        Me.GridContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MnuPopupRefresh = New System.Windows.Forms.ToolStripMenuItem
        Me.MnuPopupSep1 = New System.Windows.Forms.ToolStripSeparator
        Me.MnuPopupPreview = New System.Windows.Forms.ToolStripMenuItem
        Me.MnuPopupSep2 = New System.Windows.Forms.ToolStripSeparator
        Me.MnuPopupCustomize = New System.Windows.Forms.ToolStripMenuItem
        Me.MnuPopupFilter = New System.Windows.Forms.ToolStripMenuItem
        Me.MnuPopupSep3 = New System.Windows.Forms.ToolStripSeparator
        Me.MnuPopupExport = New System.Windows.Forms.ToolStripMenuItem
        Me.MnuPopupSep4 = New System.Windows.Forms.ToolStripSeparator
        Me.MnuPopupPowerExport = New System.Windows.Forms.ToolStripMenuItem
        Me.MnuPopupSep5 = New System.Windows.Forms.ToolStripSeparator
        Me.tbrTools.SuspendLayout()
        CType(Me.PannelRes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportSplitContainer.Panel1.SuspendLayout()
        Me.ReportSplitContainer.Panel2.SuspendLayout()
        Me.ReportSplitContainer.SuspendLayout()
        Me.TreeSplitContainer.Panel1.SuspendLayout()
        Me.TreeSplitContainer.Panel2.SuspendLayout()
        Me.TreeSplitContainer.SuspendLayout()
        Me.TreeFooterPanel.SuspendLayout()
        Me.FraBack.SuspendLayout()
        Me.FraDescription.SuspendLayout()
        CType(Me.Grd1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraBanner.SuspendLayout()
        Me.StatusTable.SuspendLayout()
        Me.tabMode.SuspendLayout()
        Me.GridContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbrTools
        '
        Me.tbrTools.BackColor = System.Drawing.SystemColors.Control
        Me.tbrTools.CanOverflow = False
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.refreshex, Me._tbrTools_Button2, Me.preview, Me._tbrTools_Button4, Me.print, Me.ToolStripSeparator4, Me.ToolStripSeparator3, Me.ToolStripButton2, Me.ToolStripSeparator2, Me.ToolStripButton1, Me._tbrTools_Button6, Me.export, Me._tbrTools_Button8, Me.filter, Me._tbrTools_Button10, Me.customize, Me.ToolbarSeparator11, Me.email, Me.find, Me.txtFind, Me.lblfind, Me.RightAlignedSeparator})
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
        'ToolbarSeparator11
        '
        Me.ToolbarSeparator11.Name = "_tbrTools_Button11"
        Me.ToolbarSeparator11.Size = New System.Drawing.Size(6, 25)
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
        'RightAlignedSeparator
        '
        Me.RightAlignedSeparator.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.RightAlignedSeparator.Name = "ToolStripSeparator1"
        Me.RightAlignedSeparator.Size = New System.Drawing.Size(6, 25)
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
        'ReportSplitContainer
        '
        Me.ReportSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.ReportSplitContainer.IsSplitterFixed = True
        Me.ReportSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ReportSplitContainer.Name = "spltReportContainer"
        Me.ReportSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'ReportSplitContainer.Panel1
        '
        Me.ReportSplitContainer.Panel1.Controls.Add(Me.tbrTools)
        '
        'ReportSplitContainer.Panel2
        '
        Me.ReportSplitContainer.Panel2.Controls.Add(Me.TreeSplitContainer)
        Me.ReportSplitContainer.Size = New System.Drawing.Size(667, 343)
        Me.ReportSplitContainer.SplitterDistance = 25
        Me.ReportSplitContainer.TabIndex = 13
        '
        'TreeSplitContainer
        '
        Me.TreeSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.TreeSplitContainer.IsSplitterFixed = True
        Me.TreeSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.TreeSplitContainer.Name = "SplitContainer2"
        '
        'TreeSplitContainer.Panel1
        '
        Me.TreeSplitContainer.Panel1.Controls.Add(Me.tvwEnterprise)
        Me.TreeSplitContainer.Panel1.Controls.Add(Me.TreeFooterPanel)
        '
        'TreeSplitContainer.Panel2
        '
        Me.TreeSplitContainer.Panel2.Controls.Add(Me.FraBack)
        Me.TreeSplitContainer.Size = New System.Drawing.Size(667, 314)
        Me.TreeSplitContainer.SplitterDistance = 148
        Me.TreeSplitContainer.TabIndex = 0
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
        Me.tvwEnterprise.Size = New System.Drawing.Size(148, 278)
        Me.tvwEnterprise.TabIndex = 16
        '
        'TreeFooterPanel
        '
        Me.TreeFooterPanel.Controls.Add(Me.AddDomainButton)
        Me.TreeFooterPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TreeFooterPanel.Location = New System.Drawing.Point(0, 278)
        Me.TreeFooterPanel.Name = "Panel1"
        Me.TreeFooterPanel.Size = New System.Drawing.Size(148, 36)
        Me.TreeFooterPanel.TabIndex = 15
        '
        'AddDomainButton
        '
        Me.AddDomainButton.Image = CType(resources.GetObject("cmdAddDomain.Image"), System.Drawing.Image)
        Me.AddDomainButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.AddDomainButton.Location = New System.Drawing.Point(67, 13)
        Me.AddDomainButton.Name = "cmdAddDomain"
        Me.AddDomainButton.Size = New System.Drawing.Size(78, 20)
        Me.AddDomainButton.TabIndex = 0
        Me.AddDomainButton.Text = "Add Domains"
        Me.AddDomainButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddDomainButton.UseVisualStyleBackColor = True
        Me.AddDomainButton.Visible = False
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
        Me.FraBack.Size = New System.Drawing.Size(515, 314)
        Me.FraBack.TabIndex = 13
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
        Me.Grd1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FirstColumn, Me.SecondColumn})
        Me.Grd1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grd1.Location = New System.Drawing.Point(0, 45)
        Me.Grd1.Name = "Grd1"
        Me.Grd1.ReadOnly = True
        Me.Grd1.RowHeadersVisible = False
        Me.Grd1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Grd1.Size = New System.Drawing.Size(515, 269)
        Me.Grd1.TabIndex = 19
        '
        'FirstColumn
        '
        Me.FirstColumn.HeaderText = "Column1"
        Me.FirstColumn.Name = "Column1"
        Me.FirstColumn.ReadOnly = True
        Me.FirstColumn.Width = 239
        '
        'SecondColumn
        '
        Me.SecondColumn.HeaderText = "Column2"
        Me.SecondColumn.Name = "Column2"
        Me.SecondColumn.ReadOnly = True
        Me.SecondColumn.Width = 239
        '
        'fraBanner
        '
        Me.fraBanner.BackColor = System.Drawing.SystemColors.Info
        Me.fraBanner.Controls.Add(Me.StatusTable)
        Me.fraBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraBanner.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraBanner.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraBanner.Location = New System.Drawing.Point(0, 25)
        Me.fraBanner.Name = "fraBanner"
        Me.fraBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraBanner.Size = New System.Drawing.Size(515, 20)
        Me.fraBanner.TabIndex = 18
        '
        'StatusTable
        '
        Me.StatusTable.ColumnCount = 3
        Me.StatusTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 63.8961!))
        Me.StatusTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 36.1039!))
        Me.StatusTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 155.0!))
        Me.StatusTable.Controls.Add(Me.lblGenerate, 0, 0)
        Me.StatusTable.Controls.Add(Me.lblDcStatus, 1, 0)
        Me.StatusTable.Controls.Add(Me.lblFiltered, 2, 0)
        Me.StatusTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusTable.Location = New System.Drawing.Point(0, 0)
        Me.StatusTable.Name = "pnlStatus"
        Me.StatusTable.RowCount = 1
        Me.StatusTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.StatusTable.Size = New System.Drawing.Size(515, 20)
        Me.StatusTable.TabIndex = 10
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
        Me.lblGenerate.Size = New System.Drawing.Size(224, 20)
        Me.lblGenerate.TabIndex = 4
        Me.lblGenerate.Text = "Generated on :"
        Me.lblGenerate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDcStatus
        '
        Me.lblDcStatus.AutoSize = True
        Me.lblDcStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDcStatus.Location = New System.Drawing.Point(233, 0)
        Me.lblDcStatus.Name = "lblDcStatus"
        Me.lblDcStatus.Size = New System.Drawing.Size(123, 20)
        Me.lblDcStatus.TabIndex = 5
        Me.lblDcStatus.Text = "Status:"
        Me.lblDcStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFiltered
        '
        Me.lblFiltered.AutoSize = True
        Me.lblFiltered.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFiltered.Location = New System.Drawing.Point(362, 0)
        Me.lblFiltered.Name = "lblFiltered"
        Me.lblFiltered.Size = New System.Drawing.Size(150, 20)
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
        Me.tabMode.Size = New System.Drawing.Size(515, 25)
        Me.tabMode.TabIndex = 14
        '
        'diskshare
        '
        Me.diskshare.Location = New System.Drawing.Point(4, 23)
        Me.diskshare.Name = "diskshare"
        Me.diskshare.Size = New System.Drawing.Size(507, 0)
        Me.diskshare.TabIndex = 2
        Me.diskshare.Tag = "diskshare"
        Me.diskshare.Text = " Shares"
        Me.diskshare.UseVisualStyleBackColor = True
        '
        'FilterLabel
        '
        Me.FilterLabel.AutoSize = True
        Me.FilterLabel.Location = New System.Drawing.Point(497, 3)
        Me.FilterLabel.Name = "lblFilter"
        Me.FilterLabel.Size = New System.Drawing.Size(48, 14)
        Me.FilterLabel.TabIndex = 6
        Me.FilterLabel.Text = "Filtered :"
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(230, 3)
        Me.StatusLabel.Name = "lblStatus"
        Me.StatusLabel.Size = New System.Drawing.Size(41, 14)
        Me.StatusLabel.TabIndex = 5
        Me.StatusLabel.Text = "Status:"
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
        'GridContextMenu
        '
        Me.GridContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuPopupRefresh, Me.MnuPopupSep1, Me.MnuPopupPreview, Me.MnuPopupSep2, Me.MnuPopupCustomize, Me.MnuPopupFilter, Me.MnuPopupSep3, Me.MnuPopupExport, Me.MnuPopupSep4, Me.MnuPopupPowerExport, Me.MnuPopupSep5})
        Me.GridContextMenu.Name = "mnuContectMenu"
        Me.GridContextMenu.Size = New System.Drawing.Size(165, 166)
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
        'DomainsForm3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(667, 343)
        Me.Controls.Add(Me.ReportSplitContainer)
        Me.Controls.Add(Me.PannelRes)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "frmDomains_org"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultBounds
        Me.Tag = "Domains"
        Me.Text = "Domains"
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        CType(Me.PannelRes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportSplitContainer.Panel1.ResumeLayout(False)
        Me.ReportSplitContainer.Panel1.PerformLayout()
        Me.ReportSplitContainer.Panel2.ResumeLayout(False)
        Me.ReportSplitContainer.ResumeLayout(False)
        Me.TreeSplitContainer.Panel1.ResumeLayout(False)
        Me.TreeSplitContainer.Panel2.ResumeLayout(False)
        Me.TreeSplitContainer.ResumeLayout(False)
        Me.TreeFooterPanel.ResumeLayout(False)
        Me.FraBack.ResumeLayout(False)
        Me.FraDescription.ResumeLayout(False)
        CType(Me.Grd1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraBanner.ResumeLayout(False)
        Me.StatusTable.ResumeLayout(False)
        Me.StatusTable.PerformLayout()
        Me.tabMode.ResumeLayout(False)
        Me.GridContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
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
    Friend WithEvents ToolbarSeparator11 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents email As System.Windows.Forms.ToolStripButton
    Friend WithEvents RightAlignedSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents txtFind As System.Windows.Forms.ToolStripTextBox
    Public WithEvents find As System.Windows.Forms.ToolStripButton
    Public WithEvents lblfind As System.Windows.Forms.ToolStripLabel
    Public WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ReportSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents TreeSplitContainer As System.Windows.Forms.SplitContainer
    Public WithEvents FraBack As System.Windows.Forms.Panel
    Public WithEvents FraDescription As System.Windows.Forms.Panel
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents tabMode As System.Windows.Forms.TabControl
    Public WithEvents diskshare As System.Windows.Forms.TabPage
    Friend WithEvents FilterLabel As System.Windows.Forms.Label
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Public WithEvents Grd1 As System.Windows.Forms.DataGridView
    Friend WithEvents FirstColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SecondColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents fraBanner As System.Windows.Forms.Panel
    Public WithEvents lblGenerate As System.Windows.Forms.Label
    Friend WithEvents StatusTable As System.Windows.Forms.TableLayoutPanel
    Public WithEvents lblFiltered As System.Windows.Forms.Label
    Public WithEvents lblDcStatus As System.Windows.Forms.Label
    Friend WithEvents GridContextMenu As System.Windows.Forms.ContextMenuStrip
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
    Friend WithEvents TreeFooterPanel As System.Windows.Forms.Panel
    Public WithEvents tvwEnterprise As System.Windows.Forms.TreeView
    Friend WithEvents AddDomainButton As System.Windows.Forms.Button

End Class
End Namespace
