Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFolderOptionLevels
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
        Me.Frame10 = New System.Windows.Forms.GroupBox()
        Me.txtFolderPath = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Frame11 = New System.Windows.Forms.GroupBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.ApplyUptoOption = New System.Windows.Forms.RadioButton()
        Me.ApplyOnlyOnOption = New System.Windows.Forms.RadioButton()
        Me.ApplyAfterOption = New System.Windows.Forms.RadioButton()
        Me.UDApplyUpto = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.UDApplyOnlyon = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.UDApplyafter = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.FolderLevelsCaption = New System.Windows.Forms.Label()
        Me.ApplyAllLeafNodesOption = New System.Windows.Forms.RadioButton()
        CType(Me.UDApplyUpto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UDApplyOnlyon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UDApplyafter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Frame10
        '
        Me.Frame10.BackColor = System.Drawing.SystemColors.Control
        Me.Frame10.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame10.Location = New System.Drawing.Point(-5, 37)
        Me.Frame10.Name = "Frame10"
        Me.Frame10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame10.Size = New System.Drawing.Size(569, 8)
        Me.Frame10.TabIndex = 13
        Me.Frame10.TabStop = False
        '
        'txtFolderPath
        '
        Me.txtFolderPath.AcceptsReturn = True
        Me.txtFolderPath.BackColor = System.Drawing.SystemColors.Control
        Me.txtFolderPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolderPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolderPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderPath.Location = New System.Drawing.Point(65, 12)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.ReadOnly = True
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(297, 21)
        Me.txtFolderPath.TabIndex = 12
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(1, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(66, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Folder Path:"
        '
        'Frame11
        '
        Me.Frame11.BackColor = System.Drawing.SystemColors.Control
        Me.Frame11.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame11.Location = New System.Drawing.Point(-18, 177)
        Me.Frame11.Name = "Frame11"
        Me.Frame11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame11.Size = New System.Drawing.Size(569, 8)
        Me.Frame11.TabIndex = 14
        Me.Frame11.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(281, 189)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(68, 25)
        Me.cmdCancel.TabIndex = 16
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(209, 190)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(66, 24)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'ApplyUptoOption
        '
        Me.ApplyUptoOption.AutoSize = True
        Me.ApplyUptoOption.Location = New System.Drawing.Point(12, 70)
        Me.ApplyUptoOption.Name = "rdoApplyUpto"
        Me.ApplyUptoOption.Size = New System.Drawing.Size(75, 17)
        Me.ApplyUptoOption.TabIndex = 17
        Me.ApplyUptoOption.TabStop = True
        Me.ApplyUptoOption.Text = "Apply upto"
        Me.ApplyUptoOption.UseVisualStyleBackColor = True
        '
        'ApplyOnlyOnOption
        '
        Me.ApplyOnlyOnOption.AutoSize = True
        Me.ApplyOnlyOnOption.Location = New System.Drawing.Point(12, 100)
        Me.ApplyOnlyOnOption.Name = "rdoApplyonlyon"
        Me.ApplyOnlyOnOption.Size = New System.Drawing.Size(88, 17)
        Me.ApplyOnlyOnOption.TabIndex = 18
        Me.ApplyOnlyOnOption.TabStop = True
        Me.ApplyOnlyOnOption.Text = "Apply only on"
        Me.ApplyOnlyOnOption.UseVisualStyleBackColor = True
        '
        'ApplyAfterOption
        '
        Me.ApplyAfterOption.AutoSize = True
        Me.ApplyAfterOption.Location = New System.Drawing.Point(12, 128)
        Me.ApplyAfterOption.Name = "rdoApplyafter"
        Me.ApplyAfterOption.Size = New System.Drawing.Size(75, 17)
        Me.ApplyAfterOption.TabIndex = 19
        Me.ApplyAfterOption.TabStop = True
        Me.ApplyAfterOption.Text = "Apply after"
        Me.ApplyAfterOption.UseVisualStyleBackColor = True
        '
        'UDApplyUpto
        '
        Me.UDApplyUpto.Enabled = False
        Me.UDApplyUpto.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDApplyUpto.Location = New System.Drawing.Point(88, 69)
        Me.UDApplyUpto.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDApplyUpto.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDApplyUpto.Name = "UDApplyUpto"
        Me.UDApplyUpto.Size = New System.Drawing.Size(46, 21)
        Me.UDApplyUpto.TabIndex = 20
        Me.UDApplyUpto.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(140, 74)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(217, 13)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "level(s) of sub-folder(s) in the shared folder"
        '
        'UDApplyOnlyon
        '
        Me.UDApplyOnlyon.Enabled = False
        Me.UDApplyOnlyon.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDApplyOnlyon.Location = New System.Drawing.Point(101, 99)
        Me.UDApplyOnlyon.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDApplyOnlyon.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDApplyOnlyon.Name = "UDApplyOnlyon"
        Me.UDApplyOnlyon.Size = New System.Drawing.Size(46, 21)
        Me.UDApplyOnlyon.TabIndex = 22
        Me.UDApplyOnlyon.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(151, 102)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(204, 13)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "level of sub-folder(s) in the shared folder"
        '
        'UDApplyafter
        '
        Me.UDApplyafter.Enabled = False
        Me.UDApplyafter.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDApplyafter.Location = New System.Drawing.Point(88, 128)
        Me.UDApplyafter.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDApplyafter.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDApplyafter.Name = "UDApplyafter"
        Me.UDApplyafter.Size = New System.Drawing.Size(46, 21)
        Me.UDApplyafter.TabIndex = 24
        Me.UDApplyafter.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(137, 132)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(217, 13)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "level(s) of sub-folder(s) in the shared folder"
        '
        'FolderLevelsCaption
        '
        Me.FolderLevelsCaption.AutoSize = True
        Me.FolderLevelsCaption.Location = New System.Drawing.Point(3, 47)
        Me.FolderLevelsCaption.Name = "Label5"
        Me.FolderLevelsCaption.Size = New System.Drawing.Size(73, 13)
        Me.FolderLevelsCaption.TabIndex = 26
        Me.FolderLevelsCaption.Text = "Folder Levels:"
        '
        'ApplyAllLeafNodesOption
        '
        Me.ApplyAllLeafNodesOption.AutoSize = True
        Me.ApplyAllLeafNodesOption.Location = New System.Drawing.Point(12, 155)
        Me.ApplyAllLeafNodesOption.Name = "rdoReplaceLeafnodes"
        Me.ApplyAllLeafNodesOption.Size = New System.Drawing.Size(246, 17)
        Me.ApplyAllLeafNodesOption.TabIndex = 27
        Me.ApplyAllLeafNodesOption.TabStop = True
        Me.ApplyAllLeafNodesOption.Text = "Apply only on all leaf nodes in the shared folder"
        Me.ApplyAllLeafNodesOption.UseVisualStyleBackColor = True
        '
        'frmFolderOptionLevels
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(372, 220)
        Me.Controls.Add(Me.ApplyAllLeafNodesOption)
        Me.Controls.Add(Me.FolderLevelsCaption)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.UDApplyafter)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.UDApplyOnlyon)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.UDApplyUpto)
        Me.Controls.Add(Me.ApplyAfterOption)
        Me.Controls.Add(Me.ApplyOnlyOnOption)
        Me.Controls.Add(Me.ApplyUptoOption)
        Me.Controls.Add(Me.Frame11)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Frame10)
        Me.Controls.Add(Me.txtFolderPath)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFolderOptionLevels"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Folder Levels"
        CType(Me.UDApplyUpto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UDApplyOnlyon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UDApplyafter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Frame10 As System.Windows.Forms.GroupBox
    Public WithEvents txtFolderPath As System.Windows.Forms.TextBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Frame11 As System.Windows.Forms.GroupBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ApplyUptoOption As System.Windows.Forms.RadioButton
    Friend WithEvents ApplyOnlyOnOption As System.Windows.Forms.RadioButton
    Friend WithEvents ApplyAfterOption As System.Windows.Forms.RadioButton
    Public WithEvents UDApplyUpto As System.Windows.Forms.NumericUpDown
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents UDApplyOnlyon As System.Windows.Forms.NumericUpDown
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents UDApplyafter As System.Windows.Forms.NumericUpDown
    Public WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents FolderLevelsCaption As System.Windows.Forms.Label
    Friend WithEvents ApplyAllLeafNodesOption As System.Windows.Forms.RadioButton
End Class
End Namespace
