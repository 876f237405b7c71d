Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmComparison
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmComparison))
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ExportButton = New System.Windows.Forms.ToolStripButton()
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.PrintButton = New System.Windows.Forms.ToolStripButton()
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.PaddingLabel = New System.Windows.Forms.ToolStripLabel()
        Me.ColorNoteLabel = New System.Windows.Forms.ToolStripLabel()
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ReportsTree = New System.Windows.Forms.TreeView()
        Me.TreeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.DetailSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ReferenceGroupBox = New System.Windows.Forms.GroupBox()
        Me.ComparedArchiveComboBox = New System.Windows.Forms.ComboBox()
        Me.ReferenceArchiveTextBox = New System.Windows.Forms.TextBox()
        Me.ComparedArchiveLabel = New System.Windows.Forms.Label()
        Me.ReferenceArchiveLabel = New System.Windows.Forms.Label()
        Me.ResultGrid = New System.Windows.Forms.DataGridView()
        Me.CategoryTabControl = New System.Windows.Forms.TabControl()
        Me.AddedTabPage = New System.Windows.Forms.TabPage()
        Me.DeletedTabPage = New System.Windows.Forms.TabPage()
        Me.ModifiedTabPage = New System.Windows.Forms.TabPage()
        Me.NoItemPanel = New System.Windows.Forms.Panel()
        Me.CoverPanel = New System.Windows.Forms.Panel()
        Me.ItemsLabel = New System.Windows.Forms.Label()
        Me.NoDataLabel = New System.Windows.Forms.Label()
        Me.MainToolStrip.SuspendLayout()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.DetailSplitContainer.Panel1.SuspendLayout()
        Me.DetailSplitContainer.Panel2.SuspendLayout()
        Me.DetailSplitContainer.SuspendLayout()
        Me.ReferenceGroupBox.SuspendLayout()
        CType(Me.ResultGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CategoryTabControl.SuspendLayout()
        Me.NoItemPanel.SuspendLayout()
        Me.CoverPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainToolStrip
        '
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportButton, Me.FirstSeparator, Me.PrintButton, Me.SecondSeparator, Me.PaddingLabel, Me.ColorNoteLabel})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "ToolStrip1"
        Me.MainToolStrip.Size = New System.Drawing.Size(742, 25)
        Me.MainToolStrip.TabIndex = 1
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'ExportButton
        '
        Me.ExportButton.Image = CType(resources.GetObject("ExportToolStripButton.Image"), System.Drawing.Image)
        Me.ExportButton.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ExportButton.Name = "ExportToolStripButton"
        Me.ExportButton.Size = New System.Drawing.Size(59, 22)
        Me.ExportButton.Text = "Export"
        '
        'FirstSeparator
        '
        Me.FirstSeparator.Name = "ToolStripSeparator1"
        Me.FirstSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'PrintButton
        '
        Me.PrintButton.Image = CType(resources.GetObject("PrintToolStripButton.Image"), System.Drawing.Image)
        Me.PrintButton.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.PrintButton.Name = "PrintToolStripButton"
        Me.PrintButton.Size = New System.Drawing.Size(91, 22)
        Me.PrintButton.Text = "Print\Preview"
        '
        'SecondSeparator
        '
        Me.SecondSeparator.Name = "ToolStripSeparator2"
        Me.SecondSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'PaddingLabel
        '
        Me.PaddingLabel.Name = "ToolStripLabel2"
        Me.PaddingLabel.Size = New System.Drawing.Size(139, 22)
        Me.PaddingLabel.Text = "                                            "
        '
        'ColorNoteLabel
        '
        Me.ColorNoteLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ColorNoteLabel.ForeColor = System.Drawing.Color.Red
        Me.ColorNoteLabel.Name = "ToolStripLabel1"
        Me.ColorNoteLabel.Size = New System.Drawing.Size(170, 22)
        Me.ColorNoteLabel.Text = """Differences are displayed in Red"""
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer.Location = New System.Drawing.Point(0, 25)
        Me.MainSplitContainer.Name = "SplitContainer1"
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.ReportsTree)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.DetailSplitContainer)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.CoverPanel)
        Me.MainSplitContainer.Size = New System.Drawing.Size(742, 387)
        Me.MainSplitContainer.SplitterDistance = 159
        Me.MainSplitContainer.TabIndex = 2
        '
        'ReportsTree
        '
        Me.ReportsTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportsTree.FullRowSelect = True
        Me.ReportsTree.HideSelection = False
        Me.ReportsTree.ImageKey = "root2"
        Me.ReportsTree.ImageList = Me.TreeImageList
        Me.ReportsTree.Location = New System.Drawing.Point(0, 0)
        Me.ReportsTree.Name = "ReportsTreeView"
        Me.ReportsTree.SelectedImageIndex = 2
        Me.ReportsTree.Size = New System.Drawing.Size(159, 387)
        Me.ReportsTree.TabIndex = 0
        '
        'TreeImageList
        '
        Me.TreeImageList.ImageStream = CType(resources.GetObject("TreeImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.TreeImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.TreeImageList.Images.SetKeyName(0, "root")
        Me.TreeImageList.Images.SetKeyName(1, "root21")
        Me.TreeImageList.Images.SetKeyName(2, "root2")
        Me.TreeImageList.Images.SetKeyName(3, "root1")
        '
        'DetailSplitContainer
        '
        Me.DetailSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.DetailSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.DetailSplitContainer.Name = "SplitContainer2"
        Me.DetailSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'DetailSplitContainer.Panel1
        '
        Me.DetailSplitContainer.Panel1.Controls.Add(Me.ReferenceGroupBox)
        '
        'DetailSplitContainer.Panel2
        '
        Me.DetailSplitContainer.Panel2.Controls.Add(Me.ResultGrid)
        Me.DetailSplitContainer.Panel2.Controls.Add(Me.CategoryTabControl)
        Me.DetailSplitContainer.Panel2.Controls.Add(Me.NoItemPanel)
        Me.DetailSplitContainer.Size = New System.Drawing.Size(579, 387)
        Me.DetailSplitContainer.SplitterDistance = 89
        Me.DetailSplitContainer.TabIndex = 0
        '
        'ReferenceGroupBox
        '
        Me.ReferenceGroupBox.Controls.Add(Me.ComparedArchiveComboBox)
        Me.ReferenceGroupBox.Controls.Add(Me.ReferenceArchiveTextBox)
        Me.ReferenceGroupBox.Controls.Add(Me.ComparedArchiveLabel)
        Me.ReferenceGroupBox.Controls.Add(Me.ReferenceArchiveLabel)
        Me.ReferenceGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReferenceGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.ReferenceGroupBox.Name = "GroupBox1"
        Me.ReferenceGroupBox.Size = New System.Drawing.Size(579, 89)
        Me.ReferenceGroupBox.TabIndex = 0
        Me.ReferenceGroupBox.TabStop = False
        '
        'ComparedArchiveComboBox
        '
        Me.ComparedArchiveComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComparedArchiveComboBox.FormattingEnabled = True
        Me.ComparedArchiveComboBox.Location = New System.Drawing.Point(118, 49)
        Me.ComparedArchiveComboBox.Name = "Comparedarchives"
        Me.ComparedArchiveComboBox.Size = New System.Drawing.Size(206, 21)
        Me.ComparedArchiveComboBox.TabIndex = 8
        '
        'ReferenceArchiveTextBox
        '
        Me.ReferenceArchiveTextBox.Location = New System.Drawing.Point(117, 13)
        Me.ReferenceArchiveTextBox.Name = "txtReferencearchive"
        Me.ReferenceArchiveTextBox.ReadOnly = True
        Me.ReferenceArchiveTextBox.Size = New System.Drawing.Size(207, 20)
        Me.ReferenceArchiveTextBox.TabIndex = 2
        '
        'ComparedArchiveLabel
        '
        Me.ComparedArchiveLabel.AutoSize = True
        Me.ComparedArchiveLabel.Location = New System.Drawing.Point(15, 49)
        Me.ComparedArchiveLabel.Name = "Label2"
        Me.ComparedArchiveLabel.Size = New System.Drawing.Size(97, 13)
        Me.ComparedArchiveLabel.TabIndex = 1
        Me.ComparedArchiveLabel.Text = "Compared  Archive"
        '
        'ReferenceArchiveLabel
        '
        Me.ReferenceArchiveLabel.AutoSize = True
        Me.ReferenceArchiveLabel.Location = New System.Drawing.Point(15, 16)
        Me.ReferenceArchiveLabel.Name = "Label1"
        Me.ReferenceArchiveLabel.Size = New System.Drawing.Size(99, 13)
        Me.ReferenceArchiveLabel.TabIndex = 0
        Me.ReferenceArchiveLabel.Text = "Reference  Archive"
        '
        'ResultGrid
        '
        Me.ResultGrid.AllowUserToAddRows = False
        Me.ResultGrid.AllowUserToDeleteRows = False
        Me.ResultGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.ResultGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ResultGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ResultGrid.Location = New System.Drawing.Point(0, 23)
        Me.ResultGrid.Name = "dgComparedresult"
        Me.ResultGrid.ReadOnly = True
        Me.ResultGrid.RowHeadersVisible = False
        Me.ResultGrid.Size = New System.Drawing.Size(579, 271)
        Me.ResultGrid.TabIndex = 2
        '
        'CategoryTabControl
        '
        Me.CategoryTabControl.Controls.Add(Me.AddedTabPage)
        Me.CategoryTabControl.Controls.Add(Me.DeletedTabPage)
        Me.CategoryTabControl.Controls.Add(Me.ModifiedTabPage)
        Me.CategoryTabControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.CategoryTabControl.Location = New System.Drawing.Point(0, 0)
        Me.CategoryTabControl.Name = "CategoryTabControl"
        Me.CategoryTabControl.SelectedIndex = 0
        Me.CategoryTabControl.Size = New System.Drawing.Size(579, 23)
        Me.CategoryTabControl.TabIndex = 1
        '
        'AddedTabPage
        '
        Me.AddedTabPage.Location = New System.Drawing.Point(4, 22)
        Me.AddedTabPage.Name = "TabPage1"
        Me.AddedTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.AddedTabPage.Size = New System.Drawing.Size(571, 0)
        Me.AddedTabPage.TabIndex = 0
        Me.AddedTabPage.Text = "Added records"
        Me.AddedTabPage.UseVisualStyleBackColor = True
        '
        'DeletedTabPage
        '
        Me.DeletedTabPage.Location = New System.Drawing.Point(4, 22)
        Me.DeletedTabPage.Name = "TabPage2"
        Me.DeletedTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.DeletedTabPage.Size = New System.Drawing.Size(571, 0)
        Me.DeletedTabPage.TabIndex = 1
        Me.DeletedTabPage.Text = "Deleted records"
        Me.DeletedTabPage.UseVisualStyleBackColor = True
        '
        'ModifiedTabPage
        '
        Me.ModifiedTabPage.Location = New System.Drawing.Point(4, 22)
        Me.ModifiedTabPage.Name = "TabPage3"
        Me.ModifiedTabPage.Size = New System.Drawing.Size(571, 0)
        Me.ModifiedTabPage.TabIndex = 2
        Me.ModifiedTabPage.Text = "Modified records"
        Me.ModifiedTabPage.UseVisualStyleBackColor = True
        '
        'NoItemPanel
        '
        Me.NoItemPanel.Controls.Add(Me.NoDataLabel)
        Me.NoItemPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NoItemPanel.Location = New System.Drawing.Point(0, 0)
        Me.NoItemPanel.Name = "NoitemPanel"
        Me.NoItemPanel.Size = New System.Drawing.Size(579, 294)
        Me.NoItemPanel.TabIndex = 3
        '
        'CoverPanel
        '
        Me.CoverPanel.Controls.Add(Me.ItemsLabel)
        Me.CoverPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CoverPanel.Location = New System.Drawing.Point(0, 0)
        Me.CoverPanel.Name = "EntireCoverPanel"
        Me.CoverPanel.Size = New System.Drawing.Size(579, 387)
        Me.CoverPanel.TabIndex = 9
        '
        'ItemsLabel
        '
        Me.ItemsLabel.AutoSize = True
        Me.ItemsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ItemsLabel.Location = New System.Drawing.Point(65, 62)
        Me.ItemsLabel.Name = "Label3"
        Me.ItemsLabel.Size = New System.Drawing.Size(540, 13)
        Me.ItemsLabel.TabIndex = 0
        Me.ItemsLabel.Text = "There are items to display.Please select a report in the treeview to view the com" & _
            "pared results."
        '
        'NoDataLabel
        '
        Me.NoDataLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NoDataLabel.AutoSize = True
        Me.NoDataLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NoDataLabel.Location = New System.Drawing.Point(89, 43)
        Me.NoDataLabel.Name = "lblNodata"
        Me.NoDataLabel.Size = New System.Drawing.Size(142, 13)
        Me.NoDataLabel.TabIndex = 0
        Me.NoDataLabel.Text = "No changes were found"
        '
        'frmComparison
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(742, 412)
        Me.Controls.Add(Me.MainSplitContainer)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Name = "frmComparison"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Archive Comparison"
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        Me.MainSplitContainer.ResumeLayout(False)
        Me.DetailSplitContainer.Panel1.ResumeLayout(False)
        Me.DetailSplitContainer.Panel2.ResumeLayout(False)
        Me.DetailSplitContainer.ResumeLayout(False)
        Me.ReferenceGroupBox.ResumeLayout(False)
        Me.ReferenceGroupBox.PerformLayout()
        CType(Me.ResultGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CategoryTabControl.ResumeLayout(False)
        Me.NoItemPanel.ResumeLayout(False)
        Me.NoItemPanel.PerformLayout()
        Me.CoverPanel.ResumeLayout(False)
        Me.CoverPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ReportsTree As System.Windows.Forms.TreeView
    Friend WithEvents DetailSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ReferenceGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ExportButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FirstSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SecondSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ReferenceArchiveTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ComparedArchiveLabel As System.Windows.Forms.Label
    Friend WithEvents ReferenceArchiveLabel As System.Windows.Forms.Label
    Friend WithEvents ComparedArchiveComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents CategoryTabControl As System.Windows.Forms.TabControl
    Friend WithEvents AddedTabPage As System.Windows.Forms.TabPage
    Friend WithEvents DeletedTabPage As System.Windows.Forms.TabPage
    Friend WithEvents ResultGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ModifiedTabPage As System.Windows.Forms.TabPage
    Friend WithEvents NoItemPanel As System.Windows.Forms.Panel
    Friend WithEvents CoverPanel As System.Windows.Forms.Panel
    Friend WithEvents ItemsLabel As System.Windows.Forms.Label
    Friend WithEvents ColorNoteLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents PaddingLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents TreeImageList As System.Windows.Forms.ImageList
    Friend WithEvents NoDataLabel As System.Windows.Forms.Label

End Class
End Namespace
