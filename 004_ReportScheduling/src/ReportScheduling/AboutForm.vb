' Shows product information and the current license state in a dialog. On load it fills in
' captions and folder paths, picks the caption and font of cmdClose from the DialogButtonStyle set
' beforehand, and then calls ShowLicenseInfo. ShowLicenseInfo reads license fields shared through
' NTFSManagerCommon.mGlob and builds the license text in txtLicenseInfo. It does this as a series
' of appended runs, using the two AppendTextToRichTextBox overloads for coloured bold text or
' plain text. The Activate button calls CheckEval and then rebuilds the same text, so it reflects
' whatever that call leaves in the shared fields.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
Friend Class AboutForm


#Region "Declarations"

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'                            Declaration Section                               '
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

	'Constants
	Private Const cCommandClose As String = "&Close"
	''' <summary>
	''' The leading ampersand makes the following letter the button's keyboard access key;
	''' frmAbout_Load puts one of these two captions on cmdClose.
	''' </summary>
	Private Const cCommandStart As String = "&Start"
	
	'Property Variables
	Private mDialogButtonStyle As NTFSManagerCommon.DialogButtonStyleEnum
	#End Region
	
#Region "Properties"

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'                            Properties Section                                '
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

	Public WriteOnly Property DialogButtonStyle() As NTFSManagerCommon.DialogButtonStyleEnum
		Set(ByVal Value As NTFSManagerCommon.DialogButtonStyleEnum)
			' The stored value is read only in frmAbout_Load, so it must be set before the form
			' loads to affect the button.
			mDialogButtonStyle = Value
		End Set
	End Property
	
#End Region

#Region "Events"

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'                            Events Section                                    '
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		' One handler serves both button styles, so a Start caption still just closes the dialog.
		Me.Close()
	End Sub

	Private Sub cmdLicAgreement_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLicAgreement.Click
		' The About logo, the program folder and the common application path are passed through
		' unchanged to the license manager's registration form, with this form as the first
		' argument.
		Call (New Licensing2.LicenseManager).ShowRegistrationForm(Me, False, My.Resources.ntfsmanagerabtlogo, mGlob.ProgramFilePath("", False), mGlob.CommonApplicationPath)
	End Sub

	Private Sub cmdActivate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdActivate.Click
		' The text is redrawn right after CheckEval so any change it makes to the shared license
		' fields shows at once.
		NTFSManagerCommon.mGlob.CheckEval(True)
		ShowLicenseInfo()
	End Sub

	Private Sub cmdPurchase_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPurchase.Click
		' The target address comes from the button's Tag, which frmAbout_Load sets and
		' ShowLicenseInfo may set again.
		System.Diagnostics.Process.Start("iexplore.exe", cmdPurchase.Tag)
	End Sub

	Private Sub frmAbout_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Reading My.Forms.MainForm gives the default instance, which is created if it does not
        ' yet exist.
        Me.Icon = My.Forms.MainForm.Icon
		' Matching the form's background makes the license box look like part of the dialog rather
		' than an input field.
		txtLicenseInfo.BackColor = Me.BackColor
		Me.Text = "About NTFS Security Manager"
		cmdPurchase.Tag = "http://www.pelvera.com"
		' Dir returns an empty string when the file is not found, so the button is enabled only
		' when License.txt is present in the program folder.
		cmdLicAgreement.Enabled = (Len(Dir(mGlob.ProgramFilePath("License.txt", True))) > 0)
		lblProductName.Text = "NTFS Security Manager" & vbCrLf & "Version: 2.2"
		lblCopyright.Text = "Copyright © 2012-2013 Pelvera Software Systems Private Limited. All Rights Reserved."
		lblCopyright.Text = "Copyright © 2012-2013 Pelvera Software Systems Private Limited. All Rights Reserved." & vbCrLf & "Email: support@pelvera.com   Web: www.pelvera.com"
		
		Me.txtProgramFolder.Text = mGlob.ProgramFilePath("", True)
		' The application data folder is read from the install state under the "ProgramData" key
		' rather than computed here.
		Me.txtApplicationFolder.Text = NTFSManagerCommon.mGlob.RetrieveDataFromInstallState("ProgramData")
		
		' Any other style value leaves the caption and font as the designer set them.
		If mDialogButtonStyle = NTFSManagerCommon.DialogButtonStyleEnum.DialogButtonClose Then
			cmdClose.Text = cCommandClose
			cmdClose.Font = New System.Drawing.Font(Control.DefaultFont, FontStyle.Regular)
		ElseIf mDialogButtonStyle = NTFSManagerCommon.DialogButtonStyleEnum.DialogButtonStart Then 
			cmdClose.Text = cCommandStart
			cmdClose.Font = New System.Drawing.Font(Control.DefaultFont, FontStyle.Bold)
		End If
		
		' The license text is built last, so its branches can replace the Text and Tag that were
		' set on cmdPurchase above.
		ShowLicenseInfo()
	End Sub

