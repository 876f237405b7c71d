Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFolderSearchOption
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
        Me.txtFolderPath = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Frame10 = New System.Windows.Forms.GroupBox
        Me.EndTextBox = New System.Windows.Forms.TextBox
        Me.EndRadioButton = New System.Windows.Forms.RadioButton
        Me.StartTextBox = New System.Windows.Forms.TextBox
        Me.StartRadioButton = New System.Windows.Forms.RadioButton
        Me.Frame11 = New System.Windows.Forms.GroupBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.PatternLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'txtFolderPath
        '
        Me.txtFolderPath.AcceptsReturn = True
        Me.txtFolderPath.BackColor = System.Drawing.SystemColors.Control
        Me.txtFolderPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolderPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolderPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderPath.Location = New System.Drawing.Point(64, 9)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.ReadOnly = True
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(287, 21)
        Me.txtFolderPath.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(0, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(66, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Folder Path:"
        '
        'Frame10
        '
        Me.Frame10.BackColor = System.Drawing.SystemColors.Control
        Me.Frame10.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame10.Location = New System.Drawing.Point(-103, 29)
        Me.Frame10.Name = "Frame10"
        Me.Frame10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame10.Size = New System.Drawing.Size(569, 8)
        Me.Frame10.TabIndex = 4
        Me.Frame10.TabStop = False
        '
        'EndTextBox
        '
        Me.EndTextBox.Enabled = False
        Me.EndTextBox.Location = New System.Drawing.Point(121, 85)
        Me.EndTextBox.Name = "txtEnd"
        Me.EndTextBox.Size = New System.Drawing.Size(218, 20)
        Me.EndTextBox.TabIndex = 9
        '
        'EndRadioButton
        '
        Me.EndRadioButton.AutoSize = True
        Me.EndRadioButton.Location = New System.Drawing.Point(13, 87)
        Me.EndRadioButton.Name = "rdoEnd"
        Me.EndRadioButton.Size = New System.Drawing.Size(102, 17)
        Me.EndRadioButton.TabIndex = 8
        Me.EndRadioButton.TabStop = True
        Me.EndRadioButton.Text = "Folder ends with"
        Me.EndRadioButton.UseVisualStyleBackColor = True
        '
        'StartTextBox
        '
        Me.StartTextBox.Enabled = False
        Me.StartTextBox.Location = New System.Drawing.Point(121, 59)
        Me.StartTextBox.Name = "txtStart"
        Me.StartTextBox.Size = New System.Drawing.Size(218, 20)
        Me.StartTextBox.TabIndex = 7
        '
        'StartRadioButton
        '
        Me.StartRadioButton.AutoSize = True
        Me.StartRadioButton.Location = New System.Drawing.Point(13, 59)
        Me.StartRadioButton.Name = "rdoStart"
        Me.StartRadioButton.Size = New System.Drawing.Size(104, 17)
        Me.StartRadioButton.TabIndex = 6
        Me.StartRadioButton.TabStop = True
        Me.StartRadioButton.Text = "Folder starts with"
        Me.StartRadioButton.UseVisualStyleBackColor = True
        '
        'Frame11
        '
        Me.Frame11.BackColor = System.Drawing.SystemColors.Control
        Me.Frame11.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame11.Location = New System.Drawing.Point(-103, 105)
        Me.Frame11.Name = "Frame11"
        Me.Frame11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame11.Size = New System.Drawing.Size(569, 8)
        Me.Frame11.TabIndex = 10
        Me.Frame11.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(271, 116)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(68, 25)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(199, 117)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(66, 24)
        Me.cmdOK.TabIndex = 12
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'PatternLabel
        '
        Me.PatternLabel.AutoSize = True
        Me.PatternLabel.Location = New System.Drawing.Point(1, 40)
        Me.PatternLabel.Name = "Label2"
        Me.PatternLabel.Size = New System.Drawing.Size(265, 13)
        Me.PatternLabel.TabIndex = 14
        Me.PatternLabel.Text = "Include folders that match the following search pattern:"
        '
        'frmFolderSearchOption
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(355, 146)
        Me.Controls.Add(Me.PatternLabel)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Frame11)
        Me.Controls.Add(Me.EndTextBox)
        Me.Controls.Add(Me.EndRadioButton)
        Me.Controls.Add(Me.StartTextBox)
        Me.Controls.Add(Me.StartRadioButton)
        Me.Controls.Add(Me.Frame10)
        Me.Controls.Add(Me.txtFolderPath)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFolderSearchOption"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Folder Search Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents txtFolderPath As System.Windows.Forms.TextBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Frame10 As System.Windows.Forms.GroupBox
    Friend WithEvents EndTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EndRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents StartTextBox As System.Windows.Forms.TextBox
    Friend WithEvents StartRadioButton As System.Windows.Forms.RadioButton
    Public WithEvents Frame11 As System.Windows.Forms.GroupBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents PatternLabel As System.Windows.Forms.Label
End Class
End Namespace
