Namespace Cleanup
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CleanupOptionsView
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
        Me.CleanupDescriptionLabel = New System.Windows.Forms.Label
        Me.UninstallDescriptionLabel = New System.Windows.Forms.Label
        Me.UninstallOption = New System.Windows.Forms.RadioButton
        Me.CleanupOption = New System.Windows.Forms.RadioButton
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CleanupDescriptionLabel
        '
        Me.CleanupDescriptionLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CleanupDescriptionLabel.Location = New System.Drawing.Point(60, 101)
        Me.CleanupDescriptionLabel.Name = "Label1"
        Me.CleanupDescriptionLabel.Size = New System.Drawing.Size(510, 31)
        Me.CleanupDescriptionLabel.TabIndex = 1
        Me.CleanupDescriptionLabel.Text = "Remove all application files and uninstall NTFS Security Manager application fro" & _
            "m the machine. Also cleanup log file and other reports settings."
        '
        'UninstallDescriptionLabel
        '
        Me.UninstallDescriptionLabel.AutoSize = True
        Me.UninstallDescriptionLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.UninstallDescriptionLabel.Location = New System.Drawing.Point(63, 55)
        Me.UninstallDescriptionLabel.Name = "Label2"
        Me.UninstallDescriptionLabel.Size = New System.Drawing.Size(455, 13)
        Me.UninstallDescriptionLabel.TabIndex = 7
        Me.UninstallDescriptionLabel.Text = "Remove all application files and uninstall NTFS Security Manager application fro" & _
            "m the machine."
        '
        'UninstallOption
        '
        Me.UninstallOption.AutoSize = True
        Me.UninstallOption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UninstallOption.Location = New System.Drawing.Point(26, 35)
        Me.UninstallOption.Name = "UninstallNTFSAuditorOption"
        Me.UninstallOption.Size = New System.Drawing.Size(272, 17)
        Me.UninstallOption.TabIndex = 8
        Me.UninstallOption.TabStop = True
        Me.UninstallOption.Text = "Uninstall NTFS Security Manager application"
        Me.UninstallOption.UseVisualStyleBackColor = True
        '
        'CleanupOption
        '
        Me.CleanupOption.AutoSize = True
        Me.CleanupOption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CleanupOption.Location = New System.Drawing.Point(26, 81)
        Me.CleanupOption.Name = "CleanupWorkerFilesOption"
        Me.CleanupOption.Size = New System.Drawing.Size(457, 17)
        Me.CleanupOption.TabIndex = 9
        Me.CleanupOption.TabStop = True
        Me.CleanupOption.Text = "Uninstall NTFS Security Manager application and cleanup application settings"
        Me.CleanupOption.UseVisualStyleBackColor = True
        '
        'CleanupOptionsView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CleanupOption)
        Me.Controls.Add(Me.UninstallOption)
        Me.Controls.Add(Me.UninstallDescriptionLabel)
        Me.Controls.Add(Me.CleanupDescriptionLabel)
        Me.Description = "Cleaning up the information based on your selection"
        Me.Name = "d"
        Me.Size = New System.Drawing.Size(582, 247)
        Me.Title = "Cleanup Options"
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CleanupDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents UninstallDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents UninstallOption As System.Windows.Forms.RadioButton
    Friend WithEvents CleanupOption As System.Windows.Forms.RadioButton

End Class
End Namespace
