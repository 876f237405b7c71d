Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ArchiveComparedSelect
    Inherits Pelvera.Windows.Application.UI.FormView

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
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ArchiveComparedSelect))
        Me.ArchiveSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ArchiveNameTree = New System.Windows.Forms.TreeView()
        Me.ItemsSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.SelectAllCheckBox = New System.Windows.Forms.CheckBox()
        Me.ArchiveNameList = New System.Windows.Forms.ListView()
        Me.ArchiveDateColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ArchiveListToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ReportListTree = New System.Windows.Forms.TreeView()
        Me.ReportListToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ListReportsButton = New System.Windows.Forms.ToolStripButton()
        Me.SecondaryButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripShowCompReports = New System.Windows.Forms.ToolStrip()
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowReportsButton = New System.Windows.Forms.ToolStripButton()
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ArchiveSplitContainer.Panel1.SuspendLayout()
        Me.ArchiveSplitContainer.Panel2.SuspendLayout()
        Me.ArchiveSplitContainer.SuspendLayout()
        Me.ItemsSplitContainer.Panel1.SuspendLayout()
        Me.ItemsSplitContainer.Panel2.SuspendLayout()
        Me.ItemsSplitContainer.SuspendLayout()
        Me.ReportListToolStrip.SuspendLayout()
        Me.ToolStripShowCompReports.SuspendLayout()
        Me.SuspendLayout()
        '
        'ArchiveSplitContainer
        '
        Me.ArchiveSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArchiveSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ArchiveSplitContainer.Name = "spcontComparebyArchive"
        '
        'ArchiveSplitContainer.Panel1
        '
        Me.ArchiveSplitContainer.Panel1.Controls.Add(Me.ArchiveNameTree)
        '
        'ArchiveSplitContainer.Panel2
        '
        Me.ArchiveSplitContainer.Panel2.Controls.Add(Me.ItemsSplitContainer)
        Me.ArchiveSplitContainer.Panel2.Controls.Add(Me.ToolStripShowCompReports)
        Me.ArchiveSplitContainer.Size = New System.Drawing.Size(560, 255)
        Me.ArchiveSplitContainer.SplitterDistance = 148
        Me.ArchiveSplitContainer.TabIndex = 1
        '
        'ArchiveNameTree
        '
        Me.ArchiveNameTree.BackColor = System.Drawing.SystemColors.Window
        Me.ArchiveNameTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArchiveNameTree.FullRowSelect = True
        Me.ArchiveNameTree.HideSelection = False
        Me.ArchiveNameTree.ImageKey = "subnode"
        Me.ArchiveNameTree.Indent = 21
        Me.ArchiveNameTree.ItemHeight = 19
        Me.ArchiveNameTree.Location = New System.Drawing.Point(0, 0)
        Me.ArchiveNameTree.Name = "trvArchiveNameCompSelByArchives"
        Me.ArchiveNameTree.SelectedImageKey = "subnode"
        Me.ArchiveNameTree.Size = New System.Drawing.Size(148, 255)
        Me.ArchiveNameTree.TabIndex = 12
        '
        'ItemsSplitContainer
        '
        Me.ItemsSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemsSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ItemsSplitContainer.Name = "spcontComparebyArchiveSeleItems"
        '
        'ItemsSplitContainer.Panel1
        '
        Me.ItemsSplitContainer.Panel1.Controls.Add(Me.SelectAllCheckBox)
        Me.ItemsSplitContainer.Panel1.Controls.Add(Me.ArchiveNameList)
        Me.ItemsSplitContainer.Panel1.Controls.Add(Me.ArchiveListToolStrip)
        '
        'ItemsSplitContainer.Panel2
        '
        Me.ItemsSplitContainer.Panel2.Controls.Add(Me.ReportListTree)
        Me.ItemsSplitContainer.Panel2.Controls.Add(Me.ReportListToolStrip)
        Me.ItemsSplitContainer.Size = New System.Drawing.Size(384, 255)
        Me.ItemsSplitContainer.SplitterDistance = 164
        Me.ItemsSplitContainer.TabIndex = 2
        '
        'SelectAllCheckBox
        '
        Me.SelectAllCheckBox.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.SelectAllCheckBox.AutoSize = True
        Me.SelectAllCheckBox.Location = New System.Drawing.Point(3, 235)
        Me.SelectAllCheckBox.Name = "ChkSelallCompSelByArchives"
        Me.SelectAllCheckBox.Size = New System.Drawing.Size(68, 17)
        Me.SelectAllCheckBox.TabIndex = 14
        Me.SelectAllCheckBox.Text = "Select all"
        Me.SelectAllCheckBox.UseVisualStyleBackColor = True
        '
        'ArchiveNameList
        '
        Me.ArchiveNameList.CheckBoxes = True
        Me.ArchiveNameList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ArchiveDateColumn})
        Me.ArchiveNameList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArchiveNameList.FullRowSelect = True
        Me.ArchiveNameList.HideSelection = False
        Me.ArchiveNameList.Location = New System.Drawing.Point(0, 0)
        Me.ArchiveNameList.Name = "lstvArchiveNameCompSelByArchives"
        Me.ArchiveNameList.Size = New System.Drawing.Size(164, 230)
        Me.ArchiveNameList.TabIndex = 13
        Me.ArchiveNameList.UseCompatibleStateImageBehavior = False
        Me.ArchiveNameList.View = System.Windows.Forms.View.Details
        '
        'ArchiveDateColumn
        '
        Me.ArchiveDateColumn.Text = "Archives by date"
        Me.ArchiveDateColumn.Width = 363
        '
        'ArchiveListToolStrip
        '
        Me.ArchiveListToolStrip.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ArchiveListToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ArchiveListToolStrip.Location = New System.Drawing.Point(0, 230)
        Me.ArchiveListToolStrip.Name = "ToolStrip3"
        Me.ArchiveListToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ArchiveListToolStrip.Size = New System.Drawing.Size(164, 25)
        Me.ArchiveListToolStrip.TabIndex = 5
        Me.ArchiveListToolStrip.Text = "ToolStrip3"
        '
        'ReportListTree
        '
        Me.ReportListTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportListTree.FullRowSelect = True
        Me.ReportListTree.HideSelection = False
        Me.ReportListTree.Location = New System.Drawing.Point(0, 25)
        Me.ReportListTree.Name = "trvReportListCompSelByArchives"
        Me.ReportListTree.Size = New System.Drawing.Size(216, 230)
        Me.ReportListTree.TabIndex = 15
        '
        'ReportListToolStrip
        '
        Me.ReportListToolStrip.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ReportListToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ReportListToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ListReportsButton, Me.SecondaryButton})
        Me.ReportListToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ReportListToolStrip.Name = "ToolStrip2"
        Me.ReportListToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ReportListToolStrip.Size = New System.Drawing.Size(216, 25)
        Me.ReportListToolStrip.TabIndex = 0
        Me.ReportListToolStrip.Text = "ToolStrip2"
        '
        'ListReportsButton
        '
        Me.ListReportsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ListReportsButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ListReportsButton.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ListReportsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ListReportsButton.Name = "ToolStripButton1"
        Me.ListReportsButton.Size = New System.Drawing.Size(90, 22)
        Me.ListReportsButton.Text = "List of reports"
        '
        'SecondaryButton
        '
        Me.SecondaryButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.SecondaryButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SecondaryButton.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.SecondaryButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SecondaryButton.Name = "ToolStripButton2"
        Me.SecondaryButton.Size = New System.Drawing.Size(23, 22)
        Me.SecondaryButton.Text = "ToolStripButton2"
        '
        'ToolStripShowCompReports
        '
        Me.ToolStripShowCompReports.Dock = System.Windows.Forms.DockStyle.Right
        Me.ToolStripShowCompReports.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripShowCompReports.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FirstSeparator, Me.ShowReportsButton, Me.SecondSeparator})
        Me.ToolStripShowCompReports.Location = New System.Drawing.Point(384, 0)
        Me.ToolStripShowCompReports.Name = "ToolStripShowCompReports"
        Me.ToolStripShowCompReports.Size = New System.Drawing.Size(24, 255)
        Me.ToolStripShowCompReports.TabIndex = 1
        Me.ToolStripShowCompReports.Text = "ToolStrip1"
        '
        'FirstSeparator
        '
        Me.FirstSeparator.Name = "ToolStripSeparator4"
        Me.FirstSeparator.Size = New System.Drawing.Size(21, 6)
        '
        'ShowReportsButton
        '
        Me.ShowReportsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ShowReportsButton.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.ShowReportsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ShowReportsButton.Name = "ToolStripButton3"
        Me.ShowReportsButton.Size = New System.Drawing.Size(21, 78)
        Me.ShowReportsButton.Text = "Show Reports"
        Me.ShowReportsButton.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'SecondSeparator
        '
        Me.SecondSeparator.Name = "ToolStripSeparator3"
        Me.SecondSeparator.Size = New System.Drawing.Size(21, 6)
        '
        'ArchiveComparedSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ArchiveSplitContainer)
        Me.Name = "ArchiveComparedSelect"
        Me.Size = New System.Drawing.Size(560, 255)
        Me.ArchiveSplitContainer.Panel1.ResumeLayout(False)
        Me.ArchiveSplitContainer.Panel2.ResumeLayout(False)
        Me.ArchiveSplitContainer.Panel2.PerformLayout()
        Me.ArchiveSplitContainer.ResumeLayout(False)
        Me.ItemsSplitContainer.Panel1.ResumeLayout(False)
        Me.ItemsSplitContainer.Panel1.PerformLayout()
        Me.ItemsSplitContainer.Panel2.ResumeLayout(False)
        Me.ItemsSplitContainer.Panel2.PerformLayout()
        Me.ItemsSplitContainer.ResumeLayout(False)
        Me.ReportListToolStrip.ResumeLayout(False)
        Me.ReportListToolStrip.PerformLayout()
        Me.ToolStripShowCompReports.ResumeLayout(False)
        Me.ToolStripShowCompReports.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ArchiveSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ArchiveNameTree As System.Windows.Forms.TreeView
    Friend WithEvents ItemsSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents SelectAllCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ArchiveNameList As System.Windows.Forms.ListView
    Friend WithEvents ArchiveDateColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents ArchiveListToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ReportListTree As System.Windows.Forms.TreeView
    Friend WithEvents ReportListToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ListReportsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SecondaryButton As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripShowCompReports As System.Windows.Forms.ToolStrip
    Friend WithEvents FirstSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ShowReportsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SecondSeparator As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
