Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCAPHistory
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tbrTools = New System.Windows.Forms.ToolStrip()
        Me.refreshex = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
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
        Me.exportplus = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button14 = New System.Windows.Forms.ToolStripSeparator()
        Me.printplus = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button16 = New System.Windows.Forms.ToolStripSeparator()
        Me.favorites = New System.Windows.Forms.ToolStripDropDownButton()
        Me.applyprofile = New System.Windows.Forms.ToolStripMenuItem()
        Me.clearprofile = New System.Windows.Forms.ToolStripMenuItem()
        Me.email = New System.Windows.Forms.ToolStripButton()
        Me.find = New System.Windows.Forms.ToolStripButton()
        Me.txtFind = New System.Windows.Forms.ToolStripTextBox()
        Me.lblFind = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.txtStatusTitle = New System.Windows.Forms.TextBox()
        Me.FraBack = New System.Windows.Forms.Panel()
        Me.dgvReportViewer = New System.Windows.Forms.DataGridView()
        Me.fraStatus = New System.Windows.Forms.Panel()
        Me.txtCurrentlyProcessedFolderName = New System.Windows.Forms.TextBox()
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblGenerated = New System.Windows.Forms.Label()
        Me.FraDescription = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.fraReportDetails = New System.Windows.Forms.GroupBox()
        Me.btnShowHistory = New System.Windows.Forms.Button()
        Me.lblView = New System.Windows.Forms.Label()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.dtpToDate = New System.Windows.Forms.DateTimePicker()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.dtpFromDate = New System.Windows.Forms.DateTimePicker()
        Me.cmbSelect = New System.Windows.Forms.ComboBox()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tbrTools.SuspendLayout()
        Me.FraBack.SuspendLayout()
        CType(Me.dgvReportViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraStatus.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.FraDescription.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.fraReportDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbrTools
        '
        Me.tbrTools.BackColor = System.Drawing.SystemColors.Control
        Me.tbrTools.CanOverflow = False
        Me.tbrTools.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.refreshex, Me.ToolStripSeparator2, Me.preview, Me._tbrTools_Button4, Me.print, Me._tbrTools_Button6, Me.export, Me._tbrTools_Button8, Me.filter, Me._tbrTools_Button10, Me.customize, Me._tbrTools_Button12, Me.exportplus, Me._tbrTools_Button14, Me.printplus, Me._tbrTools_Button16, Me.favorites, Me.email, Me.find, Me.txtFind, Me.lblFind, Me.ToolStripSeparator1})
        Me.tbrTools.Location = New System.Drawing.Point(0, 0)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.Size = New System.Drawing.Size(795, 25)
        Me.tbrTools.TabIndex = 10
        '
        'refreshex
        '
        Me.refreshex.ForeColor = System.Drawing.Color.Red
        Me.refreshex.Name = "refreshex"
        Me.refreshex.Size = New System.Drawing.Size(50, 22)
        Me.refreshex.Tag = "refresh"
        Me.refreshex.Text = "Refresh"
        Me.refreshex.ToolTipText = "Refresh"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'preview
        '
        Me.preview.ForeColor = System.Drawing.Color.Red
        Me.preview.Name = "preview"
        Me.preview.Size = New System.Drawing.Size(88, 22)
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
        Me.export.Name = "export"
        Me.export.Size = New System.Drawing.Size(44, 22)
        Me.export.Tag = "export"
        Me.export.Text = "Export"
        Me.export.ToolTipText = "Export"
        '
        '_tbrTools_Button8
        '
        Me._tbrTools_Button8.Name = "_tbrTools_Button8"
        Me._tbrTools_Button8.Size = New System.Drawing.Size(6, 25)
        Me._tbrTools_Button8.Visible = False
        '
        'filter
        '
        Me.filter.ForeColor = System.Drawing.Color.Red
        Me.filter.Name = "filter"
        Me.filter.Size = New System.Drawing.Size(37, 22)
        Me.filter.Tag = "filter"
        Me.filter.Text = "Filter"
        Me.filter.ToolTipText = "Filter"
        Me.filter.Visible = False
        '
        '_tbrTools_Button10
        '
        Me._tbrTools_Button10.Name = "_tbrTools_Button10"
        Me._tbrTools_Button10.Size = New System.Drawing.Size(6, 25)
        Me._tbrTools_Button10.Visible = False
        '
        'customize
        '
        Me.customize.ForeColor = System.Drawing.Color.Red
        Me.customize.Name = "customize"
        Me.customize.Size = New System.Drawing.Size(67, 22)
        Me.customize.Tag = "customize"
        Me.customize.Text = "Customize"
        Me.customize.ToolTipText = "Customize"
        Me.customize.Visible = False
        '
        '_tbrTools_Button12
        '
        Me._tbrTools_Button12.Name = "_tbrTools_Button12"
        Me._tbrTools_Button12.Size = New System.Drawing.Size(6, 25)
        Me._tbrTools_Button12.Visible = False
        '
        'exportplus
        '
        Me.exportplus.ForeColor = System.Drawing.Color.Red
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
        'favorites
        '
        Me.favorites.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.applyprofile, Me.clearprofile})
        Me.favorites.ForeColor = System.Drawing.Color.Red
        Me.favorites.Name = "favorites"
        Me.favorites.Size = New System.Drawing.Size(87, 22)
        Me.favorites.Tag = "favorites"
        Me.favorites.Text = "Scan Profiles"
        Me.favorites.ToolTipText = "Scan Profiles"
        Me.favorites.Visible = False
        '
        'applyprofile
        '
        Me.applyprofile.Name = "applyprofile"
        Me.applyprofile.Size = New System.Drawing.Size(151, 22)
        Me.applyprofile.Text = "Apply Profile..."
        '
        'clearprofile
        '
        Me.clearprofile.Name = "clearprofile"
        Me.clearprofile.Size = New System.Drawing.Size(151, 22)
        Me.clearprofile.Text = "Clear Profile"
        '
        'email
        '
        Me.email.ForeColor = System.Drawing.Color.Red
        Me.email.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.email.ImageTransparentColor = System.Drawing.Color.White
        Me.email.Name = "email"
        Me.email.Size = New System.Drawing.Size(45, 22)
        Me.email.Tag = "email"
        Me.email.Text = "E-mail"
        Me.email.Visible = False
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
        Me.lblFind.Size = New System.Drawing.Size(30, 22)
        Me.lblFind.Text = "Find"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'txtStatusTitle
        '
        Me.txtStatusTitle.BackColor = System.Drawing.SystemColors.Control
        Me.txtStatusTitle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtStatusTitle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStatusTitle.Location = New System.Drawing.Point(0, 0)
        Me.txtStatusTitle.Multiline = True
        Me.txtStatusTitle.Name = "txtStatusTitle"
        Me.txtStatusTitle.ReadOnly = True
        Me.txtStatusTitle.Size = New System.Drawing.Size(408, 55)
        Me.txtStatusTitle.TabIndex = 90
        Me.txtStatusTitle.Text = "Click Finish to generate the selected report."
        Me.txtStatusTitle.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'FraBack
        '
        Me.FraBack.Controls.Add(Me.dgvReportViewer)
        Me.FraBack.Controls.Add(Me.fraStatus)
        Me.FraBack.Controls.Add(Me.TableLayoutPanel1)
        Me.FraBack.Controls.Add(Me.FraDescription)
        Me.FraBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FraBack.Location = New System.Drawing.Point(0, 0)
        Me.FraBack.Name = "FraBack"
        Me.FraBack.Size = New System.Drawing.Size(795, 418)
        Me.FraBack.TabIndex = 11
        '
        'dgvReportViewer
        '
        Me.dgvReportViewer.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvReportViewer.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvReportViewer.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvReportViewer.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvReportViewer.DefaultCellStyle = DataGridViewCellStyle3
        Me.dgvReportViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvReportViewer.Location = New System.Drawing.Point(0, 22)
        Me.dgvReportViewer.Name = "dgvReportViewer"
        Me.dgvReportViewer.ReadOnly = True
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvReportViewer.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgvReportViewer.RowHeadersWidth = 10
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvReportViewer.RowsDefaultCellStyle = DataGridViewCellStyle5
        Me.dgvReportViewer.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvReportViewer.Size = New System.Drawing.Size(795, 396)
        Me.dgvReportViewer.TabIndex = 96
        '
        'fraStatus
        '
        Me.fraStatus.Controls.Add(Me.txtCurrentlyProcessedFolderName)
        Me.fraStatus.Controls.Add(Me.txtStatusTitle)
        Me.fraStatus.Controls.Add(Me.txtStatus)
        Me.fraStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraStatus.Location = New System.Drawing.Point(0, 22)
        Me.fraStatus.Name = "fraStatus"
        Me.fraStatus.Size = New System.Drawing.Size(795, 396)
        Me.fraStatus.TabIndex = 94
        '
        'txtCurrentlyProcessedFolderName
        '
        Me.txtCurrentlyProcessedFolderName.AcceptsReturn = True
        Me.txtCurrentlyProcessedFolderName.BackColor = System.Drawing.SystemColors.Control
        Me.txtCurrentlyProcessedFolderName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtCurrentlyProcessedFolderName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCurrentlyProcessedFolderName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCurrentlyProcessedFolderName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCurrentlyProcessedFolderName.Location = New System.Drawing.Point(77, 153)
        Me.txtCurrentlyProcessedFolderName.MaxLength = 0
        Me.txtCurrentlyProcessedFolderName.Multiline = True
        Me.txtCurrentlyProcessedFolderName.Name = "txtCurrentlyProcessedFolderName"
        Me.txtCurrentlyProcessedFolderName.ReadOnly = True
        Me.txtCurrentlyProcessedFolderName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCurrentlyProcessedFolderName.Size = New System.Drawing.Size(396, 44)
        Me.txtCurrentlyProcessedFolderName.TabIndex = 92
        Me.txtCurrentlyProcessedFolderName.Text = "Text1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text4" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'txtStatus
        '
        Me.txtStatus.AcceptsReturn = True
        Me.txtStatus.BackColor = System.Drawing.SystemColors.Control
        Me.txtStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtStatus.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStatus.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtStatus.Location = New System.Drawing.Point(77, 116)
        Me.txtStatus.MaxLength = 0
        Me.txtStatus.Multiline = True
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ReadOnly = True
        Me.txtStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtStatus.Size = New System.Drawing.Size(396, 31)
        Me.txtStatus.TabIndex = 91
        Me.txtStatus.Text = "Text1"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.BackColor = System.Drawing.SystemColors.Info
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lblStatus, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblGenerated, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(795, 22)
        Me.TableLayoutPanel1.TabIndex = 93
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStatus.Location = New System.Drawing.Point(400, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(392, 22)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "Status:"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGenerated
        '
        Me.lblGenerated.AutoSize = True
        Me.lblGenerated.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblGenerated.Location = New System.Drawing.Point(3, 0)
        Me.lblGenerated.Name = "lblGenerated"
        Me.lblGenerated.Size = New System.Drawing.Size(391, 22)
        Me.lblGenerated.TabIndex = 0
        Me.lblGenerated.Text = "Generated on:"
        Me.lblGenerated.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FraDescription
        '
        Me.FraDescription.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FraDescription.Controls.Add(Me.lblDescription)
        Me.FraDescription.Location = New System.Drawing.Point(64, 88)
        Me.FraDescription.Name = "FraDescription"
        Me.FraDescription.Size = New System.Drawing.Size(667, 366)
        Me.FraDescription.TabIndex = 5
        Me.FraDescription.Visible = False
        '
        'lblDescription
        '
        Me.lblDescription.AllowDrop = True
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.Location = New System.Drawing.Point(141, 73)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(359, 21)
        Me.lblDescription.TabIndex = 6
        Me.lblDescription.Text = "[No data found]"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.fraReportDetails)
        Me.SplitContainer1.Panel1.Controls.Add(Me.tbrTools)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.FraBack)
        Me.SplitContainer1.Size = New System.Drawing.Size(795, 492)
        Me.SplitContainer1.SplitterDistance = 70
        Me.SplitContainer1.TabIndex = 15
        '
        'fraReportDetails
        '
        Me.fraReportDetails.Controls.Add(Me.btnShowHistory)
        Me.fraReportDetails.Controls.Add(Me.lblView)
        Me.fraReportDetails.Controls.Add(Me.lblTo)
        Me.fraReportDetails.Controls.Add(Me.dtpToDate)
        Me.fraReportDetails.Controls.Add(Me.lblFrom)
        Me.fraReportDetails.Controls.Add(Me.dtpFromDate)
        Me.fraReportDetails.Controls.Add(Me.cmbSelect)
        Me.fraReportDetails.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraReportDetails.Location = New System.Drawing.Point(0, 25)
        Me.fraReportDetails.Name = "fraReportDetails"
        Me.fraReportDetails.Size = New System.Drawing.Size(795, 39)
        Me.fraReportDetails.TabIndex = 15
        Me.fraReportDetails.TabStop = False
        '
        'btnShowHistory
        '
        Me.btnShowHistory.Location = New System.Drawing.Point(471, 11)
        Me.btnShowHistory.Name = "btnShowHistory"
        Me.btnShowHistory.Size = New System.Drawing.Size(97, 23)
        Me.btnShowHistory.TabIndex = 13
        Me.btnShowHistory.Text = "Show History"
        Me.btnShowHistory.UseVisualStyleBackColor = True
        '
        'lblView
        '
        Me.lblView.AutoSize = True
        Me.lblView.Location = New System.Drawing.Point(292, 16)
        Me.lblView.Name = "lblView"
        Me.lblView.Size = New System.Drawing.Size(33, 13)
        Me.lblView.TabIndex = 12
        Me.lblView.Text = "View:"
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.Location = New System.Drawing.Point(147, 16)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(23, 13)
        Me.lblTo.TabIndex = 11
        Me.lblTo.Text = "To:"
        '
        'dtpToDate
        '
        Me.dtpToDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpToDate.Location = New System.Drawing.Point(175, 13)
        Me.dtpToDate.Name = "dtpToDate"
        Me.dtpToDate.Size = New System.Drawing.Size(102, 20)
        Me.dtpToDate.TabIndex = 10
        Me.dtpToDate.Value = New Date(2013, 1, 2, 0, 0, 0, 0)
        '
        'lblFrom
        '
        Me.lblFrom.AutoSize = True
        Me.lblFrom.Location = New System.Drawing.Point(10, 15)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(33, 13)
        Me.lblFrom.TabIndex = 9
        Me.lblFrom.Text = "From:"
        '
        'dtpFromDate
        '
        Me.dtpFromDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFromDate.Location = New System.Drawing.Point(47, 13)
        Me.dtpFromDate.Name = "dtpFromDate"
        Me.dtpFromDate.Size = New System.Drawing.Size(96, 20)
        Me.dtpFromDate.TabIndex = 8
        Me.dtpFromDate.Value = New Date(2013, 1, 2, 0, 0, 0, 0)
        '
        'cmbSelect
        '
        Me.cmbSelect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSelect.FormattingEnabled = True
        Me.cmbSelect.Items.AddRange(New Object() {"Show All", "Apply CAP", "Revoke CAP"})
        Me.cmbSelect.Location = New System.Drawing.Point(329, 12)
        Me.cmbSelect.Name = "cmbSelect"
        Me.cmbSelect.Size = New System.Drawing.Size(120, 21)
        Me.cmbSelect.TabIndex = 7
        '
        'Column1
        '
        Me.Column1.HeaderText = "Column1"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        '
        'Column2
        '
        Me.Column2.HeaderText = "Column2"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        '
        'frmCAPHistory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(795, 492)
        Me.Controls.Add(Me.SplitContainer1)
        Me.KeyPreview = True
        Me.Name = "frmCAPHistory"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Change History"
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.FraBack.ResumeLayout(False)
        CType(Me.dgvReportViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraStatus.ResumeLayout(False)
        Me.fraStatus.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.FraDescription.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.fraReportDetails.ResumeLayout(False)
        Me.fraReportDetails.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents tbrTools As System.Windows.Forms.ToolStrip
    Public WithEvents refreshex As System.Windows.Forms.ToolStripButton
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
    Public WithEvents email As System.Windows.Forms.ToolStripButton
    Public WithEvents find As System.Windows.Forms.ToolStripButton
    Public WithEvents txtFind As System.Windows.Forms.ToolStripTextBox
    Public WithEvents lblFind As System.Windows.Forms.ToolStripLabel
    Public WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents txtStatusTitle As System.Windows.Forms.TextBox
    Public WithEvents FraBack As System.Windows.Forms.Panel
    Friend WithEvents fraStatus As System.Windows.Forms.Panel
    Public WithEvents txtCurrentlyProcessedFolderName As System.Windows.Forms.TextBox
    Public WithEvents txtStatus As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblGenerated As System.Windows.Forms.Label
    Public WithEvents FraDescription As System.Windows.Forms.Panel
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents fraReportDetails As System.Windows.Forms.GroupBox
    Friend WithEvents cmbSelect As System.Windows.Forms.ComboBox
    Friend WithEvents lblFrom As System.Windows.Forms.Label
    Friend WithEvents dtpFromDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents dtpToDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblView As System.Windows.Forms.Label
    Public WithEvents dgvReportViewer As System.Windows.Forms.DataGridView
    Friend WithEvents btnShowHistory As System.Windows.Forms.Button
End Class
End Namespace
