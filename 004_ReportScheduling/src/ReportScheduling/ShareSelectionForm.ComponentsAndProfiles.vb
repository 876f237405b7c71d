' Builds the share-selection dialog's controls and holds its scan-profile helpers. The combo box's
' item data marks a non-profile entry with -1, and several handlers check that before reading the
' selected name. UpdateScanButtons ties cmdOK and cmdEditProfile to the current option and
' selection, and the profile buttons pass the selected name to InvokeScanProfileDialog.
' ApplyScanProfileToSelectedReports writes one tblSchedules row per report node. ArrangeForLayout
' hides the profile controls and enlarges the enterprise tree when the dialog is not serving a
' report.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Namespace ReportScheduling
Partial Friend Class ShareSelectionForm
	Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ShareSelectionForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.optScanOption1 = New System.Windows.Forms.RadioButton()
        Me.cboScanProfiles = New System.Windows.Forms.ComboBox()
        Me.tvwEnterprise = New System.Windows.Forms.TreeView()
        Me.optScanOption0 = New System.Windows.Forms.RadioButton()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.cmdApplyTo = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.FraSeparator = New System.Windows.Forms.GroupBox()
        Me.tvwSelected = New System.Windows.Forms.TreeView()
        Me.tvwApplyToReports = New System.Windows.Forms.TreeView()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.addstrip = New System.Windows.Forms.ToolStrip()
        Me.cmdEditProfile = New System.Windows.Forms.Button()
        Me.cmdNewProfile = New System.Windows.Forms.Button()
        Me.AddDomainsButton = New System.Windows.Forms.ToolStripButton()
        Me.addstrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'optScanOption1
        '
        Me.optScanOption1.BackColor = System.Drawing.SystemColors.Control
        Me.optScanOption1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optScanOption1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optScanOption1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optScanOption1.Location = New System.Drawing.Point(4, 360)
        Me.optScanOption1.Name = "optScanOption1"
        Me.optScanOption1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optScanOption1.Size = New System.Drawing.Size(18, 10)
        Me.optScanOption1.TabIndex = 2
        Me.optScanOption1.Text = "Select Scan &Profile:"
        Me.optScanOption1.UseVisualStyleBackColor = False
        Me.optScanOption1.Visible = False
        '
        'cboScanProfiles
        '
        Me.cboScanProfiles.BackColor = System.Drawing.SystemColors.Window
        Me.cboScanProfiles.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboScanProfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScanProfiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboScanProfiles.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboScanProfiles.Location = New System.Drawing.Point(122, 356)
        Me.cboScanProfiles.Name = "cboScanProfiles"
        Me.cboScanProfiles.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboScanProfiles.Size = New System.Drawing.Size(13, 21)
        Me.cboScanProfiles.TabIndex = 3
        Me.cboScanProfiles.Visible = False
        '
        'tvwEnterprise
        '
        Me.tvwEnterprise.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwEnterprise.Indent = 20
        Me.tvwEnterprise.ItemHeight = 20
        Me.tvwEnterprise.Location = New System.Drawing.Point(0, 61)
        Me.tvwEnterprise.Name = "tvwEnterprise"
        Me.tvwEnterprise.Size = New System.Drawing.Size(440, 280)
        Me.tvwEnterprise.TabIndex = 1
        '
        'optScanOption0
        '
        Me.optScanOption0.BackColor = System.Drawing.SystemColors.Control
        Me.optScanOption0.Checked = True
        Me.optScanOption0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optScanOption0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optScanOption0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optScanOption0.Location = New System.Drawing.Point(24, 366)
        Me.optScanOption0.Name = "optScanOption0"
        Me.optScanOption0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optScanOption0.Size = New System.Drawing.Size(111, 10)
        Me.optScanOption0.TabIndex = 0
        Me.optScanOption0.TabStop = True
        Me.optScanOption0.Text = "&Select Domain/Server"
        Me.optScanOption0.UseVisualStyleBackColor = False
        Me.optScanOption0.Visible = False
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(0, 35)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(443, 2)
        Me.Frame2.TabIndex = 13
        Me.Frame2.TabStop = False
        '
        'cmdApplyTo
        '
        Me.cmdApplyTo.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApplyTo.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApplyTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApplyTo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApplyTo.Location = New System.Drawing.Point(4, 368)
        Me.cmdApplyTo.Name = "cmdApplyTo"
        Me.cmdApplyTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApplyTo.Size = New System.Drawing.Size(10, 10)
        Me.cmdApplyTo.TabIndex = 6
        Me.cmdApplyTo.Text = "&Apply to Reports..."
        Me.cmdApplyTo.UseVisualStyleBackColor = True
        Me.cmdApplyTo.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(369, 354)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(71, 23)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(294, 354)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(71, 23)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'FraSeparator
        '
        Me.FraSeparator.BackColor = System.Drawing.SystemColors.Control
        Me.FraSeparator.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraSeparator.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraSeparator.Location = New System.Drawing.Point(1, 347)
        Me.FraSeparator.Name = "FraSeparator"
        Me.FraSeparator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraSeparator.Size = New System.Drawing.Size(450, 2)
        Me.FraSeparator.TabIndex = 9
        Me.FraSeparator.TabStop = False
        '
        'tvwSelected
        '
        Me.tvwSelected.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwSelected.Indent = 20
        Me.tvwSelected.ItemHeight = 20
        Me.tvwSelected.Location = New System.Drawing.Point(0, 122)
        Me.tvwSelected.Name = "tvwSelected"
        Me.tvwSelected.Size = New System.Drawing.Size(333, 171)
        Me.tvwSelected.TabIndex = 10
        Me.tvwSelected.Visible = False
        '
        'tvwApplyToReports
        '
        Me.tvwApplyToReports.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwApplyToReports.Indent = 24
        Me.tvwApplyToReports.Location = New System.Drawing.Point(0, 122)
        Me.tvwApplyToReports.Name = "tvwApplyToReports"
        Me.tvwApplyToReports.Size = New System.Drawing.Size(329, 177)
        Me.tvwApplyToReports.TabIndex = 11
        Me.tvwApplyToReports.Visible = False
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Window
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(1, 0)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(443, 30)
        Me.lblDescription.TabIndex = 12
        Me.lblDescription.Text = resources.GetString("lblDescription.Text")
        '
        'addstrip
        '
        Me.addstrip.AutoSize = False
        Me.addstrip.CanOverflow = False
        Me.addstrip.Dock = System.Windows.Forms.DockStyle.None
        Me.addstrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddDomainsButton})
        Me.addstrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.addstrip.Location = New System.Drawing.Point(345, 39)
        Me.addstrip.Name = "addstrip"
        Me.addstrip.Size = New System.Drawing.Size(93, 19)
        Me.addstrip.TabIndex = 15
        Me.addstrip.Text = "ToolStrip1"
        '
        'cmdEditProfile
        '
        Me.cmdEditProfile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditProfile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditProfile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditProfile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditProfile.Image = CType(resources.GetObject("cmdEditProfile.Image"), System.Drawing.Image)
        Me.cmdEditProfile.Location = New System.Drawing.Point(141, 368)
        Me.cmdEditProfile.Name = "cmdEditProfile"
        Me.cmdEditProfile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditProfile.Size = New System.Drawing.Size(10, 10)
        Me.cmdEditProfile.TabIndex = 5
        Me.cmdEditProfile.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdEditProfile, "Edit Profile")
        Me.cmdEditProfile.UseVisualStyleBackColor = False
        Me.cmdEditProfile.Visible = False
        '
        'cmdNewProfile
        '
        Me.cmdNewProfile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNewProfile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNewProfile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNewProfile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNewProfile.Image = CType(resources.GetObject("cmdNewProfile.Image"), System.Drawing.Image)
        Me.cmdNewProfile.Location = New System.Drawing.Point(111, 368)
        Me.cmdNewProfile.Name = "cmdNewProfile"
        Me.cmdNewProfile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNewProfile.Size = New System.Drawing.Size(10, 10)
        Me.cmdNewProfile.TabIndex = 4
        Me.cmdNewProfile.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdNewProfile, "New Profile")
        Me.cmdNewProfile.UseVisualStyleBackColor = False
        Me.cmdNewProfile.Visible = False
        '
        'ToolStripButton1
        '
        Me.AddDomainsButton.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.AddDomainsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddDomainsButton.Name = "ToolStripButton1"
        Me.AddDomainsButton.Size = New System.Drawing.Size(99, 20)
        Me.AddDomainsButton.Text = "&Add Domains"
        '
        'frmEnterpriseWithShares
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(444, 380)
        Me.Controls.Add(Me.cmdEditProfile)
        Me.Controls.Add(Me.optScanOption1)
        Me.Controls.Add(Me.cboScanProfiles)
        Me.Controls.Add(Me.cmdNewProfile)
        Me.Controls.Add(Me.tvwEnterprise)
        Me.Controls.Add(Me.optScanOption0)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.cmdApplyTo)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.FraSeparator)
        Me.Controls.Add(Me.tvwSelected)
        Me.Controls.Add(Me.tvwApplyToReports)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.addstrip)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEnterpriseWithShares"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "enterprise"
        Me.Text = "Select Shares "
        Me.addstrip.ResumeLayout(False)
        Me.addstrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents addstrip As System.Windows.Forms.ToolStrip
    Friend WithEvents AddDomainsButton As System.Windows.Forms.ToolStripButton
