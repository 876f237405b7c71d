Imports Pelvera.Windows.Application

Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ArchiveReferenceSelect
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
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ArchiveReferenceSelect))
        Me.MainSplit = New System.Windows.Forms.SplitContainer
        Me.RefNameTree = New System.Windows.Forms.TreeView
        Me.ArchiveSplit = New System.Windows.Forms.SplitContainer
        Me.ArchiveList = New System.Windows.Forms.ListView
        Me.DetailsColumn = New System.Windows.Forms.ColumnHeader
        Me.ReportTree = New System.Windows.Forms.TreeView
        Me.ReportsToolStrip = New System.Windows.Forms.ToolStrip
        Me.ReportsLabel = New System.Windows.Forms.ToolStripLabel
        Me.HideButton = New System.Windows.Forms.ToolStripButton
        Me.ShowReportToolStrip = New System.Windows.Forms.ToolStrip
        Me.ShowSeparatorTop = New System.Windows.Forms.ToolStripSeparator
        Me.ShowButton = New System.Windows.Forms.ToolStripButton
        Me.ShowSeparatorBottom = New System.Windows.Forms.ToolStripSeparator
        Me.MainSplit.Panel1.SuspendLayout()
        Me.MainSplit.Panel2.SuspendLayout()
        Me.MainSplit.SuspendLayout()
        Me.ArchiveSplit.Panel1.SuspendLayout()
        Me.ArchiveSplit.Panel2.SuspendLayout()
        Me.ArchiveSplit.SuspendLayout()
        Me.ReportsToolStrip.SuspendLayout()
        Me.ShowReportToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainSplit
        '
        Me.MainSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplit.Location = New System.Drawing.Point(0, 0)
        Me.MainSplit.Name = "spcont2RefSelection"
        '
        'MainSplit.Panel1
        '
        Me.MainSplit.Panel1.Controls.Add(Me.RefNameTree)
        '
        'MainSplit.Panel2
        '
        Me.MainSplit.Panel2.Controls.Add(Me.ArchiveSplit)
        Me.MainSplit.Panel2.Controls.Add(Me.ShowReportToolStrip)
        Me.MainSplit.Size = New System.Drawing.Size(560, 255)
        Me.MainSplit.SplitterDistance = 160
        Me.MainSplit.TabIndex = 1
        '
        'RefNameTree
        '
        Me.RefNameTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RefNameTree.FullRowSelect = True
        Me.RefNameTree.HideSelection = False
        Me.RefNameTree.ImageKey = "subnode"
        Me.RefNameTree.Indent = 21
        Me.RefNameTree.ItemHeight = 19
        Me.RefNameTree.Location = New System.Drawing.Point(0, 0)
        Me.RefNameTree.Name = "trvRefNameSelByArchives"
        Me.RefNameTree.SelectedImageKey = "subnode"
        Me.RefNameTree.Size = New System.Drawing.Size(160, 255)
        Me.RefNameTree.TabIndex = 1
        '
        'ArchiveSplit
        '
        Me.ArchiveSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArchiveSplit.Location = New System.Drawing.Point(0, 0)
        Me.ArchiveSplit.Name = "spCon3ByArchives"
        '
        'ArchiveSplit.Panel1
        '
        Me.ArchiveSplit.Panel1.Controls.Add(Me.ArchiveList)
        '
        'ArchiveSplit.Panel2
        '
        Me.ArchiveSplit.Panel2.Controls.Add(Me.ReportTree)
        Me.ArchiveSplit.Panel2.Controls.Add(Me.ReportsToolStrip)
        Me.ArchiveSplit.Size = New System.Drawing.Size(372, 255)
        Me.ArchiveSplit.SplitterDistance = 153
        Me.ArchiveSplit.TabIndex = 6
        '
        'ArchiveList
        '
        Me.ArchiveList.CheckBoxes = True
        Me.ArchiveList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.DetailsColumn})
        Me.ArchiveList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArchiveList.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ArchiveList.FullRowSelect = True
        Me.ArchiveList.HideSelection = False
        Me.ArchiveList.Location = New System.Drawing.Point(0, 0)
        Me.ArchiveList.Name = "lstRefArchiveNameSelectionByArchives"
        Me.ArchiveList.Size = New System.Drawing.Size(153, 255)
        Me.ArchiveList.TabIndex = 2
        Me.ArchiveList.UseCompatibleStateImageBehavior = False
        Me.ArchiveList.View = System.Windows.Forms.View.Details
        '
        'DetailsColumn
        '
        Me.DetailsColumn.Text = "Exported details"
        Me.DetailsColumn.Width = 465
        '
        'ReportTree
        '
        Me.ReportTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportTree.Location = New System.Drawing.Point(0, 25)
        Me.ReportTree.Name = "trvReportlistRefSeleByArchives"
        Me.ReportTree.Size = New System.Drawing.Size(215, 230)
        Me.ReportTree.TabIndex = 3
        '
        'ReportsToolStrip
        '
        Me.ReportsToolStrip.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ReportsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ReportsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReportsLabel, Me.HideButton})
        Me.ReportsToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ReportsToolStrip.Name = "ToolStripReports"
        Me.ReportsToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ReportsToolStrip.Size = New System.Drawing.Size(215, 25)
        Me.ReportsToolStrip.TabIndex = 4
        Me.ReportsToolStrip.Text = "ToolStrip1"
        '
        'ReportsLabel
        '
        Me.ReportsLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ReportsLabel.Name = "ToolStripLabel1"
        Me.ReportsLabel.Size = New System.Drawing.Size(89, 22)
        Me.ReportsLabel.Text = "List of reports "
        '
        'HideButton
        '
        Me.HideButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.HideButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HideButton.Image = CType(resources.GetObject("TlbutHide.Image"), System.Drawing.Image)
        Me.HideButton.ImageTransparentColor = System.Drawing.SystemColors.ControlLightLight
        Me.HideButton.Name = "TlbutHide"
        Me.HideButton.Size = New System.Drawing.Size(23, 22)
        Me.HideButton.Text = "ToolStripButton3"
        Me.HideButton.ToolTipText = "Hide "
        '
        'ShowReportToolStrip
        '
        Me.ShowReportToolStrip.AutoSize = False
        Me.ShowReportToolStrip.CanOverflow = False
        Me.ShowReportToolStrip.Dock = System.Windows.Forms.DockStyle.Right
        Me.ShowReportToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ShowReportToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowSeparatorTop, Me.ShowButton, Me.ShowSeparatorBottom})
        Me.ShowReportToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ShowReportToolStrip.Location = New System.Drawing.Point(372, 0)
        Me.ShowReportToolStrip.Name = "toolstripShowReport"
        Me.ShowReportToolStrip.Size = New System.Drawing.Size(24, 255)
        Me.ShowReportToolStrip.TabIndex = 5
        Me.ShowReportToolStrip.Text = "ToolStrip5"
        Me.ShowReportToolStrip.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'ShowSeparatorTop
        '
        Me.ShowSeparatorTop.Name = "ToolStripSeparator2"
        Me.ShowSeparatorTop.Size = New System.Drawing.Size(22, 6)
        Me.ShowSeparatorTop.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'ShowButton
        '
        Me.ShowButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ShowButton.ImageTransparentColor = System.Drawing.Color.LightGray
        Me.ShowButton.Name = "toolstripShow"
        Me.ShowButton.Size = New System.Drawing.Size(22, 70)
        Me.ShowButton.Text = "Show report"
        Me.ShowButton.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        Me.ShowButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ShowSeparatorBottom
        '
        Me.ShowSeparatorBottom.Name = "ToolStripSeparator1"
        Me.ShowSeparatorBottom.Size = New System.Drawing.Size(22, 6)
        Me.ShowSeparatorBottom.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        '
        'ArchiveReferenceSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MainSplit)
        Me.Name = "ArchiveReferenceSelect"
        Me.Size = New System.Drawing.Size(560, 255)
        Me.MainSplit.Panel1.ResumeLayout(False)
        Me.MainSplit.Panel2.ResumeLayout(False)
        Me.MainSplit.ResumeLayout(False)
        Me.ArchiveSplit.Panel1.ResumeLayout(False)
        Me.ArchiveSplit.Panel2.ResumeLayout(False)
        Me.ArchiveSplit.Panel2.PerformLayout()
        Me.ArchiveSplit.ResumeLayout(False)
        Me.ReportsToolStrip.ResumeLayout(False)
        Me.ReportsToolStrip.PerformLayout()
        Me.ShowReportToolStrip.ResumeLayout(False)
        Me.ShowReportToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents RefNameTree As System.Windows.Forms.TreeView
    Friend WithEvents ArchiveSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents ArchiveList As System.Windows.Forms.ListView
    Friend WithEvents DetailsColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents ReportTree As System.Windows.Forms.TreeView
    Friend WithEvents ReportsToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ReportsLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents HideButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ShowReportToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ShowSeparatorTop As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ShowButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ShowSeparatorBottom As System.Windows.Forms.ToolStripSeparator

End Class
End Namespace
