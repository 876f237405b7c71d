Namespace NTFSManagerDomainScanner
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDomainProfile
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
        Me.DomainNameOption = New System.Windows.Forms.RadioButton()
        Me.ImportFileGroup = New System.Windows.Forms.GroupBox()
        Me.SampleLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.VerifyImportedButton = New System.Windows.Forms.Button()
        Me.ImportButton = New System.Windows.Forms.Button()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.BrowseFileButton = New System.Windows.Forms.Button()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.FileNameLabel = New System.Windows.Forms.Label()
        Me.ImportOption = New System.Windows.Forms.RadioButton()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.HeaderLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.FooterLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.DomainNameGroup = New System.Windows.Forms.GroupBox()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.lsbDomains = New System.Windows.Forms.ListBox()
        Me.cmdAddFrom = New System.Windows.Forms.Button()
        Me.AddDomainButton = New System.Windows.Forms.Button()
        Me.DomainNameTextBox = New System.Windows.Forms.TextBox()
        Me.DomainNameLabel = New System.Windows.Forms.Label()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ProfileNameLabel = New System.Windows.Forms.Label()
        Me.ProfileNameTextBox = New System.Windows.Forms.TextBox()
        Me.ImportFileGroup.SuspendLayout()
        Me.DescriptionPanel.SuspendLayout()
        Me.DomainNameGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'DomainNameOption
        '
        Me.DomainNameOption.AutoSize = True
        Me.DomainNameOption.Location = New System.Drawing.Point(12, 70)
        Me.DomainNameOption.Name = "optAppDefault"
        Me.DomainNameOption.Size = New System.Drawing.Size(120, 17)
        Me.DomainNameOption.TabIndex = 0
        Me.DomainNameOption.TabStop = True
        Me.DomainNameOption.Text = "Enter Domain Name"
        Me.DomainNameOption.UseVisualStyleBackColor = True
        '
        'ImportFileGroup
        '
        Me.ImportFileGroup.Controls.Add(Me.SampleLinkLabel)
        Me.ImportFileGroup.Controls.Add(Me.VerifyImportedButton)
        Me.ImportFileGroup.Controls.Add(Me.ImportButton)
        Me.ImportFileGroup.Controls.Add(Me.NoteLabel)
        Me.ImportFileGroup.Controls.Add(Me.BrowseFileButton)
        Me.ImportFileGroup.Controls.Add(Me.txtFileName)
        Me.ImportFileGroup.Controls.Add(Me.FileNameLabel)
        Me.ImportFileGroup.Location = New System.Drawing.Point(12, 115)
        Me.ImportFileGroup.Name = "grpImportFile"
        Me.ImportFileGroup.Size = New System.Drawing.Size(388, 159)
        Me.ImportFileGroup.TabIndex = 2
        Me.ImportFileGroup.TabStop = False
        '
        'SampleLinkLabel
        '
        Me.SampleLinkLabel.AutoSize = True
        Me.SampleLinkLabel.Location = New System.Drawing.Point(6, 80)
        Me.SampleLinkLabel.Name = "LinkLabel1"
        Me.SampleLinkLabel.Size = New System.Drawing.Size(122, 13)
        Me.SampleLinkLabel.TabIndex = 6
        Me.SampleLinkLabel.TabStop = True
        Me.SampleLinkLabel.Text = "Click here to see sample"
        '
        'VerifyImportedButton
        '
        Me.VerifyImportedButton.Location = New System.Drawing.Point(164, 103)
        Me.VerifyImportedButton.Name = "CmdViewImported"
        Me.VerifyImportedButton.Size = New System.Drawing.Size(91, 23)
        Me.VerifyImportedButton.TabIndex = 5
        Me.VerifyImportedButton.Text = "Verif&y Imported"
        Me.VerifyImportedButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.VerifyImportedButton.UseVisualStyleBackColor = True
        '
        'ImportButton
        '
        Me.ImportButton.Location = New System.Drawing.Point(67, 103)
        Me.ImportButton.Name = "cmdVerify"
        Me.ImportButton.Size = New System.Drawing.Size(91, 23)
        Me.ImportButton.TabIndex = 4
        Me.ImportButton.Text = "Impor&t"
        Me.ImportButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ImportButton.UseVisualStyleBackColor = True
        '
        'NoteLabel
        '
        Me.NoteLabel.Location = New System.Drawing.Point(6, 47)
        Me.NoteLabel.Name = "lblNote"
        Me.NoteLabel.Size = New System.Drawing.Size(382, 33)
        Me.NoteLabel.TabIndex = 3
        Me.NoteLabel.Text = "Note: The file should contain valid domain name with each entry in a separate lin" & _
            "e."
        '
        'BrowseFileButton
        '
        Me.BrowseFileButton.Location = New System.Drawing.Point(328, 18)
        Me.BrowseFileButton.Name = "cmdBrowseFile"
        Me.BrowseFileButton.Size = New System.Drawing.Size(27, 21)
        Me.BrowseFileButton.TabIndex = 2
        Me.BrowseFileButton.Text = "..."
        Me.BrowseFileButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BrowseFileButton.UseVisualStyleBackColor = True
        '
        'txtFileName
        '
        Me.txtFileName.BackColor = System.Drawing.SystemColors.Window
        Me.txtFileName.Location = New System.Drawing.Point(67, 18)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.ReadOnly = True
        Me.txtFileName.Size = New System.Drawing.Size(255, 20)
        Me.txtFileName.TabIndex = 1
        '
        'FileNameLabel
        '
        Me.FileNameLabel.AutoSize = True
        Me.FileNameLabel.Location = New System.Drawing.Point(6, 21)
        Me.FileNameLabel.Name = "lblFileName"
        Me.FileNameLabel.Size = New System.Drawing.Size(55, 13)
        Me.FileNameLabel.TabIndex = 0
        Me.FileNameLabel.Text = "File name:"
        '
        'ImportOption
        '
        Me.ImportOption.AutoSize = True
        Me.ImportOption.Location = New System.Drawing.Point(12, 92)
        Me.ImportOption.Name = "optImport"
        Me.ImportOption.Size = New System.Drawing.Size(183, 17)
        Me.ImportOption.TabIndex = 1
        Me.ImportOption.TabStop = True
        Me.ImportOption.Text = "Import Domain Name from text file"
        Me.ImportOption.UseVisualStyleBackColor = True
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "Panel1"
        Me.DescriptionPanel.Size = New System.Drawing.Size(403, 31)
        Me.DescriptionPanel.TabIndex = 3
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptionLabel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(403, 31)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = "You can specify a domain list by using either the import option or by selecting d" & _
            "omains from the network using Browser Service or Active Directory Service Interf" & _
            "ace."
        '
        'HeaderLayout
        '
        Me.HeaderLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.HeaderLayout.ColumnCount = 1
        Me.HeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderLayout.Location = New System.Drawing.Point(0, 31)
        Me.HeaderLayout.Name = "TableLayoutPanel1"
        Me.HeaderLayout.RowCount = 1
        Me.HeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderLayout.Size = New System.Drawing.Size(417, 3)
        Me.HeaderLayout.TabIndex = 4
        '
        'FooterLayout
        '
        Me.FooterLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.FooterLayout.ColumnCount = 1
        Me.FooterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FooterLayout.Location = New System.Drawing.Point(0, 276)
        Me.FooterLayout.Name = "TableLayoutPanel2"
        Me.FooterLayout.RowCount = 1
        Me.FooterLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FooterLayout.Size = New System.Drawing.Size(422, 3)
        Me.FooterLayout.TabIndex = 5
        '
        'DomainNameGroup
        '
        Me.DomainNameGroup.Controls.Add(Me.cmdRemove)
        Me.DomainNameGroup.Controls.Add(Me.lsbDomains)
        Me.DomainNameGroup.Controls.Add(Me.cmdAddFrom)
        Me.DomainNameGroup.Controls.Add(Me.AddDomainButton)
        Me.DomainNameGroup.Controls.Add(Me.DomainNameTextBox)
        Me.DomainNameGroup.Controls.Add(Me.DomainNameLabel)
        Me.DomainNameGroup.Location = New System.Drawing.Point(12, 115)
        Me.DomainNameGroup.Name = "grpDomName"
        Me.DomainNameGroup.Size = New System.Drawing.Size(388, 159)
        Me.DomainNameGroup.TabIndex = 6
        Me.DomainNameGroup.TabStop = False
        '
        'cmdRemove
        '
        Me.cmdRemove.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemove.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemove.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemove.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemove.Location = New System.Drawing.Point(327, 70)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemove.Size = New System.Drawing.Size(59, 21)
        Me.cmdRemove.TabIndex = 18
        Me.cmdRemove.Text = "&Remove"
        Me.cmdRemove.UseVisualStyleBackColor = True
        '
        'lsbDomains
        '
        Me.lsbDomains.BackColor = System.Drawing.SystemColors.Window
        Me.lsbDomains.Cursor = System.Windows.Forms.Cursors.Default
        Me.lsbDomains.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lsbDomains.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lsbDomains.IntegralHeight = False
        Me.lsbDomains.ItemHeight = 14
        Me.lsbDomains.Location = New System.Drawing.Point(89, 42)
        Me.lsbDomains.Name = "lsbDomains"
        Me.lsbDomains.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lsbDomains.Size = New System.Drawing.Size(233, 111)
        Me.lsbDomains.Sorted = True
        Me.lsbDomains.TabIndex = 17
        '
        'cmdAddFrom
        '
        Me.cmdAddFrom.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFrom.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFrom.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFrom.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFrom.Location = New System.Drawing.Point(327, 43)
        Me.cmdAddFrom.Name = "cmdAddFrom"
        Me.cmdAddFrom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddFrom.Size = New System.Drawing.Size(59, 21)
        Me.cmdAddFrom.TabIndex = 16
        Me.cmdAddFrom.Text = "Browse"
        Me.cmdAddFrom.UseVisualStyleBackColor = True
        '
        'AddDomainButton
        '
        Me.AddDomainButton.Location = New System.Drawing.Point(281, 15)
        Me.AddDomainButton.Name = "cmdAddDomain"
        Me.AddDomainButton.Size = New System.Drawing.Size(41, 21)
        Me.AddDomainButton.TabIndex = 9
        Me.AddDomainButton.Text = "Add"
        Me.AddDomainButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.AddDomainButton.UseVisualStyleBackColor = True
        '
        'DomainNameTextBox
        '
        Me.DomainNameTextBox.Location = New System.Drawing.Point(89, 16)
        Me.DomainNameTextBox.MaxLength = 15
        Me.DomainNameTextBox.Name = "txtDomainName"
        Me.DomainNameTextBox.Size = New System.Drawing.Size(184, 20)
        Me.DomainNameTextBox.TabIndex = 8
        '
        'DomainNameLabel
        '
        Me.DomainNameLabel.AutoSize = True
        Me.DomainNameLabel.Location = New System.Drawing.Point(6, 19)
        Me.DomainNameLabel.Name = "Label1"
        Me.DomainNameLabel.Size = New System.Drawing.Size(77, 13)
        Me.DomainNameLabel.TabIndex = 7
        Me.DomainNameLabel.Text = "Domain Name:"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(239, 285)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 7
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(325, 285)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 8
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'ProfileNameLabel
        '
        Me.ProfileNameLabel.AutoSize = True
        Me.ProfileNameLabel.Location = New System.Drawing.Point(9, 42)
        Me.ProfileNameLabel.Name = "lblProfileName"
        Me.ProfileNameLabel.Size = New System.Drawing.Size(70, 13)
        Me.ProfileNameLabel.TabIndex = 9
        Me.ProfileNameLabel.Text = "Profile Name:"
        '
        'ProfileNameTextBox
        '
        Me.ProfileNameTextBox.Location = New System.Drawing.Point(85, 39)
        Me.ProfileNameTextBox.Name = "txtProfileName"
        Me.ProfileNameTextBox.Size = New System.Drawing.Size(261, 20)
        Me.ProfileNameTextBox.TabIndex = 10
        '
        'frmDomainProfile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(403, 310)
        Me.Controls.Add(Me.ImportFileGroup)
        Me.Controls.Add(Me.DomainNameGroup)
        Me.Controls.Add(Me.ProfileNameTextBox)
        Me.Controls.Add(Me.ProfileNameLabel)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.FooterLayout)
        Me.Controls.Add(Me.HeaderLayout)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.Controls.Add(Me.ImportOption)
        Me.Controls.Add(Me.DomainNameOption)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDomainProfile"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Domain Profile"
        Me.ImportFileGroup.ResumeLayout(False)
        Me.ImportFileGroup.PerformLayout()
        Me.DescriptionPanel.ResumeLayout(False)
        Me.DomainNameGroup.ResumeLayout(False)
        Me.DomainNameGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DomainNameOption As System.Windows.Forms.RadioButton
    Friend WithEvents ImportFileGroup As System.Windows.Forms.GroupBox
    Friend WithEvents BrowseFileButton As System.Windows.Forms.Button
    Friend WithEvents FileNameLabel As System.Windows.Forms.Label
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents ImportOption As System.Windows.Forms.RadioButton
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents SampleLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents VerifyImportedButton As System.Windows.Forms.Button
    Friend WithEvents ImportButton As System.Windows.Forms.Button
    Friend WithEvents HeaderLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FooterLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents DomainNameGroup As System.Windows.Forms.GroupBox
    Friend WithEvents AddDomainButton As System.Windows.Forms.Button
    Friend WithEvents DomainNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DomainNameLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Public WithEvents cmdRemove As System.Windows.Forms.Button
    Public WithEvents lsbDomains As System.Windows.Forms.ListBox
    Public WithEvents cmdAddFrom As System.Windows.Forms.Button
    Friend WithEvents ProfileNameLabel As System.Windows.Forms.Label
    Friend WithEvents ProfileNameTextBox As System.Windows.Forms.TextBox
    Public WithEvents txtFileName As System.Windows.Forms.TextBox
End Class
End Namespace
