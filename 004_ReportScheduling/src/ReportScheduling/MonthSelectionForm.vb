' Lets the user pick the months a scheduled task runs in, reading and writing that choice on a
' TaskSchedule object passed in through TaskInfo. On load, month names come from
' DomainTreeHelpers.GetMonthNames and are uppercased, and each box is ticked when its name occurs
' in the task's stored month string. An empty stored string ticks every box instead. OK rebuilds
' the string from the ticked boxes and closes the form, while Cancel closes it without writing
' anything. TaskInfo must be set before the form loads, because Form_Load reads the task at once.
Imports NTFSManagerCommon

Namespace ReportScheduling
Friend Class MonthSelectionForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' The caller reads m_varMonthsSel from this object after the form closes, so this field
	''' carries the result back.
	''' </summary>
	Public m_TaskMonthsSel As TaskSchedule
	''' <summary>
	''' Late-bound list of month names where index 0 to 11 pairs with chkmonths0 to chkmonths11. It
	''' is filled in Form_Load and indexed by cmdOk_Click, so OK relies on the load having run.
	''' </summary>
	Dim m_varMonthCollection As Object
	
	Public WriteOnly Property TaskInfo() As TaskSchedule
		Set(ByVal Value As TaskSchedule)
			m_TaskMonthsSel = Value
		End Set
	End Property
	
	''' <summary>
	''' Closing here leaves m_varMonthsSel exactly as it was before the form opened.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		
		Dim strMonthsSel As String
		
		' Each ticked box appends its uppercase name plus " | " in box order 0 to 11, whatever
		' order the user clicked them in.
		strMonthsSel = ""
		
		If chkmonths0.CheckState = System.Windows.Forms.CheckState.Checked Then
			strMonthsSel = strMonthsSel & UCase(m_varMonthCollection(0)) & " | "
		End If
		If chkmonths1.CheckState = System.Windows.Forms.CheckState.Checked Then
			strMonthsSel = strMonthsSel & UCase(m_varMonthCollection(1)) & " | "
		End If
		If chkmonths2.CheckState = System.Windows.Forms.CheckState.Checked Then
			strMonthsSel = strMonthsSel & UCase(m_varMonthCollection(2)) & " | "
		End If
		If chkmonths3.CheckState = System.Windows.Forms.CheckState.Checked Then
			strMonthsSel = strMonthsSel & UCase(m_varMonthCollection(3)) & " | "
		End If
		If chkmonths4.CheckState = System.Windows.Forms.CheckState.Checked Then
			strMonthsSel = strMonthsSel & UCase(m_varMonthCollection(4)) & " | "
		End If
		If chkmonths5.CheckState = System.Windows.Forms.CheckState.Checked Then
			strMonthsSel = strMonthsSel & UCase(m_varMonthCollection(5)) & " | "
		End If
		If chkmonths6.CheckState = System.Windows.Forms.CheckState.Checked Then
			strMonthsSel = strMonthsSel & UCase(m_varMonthCollection(6)) & " | "
		End If
		If chkmonths7.CheckState = System.Windows.Forms.CheckState.Checked Then
			strMonthsSel = strMonthsSel & UCase(m_varMonthCollection(7)) & " | "
		End If
		If chkmonths8.CheckState = System.Windows.Forms.CheckState.Checked Then
			strMonthsSel = strMonthsSel & UCase(m_varMonthCollection(8)) & " | "
		End If
		If chkmonths9.CheckState = System.Windows.Forms.CheckState.Checked Then
			strMonthsSel = strMonthsSel & UCase(m_varMonthCollection(9)) & " | "
		End If
		If chkmonths10.CheckState = System.Windows.Forms.CheckState.Checked Then
			strMonthsSel = strMonthsSel & UCase(m_varMonthCollection(10)) & " | "
		End If
		If chkmonths11.CheckState = System.Windows.Forms.CheckState.Checked Then
			strMonthsSel = strMonthsSel & UCase(m_varMonthCollection(11)) & " | "
		End If
		' With nothing ticked the user is warned and the form stays open, so no month string is
		' written.
		If Len(strMonthsSel) = 0 Then
			MsgBox("Invalid monthly task. Ensure one or more months are selected.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
		Else
			' Drops the final three characters, the trailing " | ". For example, with boxes 0 and
			' 2 ticked and names A and C, the built text "A | C | " becomes "A | C".
			m_TaskMonthsSel.m_varMonthsSel = Strings.Left(strMonthsSel, Len(strMonthsSel) - 3)
			If Not IsNothing(m_varMonthCollection) Then
				m_varMonthCollection = Nothing
			End If
			Me.Close()
		End If
		
	End Sub
	
	Private Sub Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		On Error GoTo ErrHandler
		Dim i As Short
		Dim intResult As Short
		Dim strMonthsViaFilter As String
		
		m_varMonthCollection = DomainTreeHelpers.GetMonthNames()
		
		' A blank or whitespace-only stored value means every month. The sub exits before the
		' names are uppercased, which is harmless because cmdOk_Click applies UCase itself.
		If mGlob.ISEmpty(Trim(m_TaskMonthsSel.m_varMonthsSel)) Then
			SelectAllMonth()
			Exit Sub
		End If
		
		If IsNothing(m_varMonthCollection) Then
			Exit Sub
		End If
		
		' Every box is set explicitly to Checked or Unchecked, so no state left over from the
		' designer survives.
		For i = 0 To UBound(m_varMonthCollection)
			strMonthsViaFilter = m_TaskMonthsSel.m_varMonthsSel
			' The uppercased name is stored back in the list. That way it matches the uppercase
			' text cmdOk_Click writes, since InStr compares case-sensitively under the default
			' binary compare.
			m_varMonthCollection(i) = UCase(m_varMonthCollection(i))
			' InStr returns the 1-based position of the first match or 0 when absent, so a name
			' found anywhere in the stored string ticks its box.
			intResult = InStr(strMonthsViaFilter, m_varMonthCollection(i))
			If intResult > 0 Then
				If i = 0 Then
					chkmonths0.CheckState = System.Windows.Forms.CheckState.Checked
				ElseIf i = 1 Then 
					chkmonths1.CheckState = System.Windows.Forms.CheckState.Checked
				ElseIf i = 2 Then 
					chkmonths2.CheckState = System.Windows.Forms.CheckState.Checked
				ElseIf i = 3 Then 
					chkmonths3.CheckState = System.Windows.Forms.CheckState.Checked
				ElseIf i = 4 Then 
					chkmonths4.CheckState = System.Windows.Forms.CheckState.Checked
				ElseIf i = 5 Then 
					chkmonths5.CheckState = System.Windows.Forms.CheckState.Checked
				ElseIf i = 6 Then 
					chkmonths6.CheckState = System.Windows.Forms.CheckState.Checked
				ElseIf i = 7 Then 
					chkmonths7.CheckState = System.Windows.Forms.CheckState.Checked
				ElseIf i = 8 Then 
					chkmonths8.CheckState = System.Windows.Forms.CheckState.Checked
				ElseIf i = 9 Then 
					chkmonths9.CheckState = System.Windows.Forms.CheckState.Checked
				ElseIf i = 10 Then 
					chkmonths10.CheckState = System.Windows.Forms.CheckState.Checked
				ElseIf i = 11 Then 
					chkmonths11.CheckState = System.Windows.Forms.CheckState.Checked
				End If
			Else
				If i = 0 Then
					chkmonths0.CheckState = System.Windows.Forms.CheckState.Unchecked
				ElseIf i = 1 Then 
					chkmonths1.CheckState = System.Windows.Forms.CheckState.Unchecked
				ElseIf i = 2 Then 
					chkmonths2.CheckState = System.Windows.Forms.CheckState.Unchecked
				ElseIf i = 3 Then 
					chkmonths3.CheckState = System.Windows.Forms.CheckState.Unchecked
				ElseIf i = 4 Then 
					chkmonths4.CheckState = System.Windows.Forms.CheckState.Unchecked
				ElseIf i = 5 Then 
					chkmonths5.CheckState = System.Windows.Forms.CheckState.Unchecked
				ElseIf i = 6 Then 
					chkmonths6.CheckState = System.Windows.Forms.CheckState.Unchecked
				ElseIf i = 7 Then 
					chkmonths7.CheckState = System.Windows.Forms.CheckState.Unchecked
				ElseIf i = 8 Then 
					chkmonths8.CheckState = System.Windows.Forms.CheckState.Unchecked
				ElseIf i = 9 Then 
					chkmonths9.CheckState = System.Windows.Forms.CheckState.Unchecked
				ElseIf i = 10 Then 
					chkmonths10.CheckState = System.Windows.Forms.CheckState.Unchecked
				ElseIf i = 11 Then 
					chkmonths11.CheckState = System.Windows.Forms.CheckState.Unchecked
				End If
			End If
		Next i
		
		Exit Sub
ErrHandler: 
		' Logs the error number and text under the form and procedure labels given here.
		Call WriteToLog(Err.Number, Err.Description, "frmMonths", "Form_Load")
		' Resume clears the error and jumps to LeaveSub, ending the sub. Boxes set before the
		' error keep their state.
		Resume LeaveSub
LeaveSub:
	End Sub
	
	''' <summary>
	''' Called as the default when the task has no stored months, ticking all twelve boxes.
	''' </summary>
	Private Sub SelectAllMonth()
		chkmonths0.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths1.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths2.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths3.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths4.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths5.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths6.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths7.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths8.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths9.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths10.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths11.CheckState = System.Windows.Forms.CheckState.Checked
	End Sub
End Class
End Namespace
