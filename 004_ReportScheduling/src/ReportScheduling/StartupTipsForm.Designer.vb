Namespace ReportScheduling
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class StartupTipsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StartupTipsForm))
        Me.txtTips = New System.Windows.Forms.RichTextBox
        Me.chkShowTip = New System.Windows.Forms.CheckBox
        Me.picTip = New System.Windows.Forms.Panel
        Me.cmdClose = New System.Windows.Forms.Button
        Me.HeaderPanel = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Line1 = New System.Windows.Forms.Label
        Me.Line2 = New System.Windows.Forms.Label
        Me.HeaderPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtTips
        '
        Me.txtTips.BackColor = System.Drawing.SystemColors.Info
        Me.txtTips.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtTips.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTips.Location = New System.Drawing.Point(1, 42)
        Me.txtTips.Name = "txtTips"
        Me.txtTips.ReadOnly = True
        Me.txtTips.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txtTips.Size = New System.Drawing.Size(475, 245)
        Me.txtTips.TabIndex = 19
        Me.txtTips.Text = ""
        '
        'chkShowTip
        '
        Me.chkShowTip.BackColor = System.Drawing.SystemColors.Control
        Me.chkShowTip.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkShowTip.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShowTip.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkShowTip.Location = New System.Drawing.Point(4, 302)
        Me.chkShowTip.Name = "chkShowTip"
        Me.chkShowTip.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkShowTip.Size = New System.Drawing.Size(141, 19)
        Me.chkShowTip.TabIndex = 20
        Me.chkShowTip.Text = "&Show tips at startup"
        Me.chkShowTip.UseVisualStyleBackColor = False
        '
        'picTip
        '
        Me.picTip.BackColor = System.Drawing.SystemColors.Control
        Me.picTip.BackgroundImage = CType(resources.GetObject("picTip.BackgroundImage"), System.Drawing.Image)
        Me.picTip.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picTip.Cursor = System.Windows.Forms.Cursors.Default
        Me.picTip.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picTip.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picTip.Location = New System.Drawing.Point(4, 3)
        Me.picTip.Name = "picTip"
        Me.picTip.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picTip.Size = New System.Drawing.Size(33, 35)
        Me.picTip.TabIndex = 17
        Me.picTip.TabStop = True
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(394, 297)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(83, 24)
        Me.cmdClose.TabIndex = 21
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.SystemColors.Control
        Me.HeaderPanel.Controls.Add(Me.Label1)
        Me.HeaderPanel.Controls.Add(Me.picTip)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "panel3"
        Me.HeaderPanel.Size = New System.Drawing.Size(479, 40)
        Me.HeaderPanel.TabIndex = 18
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(43, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(193, 29)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Did you know..."
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Line1.Location = New System.Drawing.Point(0, 40)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(479, 1)
        Me.Line1.TabIndex = 22
        '
        'Line2
        '
        Me.Line2.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line2.Location = New System.Drawing.Point(1, 290)
        Me.Line2.Name = "Line2"
        Me.Line2.Size = New System.Drawing.Size(476, 1)
        Me.Line2.TabIndex = 23
        '
        'StartupTipsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(479, 327)
        Me.Controls.Add(Me.Line2)
        Me.Controls.Add(Me.Line1)
        Me.Controls.Add(Me.txtTips)
        Me.Controls.Add(Me.chkShowTip)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Location = New System.Drawing.Point(3, 19)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTips"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Startup tips"
        Me.HeaderPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents txtTips As System.Windows.Forms.RichTextBox
    Public WithEvents chkShowTip As System.Windows.Forms.CheckBox
    Public WithEvents picTip As System.Windows.Forms.Panel
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents Line2 As System.Windows.Forms.Label
End Class
End Namespace
