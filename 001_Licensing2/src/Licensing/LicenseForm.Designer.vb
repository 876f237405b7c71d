Namespace Licensing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenseForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.txtLicenseInfo1 = New System.Windows.Forms.TextBox()
        Me.cmdLicenseAgreement = New System.Windows.Forms.Button()
        Me.lblCopyRight = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblProductBanner = New System.Windows.Forms.Label()
        Me.cmdRegister = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.ActionPanel = New System.Windows.Forms.Panel()
        Me.Sep2 = New System.Windows.Forms.GroupBox()
        Me.cmdUpgrade = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.txtLicenseInfo = New System.Windows.Forms.RichTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ProgramFilesBox = New System.Windows.Forms.TextBox()
        Me.ProgramDataTextBox = New System.Windows.Forms.TextBox()
        Me.cmdChangeAppDataFolder = New System.Windows.Forms.Button()
        Me.AppDataFolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.AppDataChangeFolderBaloonTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ActionPanel.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtLicenseInfo1
        '
        Me.txtLicenseInfo1.Location = New System.Drawing.Point(75, 130)
        Me.txtLicenseInfo1.Multiline = True
        Me.txtLicenseInfo1.Name = "txtLicenseInfo1"
        Me.txtLicenseInfo1.ReadOnly = True
        Me.txtLicenseInfo1.Size = New System.Drawing.Size(387, 113)
        Me.txtLicenseInfo1.TabIndex = 8
        Me.txtLicenseInfo1.TabStop = False
        '
        'cmdLicenseAgreement
        '
        Me.cmdLicenseAgreement.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdLicenseAgreement.Location = New System.Drawing.Point(322, 248)
        Me.cmdLicenseAgreement.Name = "cmdLicenseAgreement"
        Me.cmdLicenseAgreement.Size = New System.Drawing.Size(140, 23)
        Me.cmdLicenseAgreement.TabIndex = 10
        Me.cmdLicenseAgreement.Text = "License &Agreement..."
        '
        'lblCopyRight
        '
        Me.lblCopyRight.Location = New System.Drawing.Point(73, 96)
        Me.lblCopyRight.Name = "lblCopyRight"
        Me.lblCopyRight.Size = New System.Drawing.Size(397, 29)
        Me.lblCopyRight.TabIndex = 7
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(-3, 46)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(476, 3)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'lblProductBanner
        '
        Me.lblProductBanner.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProductBanner.Location = New System.Drawing.Point(1, 2)
        Me.lblProductBanner.Name = "lblProductBanner"
        Me.lblProductBanner.Size = New System.Drawing.Size(447, 44)
        Me.lblProductBanner.TabIndex = 0
        '
        'cmdRegister
        '
        Me.cmdRegister.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdRegister.Location = New System.Drawing.Point(84, 8)
        Me.cmdRegister.Name = "cmdRegister"
        Me.cmdRegister.Size = New System.Drawing.Size(75, 23)
        Me.cmdRegister.TabIndex = 2
        Me.cmdRegister.Tag = "help"
        Me.cmdRegister.Text = "&Register..."
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdClose.Location = New System.Drawing.Point(389, 8)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "&OK"
        '
        'ActionPanel
        '
        Me.ActionPanel.Controls.Add(Me.cmdRegister)
        Me.ActionPanel.Controls.Add(Me.cmdClose)
        Me.ActionPanel.Controls.Add(Me.Sep2)
        Me.ActionPanel.Controls.Add(Me.cmdUpgrade)
        Me.ActionPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ActionPanel.Location = New System.Drawing.Point(0, 274)
        Me.ActionPanel.Name = "ActionPanel"
        Me.ActionPanel.Size = New System.Drawing.Size(470, 36)
        Me.ActionPanel.TabIndex = 0
        '
        'Sep2
        '
        Me.Sep2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Sep2.Location = New System.Drawing.Point(0, 0)
        Me.Sep2.Name = "Sep2"
        Me.Sep2.Size = New System.Drawing.Size(470, 3)
        Me.Sep2.TabIndex = 0
        Me.Sep2.TabStop = False
        Me.Sep2.Text = "GroupBox1"
        '
        'cmdUpgrade
        '
        Me.cmdUpgrade.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdUpgrade.Location = New System.Drawing.Point(5, 8)
        Me.cmdUpgrade.Name = "cmdUpgrade"
        Me.cmdUpgrade.Size = New System.Drawing.Size(75, 23)
        Me.cmdUpgrade.TabIndex = 1
        Me.cmdUpgrade.Tag = "help"
        Me.cmdUpgrade.Text = "&Upgrade..."
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Location = New System.Drawing.Point(5, 96)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(62, 61)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 17
        Me.PictureBox1.TabStop = False
        '
        'txtLicenseInfo
        '
        Me.txtLicenseInfo.BackColor = System.Drawing.SystemColors.Control
        Me.txtLicenseInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLicenseInfo.Location = New System.Drawing.Point(79, 133)
        Me.txtLicenseInfo.Name = "txtLicenseInfo"
        Me.txtLicenseInfo.ReadOnly = True
        Me.txtLicenseInfo.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txtLicenseInfo.Size = New System.Drawing.Size(379, 106)
        Me.txtLicenseInfo.TabIndex = 9
        Me.txtLicenseInfo.Text = ""
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(2, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Program Files Path:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(2, 75)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Program Data Path:"
        '
        'ProgramFilesBox
        '
        Me.ProgramFilesBox.BackColor = System.Drawing.SystemColors.Control
        Me.ProgramFilesBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ProgramFilesBox.Location = New System.Drawing.Point(111, 52)
        Me.ProgramFilesBox.Name = "ProgramFilesBox"
        Me.ProgramFilesBox.ReadOnly = True
        Me.ProgramFilesBox.Size = New System.Drawing.Size(351, 14)
        Me.ProgramFilesBox.TabIndex = 4
        '
        'ProgramDataTextBox
        '
        Me.ProgramDataTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.ProgramDataTextBox.Location = New System.Drawing.Point(111, 72)
        Me.ProgramDataTextBox.Name = "ProgramDataTextBox"
        Me.ProgramDataTextBox.ReadOnly = True
        Me.ProgramDataTextBox.Size = New System.Drawing.Size(272, 21)
        Me.ProgramDataTextBox.TabIndex = 6
        '
        'cmdChangeAppDataFolder
        '
        Me.cmdChangeAppDataFolder.Location = New System.Drawing.Point(389, 70)
        Me.cmdChangeAppDataFolder.Name = "cmdChangeAppDataFolder"
        Me.cmdChangeAppDataFolder.Size = New System.Drawing.Size(73, 23)
        Me.cmdChangeAppDataFolder.TabIndex = 7
        Me.cmdChangeAppDataFolder.Text = "&Change..."
        Me.cmdChangeAppDataFolder.UseVisualStyleBackColor = True
        '
        'AppDataChangeFolderBaloonTip
        '
        Me.AppDataChangeFolderBaloonTip.IsBalloon = True
        '
        'LicenseForm
        '
        Me.AcceptButton = Me.cmdClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(470, 310)
        Me.Controls.Add(Me.cmdChangeAppDataFolder)
        Me.Controls.Add(Me.ProgramDataTextBox)
        Me.Controls.Add(Me.ProgramFilesBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtLicenseInfo)
        Me.Controls.Add(Me.txtLicenseInfo1)
        Me.Controls.Add(Me.cmdLicenseAgreement)
        Me.Controls.Add(Me.lblCopyRight)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblProductBanner)
        Me.Controls.Add(Me.ActionPanel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LicenseInfo"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "LicenseInfo"
        Me.ActionPanel.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtLicenseInfo1 As System.Windows.Forms.TextBox
    Friend WithEvents cmdLicenseAgreement As System.Windows.Forms.Button
    Friend WithEvents lblCopyRight As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblProductBanner As System.Windows.Forms.Label
    Friend WithEvents cmdRegister As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents ActionPanel As System.Windows.Forms.Panel
    Friend WithEvents Sep2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdUpgrade As System.Windows.Forms.Button
    Friend WithEvents txtLicenseInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ProgramFilesBox As System.Windows.Forms.TextBox
    Friend WithEvents ProgramDataTextBox As System.Windows.Forms.TextBox
    Friend WithEvents cmdChangeAppDataFolder As System.Windows.Forms.Button
    Friend WithEvents AppDataFolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents AppDataChangeFolderBaloonTip As System.Windows.Forms.ToolTip
End Class
End Namespace
