Namespace NTFSManagerDomainScanner
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShareProfile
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmShareProfile))
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.AddServer = New System.Windows.Forms.Button()
        Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button()
        Me.txtFolderPath = New System.Windows.Forms.TextBox()
        Me.cmdAddFolder = New System.Windows.Forms.Button()
        Me.lvwFolders = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ProfileNameLabel = New System.Windows.Forms.Label()
        Me.ProfileNameBox = New System.Windows.Forms.TextBox()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.Group1Box = New System.Windows.Forms.GroupBox()
        Me.Group2Box = New System.Windows.Forms.GroupBox()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.FileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.InfoToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.DescriptionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'RemoveButton
        '
        Me.RemoveButton.Location = New System.Drawing.Point(503, 205)
        Me.RemoveButton.Name = "cmdRemove"
        Me.RemoveButton.Size = New System.Drawing.Size(62, 23)
        Me.RemoveButton.TabIndex = 5
        Me.RemoveButton.Text = "Re&move"
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'AddServer
        '
        Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AddServer.Location = New System.Drawing.Point(504, 124)
        Me.AddServer.Name = "AddServer"
        Me.AddServer.Size = New System.Drawing.Size(63, 25)
        Me.AddServer.TabIndex = 3
        Me.AddServer.Text = "&Add From"
        Me.AddServer.UseVisualStyleBackColor = True
        '
        'cmdImportFolderUNCPathFromFile
        '
        Me.cmdImportFolderUNCPathFromFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdImportFolderUNCPathFromFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdImportFolderUNCPathFromFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdImportFolderUNCPathFromFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(503, 165)
        Me.cmdImportFolderUNCPathFromFile.Name = "cmdImportFolderUNCPathFromFile"
        Me.cmdImportFolderUNCPathFromFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdImportFolderUNCPathFromFile.Size = New System.Drawing.Size(63, 25)
        Me.cmdImportFolderUNCPathFromFile.TabIndex = 4
        Me.cmdImportFolderUNCPathFromFile.Text = "&Import"
        Me.cmdImportFolderUNCPathFromFile.UseVisualStyleBackColor = True
        '
        'txtFolderPath
        '
        Me.txtFolderPath.AcceptsReturn = True
        Me.txtFolderPath.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtFolderPath.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystemDirectories
        Me.txtFolderPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtFolderPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolderPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolderPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderPath.Location = New System.Drawing.Point(138, 68)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(294, 21)
        Me.txtFolderPath.TabIndex = 1
        '
        'cmdAddFolder
        '
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(438, 66)
        Me.cmdAddFolder.Name = "cmdAddFolder"
        Me.cmdAddFolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddFolder.Size = New System.Drawing.Size(60, 23)
        Me.cmdAddFolder.TabIndex = 2
        Me.cmdAddFolder.Text = "Ad&d"
        Me.cmdAddFolder.UseVisualStyleBackColor = True
        '
        'lvwFolders
        '
        Me.lvwFolders.BackColor = System.Drawing.SystemColors.Window
        Me.lvwFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwFolders.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwFolders.HideSelection = False
        Me.lvwFolders.LabelEdit = True
        Me.lvwFolders.Location = New System.Drawing.Point(12, 98)
        Me.lvwFolders.Name = "lvwFolders"
        Me.lvwFolders.Size = New System.Drawing.Size(486, 181)
        Me.lvwFolders.TabIndex = 10
        Me.lvwFolders.UseCompatibleStateImageBehavior = False
        Me.lvwFolders.View = System.Windows.Forms.View.Details
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(12, 71)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(122, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Share/Folder UNC Path:"
        '
        'ProfileNameLabel
        '
        Me.ProfileNameLabel.AutoSize = True
        Me.ProfileNameLabel.Location = New System.Drawing.Point(64, 45)
        Me.ProfileNameLabel.Name = "lblProfileName"
        Me.ProfileNameLabel.Size = New System.Drawing.Size(70, 13)
        Me.ProfileNameLabel.TabIndex = 89
        Me.ProfileNameLabel.Text = "Profile Name:"
        '
        'ProfileNameBox
        '
        Me.ProfileNameBox.Location = New System.Drawing.Point(138, 42)
        Me.ProfileNameBox.Name = "txtProfileName"
        Me.ProfileNameBox.Size = New System.Drawing.Size(294, 20)
        Me.ProfileNameBox.TabIndex = 0
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "pnlDescription"
        Me.DescriptionPanel.Size = New System.Drawing.Size(577, 31)
        Me.DescriptionPanel.TabIndex = 91
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptionLabel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(577, 31)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = "Enter the full path of a Share or Shared Folder. Click Add From to load the list " & _
            "of shares, Import to import a list of UNC folder paths from a text file."
        '
        'Group1Box
        '
        Me.Group1Box.Location = New System.Drawing.Point(0, 34)
        Me.Group1Box.Name = "GroupBox1"
        Me.Group1Box.Size = New System.Drawing.Size(720, 3)
        Me.Group1Box.TabIndex = 92
        Me.Group1Box.TabStop = False
        Me.Group1Box.Text = "GroupBox1"
        '
        'Group2Box
        '
        Me.Group2Box.Location = New System.Drawing.Point(0, 285)
        Me.Group2Box.Name = "GroupBox2"
        Me.Group2Box.Size = New System.Drawing.Size(720, 3)
        Me.Group2Box.TabIndex = 93
        Me.Group2Box.TabStop = False
        Me.Group2Box.Text = "GroupBox2"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(411, 290)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 3
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(492, 290)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 4
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'FileDialog
        '
        Me.FileDialog.FileName = "OpenFileDialog1"
        '
        'frmShareProfile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(577, 316)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.Group2Box)
        Me.Controls.Add(Me.Group1Box)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.Controls.Add(Me.ProfileNameBox)
        Me.Controls.Add(Me.ProfileNameLabel)
        Me.Controls.Add(Me.RemoveButton)
        Me.Controls.Add(Me.AddServer)
        Me.Controls.Add(Me.cmdImportFolderUNCPathFromFile)
        Me.Controls.Add(Me.txtFolderPath)
        Me.Controls.Add(Me.cmdAddFolder)
        Me.Controls.Add(Me.lvwFolders)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmShareProfile"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Scan Profiles (Shares)"
        Me.DescriptionPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents AddServer As System.Windows.Forms.Button
    Public WithEvents cmdImportFolderUNCPathFromFile As System.Windows.Forms.Button
    Public WithEvents txtFolderPath As System.Windows.Forms.TextBox
    Public WithEvents cmdAddFolder As System.Windows.Forms.Button
    Public WithEvents lvwFolders As System.Windows.Forms.ListView
    Public WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ProfileNameLabel As System.Windows.Forms.Label
    Friend WithEvents ProfileNameBox As System.Windows.Forms.TextBox
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents Group1Box As System.Windows.Forms.GroupBox
    Friend WithEvents Group2Box As System.Windows.Forms.GroupBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents FileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip
End Class
End Namespace
