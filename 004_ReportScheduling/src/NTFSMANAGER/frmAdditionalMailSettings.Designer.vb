Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdditionalMailSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAdditionalMailSettings))
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.DividerPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.SmtpServerLabel = New System.Windows.Forms.Label()
        Me.FromLabel = New System.Windows.Forms.Label()
        Me.ToLabel = New System.Windows.Forms.Label()
        Me.MailBodyBox = New System.Windows.Forms.RichTextBox()
        Me.SubjectLabel = New System.Windows.Forms.Label()
        Me.SmtpServerTextBox = New System.Windows.Forms.TextBox()
        Me.FromTextBox = New System.Windows.Forms.TextBox()
        Me.ToTextBox = New System.Windows.Forms.TextBox()
        Me.SubjectTextBox = New System.Windows.Forms.TextBox()
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.HeaderIcon = New System.Windows.Forms.PictureBox()
        Me.HeaderSeparator = New System.Windows.Forms.TableLayoutPanel()
        Me.Infotip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonLayoutPanel.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.HeaderIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonLayoutPanel
        '
        Me.ButtonLayoutPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonLayoutPanel.ColumnCount = 2
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Controls.Add(Me.OkButton, 0, 0)
        Me.ButtonLayoutPanel.Controls.Add(Me.CancelBtn, 1, 0)
        Me.ButtonLayoutPanel.Location = New System.Drawing.Point(216, 363)
        Me.ButtonLayoutPanel.Name = "TableLayoutPanel1"
        Me.ButtonLayoutPanel.RowCount = 1
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Size = New System.Drawing.Size(146, 29)
        Me.ButtonLayoutPanel.TabIndex = 0
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.Location = New System.Drawing.Point(3, 3)
        Me.OkButton.Name = "OK_Button"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "OK"
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(76, 3)
        Me.CancelBtn.Name = "Cancel_Button"
        Me.CancelBtn.Size = New System.Drawing.Size(67, 23)
        Me.CancelBtn.TabIndex = 1
        Me.CancelBtn.Text = "Cancel"
        '
        'DividerPanel
        '
        Me.DividerPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.DividerPanel.ColumnCount = 1
        Me.DividerPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.DividerPanel.Location = New System.Drawing.Point(0, 359)
        Me.DividerPanel.Name = "TableLayoutPanel2"
        Me.DividerPanel.RowCount = 1
        Me.DividerPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.DividerPanel.Size = New System.Drawing.Size(370, 3)
        Me.DividerPanel.TabIndex = 1
        '
        'SmtpServerLabel
        '
        Me.SmtpServerLabel.AutoSize = True
        Me.SmtpServerLabel.Location = New System.Drawing.Point(12, 63)
        Me.SmtpServerLabel.Name = "Label1"
        Me.SmtpServerLabel.Size = New System.Drawing.Size(74, 13)
        Me.SmtpServerLabel.TabIndex = 2
        Me.SmtpServerLabel.Text = "S&MTP Server:"
        '
        'FromLabel
        '
        Me.FromLabel.AutoSize = True
        Me.FromLabel.Location = New System.Drawing.Point(53, 95)
        Me.FromLabel.Name = "Label2"
        Me.FromLabel.Size = New System.Drawing.Size(33, 13)
        Me.FromLabel.TabIndex = 3
        Me.FromLabel.Text = "&From:"
        '
        'ToLabel
        '
        Me.ToLabel.AutoSize = True
        Me.ToLabel.Location = New System.Drawing.Point(61, 125)
        Me.ToLabel.Name = "Label3"
        Me.ToLabel.Size = New System.Drawing.Size(23, 13)
        Me.ToLabel.TabIndex = 4
        Me.ToLabel.Text = "&To:"
        '
        'MailBodyBox
        '
        Me.MailBodyBox.Location = New System.Drawing.Point(15, 192)
        Me.MailBodyBox.Name = "rchmailbody"
        Me.MailBodyBox.Size = New System.Drawing.Size(339, 161)
        Me.MailBodyBox.TabIndex = 5
        Me.MailBodyBox.Text = "Please find the attached report generated by NTFS Security Auditor."
        '
        'SubjectLabel
        '
        Me.SubjectLabel.AutoSize = True
        Me.SubjectLabel.Location = New System.Drawing.Point(51, 155)
        Me.SubjectLabel.Name = "Label4"
        Me.SubjectLabel.Size = New System.Drawing.Size(46, 13)
        Me.SubjectLabel.TabIndex = 6
        Me.SubjectLabel.Text = "S&ubject:"
        '
        'SmtpServerTextBox
        '
        Me.SmtpServerTextBox.Location = New System.Drawing.Point(103, 60)
        Me.SmtpServerTextBox.Name = "txtSmtpServer"
        Me.SmtpServerTextBox.Size = New System.Drawing.Size(251, 20)
        Me.SmtpServerTextBox.TabIndex = 7
        '
        'FromTextBox
        '
        Me.FromTextBox.Location = New System.Drawing.Point(103, 92)
        Me.FromTextBox.Name = "txtfromaddress"
        Me.FromTextBox.Size = New System.Drawing.Size(251, 20)
        Me.FromTextBox.TabIndex = 8
        '
        'ToTextBox
        '
        Me.ToTextBox.BackColor = System.Drawing.Color.White
        Me.ToTextBox.Location = New System.Drawing.Point(103, 125)
        Me.ToTextBox.Name = "txtToaddress"
        Me.ToTextBox.Size = New System.Drawing.Size(251, 20)
        Me.ToTextBox.TabIndex = 9
        '
        'SubjectTextBox
        '
        Me.SubjectTextBox.Location = New System.Drawing.Point(103, 155)
        Me.SubjectTextBox.Name = "txtmailsubject"
        Me.SubjectTextBox.Size = New System.Drawing.Size(251, 20)
        Me.SubjectTextBox.TabIndex = 10
        Me.SubjectTextBox.Text = "Report generated by NTFS Security Auditor."
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.Color.White
        Me.HeaderPanel.Controls.Add(Me.HeaderLabel)
        Me.HeaderPanel.Controls.Add(Me.HeaderIcon)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "Panel1"
        Me.HeaderPanel.Size = New System.Drawing.Size(366, 50)
        Me.HeaderPanel.TabIndex = 11
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Location = New System.Drawing.Point(64, 9)
        Me.HeaderLabel.Name = "Label5"
        Me.HeaderLabel.Size = New System.Drawing.Size(263, 29)
        Me.HeaderLabel.TabIndex = 1
        Me.HeaderLabel.Text = "You can customize the SMTP Server, From and To address, Subject and body of the e-" & _
            "mail message."
        '
        'HeaderIcon
        '
        Me.HeaderIcon.Dock = System.Windows.Forms.DockStyle.Left
        Me.HeaderIcon.ErrorImage = Nothing
        Me.HeaderIcon.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.HeaderIcon.Location = New System.Drawing.Point(0, 0)
        Me.HeaderIcon.Name = "PictureBox1"
        Me.HeaderIcon.Size = New System.Drawing.Size(49, 50)
        Me.HeaderIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.HeaderIcon.TabIndex = 0
        Me.HeaderIcon.TabStop = False
        '
        'HeaderSeparator
        '
        Me.HeaderSeparator.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.HeaderSeparator.ColumnCount = 1
        Me.HeaderSeparator.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderSeparator.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderSeparator.Location = New System.Drawing.Point(0, 50)
        Me.HeaderSeparator.Name = "TableLayoutPanel3"
        Me.HeaderSeparator.RowCount = 1
        Me.HeaderSeparator.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderSeparator.Size = New System.Drawing.Size(366, 5)
        Me.HeaderSeparator.TabIndex = 12
        '
        'Infotip
        '
        Me.Infotip.IsBalloon = True
        Me.Infotip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        '
        'frmAdditionalMailSettings
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(366, 394)
        Me.Controls.Add(Me.HeaderSeparator)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Controls.Add(Me.SubjectTextBox)
        Me.Controls.Add(Me.ToTextBox)
        Me.Controls.Add(Me.FromTextBox)
        Me.Controls.Add(Me.SmtpServerTextBox)
        Me.Controls.Add(Me.SubjectLabel)
        Me.Controls.Add(Me.MailBodyBox)
        Me.Controls.Add(Me.ToLabel)
        Me.Controls.Add(Me.FromLabel)
        Me.Controls.Add(Me.SmtpServerLabel)
        Me.Controls.Add(Me.DividerPanel)
        Me.Controls.Add(Me.ButtonLayoutPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAdditionalMailSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Additional E-mail Settings"
        Me.ButtonLayoutPanel.ResumeLayout(False)
        Me.HeaderPanel.ResumeLayout(False)
        CType(Me.HeaderIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents DividerPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SmtpServerLabel As System.Windows.Forms.Label
    Friend WithEvents FromLabel As System.Windows.Forms.Label
    Friend WithEvents ToLabel As System.Windows.Forms.Label
    Friend WithEvents MailBodyBox As System.Windows.Forms.RichTextBox
    Friend WithEvents SubjectLabel As System.Windows.Forms.Label
    Friend WithEvents SmtpServerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FromTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ToTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SubjectTextBox As System.Windows.Forms.TextBox
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderIcon As System.Windows.Forms.PictureBox
    Friend WithEvents HeaderSeparator As System.Windows.Forms.TableLayoutPanel
    Public WithEvents Infotip As System.Windows.Forms.ToolTip
End Class
End Namespace
