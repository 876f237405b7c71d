Namespace NTFSManagerDomainScanner
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmUserProfiles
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUserProfiles))
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.TopSeparator = New System.Windows.Forms.GroupBox
        Me.BottomSeparator = New System.Windows.Forms.GroupBox
        Me.CloseButton = New System.Windows.Forms.Button
        Me.lstProfiles = New System.Windows.Forms.ListBox
        Me.NewButton = New System.Windows.Forms.Button
        Me.EditButton = New System.Windows.Forms.Button
        Me.DeleteButton = New System.Windows.Forms.Button
        Me.PreviewButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(453, 87)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = resources.GetString("lblDescription.Text")
        '
        'TopSeparator
        '
        Me.TopSeparator.Location = New System.Drawing.Point(3, 90)
        Me.TopSeparator.Name = "GroupBox1"
        Me.TopSeparator.Size = New System.Drawing.Size(451, 2)
        Me.TopSeparator.TabIndex = 1
        Me.TopSeparator.TabStop = False
        '
        'BottomSeparator
        '
        Me.BottomSeparator.Location = New System.Drawing.Point(3, 311)
        Me.BottomSeparator.Name = "GroupBox2"
        Me.BottomSeparator.Size = New System.Drawing.Size(451, 2)
        Me.BottomSeparator.TabIndex = 2
        Me.BottomSeparator.TabStop = False
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(373, 319)
        Me.CloseButton.Name = "cmdClose"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 6
        Me.CloseButton.Text = "&Close"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'lstProfiles
        '
        Me.lstProfiles.Location = New System.Drawing.Point(12, 106)
        Me.lstProfiles.Name = "lstProfiles"
        Me.lstProfiles.Size = New System.Drawing.Size(355, 199)
        Me.lstProfiles.Sorted = True
        Me.lstProfiles.TabIndex = 1
        '
        'NewButton
        '
        Me.NewButton.Location = New System.Drawing.Point(373, 106)
        Me.NewButton.Name = "CmdNew"
        Me.NewButton.Size = New System.Drawing.Size(75, 23)
        Me.NewButton.TabIndex = 2
        Me.NewButton.Text = "&New"
        Me.NewButton.UseVisualStyleBackColor = True
        '
        'EditButton
        '
        Me.EditButton.Location = New System.Drawing.Point(373, 146)
        Me.EditButton.Name = "cmdEdit"
        Me.EditButton.Size = New System.Drawing.Size(75, 23)
        Me.EditButton.TabIndex = 3
        Me.EditButton.Text = "&Edit"
        Me.EditButton.UseVisualStyleBackColor = True
        '
        'DeleteButton
        '
        Me.DeleteButton.Location = New System.Drawing.Point(373, 186)
        Me.DeleteButton.Name = "cmdDelete"
        Me.DeleteButton.Size = New System.Drawing.Size(75, 23)
        Me.DeleteButton.TabIndex = 4
        Me.DeleteButton.Text = "&Delete"
        Me.DeleteButton.UseVisualStyleBackColor = True
        '
        'PreviewButton
        '
        Me.PreviewButton.Location = New System.Drawing.Point(373, 226)
        Me.PreviewButton.Name = "cmdPreview"
        Me.PreviewButton.Size = New System.Drawing.Size(75, 23)
        Me.PreviewButton.TabIndex = 5
        Me.PreviewButton.Text = "&Preview"
        Me.PreviewButton.UseVisualStyleBackColor = True
        '
        'frmUserProfiles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(453, 345)
        Me.Controls.Add(Me.PreviewButton)
        Me.Controls.Add(Me.DeleteButton)
        Me.Controls.Add(Me.EditButton)
        Me.Controls.Add(Me.NewButton)
        Me.Controls.Add(Me.lstProfiles)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.BottomSeparator)
        Me.Controls.Add(Me.TopSeparator)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUserProfiles"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Scan Profile Manager (Users/Groups)"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents TopSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents BottomSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents NewButton As System.Windows.Forms.Button
    Friend WithEvents EditButton As System.Windows.Forms.Button
    Friend WithEvents DeleteButton As System.Windows.Forms.Button
    Friend WithEvents PreviewButton As System.Windows.Forms.Button
    Public WithEvents lstProfiles As System.Windows.Forms.ListBox
End Class
End Namespace
