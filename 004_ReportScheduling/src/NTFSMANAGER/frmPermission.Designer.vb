Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPermission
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPermission))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.pnlPermissionReport = New System.Windows.Forms.Panel()
        Me.Grd1 = New System.Windows.Forms.DataGridView()
        Me.EmptyReportPanel = New System.Windows.Forms.Panel()
        Me.NoDataLabel = New System.Windows.Forms.Label()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.pnlPermissionReport.SuspendLayout()
        CType(Me.Grd1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EmptyReportPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblBanner)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlPermissionReport)
        Me.SplitContainer1.Panel2.Controls.Add(Me.EmptyReportPanel)
        Me.SplitContainer1.Size = New System.Drawing.Size(794, 455)
        Me.SplitContainer1.SplitterDistance = 67
        Me.SplitContainer1.TabIndex = 16
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.White
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.Location = New System.Drawing.Point(3, 19)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.Size = New System.Drawing.Size(530, 18)
        Me.lblBanner.TabIndex = 17
        Me.lblBanner.Text = "Permission Report :"
        Me.lblBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlPermissionReport
        '
        Me.pnlPermissionReport.Controls.Add(Me.Grd1)
        Me.pnlPermissionReport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPermissionReport.Location = New System.Drawing.Point(0, 0)
        Me.pnlPermissionReport.Name = "pnlPermissionReport"
        Me.pnlPermissionReport.Size = New System.Drawing.Size(794, 384)
        Me.pnlPermissionReport.TabIndex = 11
        '
        'Grd1
        '
        Me.Grd1.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Grd1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.Grd1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Grd1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Grd1.DefaultCellStyle = DataGridViewCellStyle3
        Me.Grd1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grd1.Location = New System.Drawing.Point(0, 0)
        Me.Grd1.Name = "Grd1"
        Me.Grd1.ReadOnly = True
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Grd1.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.Grd1.RowHeadersWidth = 10
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Grd1.RowsDefaultCellStyle = DataGridViewCellStyle5
        Me.Grd1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.Grd1.Size = New System.Drawing.Size(794, 384)
        Me.Grd1.TabIndex = 97
        '
        'EmptyReportPanel
        '
        Me.EmptyReportPanel.Controls.Add(Me.NoDataLabel)
        Me.EmptyReportPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmptyReportPanel.Location = New System.Drawing.Point(0, 0)
        Me.EmptyReportPanel.Name = "pnlEmptyReport"
        Me.EmptyReportPanel.Size = New System.Drawing.Size(794, 384)
        Me.EmptyReportPanel.TabIndex = 166
        '
        'NoDataLabel
        '
        Me.NoDataLabel.AutoSize = True
        Me.NoDataLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NoDataLabel.Location = New System.Drawing.Point(292, 77)
        Me.NoDataLabel.Name = "Label1"
        Me.NoDataLabel.Size = New System.Drawing.Size(115, 16)
        Me.NoDataLabel.TabIndex = 0
        Me.NoDataLabel.Text = "No data available"
        '
        'frmPermission
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(794, 455)
        Me.Controls.Add(Me.SplitContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPermission"
        Me.Text = "Permission Report"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.pnlPermissionReport.ResumeLayout(False)
        CType(Me.Grd1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EmptyReportPanel.ResumeLayout(False)
        Me.EmptyReportPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Friend WithEvents EmptyReportPanel As System.Windows.Forms.Panel
    Friend WithEvents NoDataLabel As System.Windows.Forms.Label
    Public WithEvents pnlPermissionReport As System.Windows.Forms.Panel
    Public WithEvents Grd1 As System.Windows.Forms.DataGridView
End Class
End Namespace
