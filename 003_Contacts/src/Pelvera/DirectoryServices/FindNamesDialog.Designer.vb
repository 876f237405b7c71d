Namespace Pelvera.DirectoryServices
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FindNamesDialog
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FindNamesDialog))
        Me.DetailsButton = New System.Windows.Forms.Button
        Me.AdvancedButton = New System.Windows.Forms.Button
        Me.FindNamesLabel = New System.Windows.Forms.Label
        Me.DisplayNameLabel = New System.Windows.Forms.Label
        Me.LastNameLabel = New System.Windows.Forms.Label
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.CompanyLabel = New System.Windows.Forms.Label
        Me.OfficeLabel = New System.Windows.Forms.Label
        Me.FirstNameLabel = New System.Windows.Forms.Label
        Me.AliasLabel = New System.Windows.Forms.Label
        Me.DepartmentLabel = New System.Windows.Forms.Label
        Me.CityLabel = New System.Windows.Forms.Label
        Me.DisplayNameTextBox = New System.Windows.Forms.TextBox
        Me.LastNameTextBox = New System.Windows.Forms.TextBox
        Me.TitleTextBox = New System.Windows.Forms.TextBox
        Me.CompanyTextBox = New System.Windows.Forms.TextBox
        Me.OfficeTextBox = New System.Windows.Forms.TextBox
        Me.FirstNameTextBox = New System.Windows.Forms.TextBox
        Me.AliasTextBox = New System.Windows.Forms.TextBox
        Me.DepartmentTextBox = New System.Windows.Forms.TextBox
        Me.CityTextBox = New System.Windows.Forms.TextBox
        Me.SearchScopeComboBox = New System.Windows.Forms.ComboBox
        Me.RecipientsListView = New System.Windows.Forms.ListView
        Me.AddRecipientLabel = New System.Windows.Forms.Label
        Me.FindButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.PropertiesButton = New System.Windows.Forms.Button
        Me.ToButton = New System.Windows.Forms.Button
        Me.CcButton = New System.Windows.Forms.Button
        Me.BccButton = New System.Windows.Forms.Button
        Me.RecipientIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.NoEntriesLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'DetailsButton
        '
        Me.DetailsButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.DetailsButton.Location = New System.Drawing.Point(641, 175)
        Me.DetailsButton.Name = "Button3"
        Me.DetailsButton.Size = New System.Drawing.Size(147, 29)
        Me.DetailsButton.TabIndex = 7
        Me.DetailsButton.Text = "Button3"
        Me.DetailsButton.UseVisualStyleBackColor = True
        '
        'AdvancedButton
        '
        Me.AdvancedButton.Location = New System.Drawing.Point(640, 227)
        Me.AdvancedButton.Name = "Button4"
        Me.AdvancedButton.Size = New System.Drawing.Size(90, 26)
        Me.AdvancedButton.TabIndex = 8
        Me.AdvancedButton.Text = "Button4"
        Me.AdvancedButton.UseVisualStyleBackColor = True
        '
        'FindNamesLabel
        '
        Me.FindNamesLabel.AutoSize = True
        Me.FindNamesLabel.Location = New System.Drawing.Point(2, 15)
        Me.FindNamesLabel.Name = "lblFindNames"
        Me.FindNamesLabel.Size = New System.Drawing.Size(77, 13)
        Me.FindNamesLabel.TabIndex = 9
        Me.FindNamesLabel.Text = "Find Na&mes in:"
        Me.FindNamesLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DisplayNameLabel
        '
        Me.DisplayNameLabel.AutoSize = True
        Me.DisplayNameLabel.Location = New System.Drawing.Point(7, 47)
        Me.DisplayNameLabel.Name = "lblDisplayName"
        Me.DisplayNameLabel.Size = New System.Drawing.Size(72, 13)
        Me.DisplayNameLabel.TabIndex = 10
        Me.DisplayNameLabel.Text = "&Display Name"
        Me.DisplayNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LastNameLabel
        '
        Me.LastNameLabel.AutoSize = True
        Me.LastNameLabel.Location = New System.Drawing.Point(21, 78)
        Me.LastNameLabel.Name = "lblLastName"
        Me.LastNameLabel.Size = New System.Drawing.Size(58, 13)
        Me.LastNameLabel.TabIndex = 13
        Me.LastNameLabel.Text = "&Last Name"
        Me.LastNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Location = New System.Drawing.Point(52, 106)
        Me.TitleLabel.Name = "lblTitle"
        Me.TitleLabel.Size = New System.Drawing.Size(27, 13)
        Me.TitleLabel.TabIndex = 14
        Me.TitleLabel.Text = "&Title"
        Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CompanyLabel
        '
        Me.CompanyLabel.AutoSize = True
        Me.CompanyLabel.Location = New System.Drawing.Point(28, 131)
        Me.CompanyLabel.Name = "Label7"
        Me.CompanyLabel.Size = New System.Drawing.Size(51, 13)
        Me.CompanyLabel.TabIndex = 15
        Me.CompanyLabel.Text = "&Company"
        Me.CompanyLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OfficeLabel
        '
        Me.OfficeLabel.AutoSize = True
        Me.OfficeLabel.Location = New System.Drawing.Point(44, 161)
        Me.OfficeLabel.Name = "Label8"
        Me.OfficeLabel.Size = New System.Drawing.Size(35, 13)
        Me.OfficeLabel.TabIndex = 16
        Me.OfficeLabel.Text = "&Office"
        Me.OfficeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FirstNameLabel
        '
        Me.FirstNameLabel.AutoSize = True
        Me.FirstNameLabel.Location = New System.Drawing.Point(266, 77)
        Me.FirstNameLabel.Name = "Label9"
        Me.FirstNameLabel.Size = New System.Drawing.Size(55, 13)
        Me.FirstNameLabel.TabIndex = 17
        Me.FirstNameLabel.Text = "First &name"
        Me.FirstNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'AliasLabel
        '
        Me.AliasLabel.AutoSize = True
        Me.AliasLabel.Location = New System.Drawing.Point(292, 104)
        Me.AliasLabel.Name = "Label10"
        Me.AliasLabel.Size = New System.Drawing.Size(29, 13)
        Me.AliasLabel.TabIndex = 18
        Me.AliasLabel.Text = "&Alias"
        Me.AliasLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DepartmentLabel
        '
        Me.DepartmentLabel.AutoSize = True
        Me.DepartmentLabel.Location = New System.Drawing.Point(260, 129)
        Me.DepartmentLabel.Name = "Label11"
        Me.DepartmentLabel.Size = New System.Drawing.Size(62, 13)
        Me.DepartmentLabel.TabIndex = 19
        Me.DepartmentLabel.Text = "De&partment"
        Me.DepartmentLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CityLabel
        '
        Me.CityLabel.AutoSize = True
        Me.CityLabel.Location = New System.Drawing.Point(297, 155)
        Me.CityLabel.Name = "Label12"
        Me.CityLabel.Size = New System.Drawing.Size(24, 13)
        Me.CityLabel.TabIndex = 20
        Me.CityLabel.Text = "C&ity"
        Me.CityLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DisplayNameTextBox
        '
        Me.DisplayNameTextBox.Location = New System.Drawing.Point(82, 44)
        Me.DisplayNameTextBox.Name = "txtDisplayName"
        Me.DisplayNameTextBox.Size = New System.Drawing.Size(406, 20)
        Me.DisplayNameTextBox.TabIndex = 21
        '
        'LastNameTextBox
        '
        Me.LastNameTextBox.Location = New System.Drawing.Point(82, 75)
        Me.LastNameTextBox.Name = "txtLastName"
        Me.LastNameTextBox.Size = New System.Drawing.Size(166, 20)
        Me.LastNameTextBox.TabIndex = 22
        '
        'TitleTextBox
        '
        Me.TitleTextBox.Location = New System.Drawing.Point(82, 102)
        Me.TitleTextBox.Name = "txtTitle"
        Me.TitleTextBox.Size = New System.Drawing.Size(166, 20)
        Me.TitleTextBox.TabIndex = 23
        '
        'CompanyTextBox
        '
        Me.CompanyTextBox.Location = New System.Drawing.Point(82, 128)
        Me.CompanyTextBox.Name = "txtCompany"
        Me.CompanyTextBox.Size = New System.Drawing.Size(166, 20)
        Me.CompanyTextBox.TabIndex = 24
        '
        'OfficeTextBox
        '
        Me.OfficeTextBox.Location = New System.Drawing.Point(82, 157)
        Me.OfficeTextBox.Name = "txtOffice"
        Me.OfficeTextBox.Size = New System.Drawing.Size(166, 20)
        Me.OfficeTextBox.TabIndex = 25
        '
        'FirstNameTextBox
        '
        Me.FirstNameTextBox.Location = New System.Drawing.Point(324, 74)
        Me.FirstNameTextBox.Name = "txtFirstName"
        Me.FirstNameTextBox.Size = New System.Drawing.Size(164, 20)
        Me.FirstNameTextBox.TabIndex = 26
        '
        'AliasTextBox
        '
        Me.AliasTextBox.Location = New System.Drawing.Point(324, 100)
        Me.AliasTextBox.Name = "txtAlias"
        Me.AliasTextBox.Size = New System.Drawing.Size(164, 20)
        Me.AliasTextBox.TabIndex = 27
        '
        'DepartmentTextBox
        '
        Me.DepartmentTextBox.Location = New System.Drawing.Point(324, 126)
        Me.DepartmentTextBox.Name = "txtDepartment"
        Me.DepartmentTextBox.Size = New System.Drawing.Size(164, 20)
        Me.DepartmentTextBox.TabIndex = 28
        '
        'CityTextBox
        '
        Me.CityTextBox.Location = New System.Drawing.Point(324, 152)
        Me.CityTextBox.Name = "txtCity"
        Me.CityTextBox.Size = New System.Drawing.Size(164, 20)
        Me.CityTextBox.TabIndex = 29
        '
        'SearchScopeComboBox
        '
        Me.SearchScopeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SearchScopeComboBox.FormattingEnabled = True
        Me.SearchScopeComboBox.Location = New System.Drawing.Point(82, 12)
        Me.SearchScopeComboBox.Name = "cboFindNamesin"
        Me.SearchScopeComboBox.Size = New System.Drawing.Size(406, 21)
        Me.SearchScopeComboBox.TabIndex = 30
        '
        'RecipientsListView
        '
        Me.RecipientsListView.Location = New System.Drawing.Point(15, 207)
        Me.RecipientsListView.Name = "lvwRecipients"
        Me.RecipientsListView.Size = New System.Drawing.Size(473, 198)
        Me.RecipientsListView.TabIndex = 31
        Me.RecipientsListView.UseCompatibleStateImageBehavior = False
        Me.RecipientsListView.View = System.Windows.Forms.View.Details
        '
        'AddRecipientLabel
        '
        Me.AddRecipientLabel.AutoSize = True
        Me.AddRecipientLabel.Location = New System.Drawing.Point(44, 430)
        Me.AddRecipientLabel.Name = "Label3"
        Me.AddRecipientLabel.Size = New System.Drawing.Size(90, 13)
        Me.AddRecipientLabel.TabIndex = 32
        Me.AddRecipientLabel.Text = "Add recipient to..."
        '
        'FindButton
        '
        Me.FindButton.Location = New System.Drawing.Point(449, 178)
        Me.FindButton.Name = "cmdFind"
        Me.FindButton.Size = New System.Drawing.Size(39, 23)
        Me.FindButton.TabIndex = 33
        Me.FindButton.Text = "&Find"
        Me.FindButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(440, 424)
        Me.CloseButton.Name = "cmdClose"
        Me.CloseButton.Size = New System.Drawing.Size(48, 23)
        Me.CloseButton.TabIndex = 34
        Me.CloseButton.Text = "Close"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'PropertiesButton
        '
        Me.PropertiesButton.Location = New System.Drawing.Point(359, 425)
        Me.PropertiesButton.Name = "cmdProperties"
        Me.PropertiesButton.Size = New System.Drawing.Size(75, 23)
        Me.PropertiesButton.TabIndex = 35
        Me.PropertiesButton.Text = "Properties..."
        Me.PropertiesButton.UseVisualStyleBackColor = True
        '
        'ToButton
        '
        Me.ToButton.Location = New System.Drawing.Point(144, 424)
        Me.ToButton.Name = "cmdTo"
        Me.ToButton.Size = New System.Drawing.Size(48, 23)
        Me.ToButton.TabIndex = 37
        Me.ToButton.Text = "To"
        Me.ToButton.UseVisualStyleBackColor = True
        '
        'CcButton
        '
        Me.CcButton.Location = New System.Drawing.Point(198, 424)
        Me.CcButton.Name = "cmdCC"
        Me.CcButton.Size = New System.Drawing.Size(48, 23)
        Me.CcButton.TabIndex = 38
        Me.CcButton.Text = "Cc"
        Me.CcButton.UseVisualStyleBackColor = True
        '
        'BccButton
        '
        Me.BccButton.AutoSize = True
        Me.BccButton.Location = New System.Drawing.Point(252, 424)
        Me.BccButton.Name = "cmdBCC"
        Me.BccButton.Size = New System.Drawing.Size(48, 23)
        Me.BccButton.TabIndex = 39
        Me.BccButton.Text = "Bcc"
        Me.BccButton.UseVisualStyleBackColor = True
        '
        'RecipientIcons
        '
        Me.RecipientIcons.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.RecipientIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.RecipientIcons.Images.SetKeyName(0, "contact")
        Me.RecipientIcons.Images.SetKeyName(1, "user")
        Me.RecipientIcons.Images.SetKeyName(2, "group")
        '
        'NoEntriesLabel
        '
        Me.NoEntriesLabel.AutoSize = True
        Me.NoEntriesLabel.BackColor = System.Drawing.SystemColors.Window
        Me.NoEntriesLabel.Location = New System.Drawing.Point(195, 280)
        Me.NoEntriesLabel.Name = "lblNoentries"
        Me.NoEntriesLabel.Size = New System.Drawing.Size(114, 13)
        Me.NoEntriesLabel.TabIndex = 41
        Me.NoEntriesLabel.Text = "No entries were found."
        '
        'FindNamesDialog
        '
        Me.AcceptButton = Me.FindButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(500, 459)
        Me.Controls.Add(Me.NoEntriesLabel)
        Me.Controls.Add(Me.BccButton)
        Me.Controls.Add(Me.CcButton)
        Me.Controls.Add(Me.ToButton)
        Me.Controls.Add(Me.PropertiesButton)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.FindButton)
        Me.Controls.Add(Me.AddRecipientLabel)
        Me.Controls.Add(Me.RecipientsListView)
        Me.Controls.Add(Me.SearchScopeComboBox)
        Me.Controls.Add(Me.CityTextBox)
        Me.Controls.Add(Me.DepartmentTextBox)
        Me.Controls.Add(Me.AliasTextBox)
        Me.Controls.Add(Me.FirstNameTextBox)
        Me.Controls.Add(Me.OfficeTextBox)
        Me.Controls.Add(Me.CompanyTextBox)
        Me.Controls.Add(Me.TitleTextBox)
        Me.Controls.Add(Me.LastNameTextBox)
        Me.Controls.Add(Me.DisplayNameTextBox)
        Me.Controls.Add(Me.CityLabel)
        Me.Controls.Add(Me.DepartmentLabel)
        Me.Controls.Add(Me.AliasLabel)
        Me.Controls.Add(Me.FirstNameLabel)
        Me.Controls.Add(Me.OfficeLabel)
        Me.Controls.Add(Me.CompanyLabel)
        Me.Controls.Add(Me.TitleLabel)
        Me.Controls.Add(Me.LastNameLabel)
        Me.Controls.Add(Me.DisplayNameLabel)
        Me.Controls.Add(Me.FindNamesLabel)
        Me.Controls.Add(Me.AdvancedButton)
        Me.Controls.Add(Me.DetailsButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FindNamesDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Find Names"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DetailsButton As System.Windows.Forms.Button
    Friend WithEvents AdvancedButton As System.Windows.Forms.Button
    Friend WithEvents FindNamesLabel As System.Windows.Forms.Label
    Friend WithEvents DisplayNameLabel As System.Windows.Forms.Label
    Friend WithEvents LastNameLabel As System.Windows.Forms.Label
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents CompanyLabel As System.Windows.Forms.Label
    Friend WithEvents OfficeLabel As System.Windows.Forms.Label
    Friend WithEvents FirstNameLabel As System.Windows.Forms.Label
    Friend WithEvents AliasLabel As System.Windows.Forms.Label
    Friend WithEvents DepartmentLabel As System.Windows.Forms.Label
    Friend WithEvents CityLabel As System.Windows.Forms.Label
    Friend WithEvents DisplayNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LastNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TitleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CompanyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OfficeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FirstNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents AliasTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DepartmentTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CityTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SearchScopeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RecipientsListView As System.Windows.Forms.ListView
    Friend WithEvents AddRecipientLabel As System.Windows.Forms.Label
    Friend WithEvents FindButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents PropertiesButton As System.Windows.Forms.Button
    Friend WithEvents ToButton As System.Windows.Forms.Button
    Friend WithEvents CcButton As System.Windows.Forms.Button
    Friend WithEvents BccButton As System.Windows.Forms.Button
    Friend WithEvents RecipientIcons As System.Windows.Forms.ImageList
    Friend WithEvents NoEntriesLabel As System.Windows.Forms.Label
End Class
End Namespace
