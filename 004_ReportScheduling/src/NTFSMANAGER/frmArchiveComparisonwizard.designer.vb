Namespace NTFSMANAGER
Partial Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmArchiveComparisonwizard))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlBanner = New System.Windows.Forms.Panel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblStepDescription = New System.Windows.Forms.Label
        Me.lblStep = New System.Windows.Forms.Label
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdFinish = New System.Windows.Forms.Button
        Me.cmdNext = New System.Windows.Forms.Button
        Me.cmdBack = New System.Windows.Forms.Button
        Me.pnlCategorySelection = New System.Windows.Forms.Panel
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.optByreport = New System.Windows.Forms.RadioButton
        Me.optByDate = New System.Windows.Forms.RadioButton
        Me.pnlRefSelByArchives = New System.Windows.Forms.Panel
        Me.spcont2RefSelection = New System.Windows.Forms.SplitContainer
        Me.trvRefNameSelByArchives = New System.Windows.Forms.TreeView
        Me.imgTreeImages = New System.Windows.Forms.ImageList(Me._components)
        Me.spCon3ByArchives = New System.Windows.Forms.SplitContainer
        Me.lstRefArchiveNameSelectionByArchives = New System.Windows.Forms.ListView
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.trvReportlistRefSeleByArchives = New System.Windows.Forms.TreeView
        Me.ToolStripReports = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.TlbutHide = New System.Windows.Forms.ToolStripButton
        Me.toolstripShowReport = New System.Windows.Forms.ToolStrip
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.toolstripShow = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.pnlExportSettings = New System.Windows.Forms.Panel
        Me.gbExport = New System.Windows.Forms.GroupBox
        Me.cmdExportBrowse = New System.Windows.Forms.Button
        Me.txtExportpath = New System.Windows.Forms.TextBox
        Me.lblformat = New System.Windows.Forms.Label
        Me.lblExportFormat = New System.Windows.Forms.Label
        Me.lblExportPath = New System.Windows.Forms.Label
        Me.optExportresults = New System.Windows.Forms.RadioButton
        Me.optShowresults = New System.Windows.Forms.RadioButton
        Me.pnlCompSelByArchives = New System.Windows.Forms.Panel
        Me.spcontComparebyArchive = New System.Windows.Forms.SplitContainer
        Me.trvArchiveNameCompSelByArchives = New System.Windows.Forms.TreeView
        Me.spcontComparebyArchiveSeleItems = New System.Windows.Forms.SplitContainer
        Me.OptionCheckBox = New System.Windows.Forms.CheckBox
        Me.ArchiveListView = New System.Windows.Forms.ListView
        Me.ArchiveColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.WizardToolStrip = New System.Windows.Forms.ToolStrip
        Me.ReportTreeView = New System.Windows.Forms.TreeView
        Me.NavigationToolStrip = New System.Windows.Forms.ToolStrip
        Me.ViewButton = New System.Windows.Forms.ToolStripButton
        Me.ActionButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripShowCompReports = New System.Windows.Forms.ToolStrip
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.NextButton = New System.Windows.Forms.ToolStripButton
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.SummaryPanel = New System.Windows.Forms.Panel
        Me.SummaryRichTextBox = New System.Windows.Forms.RichTextBox
        Me.PnlRepSelByReports = New System.Windows.Forms.Panel
        Me.SpCon4RepSeleByReports = New System.Windows.Forms.SplitContainer
        Me.Label5 = New System.Windows.Forms.Label
        Me.CboRepSelByreports = New System.Windows.Forms.ComboBox
        Me.trvRepSelByreports = New System.Windows.Forms.TreeView
        Me.PnlServerSelByreports = New System.Windows.Forms.Panel
        Me.SpCon5ServerSelByreports = New System.Windows.Forms.SplitContainer
        Me.ContentPanel = New System.Windows.Forms.Panel
        Me.dgServerSelByreports = New System.Windows.Forms.DataGridView
        Me.ReportName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.trvSerSettingsByreports = New System.Windows.Forms.TreeView
        Me.ToolStrip4 = New System.Windows.Forms.ToolStrip
        Me.CloseToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.pnlRefServerTimeSelByreports = New System.Windows.Forms.Panel
        Me.spconRefServerTimeSelByreports = New System.Windows.Forms.SplitContainer
        Me.trvRefServerTimeSelByreports = New System.Windows.Forms.TreeView
        Me.cmdRemoveRefServerTimeByreports = New System.Windows.Forms.Button
        Me.cmdAddRefServerTimeByreports = New System.Windows.Forms.Button
        Me.pnlCompTimeSelection = New System.Windows.Forms.Panel
        Me.spconCompTimeSelectByreports = New System.Windows.Forms.SplitContainer
        Me.trvCompTimeSelection = New System.Windows.Forms.TreeView
        Me.cmdAddComparedTimeByreports = New System.Windows.Forms.Button
        Me.cmdRemove = New System.Windows.Forms.Button
        Me.ServerGroupBox = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.pnlBanner.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCategorySelection.SuspendLayout()
        Me.pnlRefSelByArchives.SuspendLayout()
        Me.spcont2RefSelection.Panel1.SuspendLayout()
        Me.spcont2RefSelection.Panel2.SuspendLayout()
        Me.spcont2RefSelection.SuspendLayout()
        Me.spCon3ByArchives.Panel1.SuspendLayout()
        Me.spCon3ByArchives.Panel2.SuspendLayout()
        Me.spCon3ByArchives.SuspendLayout()
        Me.ToolStripReports.SuspendLayout()
        Me.toolstripShowReport.SuspendLayout()
        Me.pnlExportSettings.SuspendLayout()
        Me.gbExport.SuspendLayout()
        Me.pnlCompSelByArchives.SuspendLayout()
        Me.spcontComparebyArchive.Panel1.SuspendLayout()
        Me.spcontComparebyArchive.Panel2.SuspendLayout()
        Me.spcontComparebyArchive.SuspendLayout()
        Me.spcontComparebyArchiveSeleItems.Panel1.SuspendLayout()
        Me.spcontComparebyArchiveSeleItems.Panel2.SuspendLayout()
        Me.spcontComparebyArchiveSeleItems.SuspendLayout()
        Me.NavigationToolStrip.SuspendLayout()
        Me.ToolStripShowCompReports.SuspendLayout()
        Me.SummaryPanel.SuspendLayout()
        Me.PnlRepSelByReports.SuspendLayout()
        Me.SpCon4RepSeleByReports.Panel1.SuspendLayout()
        Me.SpCon4RepSeleByReports.Panel2.SuspendLayout()
        Me.SpCon4RepSeleByReports.SuspendLayout()
        Me.PnlServerSelByreports.SuspendLayout()
        Me.SpCon5ServerSelByreports.Panel1.SuspendLayout()
        Me.SpCon5ServerSelByreports.Panel2.SuspendLayout()
        Me.SpCon5ServerSelByreports.SuspendLayout()
        Me.ContentPanel.SuspendLayout()
        CType(Me.dgServerSelByreports, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip4.SuspendLayout()
        Me.pnlRefServerTimeSelByreports.SuspendLayout()
        Me.spconRefServerTimeSelByreports.Panel1.SuspendLayout()
        Me.spconRefServerTimeSelByreports.Panel2.SuspendLayout()
        Me.spconRefServerTimeSelByreports.SuspendLayout()
        Me.pnlCompTimeSelection.SuspendLayout()
        Me.spconCompTimeSelectByreports.Panel1.SuspendLayout()
        Me.spconCompTimeSelectByreports.Panel2.SuspendLayout()
        Me.spconCompTimeSelectByreports.SuspendLayout()
        Me.ServerGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBanner
        '
        Me.pnlBanner.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.pnlBanner.Controls.Add(Me.PictureBox1)
        Me.pnlBanner.Controls.Add(Me.lblStepDescription)
        Me.pnlBanner.Controls.Add(Me.lblStep)
        Me.pnlBanner.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBanner.Location = New System.Drawing.Point(0, 0)
        Me.pnlBanner.Name = "pnlBanner"
        Me.pnlBanner.Size = New System.Drawing.Size(710, 59)
        Me.pnlBanner.TabIndex = 0
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Right
        Me.PictureBox1.ErrorImage = Nothing
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(667, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(43, 59)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Location = New System.Drawing.Point(12, 38)
        Me.lblStepDescription.Name = "lblStepDescription"
        Me.lblStepDescription.Size = New System.Drawing.Size(555, 20)
        Me.lblStepDescription.TabIndex = 2
        Me.lblStepDescription.Text = "This is a sample"
        '
        'lblStep
        '
        Me.lblStep.BackColor = System.Drawing.Color.White
        Me.lblStep.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep.Location = New System.Drawing.Point(12, 9)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(522, 21)
        Me.lblStep.TabIndex = 1
        Me.lblStep.Text = "Step"
        '
        'cmdClose
        '
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.Location = New System.Drawing.Point(631, 9)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 8
        Me.cmdClose.Text = "&Cancel"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdFinish
        '
        Me.cmdFinish.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFinish.Location = New System.Drawing.Point(552, 9)
        Me.cmdFinish.Name = "cmdFinish"
        Me.cmdFinish.Size = New System.Drawing.Size(73, 25)
        Me.cmdFinish.TabIndex = 7
        Me.cmdFinish.Text = "&Finish"
        Me.cmdFinish.UseVisualStyleBackColor = True
        '
        'cmdNext
        '
        Me.cmdNext.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNext.Location = New System.Drawing.Point(473, 9)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(73, 25)
        Me.cmdNext.TabIndex = 6
        Me.cmdNext.Text = "&Next >>"
        Me.cmdNext.UseVisualStyleBackColor = True
        '
        'cmdBack
        '
        Me.cmdBack.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBack.Location = New System.Drawing.Point(392, 9)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(65, 25)
        Me.cmdBack.TabIndex = 5
        Me.cmdBack.Text = "<< &Back"
        Me.cmdBack.UseVisualStyleBackColor = True
        '
        'pnlCategorySelection
        '
        Me.pnlCategorySelection.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCategorySelection.Controls.Add(Me.Label4)
        Me.pnlCategorySelection.Controls.Add(Me.Label3)
        Me.pnlCategorySelection.Controls.Add(Me.Label2)
        Me.pnlCategorySelection.Controls.Add(Me.Label1)
        Me.pnlCategorySelection.Controls.Add(Me.optByreport)
        Me.pnlCategorySelection.Controls.Add(Me.optByDate)
        Me.pnlCategorySelection.Location = New System.Drawing.Point(1, 71)
        Me.pnlCategorySelection.Name = "pnlCategorySelection"
        Me.pnlCategorySelection.Size = New System.Drawing.Size(711, 326)
        Me.pnlCategorySelection.TabIndex = 0
        Me.pnlCategorySelection.TabStop = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(102, 147)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(399, 38)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Compares the  reports of  one Machine/Domain  against any other Machine/Domain pr" & _
            "esent in different archives."
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(92, 65)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(433, 34)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Compares all the reports present inside reference archive with other compared arc" & _
            "hives."
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(95, 128)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 15)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Description:"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(92, 45)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Description:"
        '
        'optByreport
        '
        Me.optByreport.AutoSize = True
        Me.optByreport.Location = New System.Drawing.Point(74, 107)
        Me.optByreport.Name = "optByreport"
        Me.optByreport.Size = New System.Drawing.Size(119, 17)
        Me.optByreport.TabIndex = 4
        Me.optByreport.TabStop = True
        Me.optByreport.Text = "Compare by  reports"
        Me.optByreport.UseVisualStyleBackColor = True
        '
        'optByDate
        '
        Me.optByDate.AutoSize = True
        Me.optByDate.Checked = True
        Me.optByDate.Location = New System.Drawing.Point(74, 25)
        Me.optByDate.Name = "optByDate"
        Me.optByDate.Size = New System.Drawing.Size(110, 17)
        Me.optByDate.TabIndex = 3
        Me.optByDate.TabStop = True
        Me.optByDate.Text = "Compare archives"
        Me.optByDate.UseVisualStyleBackColor = True
        '
        'pnlRefSelByArchives
        '
        Me.pnlRefSelByArchives.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlRefSelByArchives.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.pnlRefSelByArchives.Controls.Add(Me.spcont2RefSelection)
        Me.pnlRefSelByArchives.Location = New System.Drawing.Point(0, 71)
        Me.pnlRefSelByArchives.Name = "pnlRefSelByArchives"
        Me.pnlRefSelByArchives.Size = New System.Drawing.Size(709, 326)
        Me.pnlRefSelByArchives.TabIndex = 4
        '
        'spcont2RefSelection
        '
        Me.spcont2RefSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcont2RefSelection.Location = New System.Drawing.Point(0, 0)
        Me.spcont2RefSelection.Name = "spcont2RefSelection"
        '
        'spcont2RefSelection.Panel1
        '
        Me.spcont2RefSelection.Panel1.Controls.Add(Me.trvRefNameSelByArchives)
        '
        'spcont2RefSelection.Panel2
        '
        Me.spcont2RefSelection.Panel2.Controls.Add(Me.spCon3ByArchives)
        Me.spcont2RefSelection.Panel2.Controls.Add(Me.toolstripShowReport)
        Me.spcont2RefSelection.Size = New System.Drawing.Size(709, 326)
        Me.spcont2RefSelection.SplitterDistance = 204
        Me.spcont2RefSelection.TabIndex = 0
        '
        'trvRefNameSelByArchives
        '
        Me.trvRefNameSelByArchives.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvRefNameSelByArchives.FullRowSelect = True
        Me.trvRefNameSelByArchives.HideSelection = False
        Me.trvRefNameSelByArchives.ImageKey = "subnode"
        Me.trvRefNameSelByArchives.ImageList = Me.imgTreeImages
        Me.trvRefNameSelByArchives.Indent = 21
        Me.trvRefNameSelByArchives.ItemHeight = 19
        Me.trvRefNameSelByArchives.Location = New System.Drawing.Point(0, 0)
        Me.trvRefNameSelByArchives.Name = "trvRefNameSelByArchives"
        Me.trvRefNameSelByArchives.SelectedImageKey = "subnode"
        Me.trvRefNameSelByArchives.Size = New System.Drawing.Size(204, 326)
        Me.trvRefNameSelByArchives.TabIndex = 9
        '
        'imgTreeImages
        '
        Me.imgTreeImages.ImageStream = CType(resources.GetObject("imgTreeImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgTreeImages.TransparentColor = System.Drawing.Color.Transparent
        Me.imgTreeImages.Images.SetKeyName(0, "")
        Me.imgTreeImages.Images.SetKeyName(1, "")
        Me.imgTreeImages.Images.SetKeyName(2, "subnode")
        Me.imgTreeImages.Images.SetKeyName(3, "root1")
        Me.imgTreeImages.Images.SetKeyName(4, "root")
        '
        'spCon3ByArchives
        '
        Me.spCon3ByArchives.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spCon3ByArchives.Location = New System.Drawing.Point(0, 0)
        Me.spCon3ByArchives.Name = "spCon3ByArchives"
        '
        'spCon3ByArchives.Panel1
        '
        Me.spCon3ByArchives.Panel1.Controls.Add(Me.lstRefArchiveNameSelectionByArchives)
        '
        'spCon3ByArchives.Panel2
        '
        Me.spCon3ByArchives.Panel2.Controls.Add(Me.trvReportlistRefSeleByArchives)
        Me.spCon3ByArchives.Panel2.Controls.Add(Me.ToolStripReports)
        Me.spCon3ByArchives.Size = New System.Drawing.Size(477, 326)
        Me.spCon3ByArchives.SplitterDistance = 198
        Me.spCon3ByArchives.TabIndex = 6
        '
        'lstRefArchiveNameSelectionByArchives
        '
        Me.lstRefArchiveNameSelectionByArchives.CheckBoxes = True
        Me.lstRefArchiveNameSelectionByArchives.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.lstRefArchiveNameSelectionByArchives.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstRefArchiveNameSelectionByArchives.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstRefArchiveNameSelectionByArchives.FullRowSelect = True
        Me.lstRefArchiveNameSelectionByArchives.HideSelection = False
        Me.lstRefArchiveNameSelectionByArchives.Location = New System.Drawing.Point(0, 0)
        Me.lstRefArchiveNameSelectionByArchives.Name = "lstRefArchiveNameSelectionByArchives"
        Me.lstRefArchiveNameSelectionByArchives.Size = New System.Drawing.Size(198, 326)
        Me.lstRefArchiveNameSelectionByArchives.TabIndex = 10
        Me.lstRefArchiveNameSelectionByArchives.UseCompatibleStateImageBehavior = False
        Me.lstRefArchiveNameSelectionByArchives.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Exported details"
        Me.ColumnHeader2.Width = 465
        '
        'trvReportlistRefSeleByArchives
        '
        Me.trvReportlistRefSeleByArchives.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvReportlistRefSeleByArchives.Location = New System.Drawing.Point(0, 25)
        Me.trvReportlistRefSeleByArchives.Name = "trvReportlistRefSeleByArchives"
        Me.trvReportlistRefSeleByArchives.Size = New System.Drawing.Size(275, 301)
        Me.trvReportlistRefSeleByArchives.TabIndex = 11
        '
        'ToolStripReports
        '
        Me.ToolStripReports.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ToolStripReports.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripReports.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.TlbutHide})
        Me.ToolStripReports.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripReports.Name = "ToolStripReports"
        Me.ToolStripReports.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStripReports.Size = New System.Drawing.Size(275, 25)
        Me.ToolStripReports.TabIndex = 1
        Me.ToolStripReports.Text = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(89, 22)
        Me.ToolStripLabel1.Text = "List of reports "
        '
        'TlbutHide
        '
        Me.TlbutHide.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.TlbutHide.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TlbutHide.Image = CType(resources.GetObject("TlbutHide.Image"), System.Drawing.Image)
        Me.TlbutHide.ImageTransparentColor = System.Drawing.SystemColors.ControlLightLight
        Me.TlbutHide.Name = "TlbutHide"
        Me.TlbutHide.Size = New System.Drawing.Size(23, 22)
        Me.TlbutHide.Text = "ToolStripButton3"
        Me.TlbutHide.ToolTipText = "Hide "
        '
        'toolstripShowReport
        '
        Me.toolstripShowReport.AutoSize = False
        Me.toolstripShowReport.CanOverflow = False
        Me.toolstripShowReport.Dock = System.Windows.Forms.DockStyle.Right
        Me.toolstripShowReport.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolstripShowReport.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator2, Me.toolstripShow, Me.ToolStripSeparator1})
        Me.toolstripShowReport.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.toolstripShowReport.Location = New System.Drawing.Point(477, 0)
        Me.toolstripShowReport.Name = "toolstripShowReport"
        Me.toolstripShowReport.Size = New System.Drawing.Size(24, 326)
        Me.toolstripShowReport.TabIndex = 5
        Me.toolstripShowReport.Text = "ToolStrip5"
        Me.toolstripShowReport.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(22, 6)
        Me.ToolStripSeparator2.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'toolstripShow
        '
        Me.toolstripShow.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.toolstripShow.ImageTransparentColor = System.Drawing.Color.LightGray
        Me.toolstripShow.Name = "toolstripShow"
        Me.toolstripShow.Size = New System.Drawing.Size(22, 70)
        Me.toolstripShow.Text = "Show report"
        Me.toolstripShow.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        Me.toolstripShow.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(22, 6)
        Me.ToolStripSeparator1.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'pnlExportSettings
        '
        Me.pnlExportSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlExportSettings.Controls.Add(Me.gbExport)
        Me.pnlExportSettings.Controls.Add(Me.optExportresults)
        Me.pnlExportSettings.Controls.Add(Me.optShowresults)
        Me.pnlExportSettings.Location = New System.Drawing.Point(1, 70)
        Me.pnlExportSettings.Name = "pnlExportSettings"
        Me.pnlExportSettings.Size = New System.Drawing.Size(711, 327)
        Me.pnlExportSettings.TabIndex = 5
        '
        'gbExport
        '
        Me.gbExport.Controls.Add(Me.cmdExportBrowse)
        Me.gbExport.Controls.Add(Me.txtExportpath)
        Me.gbExport.Controls.Add(Me.lblformat)
        Me.gbExport.Controls.Add(Me.lblExportFormat)
        Me.gbExport.Controls.Add(Me.lblExportPath)
        Me.gbExport.Location = New System.Drawing.Point(74, 89)
        Me.gbExport.Name = "gbExport"
        Me.gbExport.Size = New System.Drawing.Size(414, 96)
        Me.gbExport.TabIndex = 2
        Me.gbExport.TabStop = False
        '
        'cmdExportBrowse
        '
        Me.cmdExportBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExportBrowse.Location = New System.Drawing.Point(350, 14)
        Me.cmdExportBrowse.Name = "cmdExportBrowse"
        Me.cmdExportBrowse.Size = New System.Drawing.Size(32, 21)
        Me.cmdExportBrowse.TabIndex = 18
        Me.cmdExportBrowse.Text = "..."
        Me.cmdExportBrowse.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdExportBrowse.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.cmdExportBrowse.UseCompatibleTextRendering = True
        Me.cmdExportBrowse.UseVisualStyleBackColor = True
        '
        'txtExportpath
        '
        Me.txtExportpath.Location = New System.Drawing.Point(90, 15)
        Me.txtExportpath.Name = "txtExportpath"
        Me.txtExportpath.Size = New System.Drawing.Size(254, 20)
        Me.txtExportpath.TabIndex = 17
        '
        'lblformat
        '
        Me.lblformat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblformat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblformat.Location = New System.Drawing.Point(94, 52)
        Me.lblformat.Name = "lblformat"
        Me.lblformat.Size = New System.Drawing.Size(91, 15)
        Me.lblformat.TabIndex = 2
        Me.lblformat.Text = "HTML"
        '
        'lblExportFormat
        '
        Me.lblExportFormat.AutoSize = True
        Me.lblExportFormat.Location = New System.Drawing.Point(6, 54)
        Me.lblExportFormat.Name = "lblExportFormat"
        Me.lblExportFormat.Size = New System.Drawing.Size(69, 13)
        Me.lblExportFormat.TabIndex = 1
        Me.lblExportFormat.Text = "Export format"
        '
        'lblExportPath
        '
        Me.lblExportPath.AutoSize = True
        Me.lblExportPath.Location = New System.Drawing.Point(6, 18)
        Me.lblExportPath.Name = "lblExportPath"
        Me.lblExportPath.Size = New System.Drawing.Size(61, 13)
        Me.lblExportPath.TabIndex = 0
        Me.lblExportPath.Text = "Export path"
        '
        'optExportresults
        '
        Me.optExportresults.AutoSize = True
        Me.optExportresults.Location = New System.Drawing.Point(63, 66)
        Me.optExportresults.Name = "optExportresults"
        Me.optExportresults.Size = New System.Drawing.Size(138, 17)
        Me.optExportresults.TabIndex = 16
        Me.optExportresults.TabStop = True
        Me.optExportresults.Text = "&Export compared results"
        Me.optExportresults.UseVisualStyleBackColor = True
        '
        'optShowresults
        '
        Me.optShowresults.AutoSize = True
        Me.optShowresults.Checked = True
        Me.optShowresults.Location = New System.Drawing.Point(63, 25)
        Me.optShowresults.Name = "optShowresults"
        Me.optShowresults.Size = New System.Drawing.Size(135, 17)
        Me.optShowresults.TabIndex = 15
        Me.optShowresults.TabStop = True
        Me.optShowresults.Text = "&Show compared results"
        Me.optShowresults.UseVisualStyleBackColor = True
        '
        'pnlCompSelByArchives
        '
        Me.pnlCompSelByArchives.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCompSelByArchives.Controls.Add(Me.spcontComparebyArchive)
        Me.pnlCompSelByArchives.Location = New System.Drawing.Point(3, 71)
        Me.pnlCompSelByArchives.Name = "pnlCompSelByArchives"
        Me.pnlCompSelByArchives.Size = New System.Drawing.Size(705, 326)
        Me.pnlCompSelByArchives.TabIndex = 7
        '
        'spcontComparebyArchive
        '
        Me.spcontComparebyArchive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcontComparebyArchive.Location = New System.Drawing.Point(0, 0)
        Me.spcontComparebyArchive.Name = "spcontComparebyArchive"
        '
        'spcontComparebyArchive.Panel1
        '
        Me.spcontComparebyArchive.Panel1.Controls.Add(Me.trvArchiveNameCompSelByArchives)
        '
        'spcontComparebyArchive.Panel2
        '
        Me.spcontComparebyArchive.Panel2.Controls.Add(Me.spcontComparebyArchiveSeleItems)
        Me.spcontComparebyArchive.Panel2.Controls.Add(Me.ToolStripShowCompReports)
        Me.spcontComparebyArchive.Size = New System.Drawing.Size(705, 326)
        Me.spcontComparebyArchive.SplitterDistance = 187
        Me.spcontComparebyArchive.TabIndex = 0
        '
        'trvArchiveNameCompSelByArchives
        '
        Me.trvArchiveNameCompSelByArchives.BackColor = System.Drawing.SystemColors.Window
        Me.trvArchiveNameCompSelByArchives.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvArchiveNameCompSelByArchives.FullRowSelect = True
        Me.trvArchiveNameCompSelByArchives.HideSelection = False
        Me.trvArchiveNameCompSelByArchives.ImageKey = "subnode"
        Me.trvArchiveNameCompSelByArchives.ImageList = Me.imgTreeImages
        Me.trvArchiveNameCompSelByArchives.Indent = 21
        Me.trvArchiveNameCompSelByArchives.ItemHeight = 19
        Me.trvArchiveNameCompSelByArchives.Location = New System.Drawing.Point(0, 0)
        Me.trvArchiveNameCompSelByArchives.Name = "trvArchiveNameCompSelByArchives"
        Me.trvArchiveNameCompSelByArchives.SelectedImageKey = "subnode"
        Me.trvArchiveNameCompSelByArchives.Size = New System.Drawing.Size(187, 326)
        Me.trvArchiveNameCompSelByArchives.TabIndex = 12
        '
        'spcontComparebyArchiveSeleItems
        '
        Me.spcontComparebyArchiveSeleItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcontComparebyArchiveSeleItems.Location = New System.Drawing.Point(0, 0)
        Me.spcontComparebyArchiveSeleItems.Name = "spcontComparebyArchiveSeleItems"
        '
        'spcontComparebyArchiveSeleItems.Panel1
        '
        Me.spcontComparebyArchiveSeleItems.Panel1.Controls.Add(Me.OptionCheckBox)
        Me.spcontComparebyArchiveSeleItems.Panel1.Controls.Add(Me.ArchiveListView)
        Me.spcontComparebyArchiveSeleItems.Panel1.Controls.Add(Me.WizardToolStrip)
        '
        'spcontComparebyArchiveSeleItems.Panel2
        '
        Me.spcontComparebyArchiveSeleItems.Panel2.Controls.Add(Me.ReportTreeView)
        Me.spcontComparebyArchiveSeleItems.Panel2.Controls.Add(Me.NavigationToolStrip)
        Me.spcontComparebyArchiveSeleItems.Size = New System.Drawing.Size(490, 326)
        Me.spcontComparebyArchiveSeleItems.SplitterDistance = 210
        Me.spcontComparebyArchiveSeleItems.TabIndex = 2
        '
        'OptionCheckBox
        '
        Me.OptionCheckBox.AutoSize = True
        Me.OptionCheckBox.Location = New System.Drawing.Point(3, 306)
        Me.OptionCheckBox.Name = "ChkSelallCompSelByArchives"
        Me.OptionCheckBox.Size = New System.Drawing.Size(69, 17)
        Me.OptionCheckBox.TabIndex = 14
        Me.OptionCheckBox.Text = "Select all"
        Me.OptionCheckBox.UseVisualStyleBackColor = True
        '
        'ArchiveListView
        '
        Me.ArchiveListView.CheckBoxes = True
        Me.ArchiveListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ArchiveColumnHeader})
        Me.ArchiveListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArchiveListView.FullRowSelect = True
        Me.ArchiveListView.HideSelection = False
        Me.ArchiveListView.Location = New System.Drawing.Point(0, 0)
        Me.ArchiveListView.Name = "lstvArchiveNameCompSelByArchives"
        Me.ArchiveListView.Size = New System.Drawing.Size(210, 301)
        Me.ArchiveListView.TabIndex = 13
        Me.ArchiveListView.UseCompatibleStateImageBehavior = False
        Me.ArchiveListView.View = System.Windows.Forms.View.Details
        '
        'ArchiveColumnHeader
        '
        Me.ArchiveColumnHeader.Text = "Archives by date"
        Me.ArchiveColumnHeader.Width = 363
        '
        'WizardToolStrip
        '
        Me.WizardToolStrip.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WizardToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.WizardToolStrip.Location = New System.Drawing.Point(0, 301)
        Me.WizardToolStrip.Name = "ToolStrip3"
        Me.WizardToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.WizardToolStrip.Size = New System.Drawing.Size(210, 25)
        Me.WizardToolStrip.TabIndex = 5
        Me.WizardToolStrip.Text = "ToolStrip3"
        '
        'ReportTreeView
        '
        Me.ReportTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportTreeView.FullRowSelect = True
        Me.ReportTreeView.HideSelection = False
        Me.ReportTreeView.Location = New System.Drawing.Point(0, 25)
        Me.ReportTreeView.Name = "trvReportListCompSelByArchives"
        Me.ReportTreeView.Size = New System.Drawing.Size(276, 301)
        Me.ReportTreeView.TabIndex = 15
        '
        'NavigationToolStrip
        '
        Me.NavigationToolStrip.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.NavigationToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.NavigationToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewButton, Me.ActionButton})
        Me.NavigationToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.NavigationToolStrip.Name = "ToolStrip2"
        Me.NavigationToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.NavigationToolStrip.Size = New System.Drawing.Size(276, 25)
        Me.NavigationToolStrip.TabIndex = 0
        Me.NavigationToolStrip.Text = "ToolStrip2"
        '
        'ViewButton
        '
        Me.ViewButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ViewButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ViewButton.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ViewButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ViewButton.Name = "ToolStripButton1"
        Me.ViewButton.Size = New System.Drawing.Size(90, 22)
        Me.ViewButton.Text = "List of reports"
        '
        'ActionButton
        '
        Me.ActionButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ActionButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ActionButton.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.ActionButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ActionButton.Name = "ToolStripButton2"
        Me.ActionButton.Size = New System.Drawing.Size(23, 22)
        Me.ActionButton.Text = "ToolStripButton2"
        '
        'ToolStripShowCompReports
        '
        Me.ToolStripShowCompReports.Dock = System.Windows.Forms.DockStyle.Right
        Me.ToolStripShowCompReports.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripShowCompReports.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FirstSeparator, Me.NextButton, Me.SecondSeparator})
        Me.ToolStripShowCompReports.Location = New System.Drawing.Point(490, 0)
        Me.ToolStripShowCompReports.Name = "ToolStripShowCompReports"
        Me.ToolStripShowCompReports.Size = New System.Drawing.Size(24, 326)
        Me.ToolStripShowCompReports.TabIndex = 1
        Me.ToolStripShowCompReports.Text = "ToolStrip1"
        '
        'FirstSeparator
        '
        Me.FirstSeparator.Name = "ToolStripSeparator4"
        Me.FirstSeparator.Size = New System.Drawing.Size(21, 6)
        '
        'NextButton
        '
        Me.NextButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.NextButton.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.NextButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NextButton.Name = "ToolStripButton3"
        Me.NextButton.Size = New System.Drawing.Size(21, 78)
        Me.NextButton.Text = "Show Reports"
        Me.NextButton.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'SecondSeparator
        '
        Me.SecondSeparator.Name = "ToolStripSeparator3"
        Me.SecondSeparator.Size = New System.Drawing.Size(21, 6)
        '
        'SummaryPanel
        '
        Me.SummaryPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SummaryPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SummaryPanel.Controls.Add(Me.SummaryRichTextBox)
        Me.SummaryPanel.Location = New System.Drawing.Point(1, 70)
        Me.SummaryPanel.Name = "SummaryPanel"
        Me.SummaryPanel.Size = New System.Drawing.Size(711, 327)
        Me.SummaryPanel.TabIndex = 8
        '
        'SummaryRichTextBox
        '
        Me.SummaryRichTextBox.AutoWordSelection = True
        Me.SummaryRichTextBox.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.SummaryRichTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SummaryRichTextBox.Location = New System.Drawing.Point(0, 0)
        Me.SummaryRichTextBox.Name = "SummaryRichTextBox"
        Me.SummaryRichTextBox.Size = New System.Drawing.Size(707, 323)
        Me.SummaryRichTextBox.TabIndex = 0
        Me.SummaryRichTextBox.Text = resources.GetString("SummaryRichTextBox.Text")
        '
        'PnlRepSelByReports
        '
        Me.PnlRepSelByReports.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PnlRepSelByReports.Controls.Add(Me.SpCon4RepSeleByReports)
        Me.PnlRepSelByReports.Location = New System.Drawing.Point(1, 70)
        Me.PnlRepSelByReports.Name = "PnlRepSelByReports"
        Me.PnlRepSelByReports.Size = New System.Drawing.Size(711, 327)
        Me.PnlRepSelByReports.TabIndex = 15
        '
        'SpCon4RepSeleByReports
        '
        Me.SpCon4RepSeleByReports.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SpCon4RepSeleByReports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCon4RepSeleByReports.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SpCon4RepSeleByReports.Location = New System.Drawing.Point(0, 0)
        Me.SpCon4RepSeleByReports.Name = "SpCon4RepSeleByReports"
        Me.SpCon4RepSeleByReports.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SpCon4RepSeleByReports.Panel1
        '
        Me.SpCon4RepSeleByReports.Panel1.Controls.Add(Me.Label5)
        Me.SpCon4RepSeleByReports.Panel1.Controls.Add(Me.CboRepSelByreports)
        '
        'SpCon4RepSeleByReports.Panel2
        '
        Me.SpCon4RepSeleByReports.Panel2.Controls.Add(Me.trvRepSelByreports)
        Me.SpCon4RepSeleByReports.Size = New System.Drawing.Size(711, 327)
        Me.SpCon4RepSeleByReports.SplitterDistance = 28
        Me.SpCon4RepSeleByReports.TabIndex = 2
        Me.SpCon4RepSeleByReports.TabStop = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(115, 5)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(111, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Select a category:"
        '
        'CboRepSelByreports
        '
        Me.CboRepSelByreports.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboRepSelByreports.FormattingEnabled = True
        Me.CboRepSelByreports.Items.AddRange(New Object() {"Domain reports", "Server reports", "Builtin-reports"})
        Me.CboRepSelByreports.Location = New System.Drawing.Point(232, 2)
        Me.CboRepSelByreports.Name = "CboRepSelByreports"
        Me.CboRepSelByreports.Size = New System.Drawing.Size(155, 21)
        Me.CboRepSelByreports.TabIndex = 1
        '
        'trvRepSelByreports
        '
        Me.trvRepSelByreports.CheckBoxes = True
        Me.trvRepSelByreports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvRepSelByreports.Location = New System.Drawing.Point(0, 0)
        Me.trvRepSelByreports.Name = "trvRepSelByreports"
        Me.trvRepSelByreports.Size = New System.Drawing.Size(707, 291)
        Me.trvRepSelByreports.TabIndex = 0
        '
        'PnlServerSelByreports
        '
        Me.PnlServerSelByreports.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PnlServerSelByreports.Controls.Add(Me.SpCon5ServerSelByreports)
        Me.PnlServerSelByreports.Location = New System.Drawing.Point(1, 70)
        Me.PnlServerSelByreports.Name = "PnlServerSelByreports"
        Me.PnlServerSelByreports.Size = New System.Drawing.Size(711, 327)
        Me.PnlServerSelByreports.TabIndex = 16
        '
        'SpCon5ServerSelByreports
        '
        Me.SpCon5ServerSelByreports.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SpCon5ServerSelByreports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpCon5ServerSelByreports.Location = New System.Drawing.Point(0, 0)
        Me.SpCon5ServerSelByreports.Name = "SpCon5ServerSelByreports"
        Me.SpCon5ServerSelByreports.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SpCon5ServerSelByreports.Panel1
        '
        Me.SpCon5ServerSelByreports.Panel1.Controls.Add(Me.ContentPanel)
        '
        'SpCon5ServerSelByreports.Panel2
        '
        Me.SpCon5ServerSelByreports.Panel2.Controls.Add(Me.trvSerSettingsByreports)
        Me.SpCon5ServerSelByreports.Panel2.Controls.Add(Me.ToolStrip4)
        Me.SpCon5ServerSelByreports.Size = New System.Drawing.Size(711, 327)
        Me.SpCon5ServerSelByreports.SplitterDistance = 191
        Me.SpCon5ServerSelByreports.TabIndex = 5
        '
        'ContentPanel
        '
        Me.ContentPanel.Controls.Add(Me.dgServerSelByreports)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentPanel.Location = New System.Drawing.Point(0, 0)
        Me.ContentPanel.Name = "Panel2"
        Me.ContentPanel.Size = New System.Drawing.Size(707, 187)
        Me.ContentPanel.TabIndex = 2
        '
        'dgServerSelByreports
        '
        Me.dgServerSelByreports.AllowUserToAddRows = False
        Me.dgServerSelByreports.AllowUserToDeleteRows = False
        Me.dgServerSelByreports.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgServerSelByreports.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dgServerSelByreports.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgServerSelByreports.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ReportName})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgServerSelByreports.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgServerSelByreports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgServerSelByreports.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgServerSelByreports.Location = New System.Drawing.Point(0, 0)
        Me.dgServerSelByreports.MinimumSize = New System.Drawing.Size(100, 0)
        Me.dgServerSelByreports.MultiSelect = False
        Me.dgServerSelByreports.Name = "dgServerSelByreports"
        Me.dgServerSelByreports.ReadOnly = True
        Me.dgServerSelByreports.RowHeadersVisible = False
        Me.dgServerSelByreports.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgServerSelByreports.Size = New System.Drawing.Size(707, 187)
        Me.dgServerSelByreports.TabIndex = 0
        '
        'ReportName
        '
        Me.ReportName.HeaderText = "Report Name"
        Me.ReportName.Name = "ReportName"
        Me.ReportName.ReadOnly = True
        '
        'trvSerSettingsByreports
        '
        Me.trvSerSettingsByreports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvSerSettingsByreports.Location = New System.Drawing.Point(0, 25)
        Me.trvSerSettingsByreports.Name = "trvSerSettingsByreports"
        Me.trvSerSettingsByreports.Size = New System.Drawing.Size(707, 103)
        Me.trvSerSettingsByreports.TabIndex = 2
        '
        'ToolStrip4
        '
        Me.ToolStrip4.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CloseToolStripButton})
        Me.ToolStrip4.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip4.Name = "ToolStrip4"
        Me.ToolStrip4.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ToolStrip4.Size = New System.Drawing.Size(707, 25)
        Me.ToolStrip4.TabIndex = 1
        Me.ToolStrip4.Text = "ToolStrip4"
        '
        'CloseToolStripButton
        '
        Me.CloseToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CloseToolStripButton.Image = CType(resources.GetObject("CloseToolStripButton.Image"), System.Drawing.Image)
        Me.CloseToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CloseToolStripButton.Name = "CloseToolStripButton"
        Me.CloseToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.CloseToolStripButton.Text = "ToolStripButton1"
        '
        'pnlRefServerTimeSelByreports
        '
        Me.pnlRefServerTimeSelByreports.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlRefServerTimeSelByreports.Controls.Add(Me.spconRefServerTimeSelByreports)
        Me.pnlRefServerTimeSelByreports.Location = New System.Drawing.Point(0, 70)
        Me.pnlRefServerTimeSelByreports.Name = "pnlRefServerTimeSelByreports"
        Me.pnlRefServerTimeSelByreports.Size = New System.Drawing.Size(711, 327)
        Me.pnlRefServerTimeSelByreports.TabIndex = 17
        '
        'spconRefServerTimeSelByreports
        '
        Me.spconRefServerTimeSelByreports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spconRefServerTimeSelByreports.Location = New System.Drawing.Point(0, 0)
        Me.spconRefServerTimeSelByreports.Name = "spconRefServerTimeSelByreports"
        Me.spconRefServerTimeSelByreports.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spconRefServerTimeSelByreports.Panel1
        '
        Me.spconRefServerTimeSelByreports.Panel1.Controls.Add(Me.trvRefServerTimeSelByreports)
        '
        'spconRefServerTimeSelByreports.Panel2
        '
        Me.spconRefServerTimeSelByreports.Panel2.Controls.Add(Me.cmdRemoveRefServerTimeByreports)
        Me.spconRefServerTimeSelByreports.Panel2.Controls.Add(Me.cmdAddRefServerTimeByreports)
        Me.spconRefServerTimeSelByreports.Size = New System.Drawing.Size(711, 327)
        Me.spconRefServerTimeSelByreports.SplitterDistance = 284
        Me.spconRefServerTimeSelByreports.TabIndex = 0
        '
        'trvRefServerTimeSelByreports
        '
        Me.trvRefServerTimeSelByreports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvRefServerTimeSelByreports.FullRowSelect = True
        Me.trvRefServerTimeSelByreports.HideSelection = False
        Me.trvRefServerTimeSelByreports.Location = New System.Drawing.Point(0, 0)
        Me.trvRefServerTimeSelByreports.Name = "trvRefServerTimeSelByreports"
        Me.trvRefServerTimeSelByreports.Size = New System.Drawing.Size(711, 284)
        Me.trvRefServerTimeSelByreports.TabIndex = 0
        '
        'cmdRemoveRefServerTimeByreports
        '
        Me.cmdRemoveRefServerTimeByreports.Location = New System.Drawing.Point(546, 2)
        Me.cmdRemoveRefServerTimeByreports.Name = "cmdRemoveRefServerTimeByreports"
        Me.cmdRemoveRefServerTimeByreports.Size = New System.Drawing.Size(85, 23)
        Me.cmdRemoveRefServerTimeByreports.TabIndex = 1
        Me.cmdRemoveRefServerTimeByreports.Text = "&Remove"
        Me.cmdRemoveRefServerTimeByreports.UseVisualStyleBackColor = True
        '
        'cmdAddRefServerTimeByreports
        '
        Me.cmdAddRefServerTimeByreports.Location = New System.Drawing.Point(392, 3)
        Me.cmdAddRefServerTimeByreports.Name = "cmdAddRefServerTimeByreports"
        Me.cmdAddRefServerTimeByreports.Size = New System.Drawing.Size(142, 23)
        Me.cmdAddRefServerTimeByreports.TabIndex = 0
        Me.cmdAddRefServerTimeByreports.Text = "&Select archive time period"
        Me.cmdAddRefServerTimeByreports.UseVisualStyleBackColor = True
        '
        'pnlCompTimeSelection
        '
        Me.pnlCompTimeSelection.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCompTimeSelection.Controls.Add(Me.spconCompTimeSelectByreports)
        Me.pnlCompTimeSelection.Location = New System.Drawing.Point(0, 71)
        Me.pnlCompTimeSelection.Name = "pnlCompTimeSelection"
        Me.pnlCompTimeSelection.Size = New System.Drawing.Size(711, 326)
        Me.pnlCompTimeSelection.TabIndex = 18
        '
        'spconCompTimeSelectByreports
        '
        Me.spconCompTimeSelectByreports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spconCompTimeSelectByreports.Location = New System.Drawing.Point(0, 0)
        Me.spconCompTimeSelectByreports.Name = "spconCompTimeSelectByreports"
        Me.spconCompTimeSelectByreports.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spconCompTimeSelectByreports.Panel1
        '
        Me.spconCompTimeSelectByreports.Panel1.Controls.Add(Me.trvCompTimeSelection)
        '
        'spconCompTimeSelectByreports.Panel2
        '
        Me.spconCompTimeSelectByreports.Panel2.Controls.Add(Me.cmdAddComparedTimeByreports)
        Me.spconCompTimeSelectByreports.Panel2.Controls.Add(Me.cmdRemove)
        Me.spconCompTimeSelectByreports.Size = New System.Drawing.Size(711, 326)
        Me.spconCompTimeSelectByreports.SplitterDistance = 292
        Me.spconCompTimeSelectByreports.TabIndex = 2
        '
        'trvCompTimeSelection
        '
        Me.trvCompTimeSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvCompTimeSelection.Location = New System.Drawing.Point(0, 0)
        Me.trvCompTimeSelection.Name = "trvCompTimeSelection"
        Me.trvCompTimeSelection.Size = New System.Drawing.Size(711, 292)
        Me.trvCompTimeSelection.TabIndex = 0
        '
        'cmdAddComparedTimeByreports
        '
        Me.cmdAddComparedTimeByreports.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAddComparedTimeByreports.Location = New System.Drawing.Point(489, 7)
        Me.cmdAddComparedTimeByreports.Name = "cmdAddComparedTimeByreports"
        Me.cmdAddComparedTimeByreports.Size = New System.Drawing.Size(130, 23)
        Me.cmdAddComparedTimeByreports.TabIndex = 0
        Me.cmdAddComparedTimeByreports.Text = "&Select time period(s)"
        Me.cmdAddComparedTimeByreports.UseVisualStyleBackColor = True
        '
        'cmdRemove
        '
        Me.cmdRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRemove.Location = New System.Drawing.Point(629, 7)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(75, 23)
        Me.cmdRemove.TabIndex = 1
        Me.cmdRemove.Text = "&Remove"
        Me.cmdRemove.UseVisualStyleBackColor = True
        '
        'ServerGroupBox
        '
        Me.ServerGroupBox.Controls.Add(Me.cmdBack)
        Me.ServerGroupBox.Controls.Add(Me.cmdNext)
        Me.ServerGroupBox.Controls.Add(Me.cmdFinish)
        Me.ServerGroupBox.Controls.Add(Me.cmdClose)
        Me.ServerGroupBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ServerGroupBox.Location = New System.Drawing.Point(0, 394)
        Me.ServerGroupBox.Name = "GroupBox1"
        Me.ServerGroupBox.Size = New System.Drawing.Size(710, 36)
        Me.ServerGroupBox.TabIndex = 19
        Me.ServerGroupBox.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(2, 61)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(706, 5)
        Me.GroupBox2.TabIndex = 20
        Me.GroupBox2.TabStop = False
        '
        'frmArchiveComparisonwizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(710, 430)
        Me.Controls.Add(Me.PnlServerSelByreports)
        Me.Controls.Add(Me.pnlRefSelByArchives)
        Me.Controls.Add(Me.pnlExportSettings)
        Me.Controls.Add(Me.pnlCompSelByArchives)
        Me.Controls.Add(Me.pnlCategorySelection)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.pnlCompTimeSelection)
        Me.Controls.Add(Me.ServerGroupBox)
        Me.Controls.Add(Me.SummaryPanel)
        Me.Controls.Add(Me.PnlRepSelByReports)
        Me.Controls.Add(Me.pnlBanner)
        Me.Controls.Add(Me.pnlRefServerTimeSelByreports)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmArchiveComparisonwizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Archive Comparison Wizard"
        Me.pnlBanner.ResumeLayout(False)
        Me.pnlBanner.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCategorySelection.ResumeLayout(False)
        Me.pnlCategorySelection.PerformLayout()
        Me.pnlRefSelByArchives.ResumeLayout(False)
        Me.spcont2RefSelection.Panel1.ResumeLayout(False)
        Me.spcont2RefSelection.Panel2.ResumeLayout(False)
        Me.spcont2RefSelection.ResumeLayout(False)
        Me.spCon3ByArchives.Panel1.ResumeLayout(False)
        Me.spCon3ByArchives.Panel2.ResumeLayout(False)
        Me.spCon3ByArchives.Panel2.PerformLayout()
        Me.spCon3ByArchives.ResumeLayout(False)
        Me.ToolStripReports.ResumeLayout(False)
        Me.ToolStripReports.PerformLayout()
        Me.toolstripShowReport.ResumeLayout(False)
        Me.toolstripShowReport.PerformLayout()
        Me.pnlExportSettings.ResumeLayout(False)
        Me.pnlExportSettings.PerformLayout()
        Me.gbExport.ResumeLayout(False)
        Me.gbExport.PerformLayout()
        Me.pnlCompSelByArchives.ResumeLayout(False)
        Me.spcontComparebyArchive.Panel1.ResumeLayout(False)
        Me.spcontComparebyArchive.Panel2.ResumeLayout(False)
        Me.spcontComparebyArchive.Panel2.PerformLayout()
        Me.spcontComparebyArchive.ResumeLayout(False)
        Me.spcontComparebyArchiveSeleItems.Panel1.ResumeLayout(False)
        Me.spcontComparebyArchiveSeleItems.Panel1.PerformLayout()
        Me.spcontComparebyArchiveSeleItems.Panel2.ResumeLayout(False)
        Me.spcontComparebyArchiveSeleItems.Panel2.PerformLayout()
        Me.spcontComparebyArchiveSeleItems.ResumeLayout(False)
        Me.NavigationToolStrip.ResumeLayout(False)
        Me.NavigationToolStrip.PerformLayout()
        Me.ToolStripShowCompReports.ResumeLayout(False)
        Me.ToolStripShowCompReports.PerformLayout()
        Me.SummaryPanel.ResumeLayout(False)
        Me.PnlRepSelByReports.ResumeLayout(False)
        Me.SpCon4RepSeleByReports.Panel1.ResumeLayout(False)
        Me.SpCon4RepSeleByReports.Panel1.PerformLayout()
        Me.SpCon4RepSeleByReports.Panel2.ResumeLayout(False)
        Me.SpCon4RepSeleByReports.ResumeLayout(False)
        Me.PnlServerSelByreports.ResumeLayout(False)
        Me.SpCon5ServerSelByreports.Panel1.ResumeLayout(False)
        Me.SpCon5ServerSelByreports.Panel2.ResumeLayout(False)
        Me.SpCon5ServerSelByreports.Panel2.PerformLayout()
        Me.SpCon5ServerSelByreports.ResumeLayout(False)
        Me.ContentPanel.ResumeLayout(False)
        CType(Me.dgServerSelByreports, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip4.ResumeLayout(False)
        Me.ToolStrip4.PerformLayout()
        Me.pnlRefServerTimeSelByreports.ResumeLayout(False)
        Me.spconRefServerTimeSelByreports.Panel1.ResumeLayout(False)
        Me.spconRefServerTimeSelByreports.Panel2.ResumeLayout(False)
        Me.spconRefServerTimeSelByreports.ResumeLayout(False)
        Me.pnlCompTimeSelection.ResumeLayout(False)
        Me.spconCompTimeSelectByreports.Panel1.ResumeLayout(False)
        Me.spconCompTimeSelectByreports.Panel2.ResumeLayout(False)
        Me.spconCompTimeSelectByreports.ResumeLayout(False)
        Me.ServerGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
