Imports Pelvera.Windows.Application.UI
Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportSettings
    Inherits FormView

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
        Me.ShowResultsRadio = New System.Windows.Forms.RadioButton
        Me.ExportResultsRadio = New System.Windows.Forms.RadioButton
        Me.ResultsGroupBox = New System.Windows.Forms.GroupBox
        Me.ExportBrowseButton = New System.Windows.Forms.Button
        Me.ExportPathTextBox = New System.Windows.Forms.TextBox
        Me.FormatLabel = New System.Windows.Forms.Label
        Me.ExportFormatLabel = New System.Windows.Forms.Label
        Me.ExportPathLabel = New System.Windows.Forms.Label
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ResultsGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'ShowResultsRadio
        '
        Me.ShowResultsRadio.AutoSize = True
        Me.ShowResultsRadio.Location = New System.Drawing.Point(83, 28)
        Me.ShowResultsRadio.Name = "optShowresults"
        Me.ShowResultsRadio.Size = New System.Drawing.Size(135, 17)
        Me.ShowResultsRadio.TabIndex = 0
        Me.ShowResultsRadio.TabStop = True
        Me.ShowResultsRadio.Text = "&Show compared results"
        Me.ShowResultsRadio.UseVisualStyleBackColor = True
        '
        'ExportResultsRadio
        '
        Me.ExportResultsRadio.AutoSize = True
        Me.ExportResultsRadio.Location = New System.Drawing.Point(83, 71)
        Me.ExportResultsRadio.Name = "optExportresults"
        Me.ExportResultsRadio.Size = New System.Drawing.Size(138, 17)
        Me.ExportResultsRadio.TabIndex = 1
        Me.ExportResultsRadio.TabStop = True
        Me.ExportResultsRadio.Text = "&Export compared results"
        Me.ExportResultsRadio.UseVisualStyleBackColor = True
        '
        'ResultsGroupBox
        '
        Me.ResultsGroupBox.Controls.Add(Me.ExportBrowseButton)
        Me.ResultsGroupBox.Controls.Add(Me.ExportPathTextBox)
        Me.ResultsGroupBox.Controls.Add(Me.FormatLabel)
        Me.ResultsGroupBox.Controls.Add(Me.ExportFormatLabel)
        Me.ResultsGroupBox.Controls.Add(Me.ExportPathLabel)
        Me.ResultsGroupBox.Location = New System.Drawing.Point(98, 94)
        Me.ResultsGroupBox.Name = "GroupBox1"
        Me.ResultsGroupBox.Size = New System.Drawing.Size(443, 77)
        Me.ResultsGroupBox.TabIndex = 2
        Me.ResultsGroupBox.TabStop = False
        '
        'ExportBrowseButton
        '
        Me.ExportBrowseButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExportBrowseButton.Location = New System.Drawing.Point(346, 14)
        Me.ExportBrowseButton.Name = "cmdExportBrowse"
        Me.ExportBrowseButton.Size = New System.Drawing.Size(32, 21)
        Me.ExportBrowseButton.TabIndex = 23
        Me.ExportBrowseButton.Text = "..."
        Me.ExportBrowseButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ExportBrowseButton.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.ExportBrowseButton.UseCompatibleTextRendering = True
        Me.ExportBrowseButton.UseVisualStyleBackColor = True
        '
        'ExportPathTextBox
        '
        Me.ExportPathTextBox.Location = New System.Drawing.Point(86, 14)
        Me.ExportPathTextBox.Name = "txtExportpath"
        Me.ExportPathTextBox.Size = New System.Drawing.Size(254, 20)
        Me.ExportPathTextBox.TabIndex = 22
        '
        'FormatLabel
        '
        Me.FormatLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FormatLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormatLabel.Location = New System.Drawing.Point(86, 52)
        Me.FormatLabel.Name = "lblformat"
        Me.FormatLabel.Size = New System.Drawing.Size(91, 15)
        Me.FormatLabel.TabIndex = 21
        Me.FormatLabel.Text = "HTML"
        '
        'ExportFormatLabel
        '
        Me.ExportFormatLabel.AutoSize = True
        Me.ExportFormatLabel.Location = New System.Drawing.Point(6, 52)
        Me.ExportFormatLabel.Name = "lblExportFormat"
        Me.ExportFormatLabel.Size = New System.Drawing.Size(69, 13)
        Me.ExportFormatLabel.TabIndex = 20
        Me.ExportFormatLabel.Text = "Export format"
        '
        'ExportPathLabel
        '
        Me.ExportPathLabel.AutoSize = True
        Me.ExportPathLabel.Location = New System.Drawing.Point(6, 17)
        Me.ExportPathLabel.Name = "lblExportPath"
        Me.ExportPathLabel.Size = New System.Drawing.Size(61, 13)
        Me.ExportPathLabel.TabIndex = 19
        Me.ExportPathLabel.Text = "Export path"
        '
        'ExportSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ResultsGroupBox)
        Me.Controls.Add(Me.ExportResultsRadio)
        Me.Controls.Add(Me.ShowResultsRadio)
        Me.Name = "ExportSettings"
        Me.Size = New System.Drawing.Size(560, 255)
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResultsGroupBox.ResumeLayout(False)
        Me.ResultsGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ShowResultsRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ExportResultsRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ResultsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ExportBrowseButton As System.Windows.Forms.Button
    Friend WithEvents ExportPathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FormatLabel As System.Windows.Forms.Label
    Friend WithEvents ExportFormatLabel As System.Windows.Forms.Label
    Friend WithEvents ExportPathLabel As System.Windows.Forms.Label
End Class
End Namespace
