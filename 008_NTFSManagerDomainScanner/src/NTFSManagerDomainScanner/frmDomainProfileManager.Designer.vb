Namespace NTFSManagerDomainScanner
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDomainProfileManager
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDomainProfileManager))
        Me.DescriptionPanel = New System.Windows.Forms.Panel
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.ProfilesListBox = New System.Windows.Forms.ListBox
        Me.TopSeparator = New System.Windows.Forms.GroupBox
        Me.BottomSeparator = New System.Windows.Forms.GroupBox
        Me.NewButton = New System.Windows.Forms.Button
        Me.EditButton = New System.Windows.Forms.Button
        Me.DeleteButton = New System.Windows.Forms.Button
        Me.PreviewButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.ApplyButton = New System.Windows.Forms.Button
        Me.DescriptionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "pnlDEscription"
        Me.DescriptionPanel.Size = New System.Drawing.Size(397, 83)
        Me.DescriptionPanel.TabIndex = 0
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptionLabel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(397, 83)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = resources.GetString("lblDescription.Text")
        '
        'ProfilesListBox
        '
        Me.ProfilesListBox.FormattingEnabled = True
        Me.ProfilesListBox.Location = New System.Drawing.Point(12, 96)
        Me.ProfilesListBox.Name = "lstDomainProfiles"
        Me.ProfilesListBox.Size = New System.Drawing.Size(295, 199)
        Me.ProfilesListBox.TabIndex = 1
        '
        'TopSeparator
        '
        Me.TopSeparator.Location = New System.Drawing.Point(2, 84)
        Me.TopSeparator.Name = "GroupBox1"
        Me.TopSeparator.Size = New System.Drawing.Size(437, 3)
        Me.TopSeparator.TabIndex = 2
        Me.TopSeparator.TabStop = False
        Me.TopSeparator.Text = "GroupBox1"
        '
        'BottomSeparator
        '
        Me.BottomSeparator.Location = New System.Drawing.Point(-3, 308)
        Me.BottomSeparator.Name = "GroupBox2"
        Me.BottomSeparator.Size = New System.Drawing.Size(412, 3)
        Me.BottomSeparator.TabIndex = 3
        Me.BottomSeparator.TabStop = False
        Me.BottomSeparator.Text = "GroupBox2"
        '
        'NewButton
        '
        Me.NewButton.Location = New System.Drawing.Point(319, 96)
        Me.NewButton.Name = "cmdNew"
        Me.NewButton.Size = New System.Drawing.Size(75, 23)
        Me.NewButton.TabIndex = 4
        Me.NewButton.Text = "&New"
        Me.NewButton.UseVisualStyleBackColor = True
        '
        'EditButton
        '
        Me.EditButton.Location = New System.Drawing.Point(319, 134)
        Me.EditButton.Name = "cmdEdit"
        Me.EditButton.Size = New System.Drawing.Size(75, 23)
        Me.EditButton.TabIndex = 5
        Me.EditButton.Text = "&Edit"
        Me.EditButton.UseVisualStyleBackColor = True
        '
        'DeleteButton
        '
        Me.DeleteButton.Location = New System.Drawing.Point(319, 172)
        Me.DeleteButton.Name = "cmdDelete"
        Me.DeleteButton.Size = New System.Drawing.Size(75, 23)
        Me.DeleteButton.TabIndex = 6
        Me.DeleteButton.Text = "&Delete"
        Me.DeleteButton.UseVisualStyleBackColor = True
        '
        'PreviewButton
        '
        Me.PreviewButton.Location = New System.Drawing.Point(319, 210)
        Me.PreviewButton.Name = "cmdPreview"
        Me.PreviewButton.Size = New System.Drawing.Size(75, 23)
        Me.PreviewButton.TabIndex = 7
        Me.PreviewButton.Text = "&Preview"
        Me.PreviewButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(319, 317)
        Me.CloseButton.Name = "cmdCancel"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 9
        Me.CloseButton.Text = "Close"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'ApplyButton
        '
        Me.ApplyButton.Location = New System.Drawing.Point(232, 317)
        Me.ApplyButton.Name = "cmdApply"
        Me.ApplyButton.Size = New System.Drawing.Size(75, 23)
        Me.ApplyButton.TabIndex = 10
        Me.ApplyButton.Text = "Apply"
        Me.ApplyButton.UseVisualStyleBackColor = True
        '
        'frmDomainProfileManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(397, 343)
        Me.Controls.Add(Me.ApplyButton)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.PreviewButton)
        Me.Controls.Add(Me.DeleteButton)
        Me.Controls.Add(Me.EditButton)
        Me.Controls.Add(Me.NewButton)
        Me.Controls.Add(Me.TopSeparator)
        Me.Controls.Add(Me.BottomSeparator)
        Me.Controls.Add(Me.ProfilesListBox)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDomainProfileManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Domain Profile Manager"
        Me.DescriptionPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents ProfilesListBox As System.Windows.Forms.ListBox
    Friend WithEvents TopSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents BottomSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents NewButton As System.Windows.Forms.Button
    Friend WithEvents EditButton As System.Windows.Forms.Button
    Friend WithEvents DeleteButton As System.Windows.Forms.Button
    Friend WithEvents PreviewButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
End Class
End Namespace
