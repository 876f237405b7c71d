#Region " Namespace  Information "

Namespace NTFSManagerDomainScanner
#End Region

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class frmAccountProfile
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

        'Required by the Win Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccountProfile))
            Me.BannerPanel = New System.Windows.Forms.Panel()
            Me.DescriptionLabel = New System.Windows.Forms.Label()
            Me.StepLabel = New System.Windows.Forms.Label()
            Me.HolderPanel = New System.Windows.Forms.Panel()
            Me.StepGroup = New System.Windows.Forms.GroupBox()
            Me.DescriptionGroup = New System.Windows.Forms.GroupBox()
            Me.BackButton = New System.Windows.Forms.Button()
            Me.NextButton = New System.Windows.Forms.Button()
            Me.FinishButton = New System.Windows.Forms.Button()
            Me.CloseButton = New System.Windows.Forms.Button()
            Me.BannerPanel.SuspendLayout()
            Me.SuspendLayout()
            '
            'BannerPanel
            '
            Me.BannerPanel.BackColor = System.Drawing.Color.White
            Me.BannerPanel.Controls.Add(Me.DescriptionLabel)
            Me.BannerPanel.Controls.Add(Me.StepLabel)
            Me.BannerPanel.Dock = System.Windows.Forms.DockStyle.Top
            Me.BannerPanel.Location = New System.Drawing.Point(0, 0)
            Me.BannerPanel.Name = "pnlBanner"
            Me.BannerPanel.Size = New System.Drawing.Size(567, 60)
            Me.BannerPanel.TabIndex = 0
            '
            'DescriptionLabel
            '
            Me.DescriptionLabel.Location = New System.Drawing.Point(12, 29)
            Me.DescriptionLabel.Name = "lblDescription"
            Me.DescriptionLabel.Size = New System.Drawing.Size(600, 31)
            Me.DescriptionLabel.TabIndex = 1
            Me.DescriptionLabel.Text = "Label1"
            '
            'StepLabel
            '
            Me.StepLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.StepLabel.Location = New System.Drawing.Point(3, 6)
            Me.StepLabel.Name = "lblStep"
            Me.StepLabel.Size = New System.Drawing.Size(475, 23)
            Me.StepLabel.TabIndex = 0
            Me.StepLabel.Text = "Label1"
            '
            'HolderPanel
            '
            Me.HolderPanel.Location = New System.Drawing.Point(1, 74)
            Me.HolderPanel.Name = "pnlHolder"
            Me.HolderPanel.Size = New System.Drawing.Size(560, 320)
            Me.HolderPanel.TabIndex = 1
            '
            'StepGroup
            '
            Me.StepGroup.Location = New System.Drawing.Point(1, 66)
            Me.StepGroup.Name = "GroupBox1"
            Me.StepGroup.Size = New System.Drawing.Size(629, 2)
            Me.StepGroup.TabIndex = 2
            Me.StepGroup.TabStop = False
            '
            'DescriptionGroup
            '
            Me.DescriptionGroup.Location = New System.Drawing.Point(1, 400)
            Me.DescriptionGroup.Name = "GroupBox2"
            Me.DescriptionGroup.Size = New System.Drawing.Size(626, 2)
            Me.DescriptionGroup.TabIndex = 0
            Me.DescriptionGroup.TabStop = False
            '
            'BackButton
            '
            Me.BackButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.BackButton.Location = New System.Drawing.Point(251, 403)
            Me.BackButton.Name = "cmdBack"
            Me.BackButton.Size = New System.Drawing.Size(67, 23)
            Me.BackButton.TabIndex = 3
            Me.BackButton.Text = "<&Back"
            Me.BackButton.UseVisualStyleBackColor = True
            Me.BackButton.Visible = False
            '
            'NextButton
            '
            Me.NextButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.NextButton.Location = New System.Drawing.Point(330, 403)
            Me.NextButton.Name = "cmdNext"
            Me.NextButton.Size = New System.Drawing.Size(67, 23)
            Me.NextButton.TabIndex = 4
            Me.NextButton.Text = "&Next>"
            Me.NextButton.UseVisualStyleBackColor = True
            Me.NextButton.Visible = False
            '
            'FinishButton
            '
            Me.FinishButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.FinishButton.Location = New System.Drawing.Point(421, 403)
            Me.FinishButton.Name = "cmdFinish"
            Me.FinishButton.Size = New System.Drawing.Size(67, 23)
            Me.FinishButton.TabIndex = 5
            Me.FinishButton.Text = "&OK"
            Me.FinishButton.UseVisualStyleBackColor = True
            '
            'CloseButton
            '
            Me.CloseButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.CloseButton.Location = New System.Drawing.Point(494, 403)
            Me.CloseButton.Name = "cmdClose"
            Me.CloseButton.Size = New System.Drawing.Size(67, 23)
            Me.CloseButton.TabIndex = 6
            Me.CloseButton.Text = "&Cancel"
            Me.CloseButton.UseVisualStyleBackColor = True
            '
            'frmAccountProfile
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(567, 429)
            Me.Controls.Add(Me.CloseButton)
            Me.Controls.Add(Me.FinishButton)
            Me.Controls.Add(Me.NextButton)
            Me.Controls.Add(Me.BackButton)
            Me.Controls.Add(Me.DescriptionGroup)
            Me.Controls.Add(Me.StepGroup)
            Me.Controls.Add(Me.HolderPanel)
            Me.Controls.Add(Me.BannerPanel)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.KeyPreview = True
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "frmAccountProfile"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Scan Profile (Users/Groups)"
            Me.BannerPanel.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents BannerPanel As System.Windows.Forms.Panel
        Friend WithEvents HolderPanel As System.Windows.Forms.Panel
        Friend WithEvents StepGroup As System.Windows.Forms.GroupBox
        Friend WithEvents StepLabel As System.Windows.Forms.Label
        Friend WithEvents DescriptionGroup As System.Windows.Forms.GroupBox
        Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
        Friend WithEvents BackButton As System.Windows.Forms.Button
        Friend WithEvents NextButton As System.Windows.Forms.Button
        Friend WithEvents FinishButton As System.Windows.Forms.Button
        Friend WithEvents CloseButton As System.Windows.Forms.Button
    End Class
End Namespace
