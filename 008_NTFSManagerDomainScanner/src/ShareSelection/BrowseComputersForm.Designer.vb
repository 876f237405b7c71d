Namespace ShareSelection
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BrowseComputersForm
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents tvwHiddenSource As System.Windows.Forms.TreeView
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents tvwEnterprise As System.Windows.Forms.TreeView
	Public WithEvents img16by16 As System.Windows.Forms.ImageList
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BrowseComputersForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.tvwHiddenSource = New System.Windows.Forms.TreeView()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.tvwEnterprise = New System.Windows.Forms.TreeView()
        Me.img16by16 = New System.Windows.Forms.ImageList(components)
        Me.AddDomainsButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'tvwHiddenSource
        '
        Me.tvwHiddenSource.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvwHiddenSource.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwHiddenSource.LabelEdit = True
        Me.tvwHiddenSource.Location = New System.Drawing.Point(176, 56)
        Me.tvwHiddenSource.Name = "tvwHiddenSource"
        Me.tvwHiddenSource.Size = New System.Drawing.Size(97, 49)
        Me.tvwHiddenSource.TabIndex = 3
        Me.tvwHiddenSource.Visible = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(205, 302)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(74, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(283, 302)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(74, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'tvwEnterprise
        '
        Me.tvwEnterprise.CheckBoxes = True
        Me.tvwEnterprise.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwEnterprise.HideSelection = False
        Me.tvwEnterprise.Indent = 19
        Me.tvwEnterprise.ItemHeight = 20
        Me.tvwEnterprise.Location = New System.Drawing.Point(3, 2)
        Me.tvwEnterprise.Name = "tvwEnterprise"
        Me.tvwEnterprise.Size = New System.Drawing.Size(359, 297)
        Me.tvwEnterprise.TabIndex = 0
        '
        'img16by16
        '
        Me.img16by16.ImageStream = CType(resources.GetObject("img16by16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.img16by16.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.img16by16.Images.SetKeyName(0, "computers")
        Me.img16by16.Images.SetKeyName(1, "ipsecurity")
        Me.img16by16.Images.SetKeyName(2, "net")
        Me.img16by16.Images.SetKeyName(3, "computer")
        Me.img16by16.Images.SetKeyName(4, "torch")
        Me.img16by16.Images.SetKeyName(5, "computererror")
        Me.img16by16.Images.SetKeyName(6, "domainerror")
        Me.img16by16.Images.SetKeyName(7, "unchecked_old")
        Me.img16by16.Images.SetKeyName(8, "checked_old")
        Me.img16by16.Images.SetKeyName(9, "checked")
        Me.img16by16.Images.SetKeyName(10, "unchecked")
        Me.img16by16.Images.SetKeyName(11, "greencomputersel")
        Me.img16by16.Images.SetKeyName(12, "greencomputer")
        Me.img16by16.Images.SetKeyName(13, "dots")
        Me.img16by16.Images.SetKeyName(14, "dotsexp")
        '
        'AddDomainsButton
        '
        Me.AddDomainsButton.Image = CType(resources.GetObject("cmdNewDirectoryContext.Image"), System.Drawing.Image)
        Me.AddDomainsButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.AddDomainsButton.Location = New System.Drawing.Point(3, 303)
        Me.AddDomainsButton.Name = "cmdNewDirectoryContext"
        Me.AddDomainsButton.Size = New System.Drawing.Size(99, 23)
        Me.AddDomainsButton.TabIndex = 4
        Me.AddDomainsButton.Text = "Add Domains"
        Me.AddDomainsButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddDomainsButton.UseVisualStyleBackColor = True
        '
        'BrowseComputersForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(365, 329)
        Me.Controls.Add(Me.AddDomainsButton)
        Me.Controls.Add(Me.tvwHiddenSource)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.tvwEnterprise)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBrowseComputers"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Browse Computers"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents AddDomainsButton As System.Windows.Forms.Button
#End Region
End Class
End Namespace
