Imports Pelvera.Windows.Application

Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CategorySelection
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
        Me.ArchivesOption = New System.Windows.Forms.RadioButton
        Me.ArchivesTitleLabel = New System.Windows.Forms.Label
        Me.ArchivesTextLabel = New System.Windows.Forms.Label
        Me.ReportsOption = New System.Windows.Forms.RadioButton
        Me.ReportsTitleLabel = New System.Windows.Forms.Label
        Me.ReportsTextLabel = New System.Windows.Forms.Label
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ArchivesOption
        '
        Me.ArchivesOption.AutoSize = True
        Me.ArchivesOption.Location = New System.Drawing.Point(68, 21)
        Me.ArchivesOption.Name = "optArchives"
        Me.ArchivesOption.Size = New System.Drawing.Size(124, 17)
        Me.ArchivesOption.TabIndex = 0
        Me.ArchivesOption.TabStop = True
        Me.ArchivesOption.Text = "Compare by archives"
        Me.ArchivesOption.UseVisualStyleBackColor = True
        '
        'ArchivesTitleLabel
        '
        Me.ArchivesTitleLabel.AutoSize = True
        Me.ArchivesTitleLabel.Location = New System.Drawing.Point(87, 41)
        Me.ArchivesTitleLabel.Name = "Label1"
        Me.ArchivesTitleLabel.Size = New System.Drawing.Size(63, 13)
        Me.ArchivesTitleLabel.TabIndex = 1
        Me.ArchivesTitleLabel.Text = "Description:"
        '
        'ArchivesTextLabel
        '
        Me.ArchivesTextLabel.AutoSize = True
        Me.ArchivesTextLabel.Location = New System.Drawing.Point(87, 63)
        Me.ArchivesTextLabel.Name = "Label2"
        Me.ArchivesTextLabel.Size = New System.Drawing.Size(419, 13)
        Me.ArchivesTextLabel.TabIndex = 2
        Me.ArchivesTextLabel.Text = "Compares all the reports present inside reference archive with other compared arch" & _
            "ives."
        '
        'ReportsOption
        '
        Me.ReportsOption.AutoSize = True
        Me.ReportsOption.Location = New System.Drawing.Point(68, 107)
        Me.ReportsOption.Name = "optReports"
        Me.ReportsOption.Size = New System.Drawing.Size(119, 17)
        Me.ReportsOption.TabIndex = 3
        Me.ReportsOption.TabStop = True
        Me.ReportsOption.Text = "Compare by  reports"
        Me.ReportsOption.UseVisualStyleBackColor = True
        '
        'ReportsTitleLabel
        '
        Me.ReportsTitleLabel.AutoSize = True
        Me.ReportsTitleLabel.Location = New System.Drawing.Point(87, 136)
        Me.ReportsTitleLabel.Name = "Label3"
        Me.ReportsTitleLabel.Size = New System.Drawing.Size(63, 13)
        Me.ReportsTitleLabel.TabIndex = 4
        Me.ReportsTitleLabel.Text = "Description:"
        '
        'ReportsTextLabel
        '
        Me.ReportsTextLabel.AutoSize = True
        Me.ReportsTextLabel.Location = New System.Drawing.Point(87, 160)
        Me.ReportsTextLabel.Name = "Label4"
        Me.ReportsTextLabel.Size = New System.Drawing.Size(539, 13)
        Me.ReportsTextLabel.TabIndex = 5
        Me.ReportsTextLabel.Text = "Compares the  reports of  one Machine/Domain  against any other Machine/Domain pre" & _
            "sent in different archives."
        '
        'CategorySelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ReportsTextLabel)
        Me.Controls.Add(Me.ReportsTitleLabel)
        Me.Controls.Add(Me.ReportsOption)
        Me.Controls.Add(Me.ArchivesTextLabel)
        Me.Controls.Add(Me.ArchivesTitleLabel)
        Me.Controls.Add(Me.ArchivesOption)
        Me.Name = "CategorySelection"
        Me.Size = New System.Drawing.Size(560, 255)
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ArchivesOption As System.Windows.Forms.RadioButton
    Friend WithEvents ArchivesTitleLabel As System.Windows.Forms.Label
    Friend WithEvents ArchivesTextLabel As System.Windows.Forms.Label
    Friend WithEvents ReportsOption As System.Windows.Forms.RadioButton
    Friend WithEvents ReportsTitleLabel As System.Windows.Forms.Label
    Friend WithEvents ReportsTextLabel As System.Windows.Forms.Label

End Class
End Namespace
