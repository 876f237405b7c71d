Namespace Contacts
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ContactDetailsDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ContactDetailsDialog))
        Me.ButtonPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.DismissButton = New System.Windows.Forms.Button()
        Me.DetailTabs = New System.Windows.Forms.TabControl()
        Me.DetailsPage = New System.Windows.Forms.TabPage()
        Me.CompanyBox = New System.Windows.Forms.TextBox()
        Me.CompanyLabel = New System.Windows.Forms.Label()
        Me.NameGroup = New System.Windows.Forms.GroupBox()
        Me.WebpageBox = New System.Windows.Forms.TextBox()
        Me.MobileBox = New System.Windows.Forms.TextBox()
        Me.AliasBox = New System.Windows.Forms.TextBox()
        Me.EmailBox = New System.Windows.Forms.TextBox()
        Me.InitialsBox = New System.Windows.Forms.TextBox()
        Me.DepartmentBox = New System.Windows.Forms.TextBox()
        Me.TitleBox = New System.Windows.Forms.TextBox()
        Me.DisplayNameBox = New System.Windows.Forms.TextBox()
        Me.LastNameBox = New System.Windows.Forms.TextBox()
        Me.FirstNameBox = New System.Windows.Forms.TextBox()
        Me.WebpageLabel = New System.Windows.Forms.Label()
        Me.ContactGroup = New System.Windows.Forms.GroupBox()
        Me.MobileLabel = New System.Windows.Forms.Label()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.DepartmentLabel = New System.Windows.Forms.Label()
        Me.EmailLabel = New System.Windows.Forms.Label()
        Me.AliasLabel = New System.Windows.Forms.Label()
        Me.LastNameLabel = New System.Windows.Forms.Label()
        Me.DisplayNameLabel = New System.Windows.Forms.Label()
        Me.InitialsLabel = New System.Windows.Forms.Label()
        Me.FirstNameLabel = New System.Windows.Forms.Label()
        Me.ButtonPanel.SuspendLayout()
        Me.DetailTabs.SuspendLayout()
        Me.DetailsPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.ButtonPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonPanel.ColumnCount = 2
        Me.ButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonPanel.Controls.Add(Me.OkButton, 0, 0)
        Me.ButtonPanel.Controls.Add(Me.DismissButton, 1, 0)
        Me.ButtonPanel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonPanel.Location = New System.Drawing.Point(350, 306)
        Me.ButtonPanel.Name = "TableLayoutPanel1"
        Me.ButtonPanel.RowCount = 1
        Me.ButtonPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonPanel.Size = New System.Drawing.Size(146, 29)
        Me.ButtonPanel.TabIndex = 0
        '
        'OK_Button
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OkButton.Location = New System.Drawing.Point(3, 3)
        Me.OkButton.Name = "OK_Button"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "OK"
        '
        'Cancel_Button
        '
        Me.DismissButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.DismissButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.DismissButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DismissButton.Location = New System.Drawing.Point(76, 3)
        Me.DismissButton.Name = "Cancel_Button"
        Me.DismissButton.Size = New System.Drawing.Size(67, 23)
        Me.DismissButton.TabIndex = 1
        Me.DismissButton.Text = "Cancel"
        '
        'TabControl1
        '
        Me.DetailTabs.Controls.Add(Me.DetailsPage)
        Me.DetailTabs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DetailTabs.Location = New System.Drawing.Point(6, 9)
        Me.DetailTabs.Multiline = True
        Me.DetailTabs.Name = "TabControl1"
        Me.DetailTabs.SelectedIndex = 0
        Me.DetailTabs.Size = New System.Drawing.Size(487, 291)
        Me.DetailTabs.TabIndex = 1
        '
        'TabPage1
        '
        Me.DetailsPage.BackColor = System.Drawing.SystemColors.Window
        Me.DetailsPage.Controls.Add(Me.CompanyBox)
        Me.DetailsPage.Controls.Add(Me.CompanyLabel)
        Me.DetailsPage.Controls.Add(Me.NameGroup)
        Me.DetailsPage.Controls.Add(Me.WebpageBox)
        Me.DetailsPage.Controls.Add(Me.MobileBox)
        Me.DetailsPage.Controls.Add(Me.AliasBox)
        Me.DetailsPage.Controls.Add(Me.EmailBox)
        Me.DetailsPage.Controls.Add(Me.InitialsBox)
        Me.DetailsPage.Controls.Add(Me.DepartmentBox)
        Me.DetailsPage.Controls.Add(Me.TitleBox)
        Me.DetailsPage.Controls.Add(Me.DisplayNameBox)
        Me.DetailsPage.Controls.Add(Me.LastNameBox)
        Me.DetailsPage.Controls.Add(Me.FirstNameBox)
        Me.DetailsPage.Controls.Add(Me.WebpageLabel)
        Me.DetailsPage.Controls.Add(Me.ContactGroup)
        Me.DetailsPage.Controls.Add(Me.MobileLabel)
        Me.DetailsPage.Controls.Add(Me.TitleLabel)
        Me.DetailsPage.Controls.Add(Me.DepartmentLabel)
        Me.DetailsPage.Controls.Add(Me.EmailLabel)
        Me.DetailsPage.Controls.Add(Me.AliasLabel)
        Me.DetailsPage.Controls.Add(Me.LastNameLabel)
        Me.DetailsPage.Controls.Add(Me.DisplayNameLabel)
        Me.DetailsPage.Controls.Add(Me.InitialsLabel)
        Me.DetailsPage.Controls.Add(Me.FirstNameLabel)
        Me.DetailsPage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DetailsPage.Location = New System.Drawing.Point(4, 22)
        Me.DetailsPage.Name = "TabPage1"
        Me.DetailsPage.Padding = New System.Windows.Forms.Padding(3)
        Me.DetailsPage.Size = New System.Drawing.Size(479, 265)
        Me.DetailsPage.TabIndex = 0
        Me.DetailsPage.Text = "Details"
        '
        'txtCompany
        '
        Me.CompanyBox.BackColor = System.Drawing.SystemColors.Window
        Me.CompanyBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.CompanyBox.Location = New System.Drawing.Point(108, 127)
        Me.CompanyBox.Name = "txtCompany"
        Me.CompanyBox.ReadOnly = True
        Me.CompanyBox.Size = New System.Drawing.Size(161, 14)
        Me.CompanyBox.TabIndex = 31
        Me.CompanyBox.Text = "Test"
        '
        'lblCompany
        '
        Me.CompanyLabel.AutoSize = True
        Me.CompanyLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompanyLabel.Location = New System.Drawing.Point(17, 127)
        Me.CompanyLabel.Name = "lblCompany"
        Me.CompanyLabel.Size = New System.Drawing.Size(63, 13)
        Me.CompanyLabel.TabIndex = 30
        Me.CompanyLabel.Text = "Company:"
        '
        'GroupBox2
        '
        Me.NameGroup.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NameGroup.Location = New System.Drawing.Point(20, 84)
        Me.NameGroup.Name = "GroupBox2"
        Me.NameGroup.Size = New System.Drawing.Size(433, 2)
        Me.NameGroup.TabIndex = 10
        Me.NameGroup.TabStop = False
        '
        'txtWebpage
        '
        Me.WebpageBox.BackColor = System.Drawing.SystemColors.Window
        Me.WebpageBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WebpageBox.Location = New System.Drawing.Point(110, 237)
        Me.WebpageBox.Name = "txtWebpage"
        Me.WebpageBox.ReadOnly = True
        Me.WebpageBox.Size = New System.Drawing.Size(115, 14)
        Me.WebpageBox.TabIndex = 29
        Me.WebpageBox.Text = "Test"
        '
        'txtTelephone
        '
        Me.MobileBox.BackColor = System.Drawing.SystemColors.Window
        Me.MobileBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MobileBox.Location = New System.Drawing.Point(353, 176)
        Me.MobileBox.Name = "txtTelephone"
        Me.MobileBox.ReadOnly = True
        Me.MobileBox.Size = New System.Drawing.Size(120, 14)
        Me.MobileBox.TabIndex = 28
        Me.MobileBox.Text = "Test"
        '
        'txtAlias
        '
        Me.AliasBox.BackColor = System.Drawing.SystemColors.Window
        Me.AliasBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.AliasBox.Location = New System.Drawing.Point(108, 175)
        Me.AliasBox.Name = "txtAlias"
        Me.AliasBox.ReadOnly = True
        Me.AliasBox.Size = New System.Drawing.Size(139, 14)
        Me.AliasBox.TabIndex = 27
        Me.AliasBox.Text = "Test"
        '
        'txtEmail
        '
        Me.EmailBox.BackColor = System.Drawing.SystemColors.Window
        Me.EmailBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.EmailBox.Location = New System.Drawing.Point(108, 205)
        Me.EmailBox.Name = "txtEmail"
        Me.EmailBox.ReadOnly = True
        Me.EmailBox.Size = New System.Drawing.Size(161, 14)
        Me.EmailBox.TabIndex = 26
        Me.EmailBox.Text = "Test"
        '
        'txtInitials
        '
        Me.InitialsBox.BackColor = System.Drawing.SystemColors.Window
        Me.InitialsBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.InitialsBox.Location = New System.Drawing.Point(353, 14)
        Me.InitialsBox.Name = "txtInitials"
        Me.InitialsBox.ReadOnly = True
        Me.InitialsBox.Size = New System.Drawing.Size(100, 14)
        Me.InitialsBox.TabIndex = 25
        Me.InitialsBox.Text = "Test"
        '
        'txtDepartment
        '
        Me.DepartmentBox.BackColor = System.Drawing.SystemColors.Window
        Me.DepartmentBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DepartmentBox.Location = New System.Drawing.Point(353, 98)
        Me.DepartmentBox.Name = "txtDepartment"
        Me.DepartmentBox.ReadOnly = True
        Me.DepartmentBox.Size = New System.Drawing.Size(115, 14)
        Me.DepartmentBox.TabIndex = 24
        Me.DepartmentBox.Text = "Test"
        '
        'txtTitle
        '
        Me.TitleBox.BackColor = System.Drawing.SystemColors.Window
        Me.TitleBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TitleBox.Location = New System.Drawing.Point(108, 98)
        Me.TitleBox.Name = "txtTitle"
        Me.TitleBox.ReadOnly = True
        Me.TitleBox.Size = New System.Drawing.Size(139, 14)
        Me.TitleBox.TabIndex = 23
        Me.TitleBox.Text = "Test"
        '
        'txtDisplayName
        '
        Me.DisplayNameBox.BackColor = System.Drawing.SystemColors.Window
        Me.DisplayNameBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DisplayNameBox.Location = New System.Drawing.Point(108, 64)
        Me.DisplayNameBox.Name = "txtDisplayName"
        Me.DisplayNameBox.ReadOnly = True
        Me.DisplayNameBox.Size = New System.Drawing.Size(161, 14)
        Me.DisplayNameBox.TabIndex = 22
        Me.DisplayNameBox.Text = "Test"
        '
        'txtLastNAme
        '
        Me.LastNameBox.BackColor = System.Drawing.SystemColors.Window
        Me.LastNameBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LastNameBox.Location = New System.Drawing.Point(108, 37)
        Me.LastNameBox.Name = "txtLastNAme"
        Me.LastNameBox.ReadOnly = True
        Me.LastNameBox.Size = New System.Drawing.Size(161, 14)
        Me.LastNameBox.TabIndex = 21
        Me.LastNameBox.Text = "Test"
        '
        'txtFirstName
        '
        Me.FirstNameBox.BackColor = System.Drawing.SystemColors.Window
        Me.FirstNameBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.FirstNameBox.Location = New System.Drawing.Point(108, 12)
        Me.FirstNameBox.Name = "txtFirstName"
        Me.FirstNameBox.ReadOnly = True
        Me.FirstNameBox.Size = New System.Drawing.Size(139, 14)
        Me.FirstNameBox.TabIndex = 20
        Me.FirstNameBox.Text = "Test"
        '
        'lblWebpage
        '
        Me.WebpageLabel.AutoSize = True
        Me.WebpageLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WebpageLabel.Location = New System.Drawing.Point(16, 237)
        Me.WebpageLabel.Name = "lblWebpage"
        Me.WebpageLabel.Size = New System.Drawing.Size(63, 13)
        Me.WebpageLabel.TabIndex = 18
        Me.WebpageLabel.Text = "Webpage:"
        '
        'GroupBox1
        '
        Me.ContactGroup.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ContactGroup.Location = New System.Drawing.Point(20, 161)
        Me.ContactGroup.Name = "GroupBox1"
        Me.ContactGroup.Size = New System.Drawing.Size(433, 2)
        Me.ContactGroup.TabIndex = 9
        Me.ContactGroup.TabStop = False
        '
        'lblTelephone
        '
        Me.MobileLabel.AutoSize = True
        Me.MobileLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MobileLabel.Location = New System.Drawing.Point(253, 176)
        Me.MobileLabel.Name = "lblTelephone"
        Me.MobileLabel.Size = New System.Drawing.Size(94, 13)
        Me.MobileLabel.TabIndex = 8
        Me.MobileLabel.Text = "Mobile number:"
        '
        'lblTitle
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.Location = New System.Drawing.Point(17, 97)
        Me.TitleLabel.Name = "lblTitle"
        Me.TitleLabel.Size = New System.Drawing.Size(35, 13)
        Me.TitleLabel.TabIndex = 7
        Me.TitleLabel.Text = "Title:"
        '
        'lblDepartment
        '
        Me.DepartmentLabel.AutoSize = True
        Me.DepartmentLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DepartmentLabel.Location = New System.Drawing.Point(253, 97)
        Me.DepartmentLabel.Name = "lblDepartment"
        Me.DepartmentLabel.Size = New System.Drawing.Size(79, 13)
        Me.DepartmentLabel.TabIndex = 6
        Me.DepartmentLabel.Text = "Department:"
        '
        'lblEmail
        '
        Me.EmailLabel.AutoSize = True
        Me.EmailLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmailLabel.Location = New System.Drawing.Point(16, 206)
        Me.EmailLabel.Name = "lblEmail"
        Me.EmailLabel.Size = New System.Drawing.Size(45, 13)
        Me.EmailLabel.TabIndex = 5
        Me.EmailLabel.Text = "E-mail:"
        '
        'lblAlias
        '
        Me.AliasLabel.AutoSize = True
        Me.AliasLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AliasLabel.Location = New System.Drawing.Point(16, 175)
        Me.AliasLabel.Name = "lblAlias"
        Me.AliasLabel.Size = New System.Drawing.Size(37, 13)
        Me.AliasLabel.TabIndex = 4
        Me.AliasLabel.Text = "Alias:"
        '
        'lblLastName
        '
        Me.LastNameLabel.AutoSize = True
        Me.LastNameLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LastNameLabel.Location = New System.Drawing.Point(17, 38)
        Me.LastNameLabel.Name = "lblLastName"
        Me.LastNameLabel.Size = New System.Drawing.Size(69, 13)
        Me.LastNameLabel.TabIndex = 3
        Me.LastNameLabel.Text = "Last Name:"
        '
        'lblDisplayName
        '
        Me.DisplayNameLabel.AutoSize = True
        Me.DisplayNameLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DisplayNameLabel.Location = New System.Drawing.Point(16, 64)
        Me.DisplayNameLabel.Name = "lblDisplayName"
        Me.DisplayNameLabel.Size = New System.Drawing.Size(86, 13)
        Me.DisplayNameLabel.TabIndex = 2
        Me.DisplayNameLabel.Text = "Display Name:"
        '
        'lblInitials
        '
        Me.InitialsLabel.AutoSize = True
        Me.InitialsLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InitialsLabel.Location = New System.Drawing.Point(253, 13)
        Me.InitialsLabel.Name = "lblInitials"
        Me.InitialsLabel.Size = New System.Drawing.Size(49, 13)
        Me.InitialsLabel.TabIndex = 1
        Me.InitialsLabel.Text = "Initials:"
        '
        'lblFirstName
        '
        Me.FirstNameLabel.AutoSize = True
        Me.FirstNameLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FirstNameLabel.Location = New System.Drawing.Point(16, 13)
        Me.FirstNameLabel.Name = "lblFirstName"
        Me.FirstNameLabel.Size = New System.Drawing.Size(70, 13)
        Me.FirstNameLabel.TabIndex = 0
        Me.FirstNameLabel.Text = "First Name:"
        '
        'PropertiesWindow
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.DismissButton
        Me.ClientSize = New System.Drawing.Size(499, 334)
        Me.Controls.Add(Me.DetailTabs)
        Me.Controls.Add(Me.ButtonPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PropertiesWindow"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Dialog1"
        Me.ButtonPanel.ResumeLayout(False)
        Me.DetailTabs.ResumeLayout(False)
        Me.DetailsPage.ResumeLayout(False)
        Me.DetailsPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents DismissButton As System.Windows.Forms.Button
    Friend WithEvents DetailTabs As System.Windows.Forms.TabControl
    Friend WithEvents DetailsPage As System.Windows.Forms.TabPage
    Friend WithEvents MobileLabel As System.Windows.Forms.Label
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents DepartmentLabel As System.Windows.Forms.Label
    Friend WithEvents EmailLabel As System.Windows.Forms.Label
    Friend WithEvents AliasLabel As System.Windows.Forms.Label
    Friend WithEvents LastNameLabel As System.Windows.Forms.Label
    Friend WithEvents DisplayNameLabel As System.Windows.Forms.Label
    Friend WithEvents InitialsLabel As System.Windows.Forms.Label
    Friend WithEvents FirstNameLabel As System.Windows.Forms.Label
    Friend WithEvents ContactGroup As System.Windows.Forms.GroupBox
    Friend WithEvents WebpageLabel As System.Windows.Forms.Label
    Friend WithEvents InitialsBox As System.Windows.Forms.TextBox
    Friend WithEvents DepartmentBox As System.Windows.Forms.TextBox
    Friend WithEvents TitleBox As System.Windows.Forms.TextBox
    Friend WithEvents DisplayNameBox As System.Windows.Forms.TextBox
    Friend WithEvents LastNameBox As System.Windows.Forms.TextBox
    Friend WithEvents FirstNameBox As System.Windows.Forms.TextBox
    Friend WithEvents WebpageBox As System.Windows.Forms.TextBox
    Friend WithEvents MobileBox As System.Windows.Forms.TextBox
    Friend WithEvents AliasBox As System.Windows.Forms.TextBox
    Friend WithEvents EmailBox As System.Windows.Forms.TextBox
    Friend WithEvents CompanyBox As System.Windows.Forms.TextBox
    Friend WithEvents CompanyLabel As System.Windows.Forms.Label
    Friend WithEvents NameGroup As System.Windows.Forms.GroupBox

End Class
End Namespace
