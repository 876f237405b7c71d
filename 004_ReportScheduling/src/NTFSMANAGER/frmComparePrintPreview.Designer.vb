Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmComparePrintPreview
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmComparePrintPreview))
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip
        Me.ExportButton = New System.Windows.Forms.ToolStripButton
        Me.PageSetupButton = New System.Windows.Forms.ToolStripButton
        Me.PrintButton = New System.Windows.Forms.ToolStripButton
        Me.PreviewButton = New System.Windows.Forms.ToolStripButton
        Me.PreviewPanel = New System.Windows.Forms.Panel
        Me.PreviewBrowser = New System.Windows.Forms.WebBrowser
        Me.PrintDialogBox = New System.Windows.Forms.PrintDialog
        Me.PageSetupDialogBox = New System.Windows.Forms.PageSetupDialog
        Me.MainToolStrip.SuspendLayout()
        Me.PreviewPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainToolStrip
        '
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportButton, Me.PageSetupButton, Me.PrintButton, Me.PreviewButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "ToolStrip1"
        Me.MainToolStrip.Size = New System.Drawing.Size(500, 25)
        Me.MainToolStrip.TabIndex = 0
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'ExportButton
        '
        Me.ExportButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ExportButton.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ExportButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ExportButton.Name = "ToolStripButton1"
        Me.ExportButton.Size = New System.Drawing.Size(43, 22)
        Me.ExportButton.Text = "Export"
        '
        'PageSetupButton
        '
        Me.PageSetupButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.PageSetupButton.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.PageSetupButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PageSetupButton.Name = "ToolStripButton2"
        Me.PageSetupButton.Size = New System.Drawing.Size(62, 22)
        Me.PageSetupButton.Text = "Pagesetup"
        '
        'PrintButton
        '
        Me.PrintButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.PrintButton.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.PrintButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintButton.Name = "ToolStripButton3"
        Me.PrintButton.Size = New System.Drawing.Size(33, 22)
        Me.PrintButton.Text = "Print"
        '
        'PreviewButton
        '
        Me.PreviewButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.PreviewButton.Image = CType(resources.GetObject("ToolStripButton4.Image"), System.Drawing.Image)
        Me.PreviewButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PreviewButton.Name = "ToolStripButton4"
        Me.PreviewButton.Size = New System.Drawing.Size(91, 22)
        Me.PreviewButton.Text = "ToolStripButton4"
        '
        'PreviewPanel
        '
        Me.PreviewPanel.Controls.Add(Me.PreviewBrowser)
        Me.PreviewPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PreviewPanel.Location = New System.Drawing.Point(0, 25)
        Me.PreviewPanel.Name = "Panel1"
        Me.PreviewPanel.Size = New System.Drawing.Size(500, 350)
        Me.PreviewPanel.TabIndex = 1
        '
        'PreviewBrowser
        '
        Me.PreviewBrowser.AllowWebBrowserDrop = False
        Me.PreviewBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PreviewBrowser.IsWebBrowserContextMenuEnabled = False
        Me.PreviewBrowser.Location = New System.Drawing.Point(0, 0)
        Me.PreviewBrowser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.PreviewBrowser.Name = "WebBrowser1"
        Me.PreviewBrowser.Size = New System.Drawing.Size(500, 350)
        Me.PreviewBrowser.TabIndex = 0
        '
        'PrintDialogBox
        '
        Me.PrintDialogBox.UseEXDialog = True
        '
        'frmComparePrintPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(500, 375)
        Me.Controls.Add(Me.PreviewPanel)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Name = "frmComparePrintPreview"
        Me.Text = "TestWebBrowser"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.PreviewPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents PreviewPanel As System.Windows.Forms.Panel
    Friend WithEvents PreviewBrowser As System.Windows.Forms.WebBrowser
    Friend WithEvents ExportButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PageSetupButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PrintButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PreviewButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PrintDialogBox As System.Windows.Forms.PrintDialog
    Friend WithEvents PageSetupDialogBox As System.Windows.Forms.PageSetupDialog
End Class
End Namespace
