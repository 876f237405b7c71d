Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ValidationDialog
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
        Me.OkButton = New System.Windows.Forms.Button()
        Me.ListPanel = New System.Windows.Forms.Panel()
        Me.ReportList = New System.Windows.Forms.ListView()
        Me.ReportNameHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.MessageLabel = New System.Windows.Forms.Label()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ListPanel.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(281, 233)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "OK"
        '
        'ListPanel
        '
        Me.ListPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListPanel.Controls.Add(Me.ReportList)
        Me.ListPanel.Location = New System.Drawing.Point(1, 49)
        Me.ListPanel.Name = "Panel1"
        Me.ListPanel.Size = New System.Drawing.Size(431, 178)
        Me.ListPanel.TabIndex = 1
        '
        'ReportList
        '
        Me.ReportList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ReportNameHeader})
        Me.ReportList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportList.Location = New System.Drawing.Point(0, 0)
        Me.ReportList.Name = "ListView1"
        Me.ReportList.Size = New System.Drawing.Size(431, 178)
        Me.ReportList.TabIndex = 0
        Me.ReportList.UseCompatibleStateImageBehavior = False
        Me.ReportList.View = System.Windows.Forms.View.Details
        '
        'ReportNameHeader
        '
        Me.ReportNameHeader.Text = "Report name"
        Me.ReportNameHeader.Width = 517
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.HeaderPanel.Controls.Add(Me.MessageLabel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "Panel2"
        Me.HeaderPanel.Size = New System.Drawing.Size(435, 43)
        Me.HeaderPanel.TabIndex = 2
        '
        'MessageLabel
        '
        Me.MessageLabel.Location = New System.Drawing.Point(3, 0)
        Me.MessageLabel.Name = "Label1"
        Me.MessageLabel.Size = New System.Drawing.Size(412, 34)
        Me.MessageLabel.TabIndex = 0
        Me.MessageLabel.Text = "The following reports are not common among the selected compared archive(s).These reports" & _
            " will be left out during the comparison process."
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(365, 233)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(67, 23)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'ValidationDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(435, 262)
        Me.ControlBox = False
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Controls.Add(Me.ListPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ValidationDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Invalid reports"
        Me.ListPanel.ResumeLayout(False)
        Me.HeaderPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents ListPanel As System.Windows.Forms.Panel
    Friend WithEvents ReportList As System.Windows.Forms.ListView
    Friend WithEvents ReportNameHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents CancelButton As System.Windows.Forms.Button
End Class
End Namespace
