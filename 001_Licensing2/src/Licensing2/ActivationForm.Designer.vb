Namespace Licensing2
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ActivationForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.Title1Label = New System.Windows.Forms.Label()
        Me.Title2Label = New System.Windows.Forms.Label()
        Me.Title3Label = New System.Windows.Forms.Label()
        Me.CopyrightLabel = New System.Windows.Forms.Label()
        Me.ShapeLabel = New System.Windows.Forms.Label()
        Me.InfoGroupBox = New System.Windows.Forms.GroupBox()
        Me.ContentsLabel = New System.Windows.Forms.Label()
        Me.LicenseAgreementLabel = New System.Windows.Forms.Label()
        Me.ActivationIdLabel = New System.Windows.Forms.Label()
        Me.ActivationIdTextBox = New System.Windows.Forms.TextBox()
        Me.BradalorPictureBox = New System.Windows.Forms.PictureBox()
        Me.LicenseButton = New System.Windows.Forms.Button()
        Me.PurchaseButton = New System.Windows.Forms.Button()
        Me.ActivateFullVersionButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Location = New System.Drawing.Point(8, 8)
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.Size = New System.Drawing.Size(48, 48)
        Me.LogoPictureBox.TabStop = False
        '
        'Title1Label
        '
        Me.Title1Label.Location = New System.Drawing.Point(64, 8)
        Me.Title1Label.Name = "Title1Label"
        Me.Title1Label.Size = New System.Drawing.Size(336, 16)
        Me.Title1Label.Text = strLblProduct
        '
        'Title2Label
        '
        Me.Title2Label.Location = New System.Drawing.Point(64, 26)
        Me.Title2Label.Name = "Title2Label"
        Me.Title2Label.Size = New System.Drawing.Size(336, 16)
        '
        'Title3Label
        '
        Me.Title3Label.Location = New System.Drawing.Point(64, 44)
        Me.Title3Label.Name = "Title3Label"
        Me.Title3Label.Size = New System.Drawing.Size(336, 16)
        '
        'CopyrightLabel
        '
        Me.CopyrightLabel.Location = New System.Drawing.Point(64, 62)
        Me.CopyrightLabel.Name = "CopyrightLabel"
        Me.CopyrightLabel.Size = New System.Drawing.Size(336, 16)
        '
        'ShapeLabel
        '
        Me.ShapeLabel.Location = New System.Drawing.Point(8, 84)
        Me.ShapeLabel.Name = "ShapeLabel"
        Me.ShapeLabel.Size = New System.Drawing.Size(392, 2)
        Me.ShapeLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        '
        'InfoGroupBox
        '
        Me.InfoGroupBox.Location = New System.Drawing.Point(8, 92)
        Me.InfoGroupBox.Name = "InfoGroupBox"
        Me.InfoGroupBox.Size = New System.Drawing.Size(392, 96)
        Me.InfoGroupBox.TabStop = False
        Me.InfoGroupBox.Controls.Add(Me.ContentsLabel)
        Me.InfoGroupBox.Controls.Add(Me.LicenseAgreementLabel)
        '
        'ContentsLabel
        '
        Me.ContentsLabel.Location = New System.Drawing.Point(8, 16)
        Me.ContentsLabel.Name = "ContentsLabel"
        Me.ContentsLabel.Size = New System.Drawing.Size(376, 32)
        '
        'LicenseAgreementLabel
        '
        Me.LicenseAgreementLabel.Location = New System.Drawing.Point(8, 52)
        Me.LicenseAgreementLabel.Name = "LicenseAgreementLabel"
        Me.LicenseAgreementLabel.Size = New System.Drawing.Size(376, 16)
        Me.LicenseAgreementLabel.Text = strLblLink
        '
        'ActivationIdLabel
        '
        Me.ActivationIdLabel.Location = New System.Drawing.Point(8, 198)
        Me.ActivationIdLabel.Name = "ActivationIdLabel"
        Me.ActivationIdLabel.Size = New System.Drawing.Size(100, 13)
        Me.ActivationIdLabel.Text = strLblActivationID
        '
        'ActivationIdTextBox
        '
        Me.ActivationIdTextBox.Location = New System.Drawing.Point(112, 195)
        Me.ActivationIdTextBox.Name = "ActivationIdTextBox"
        Me.ActivationIdTextBox.Size = New System.Drawing.Size(288, 20)
        Me.ActivationIdTextBox.TabIndex = 0
        '
        'BradalorPictureBox
        '
        Me.BradalorPictureBox.Location = New System.Drawing.Point(8, 224)
        Me.BradalorPictureBox.Name = "BradalorPictureBox"
        Me.BradalorPictureBox.Size = New System.Drawing.Size(24, 24)
        Me.BradalorPictureBox.TabStop = False
        '
        'LicenseButton
        '
        Me.LicenseButton.Location = New System.Drawing.Point(40, 224)
        Me.LicenseButton.Name = "LicenseButton"
        Me.LicenseButton.Size = New System.Drawing.Size(90, 23)
        Me.LicenseButton.Text = strLblLicense
        Me.LicenseButton.TabIndex = 1
        '
        'PurchaseButton
        '
        Me.PurchaseButton.Location = New System.Drawing.Point(136, 224)
        Me.PurchaseButton.Name = "PurchaseButton"
        Me.PurchaseButton.Size = New System.Drawing.Size(90, 23)
        Me.PurchaseButton.Text = strLblPurchase
        Me.PurchaseButton.TabIndex = 2
        '
        'ActivateFullVersionButton
        '
        Me.ActivateFullVersionButton.Location = New System.Drawing.Point(232, 224)
        Me.ActivateFullVersionButton.Name = "ActivateFullVersionButton"
        Me.ActivateFullVersionButton.Size = New System.Drawing.Size(168, 23)
        Me.ActivateFullVersionButton.Text = strLblActivate
        Me.ActivateFullVersionButton.TabIndex = 3
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(244, 256)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.Text = "&OK"
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.TabIndex = 4
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(325, 256)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.TabIndex = 5
        '
        'ActivationForm
        '
        Me.AcceptButton = Me.OkButton
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(408, 287)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "ActivationForm"
        Me.Text = strLblTitle
        Me.Controls.Add(Me.LogoPictureBox)
        Me.Controls.Add(Me.Title1Label)
        Me.Controls.Add(Me.Title2Label)
        Me.Controls.Add(Me.Title3Label)
        Me.Controls.Add(Me.CopyrightLabel)
        Me.Controls.Add(Me.ShapeLabel)
        Me.Controls.Add(Me.InfoGroupBox)
        Me.Controls.Add(Me.ActivationIdLabel)
        Me.Controls.Add(Me.ActivationIdTextBox)
        Me.Controls.Add(Me.BradalorPictureBox)
        Me.Controls.Add(Me.LicenseButton)
        Me.Controls.Add(Me.PurchaseButton)
        Me.Controls.Add(Me.ActivateFullVersionButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip As System.Windows.Forms.ToolTip
    Public WithEvents ActivationIdTextBox As System.Windows.Forms.TextBox
    Public WithEvents LicenseButton As System.Windows.Forms.Button
    Public WithEvents ActivateFullVersionButton As System.Windows.Forms.Button
    Public WithEvents PurchaseButton As System.Windows.Forms.Button
    Public WithEvents LicenseAgreementLabel As System.Windows.Forms.Label
    Public WithEvents InfoGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents BradalorPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents CancelButton As System.Windows.Forms.Button
    Public WithEvents OkButton As System.Windows.Forms.Button
    Public WithEvents ActivationIdLabel As System.Windows.Forms.Label
    Public WithEvents ContentsLabel As System.Windows.Forms.Label
    Public WithEvents Title1Label As System.Windows.Forms.Label
    Public WithEvents CopyrightLabel As System.Windows.Forms.Label
    Public WithEvents Title2Label As System.Windows.Forms.Label
    Public WithEvents Title3Label As System.Windows.Forms.Label
    Public WithEvents ShapeLabel As System.Windows.Forms.Label
End Class
End Namespace
