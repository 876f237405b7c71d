<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStatusDialogManager
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        Try
            If Disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(Disposing)
        End Try
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents CurrentProcessLabel As System.Windows.Forms.Label
    Friend WithEvents OverallProcessLabel As System.Windows.Forms.Label
    Friend WithEvents HiddenTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OverallProcessBox As System.Windows.Forms.RichTextBox
    Public WithEvents txtCurrentProcessDescription As System.Windows.Forms.RichTextBox
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents ProcessProgressBar As System.Windows.Forms.ProgressBar
    Public WithEvents txtCurrentTaskname As System.Windows.Forms.RichTextBox
    Friend WithEvents CurrentTaskNameLabel As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStatusDialogManager))
        Me.CurrentProcessLabel = New System.Windows.Forms.Label
        Me.OverallProcessLabel = New System.Windows.Forms.Label
        Me.HiddenTextBox = New System.Windows.Forms.TextBox
        Me.OverallProcessBox = New System.Windows.Forms.RichTextBox
        Me.txtCurrentProcessDescription = New System.Windows.Forms.RichTextBox
        Me.Picture1 = New System.Windows.Forms.PictureBox
        Me.CancelButton = New System.Windows.Forms.Button
        Me.ProcessProgressBar = New System.Windows.Forms.ProgressBar
        Me.txtCurrentTaskname = New System.Windows.Forms.RichTextBox
        Me.CurrentTaskNameLabel = New System.Windows.Forms.Label
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CurrentProcessLabel
        '
        Me.CurrentProcessLabel.Location = New System.Drawing.Point(13, 87)
        Me.CurrentProcessLabel.Name = "lblCurrentProcessDescription"
        Me.CurrentProcessLabel.Size = New System.Drawing.Size(266, 44)
        Me.CurrentProcessLabel.TabIndex = 2
        '
        'OverallProcessLabel
        '
        Me.OverallProcessLabel.Location = New System.Drawing.Point(13, 50)
        Me.OverallProcessLabel.Name = "lblOverallProcessDescription"
        Me.OverallProcessLabel.Size = New System.Drawing.Size(266, 37)
        Me.OverallProcessLabel.TabIndex = 1
        '
        'HiddenTextBox
        '
        Me.HiddenTextBox.Location = New System.Drawing.Point(267, 5)
        Me.HiddenTextBox.Multiline = True
        Me.HiddenTextBox.Name = "txtHidden"
        Me.HiddenTextBox.Size = New System.Drawing.Size(10, 21)
        Me.HiddenTextBox.TabIndex = 6
        Me.HiddenTextBox.Visible = False
        '
        'OverallProcessBox
        '
        Me.OverallProcessBox.Location = New System.Drawing.Point(46, 12)
        Me.OverallProcessBox.Name = "txtOverallProcessDescription"
        Me.OverallProcessBox.Size = New System.Drawing.Size(207, 31)
        Me.OverallProcessBox.TabIndex = 7
        Me.OverallProcessBox.Text = ""
        '
        'txtCurrentProcessDescription
        '
        Me.txtCurrentProcessDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCurrentProcessDescription.Location = New System.Drawing.Point(267, 8)
        Me.txtCurrentProcessDescription.Name = "txtCurrentProcessDescription"
        Me.txtCurrentProcessDescription.Size = New System.Drawing.Size(10, 23)
        Me.txtCurrentProcessDescription.TabIndex = 8
        Me.txtCurrentProcessDescription.Text = ""
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.SystemColors.Control
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
        Me.Picture1.Location = New System.Drawing.Point(-3, -1)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(47, 44)
        Me.Picture1.TabIndex = 9
        Me.Picture1.TabStop = False
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(101, 106)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(69, 25)
        Me.CancelButton.TabIndex = 0
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseMnemonic = False
        Me.CancelButton.UseVisualStyleBackColor = True
        Me.CancelButton.Visible = False
        '
        'ProcessProgressBar
        '
        Me.ProcessProgressBar.Location = New System.Drawing.Point(12, 64)
        Me.ProcessProgressBar.Name = "pbrProgress"
        Me.ProcessProgressBar.Size = New System.Drawing.Size(244, 20)
        Me.ProcessProgressBar.TabIndex = 6
        Me.ProcessProgressBar.Visible = False
        '
        'txtCurrentTaskname
        '
        Me.txtCurrentTaskname.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCurrentTaskname.Location = New System.Drawing.Point(267, 37)
        Me.txtCurrentTaskname.Name = "txtCurrentTaskname"
        Me.txtCurrentTaskname.Size = New System.Drawing.Size(10, 23)
        Me.txtCurrentTaskname.TabIndex = 10
        Me.txtCurrentTaskname.Text = ""
        '
        'CurrentTaskNameLabel
        '
        Me.CurrentTaskNameLabel.Location = New System.Drawing.Point(56, 5)
        Me.CurrentTaskNameLabel.Name = "lblCurrentTaskname"
        Me.CurrentTaskNameLabel.Size = New System.Drawing.Size(214, 40)
        Me.CurrentTaskNameLabel.TabIndex = 11
        '
        'frmStatusDialogManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(295, 133)
        Me.ControlBox = False
        Me.Controls.Add(Me.Picture1)
        Me.Controls.Add(Me.txtCurrentProcessDescription)
        Me.Controls.Add(Me.txtCurrentTaskname)
        Me.Controls.Add(Me.OverallProcessBox)
        Me.Controls.Add(Me.HiddenTextBox)
        Me.Controls.Add(Me.ProcessProgressBar)
        Me.Controls.Add(Me.OverallProcessLabel)
        Me.Controls.Add(Me.CurrentTaskNameLabel)
        Me.Controls.Add(Me.CurrentProcessLabel)
        Me.Controls.Add(Me.CancelButton)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStatusDialogManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 'Windows Form Designer generated code
End Class