#End Region 

	''' <summary>
	''' For each child node, named by its STab key, this deletes that key's old schedule rows and
	''' calls SetReportHostInputOption. It then inserts a fresh row, so each processed key ends with
	''' one row. If the connection fails, it skips to cleanup without logging.
	''' </summary>
	Private Sub ApplyScanProfileToSelectedReports(ByRef objTreeNodes As Object, ByRef lngHostInputOption As NTFSManagerCommon.ReportHostInputOptionEnum, ByRef strOldScanProfile As String, ByRef lngComputerListType As NTFSManagerCommon.ScanProfileTypeEnum)
		On Error GoTo ErrHandler
		Dim objADOCon As Object
		Dim objRS As Object
		Dim lngRowCount As Short
		Dim stab, rlevel As String

		objADOCon = CreateObject("ADODB.Connection")
		objRS = CreateObject("ADODB.Recordset")

		If Not OpenConnection(objADOCon, GObj_DataHandler.DbName("TempScheduleInfo")) Then GoTo CleanUp

		'UPGRADE_WARNING: Couldn't resolve default property of object objTreeNodes.Nodes.Count. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		For lngRowCount = 0 To objTreeNodes.Nodes.Count - 1
			' update Recordset with one scanProfile
			stab = objTreeNodes.Nodes(lngRowCount).Name
			objADOCon.Execute("Delete from tblSchedules where [STab] = " & Quotes(stab))
			SetReportHostInputOption(stab, Nothing, True, lngHostInputOption, strOldScanProfile, lngComputerListType)
			' The always-false WHERE clause opens an empty recordset that still carries the
			' table's fields, so AddNew can build the new row.
			If OpenRecordSet(objRS, "SELECT * FROM tblSchedules WHERE 1=2", objADOCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic) Then
				objRS.AddNew()
				objRS.Fields("Src Name").Value = strOldScanProfile
				If stab.Contains("-") Then
					' RLevel is the text before the first hyphen, so "Domains-Trust" gives
					' "Domains". A key without a hyphen is used whole.
					rlevel = Mid(stab, 1, InStr(stab, "-") - 1)
				Else
					rlevel = stab
				End If
				objRS.Fields("RLevel").Value = rlevel
				objRS.Fields("STab").Value = stab
				objRS.Fields("Host Input Option").Value = lngHostInputOption
				objRS.Update()
				objRS.Close()
			End If
		Next lngRowCount

CleanUp:
		CloseConnection(objRS)
		CloseConnection(objADOCon)
		Exit Sub
' The error is logged, and then Resume sends control to CleanUp so both ADO objects are still
' closed.
ErrHandler:
		NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "ApplyScanProfileToSelectedReports")
		Resume CleanUp
	End Sub

	''' <summary>
	''' When ShowMessage is False, this returns True without checking any node. Otherwise, every
	''' node whose text is exactly "Domains-Trust" shows its own message. The loop does not stop
	''' early.
	''' </summary>
	Private Function CanApplyScanProfileToNodes(ByRef objTrees As Object, ByRef ShowMessage As Boolean) As Boolean
		Dim lngRowCount As Short
		Dim IsValid As Boolean

		IsValid = True
		If ShowMessage = False Then
			CanApplyScanProfileToNodes = IsValid
			Exit Function
		End If

		'UPGRADE_WARNING: Couldn't resolve default property of object objTrees.Nodes.Count. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		For lngRowCount = 0 To objTrees.Nodes.Count - 1
			'UPGRADE_WARNING: Couldn't resolve default property of object objTrees.Nodes. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			If objTrees.Nodes(lngRowCount).text = "Domains-Trust" Then
				MsgBox("A Scan Profile cannot be applied to " & Quotes(objTrees.Nodes(lngRowCount).Text) & " report.", VB.MsgBoxStyle.Information, "NTFS Security Manager")
				IsValid = False
			End If
		Next lngRowCount

		CanApplyScanProfileToNodes = IsValid
	End Function

	''' <summary>
	''' An item data value of -1 marks an entry that is not a usable profile, so OK and Edit are
	''' disabled for it. With no selection, or with neither option checked, the buttons keep their
	''' current state.
	''' </summary>
	Private Sub UpdateScanButtons()
		If optScanOption0.Checked Then
			cmdOK.Enabled = True
		ElseIf optScanOption1.Checked Then
			If cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex >= 0 Then
				If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1 Then
					cmdOK.Enabled = False
					cmdEditProfile.Enabled = False
				Else
					cmdOK.Enabled = True
					cmdEditProfile.Enabled = True
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' The profile dialog opens only for a real profile, with its name as the old profile. Focus
	''' returns to Edit only if the button is still enabled and visible afterward.
	''' </summary>
	Private Sub OnEditProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditProfile.Click
		Dim vNewProfile As String
		Dim vOldScanProfile As String
		vNewProfile = ""
		vOldScanProfile = ""
		Dim highlightItem As Boolean

		If cboScanProfiles.Items.Count > 0 Then
			If cboScanProfiles.SelectedIndex >= 0 Then
				If Not (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1) Then
					vOldScanProfile = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
					InvokeScanProfileDialog(cboScanProfiles, vOldScanProfile, NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionEditExisting, vNewProfile, 1)
				End If
			End If
		End If

		highlightItem = cmdEditProfile.Enabled And cmdEditProfile.Visible
		If highlightItem Then cmdEditProfile.Focus()
	End Sub

	''' <summary>
	''' The dialog opens even with nothing selected. In that case the old-profile name stays empty
	''' instead of taking the selected entry's name.
	''' </summary>
	Private Sub OnNewProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewProfile.Click
		Dim vNewProfile As String
		Dim vOldScanProfile As String
		vNewProfile = ""
		vOldScanProfile = ""

		If cboScanProfiles.Items.Count > 0 Then
			If cboScanProfiles.SelectedIndex >= 0 Then
				If Not (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1) Then vOldScanProfile = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
			End If
		End If

		InvokeScanProfileDialog(cboScanProfiles, vOldScanProfile, NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionCreateNew, vNewProfile, 1)
	End Sub

	''' <summary>
	''' Only the non-report case changes anything. The tree moves to the option button's top, and
	''' its height and width are computed in twips so they stop 100 twips short of the separator and
	''' the right edge.
	''' </summary>
	Private Sub ArrangeForLayout(ByVal boolShowScanProfileControls As Boolean, ByVal boolIsReport As Boolean)

		If boolIsReport = False Then
			optScanOption0.Visible = False
			optScanOption1.Visible = False
			cboScanProfiles.Visible = False
			cmdNewProfile.Visible = False
			cmdEditProfile.Visible = False
			tvwEnterprise.Left = VB6.TwipsToPixelsX(100)
			tvwEnterprise.Top = optScanOption0.Top
			tvwEnterprise.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraSeparator.Top) - (VB6.PixelsToTwipsY(tvwEnterprise.Top) + 100))
			tvwEnterprise.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - (VB6.PixelsToTwipsX(tvwEnterprise.Left) + 100))
		End If
	End Sub
End Class
End Namespace