#End Region

#Region "Methods"

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'                            Methods Section                                   '
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	
	Private Sub ShowLicenseInfo()
		
		Dim lstrInfo As String
		
		' Every append goes at the end of the box, so it must start empty or repeated calls from
		' Activate would stack copies.
		txtLicenseInfo.Text = Nothing
		
		' Branch order matters: a blank license type wins over everything, and the expired test
		' comes before the full and corporate test, so gblnEvalExpired shows the expiry message
		' even for a licensed type.
		If mGlob.ISEmpty(Trim(NTFSManagerCommon.mGlob.gstrLicenseType)) Then
			
			lstrInfo = "Unable to retrieve license information from the license files." & vbCrLf & vbCrLf & "Please uninstall and reinstall the application or contact technical support at support@pelvera.com with the product name and version for more information."
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo)
			
			'evaluation expired
		ElseIf NTFSManagerCommon.mGlob.gVssEvalType = NTFSManagerCommon.mGlob.VSSEvalType.VSSEvalTypeExpired Or NTFSManagerCommon.mGlob.gblnEvalExpired Then 
			
			lstrInfo = "Your " & NTFSManagerCommon.mGlob.gstrLicenseDisplayName & " has expired." & vbCrLf & vbCrLf
			' The heading goes in red bold and the instructions follow in plain text.
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo, System.Drawing.Color.Red)
			
			lstrInfo = "Please purchase the product to continue using the software by clicking the 'Purchase' button. " & vbCrLf & vbCrLf & "Click 'Activate' button to activate the product if you have the valid license."
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo)
			' This branch keeps the Tag from load, so Purchase opens the same address.
			cmdPurchase.Text = "&Purchase..."
			'commercial version
		ElseIf NTFSManagerCommon.mGlob.gVssEvalType = NTFSManagerCommon.mGlob.VSSEvalType.VssEvalTypeFull Or  NTFSManagerCommon.mGlob.gVssEvalType = NTFSManagerCommon.mGlob.VSSEvalType.VssEvalTypeCorporate Then 
			
			lstrInfo = "License Type: " & NTFSManagerCommon.mGlob.gstrLicenseDisplayName & vbCrLf & vbCrLf & "This product is licensed to: " & NTFSManagerCommon.mGlob.gstrCustomerName & vbCrLf & vbCrLf & NTFSManagerCommon.mGlob.gstrLicenseDescription
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo)
			cmdPurchase.Text = "&Upgrade..."
			cmdPurchase.Tag = "http://www.pelvera.com"
			
			'evaluation NFR is installed
		ElseIf NTFSManagerCommon.mGlob.gVssEvalType = NTFSManagerCommon.mGlob.VSSEvalType.VssEvalTypeFullFeature Then 
			
			lstrInfo = "You are on day" & Space(1)
			' The sentence is built from five runs with alternating colours; for example, day 5 of
			' 30 reads "You are on day 5 of your 30 day evaluation period." with 5 and 30 in red
			' bold.
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo, System.Drawing.Color.Black)
			
			'print the day number in red color
			lstrInfo = VB6.Format(NTFSManagerCommon.mGlob.giNthEvalDay, "###")
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo, System.Drawing.Color.Red)
			
			lstrInfo = Space(1) & "of your" & Space(1)
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo, System.Drawing.Color.Black)
			
			lstrInfo = VB6.Format(NTFSManagerCommon.mGlob.giMaxEvalDays, "###")
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo, System.Drawing.Color.Red)
			
			lstrInfo = Space(1) & "day evaluation period."
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo, System.Drawing.Color.Black)
			
			
			' The two leading line breaks are needed because this text is appended directly after
			' the day-counter sentence.
			lstrInfo = vbCrLf & vbCrLf & "License Type: " & NTFSManagerCommon.mGlob.gstrLicenseDisplayName & vbCrLf & vbCrLf & "This NFR version is licensed to: " & NTFSManagerCommon.mGlob.gstrCustomerName & vbCrLf & vbCrLf & NTFSManagerCommon.mGlob.gstrLicenseDescription
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo)
			cmdPurchase.Text = "&Purchase..."
			cmdPurchase.Tag = "http://www.pelvera.com"
			
			'evaluation Beta is installed
		ElseIf NTFSManagerCommon.mGlob.gVssEvalType = NTFSManagerCommon.mGlob.VSSEvalType.VssEvalTypeEval Then 
			
			lstrInfo = "You are on day" & Space(1)
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo, System.Drawing.Color.Black)
			
			'print the day number in red color
			lstrInfo = VB6.Format(NTFSManagerCommon.mGlob.giNthEvalDay, "###")
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo, System.Drawing.Color.Red)
			
			lstrInfo = Space(1) & "of your" & Space(1)
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo, System.Drawing.Color.Black)
			
			lstrInfo = VB6.Format(NTFSManagerCommon.mGlob.giMaxEvalDays, "###")
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo, System.Drawing.Color.Red)
			
			lstrInfo = Space(1) & "day evaluation period."
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo, System.Drawing.Color.Black)
			
			lstrInfo = "This evaluation version generates reports for a single domain only."
			' The single-domain note built on the previous line is placed after the license
			' description, separated by one space.
			lstrInfo = vbCrLf & vbCrLf & "License Type: " & NTFSManagerCommon.mGlob.gstrLicenseDisplayName & vbCrLf & vbCrLf & NTFSManagerCommon.mGlob.gstrLicenseDescription & Space(1) & lstrInfo
			Call AppendTextToRichTextBox(txtLicenseInfo, lstrInfo)
			cmdPurchase.Text = "&Purchase..."
			cmdPurchase.Tag = "http://www.pelvera.com"
			
		End If
		
		' The caret returns to the start once all runs are appended, since each append left it at
		' the end.
		txtLicenseInfo.SelectionStart = 0
		' The same License.txt test as on load is repeated, so Activate also refreshes this
		' button.
		cmdLicAgreement.Enabled = (Len(Dir(mGlob.ProgramFilePath("License.txt", True))) > 0)
	End Sub
	
	''' <summary>
	''' The parameter is typed Object, so SelectionColor is resolved at run time through late
	''' binding, which Option Strict Off allows.
	''' </summary>
	Private Sub SetTextColor(ByRef objRichTextBox As Object, ByRef colorTemp As System.Drawing.Color)
		'set the current text selection color
		objRichTextBox.SelectionColor = colorTemp
	End Sub
	
	''' <summary>
	''' The run is always bold in the given colour. Afterwards the font and colour are reset to
	''' regular ControlText at the end of the text, so the next plain append does not inherit them.
	''' </summary>
	Private Sub AppendTextToRichTextBox(ByRef objRichTextBox As Object, ByVal strText As String, ByRef colorTemp As System.Drawing.Color)
		
		'move the selection to the end of the text
		objRichTextBox.SelectionStart = Len(objRichTextBox.Text)
		objRichTextBox.SelectionColor = colorTemp
		objRichTextBox.SelectionFont = New System.Drawing.Font(Control.DefaultFont, FontStyle.Bold)
		objRichTextBox.SelectedText = strText
		
		'restore the current rich text box selection to the end of file
		objRichTextBox.SelectionStart = Len(objRichTextBox.Text)
		
		objRichTextBox.SelectionFont = New System.Drawing.Font(Control.DefaultFont, FontStyle.Regular)
		SetTextColor(objRichTextBox, System.Drawing.SystemColors.ControlText)
		
	End Sub
	
	''' <summary>
	''' The plain style is set first, and the text is then inserted at the end with the caret left
	''' after it, which matches what the coloured overload leaves behind.
	''' </summary>
	Private Sub AppendTextToRichTextBox(ByRef objRichTextBox As Object, ByVal strText As String)
		'set rich text box selection color to the default text color
		objRichTextBox.SelectionFont = New System.Drawing.Font(Control.DefaultFont, FontStyle.Regular)
		objRichTextBox.SelectionColor = System.Drawing.SystemColors.ControlText
		objRichTextBox.SelectionStart = Len(objRichTextBox.Text)
		objRichTextBox.SelectedText = strText
		objRichTextBox.SelectionStart = Len(objRichTextBox.Text)
	End Sub
	
	Private Sub ApplicationFolderLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplicationFolderLabel.Click
		
	End Sub
	
	Private Sub ProgramFolderLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgramFolderLabel.Click
		
	End Sub
	
#End Region
	
End Class
End Namespace
