Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHistoryWindow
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHistoryWindow))
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.RefreshButton = New System.Windows.Forms.ToolStripButton()
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.RemoveButton = New System.Windows.Forms.ToolStripButton()
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ClearAllButton = New System.Windows.Forms.ToolStripButton()
        Me.GridPanel = New System.Windows.Forms.Panel()
        Me.HistoryGrid = New System.Windows.Forms.DataGridView()
        Me.EmptyPanel = New System.Windows.Forms.Panel()
        Me.EmptyLabel = New System.Windows.Forms.Label()
        Me.MainToolStrip.SuspendLayout()
        Me.GridPanel.SuspendLayout()
        CType(Me.HistoryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EmptyPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainToolStrip
        '
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshButton, Me.FirstSeparator, Me.RemoveButton, Me.SecondSeparator, Me.ClearAllButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "ToolStrip1"
        Me.MainToolStrip.Size = New System.Drawing.Size(667, 25)
        Me.MainToolStrip.TabIndex = 0
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'RefreshButton
        '
        Me.RefreshButton.Image = CType(resources.GetObject("RefreshToolStripButton.Image"), System.Drawing.Image)
        Me.RefreshButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshButton.Name = "RefreshToolStripButton"
        Me.RefreshButton.Size = New System.Drawing.Size(102, 22)
        Me.RefreshButton.Text = "&Refresh History"
        '
        'FirstSeparator
        '
        Me.FirstSeparator.Name = "ToolStripSeparator1"
        Me.FirstSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'RemoveButton
        '
        Me.RemoveButton.Image = CType(resources.GetObject("RemoveHistory.Image"), System.Drawing.Image)
        Me.RemoveButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemoveButton.Name = "RemoveHistory"
        Me.RemoveButton.Size = New System.Drawing.Size(103, 22)
        Me.RemoveButton.Text = "&Remove History"
        '
        'SecondSeparator
        '
        Me.SecondSeparator.Name = "ToolStripSeparator2"
        Me.SecondSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'ClearAllButton
        '
        Me.ClearAllButton.AutoSize = False
        Me.ClearAllButton.Image = CType(resources.GetObject("ClearallToolStripButton.Image"), System.Drawing.Image)
        Me.ClearAllButton.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ClearAllButton.Name = "ClearallToolStripButton"
        Me.ClearAllButton.Size = New System.Drawing.Size(103, 22)
        Me.ClearAllButton.Text = "&Cleanup History"
        '
        'GridPanel
        '
        Me.GridPanel.Controls.Add(Me.HistoryGrid)
        Me.GridPanel.Controls.Add(Me.EmptyPanel)
        Me.GridPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridPanel.Location = New System.Drawing.Point(0, 25)
        Me.GridPanel.Name = "Panel1"
        Me.GridPanel.Size = New System.Drawing.Size(667, 318)
        Me.GridPanel.TabIndex = 1
        '
        'HistoryGrid
        '
        Me.HistoryGrid.AllowUserToAddRows = False
        Me.HistoryGrid.AllowUserToDeleteRows = False
        Me.HistoryGrid.AllowUserToResizeRows = False
        Me.HistoryGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.HistoryGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.HistoryGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HistoryGrid.Location = New System.Drawing.Point(0, 0)
        Me.HistoryGrid.MultiSelect = False
        Me.HistoryGrid.Name = "dgHistory"
        Me.HistoryGrid.RowHeadersVisible = False
        Me.HistoryGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.HistoryGrid.Size = New System.Drawing.Size(667, 318)
        Me.HistoryGrid.TabIndex = 0
        '
        'EmptyPanel
        '
        Me.EmptyPanel.Controls.Add(Me.EmptyLabel)
        Me.EmptyPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmptyPanel.Location = New System.Drawing.Point(0, 0)
        Me.EmptyPanel.Name = "Panel2"
        Me.EmptyPanel.Size = New System.Drawing.Size(667, 318)
        Me.EmptyPanel.TabIndex = 1
        '
        'EmptyLabel
        '
        Me.EmptyLabel.AutoSize = True
        Me.EmptyLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmptyLabel.Location = New System.Drawing.Point(174, 43)
        Me.EmptyLabel.Name = "Label1"
        Me.EmptyLabel.Size = New System.Drawing.Size(248, 13)
        Me.EmptyLabel.TabIndex = 0
        Me.EmptyLabel.Text = "There are no history items recorded so far."
        '
        'frmHistoryWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(667, 343)
        Me.Controls.Add(Me.GridPanel)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmHistoryWindow"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Archive History"
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.GridPanel.ResumeLayout(False)
        CType(Me.HistoryGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EmptyPanel.ResumeLayout(False)
        Me.EmptyPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents GridPanel As System.Windows.Forms.Panel
    Friend WithEvents HistoryGrid As System.Windows.Forms.DataGridView
    Friend WithEvents EmptyPanel As System.Windows.Forms.Panel
    Friend WithEvents EmptyLabel As System.Windows.Forms.Label
    Friend WithEvents RefreshButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FirstSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ClearAllButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RemoveButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SecondSeparator As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
