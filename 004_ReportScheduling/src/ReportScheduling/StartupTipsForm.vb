' Shows a read-only list of usage tips in a rich text box and remembers whether the user wants
' tips shown. On load the checkbox is set from the stored tip setting, then FillWithContent builds
' the text by calling BoldText and NormalText in turn. Each call appends at the end of the box, so
' the order of calls is the order shown. Closing the form writes the checkbox state back to the
' same setting.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Namespace ReportScheduling
Friend Class StartupTipsForm
    
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventargs As System.EventArgs) Handles cmdClose.Click
		' Passing 0 to LockWindowUpdate is done before the form closes.
		mGlob.LockWindowUpdate(0)
		Me.Close()
	End Sub
	
	''' <summary>
	''' Each tip is a bold heading, a normal-size body and a separator line, followed by a blank
	''' line.
	''' </summary>
	Private Sub FillWithContent()
        BoldText("You can setup and schedule reports for offline generation across multiple servers and domains." & vbCrLf)
        NormalText("In a few simple steps, the 'Power Export' tool wizard allows you to run and export different types of reports for multiple servers and domains across the enterprise at scheduled intervals. You can export the reports in different file formats." & vbCrLf)
        ' Space(64) gives 64 spaces, and Replace turns them into 64 underscores, which draws a
        ' horizontal rule between tips.
        NormalText(Replace(Space(64), " ", "_") & vbCrLf & vbCrLf)

        BoldText("You can maintain a 'named' favorite list of computers." & vbCrLf)
        NormalText("You can maintain a 'named' favorite list of computers by using the Scan Profiles feature. The Scan Profiles feature allows you to create user-defined profiles for repeated use to scan a subset of computers in the network. The Scan Profiles feature is available under Tools menu." & vbCrLf)
        NormalText(Replace(Space(64), " ", "_") & vbCrLf & vbCrLf)

        BoldText("You can add/remove columns displayed in the grid." & vbCrLf)
        NormalText("Using the Customize option under Tools menu you can choose the columns to be displayed in the grid for each server." & vbCrLf)
        NormalText(Replace(Space(64), " ", "_") & vbCrLf & vbCrLf)

        BoldText("You can create meaningful reports by sorting on the columns." & vbCrLf)
        NormalText("You can view and print meaningful information by grouping together certain useful field values in columns. (You can sort and group field values by clicking on the required column heading)." & vbCrLf)
        NormalText(Replace(Space(64), " ", "_") & vbCrLf & vbCrLf)

        BoldText("You can apply filters to the data." & vbCrLf)
        NormalText("You can use the Filter option under Tools menu to set advanced filter conditions. For instance to find out whether user A has been granted 'Special Access' permission and user B the 'Read' permission you can build enhanced filter conditions like :" & vbCrLf)
        NormalText("(user name = 'A' and Permission = 'Special Access') or (user name = 'B' and Permission = 'Read')" & vbCrLf)
        NormalText(Replace(Space(64), " ", "_") & vbCrLf & vbCrLf)

		' Appending leaves the caret after the last tip, so it is moved back to the start of the
		' text.
		txtTips.SelectionStart = 0
		
	End Sub
	
    Private Sub frmTips_Load(ByVal eventSender As System.Object, ByVal eventargs As System.EventArgs) Handles MyBase.Load
        Me.Text = "Tips"
        ' IIf returns an Object, so CInt is needed to turn it into the CheckState value; Option
        ' Strict Off allows this conversion.
        chkShowTip.CheckState = CInt(IIf(DomainTreeHelpers.GetTipSetting(), CheckState.Checked, CheckState.Unchecked))
        FillWithContent()
    End Sub

    ''' <summary>
    ''' The font is set at the end of the text before inserting, so the inserted text takes bold at
    ''' size 11. Afterwards it is reset to non-bold size 10, so later appends start out plain.
    ''' </summary>
    Public Sub BoldText(ByVal astr_mesg As String)
        txtTips.SelectionStart = Len(txtTips.Text)
        txtTips.SelectionFont = VB6.FontChangeBold(txtTips.SelectionFont, True)
        txtTips.SelectionFont = VB6.FontChangeSize(txtTips.SelectionFont, 11)
        txtTips.SelectedText = astr_mesg
        txtTips.SelectionStart = Len(txtTips.Text)
        txtTips.SelectionFont = VB6.FontChangeBold(txtTips.SelectionFont, False)
        txtTips.SelectionFont = VB6.FontChangeSize(txtTips.SelectionFont, 10)
    End Sub

    ''' <summary>
    ''' Works the same way as BoldText, but sets and then clears italic and leaves the size
    ''' unchanged.
    ''' </summary>
    Public Sub ItalicText(ByVal astr_mesg As String)
        txtTips.SelectionStart = Len(txtTips.Text)
        txtTips.SelectionFont = VB6.FontChangeItalic(txtTips.SelectionFont, True)
        txtTips.SelectedText = astr_mesg
        txtTips.SelectionStart = Len(txtTips.Text)
        txtTips.SelectionFont = VB6.FontChangeItalic(txtTips.SelectionFont, False)
    End Sub

    ''' <summary>
    ''' Sets only the size, so any bold or italic already at the caret would carry over into this
    ''' text.
    ''' </summary>
    Public Sub NormalText(ByVal astr_mesg As String)
        txtTips.SelectionStart = Len(txtTips.Text)
        txtTips.SelectionFont = VB6.FontChangeSize(txtTips.SelectionFont, 10)
        txtTips.SelectedText = astr_mesg
        txtTips.SelectionStart = Len(txtTips.Text)
    End Sub

    Private Sub frmTips_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Runs however the form is closed, so the checkbox state is always saved.
        DomainTreeHelpers.SetTipSetting(chkShowTip.CheckState = System.Windows.Forms.CheckState.Checked)
    End Sub
End Class
End Namespace
