Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReportForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReportForm))
        Me.HeaderGroupBox = New System.Windows.Forms.GroupBox()
        Me.DownButton = New System.Windows.Forms.Button()
        Me.UpButton = New System.Windows.Forms.Button()
        Me.DateValueLabel = New System.Windows.Forms.Label()
        Me.NameValueLabel = New System.Windows.Forms.Label()
        Me.ArchiveNameLabel = New System.Windows.Forms.Label()
        Me.ExportedDateLabel = New System.Windows.Forms.Label()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.BottomGroupBox = New System.Windows.Forms.GroupBox()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.ListGroupBox = New System.Windows.Forms.GroupBox()
        Me.ListPanel = New System.Windows.Forms.Panel()
        Me.ReportTreeView = New System.Windows.Forms.TreeView()
        Me.HeaderGroupBox.SuspendLayout()
        Me.BottomPanel.SuspendLayout()
        Me.ListPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderGroupBox
        '
        Me.HeaderGroupBox.Controls.Add(Me.DownButton)
        Me.HeaderGroupBox.Controls.Add(Me.UpButton)
        Me.HeaderGroupBox.Controls.Add(Me.DateValueLabel)
        Me.HeaderGroupBox.Controls.Add(Me.NameValueLabel)
        Me.HeaderGroupBox.Controls.Add(Me.ArchiveNameLabel)
        Me.HeaderGroupBox.Controls.Add(Me.ExportedDateLabel)
        Me.HeaderGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.HeaderGroupBox.Name = "GroupBox1"
        Me.HeaderGroupBox.Size = New System.Drawing.Size(411, 80)
        Me.HeaderGroupBox.TabIndex = 0
        Me.HeaderGroupBox.TabStop = False
        '
        'DownButton
        '
        Me.DownButton.Image = CType(resources.GetObject("CmdDown.Image"), System.Drawing.Image)
        Me.DownButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.DownButton.Location = New System.Drawing.Point(367, 44)
        Me.DownButton.Name = "CmdDown"
        Me.DownButton.Size = New System.Drawing.Size(38, 23)
        Me.DownButton.TabIndex = 6
        Me.DownButton.UseVisualStyleBackColor = True
        '
        'UpButton
        '
        Me.UpButton.Image = CType(resources.GetObject("cmdUp.Image"), System.Drawing.Image)
        Me.UpButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.UpButton.Location = New System.Drawing.Point(367, 12)
        Me.UpButton.Name = "cmdUp"
        Me.UpButton.Size = New System.Drawing.Size(38, 23)
        Me.UpButton.TabIndex = 5
        Me.UpButton.UseVisualStyleBackColor = True
        '
        'DateValueLabel
        '
        Me.DateValueLabel.AutoEllipsis = True
        Me.DateValueLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DateValueLabel.Location = New System.Drawing.Point(110, 44)
        Me.DateValueLabel.Name = "lblDate"
        Me.DateValueLabel.Size = New System.Drawing.Size(251, 23)
        Me.DateValueLabel.TabIndex = 4
        Me.DateValueLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'NameValueLabel
        '
        Me.NameValueLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NameValueLabel.Location = New System.Drawing.Point(108, 11)
        Me.NameValueLabel.Name = "lblName"
        Me.NameValueLabel.Size = New System.Drawing.Size(253, 23)
        Me.NameValueLabel.TabIndex = 3
        Me.NameValueLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ArchiveNameLabel
        '
        Me.ArchiveNameLabel.AutoSize = True
        Me.ArchiveNameLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ArchiveNameLabel.Location = New System.Drawing.Point(12, 17)
        Me.ArchiveNameLabel.Name = "Label1"
        Me.ArchiveNameLabel.Size = New System.Drawing.Size(90, 13)
        Me.ArchiveNameLabel.TabIndex = 0
        Me.ArchiveNameLabel.Text = "Archive Name:"
        Me.ArchiveNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ExportedDateLabel
        '
        Me.ExportedDateLabel.AutoEllipsis = True
        Me.ExportedDateLabel.AutoSize = True
        Me.ExportedDateLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExportedDateLabel.Location = New System.Drawing.Point(12, 49)
        Me.ExportedDateLabel.Name = "Label2"
        Me.ExportedDateLabel.Size = New System.Drawing.Size(92, 13)
        Me.ExportedDateLabel.TabIndex = 2
        Me.ExportedDateLabel.Text = "Exported Date:"
        Me.ExportedDateLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.BottomGroupBox)
        Me.BottomPanel.Controls.Add(Me.CloseButton)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 292)
        Me.BottomPanel.Name = "Panel2"
        Me.BottomPanel.Size = New System.Drawing.Size(411, 35)
        Me.BottomPanel.TabIndex = 2
        '
        'BottomGroupBox
        '
        Me.BottomGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.BottomGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.BottomGroupBox.Name = "GroupBox3"
        Me.BottomGroupBox.Size = New System.Drawing.Size(411, 10)
        Me.BottomGroupBox.TabIndex = 1
        Me.BottomGroupBox.TabStop = False
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(349, 12)
        Me.CloseButton.Name = "Button1"
        Me.CloseButton.Size = New System.Drawing.Size(56, 23)
        Me.CloseButton.TabIndex = 0
        Me.CloseButton.Text = "&Close"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'ListGroupBox
        '
        Me.ListGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.ListGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ListGroupBox.Location = New System.Drawing.Point(0, 80)
        Me.ListGroupBox.Name = "GroupBox2"
        Me.ListGroupBox.Size = New System.Drawing.Size(411, 10)
        Me.ListGroupBox.TabIndex = 7
        Me.ListGroupBox.TabStop = False
        '
        'ListPanel
        '
        Me.ListPanel.Controls.Add(Me.ReportTreeView)
        Me.ListPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListPanel.Location = New System.Drawing.Point(0, 90)
        Me.ListPanel.Name = "Panel1"
        Me.ListPanel.Size = New System.Drawing.Size(411, 202)
        Me.ListPanel.TabIndex = 8
        '
        'ReportTreeView
        '
        Me.ReportTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportTreeView.Location = New System.Drawing.Point(0, 0)
        Me.ReportTreeView.Name = "ReportListTreeView"
        Me.ReportTreeView.Size = New System.Drawing.Size(411, 202)
        Me.ReportTreeView.TabIndex = 0
        '
        'frmReportForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(411, 327)
        Me.Controls.Add(Me.ListPanel)
        Me.Controls.Add(Me.ListGroupBox)
        Me.Controls.Add(Me.BottomPanel)
        Me.Controls.Add(Me.HeaderGroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReportForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ReportForm"
        Me.HeaderGroupBox.ResumeLayout(False)
        Me.HeaderGroupBox.PerformLayout()
        Me.BottomPanel.ResumeLayout(False)
        Me.ListPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HeaderGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ArchiveNameLabel As System.Windows.Forms.Label
    Friend WithEvents ExportedDateLabel As System.Windows.Forms.Label
    Friend WithEvents DateValueLabel As System.Windows.Forms.Label
    Friend WithEvents NameValueLabel As System.Windows.Forms.Label
    Friend WithEvents DownButton As System.Windows.Forms.Button
    Friend WithEvents UpButton As System.Windows.Forms.Button
    Friend WithEvents BottomGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ListGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ListPanel As System.Windows.Forms.Panel
    Friend WithEvents ReportTreeView As System.Windows.Forms.TreeView
End Class
End Namespace
