' Lets the user pick one evaluation domain from the domains stored in the back-end database, which
' is either an Access file or SQL Server, and records that choice. The first Activated event fills
' the combo box through LoadAllDomains, with a placeholder row first. ButtonToggle and the
' TextChanged handler enable OK only when a real entry is shown. OK runs EvalSelection, which asks
' for confirmation, saves the domain, updates the shared evaluation list, and writes the name and
' a not-canceled flag into the object set through DomainSelectionObject. Cancel sets the canceled
' flag and ends the whole application.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Friend Class DomainSelectionForm

	Private Const MODULE_NAME As String = "NTFSMANAGER-Main-frmAppEvalDomainSelection" ' Holds the Module Name

	Private Const SELECT_DOMAIN_NAME As String = "---Select a domain---" ' Holds the "Select domain"
	Private Const NO_DOMAIN_NAME As String = "---No domain found---" ' Holds the "No domain found"
	Private Const cMsg As String = "This evaluation version of NTFSSecurityManager generates reports for a single domain only. Select a domain from the drop-down list for evaluating the application." ' Holds the Message Text for the LableControls

	''' <summary>
	''' Item data for the placeholder rows, so they can be told apart from real domains, which get
	''' item data 0.
	''' </summary>
	Private Const SELECTION_NOT_AVAILABLE As Short = -1 ' To verify the Selection
	''' <summary>
	''' Reset to False by Load and set to True by the first Activated, so the list is filled only
	''' once, not every time the form regains focus.
	''' </summary>
	Private mblnFormLoading As Boolean ' To verify the loading of the Form

	''' <summary>
	''' Receives DomainName and IsDialogCanceled; it must be set before OK or Cancel for the result
	''' to be recorded. The property accepts Object, so with Option Strict Off a value of another
	''' type fails only at run time.
	''' </summary>
	Private mobjDomainSelectionObject As DomainSelectionInfo

	Public WriteOnly Property DomainSelectionObject() As Object
		Set(ByVal Value As Object)
			mobjDomainSelectionObject = Value
		End Set
	End Property
	Private Sub cboDomain_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboDomain.SelectedIndexChanged
		ButtonToggle()
	End Sub

	''' <summary>
	''' Compares the untrimmed text with the placeholder, while ButtonToggle trims it and also
	''' rejects empty text, so the two handlers can disagree on whitespace-only input.
	''' </summary>
	Private Sub cboDomain_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboDomain.TextChanged
		Dim pbCheck As Boolean
		If cboDomain.Items.Count <> 0 Then
			If cboDomain.Text <> SELECT_DOMAIN_NAME Then pbCheck = True
		End If
		cmdOK.Enabled = pbCheck
	End Sub

	''' <summary>
	''' The canceled flag is set before closing so the caller sees it, but Application.Exit ends the
	''' program instead of only returning to the caller.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		If Not mobjDomainSelectionObject Is Nothing Then
			mobjDomainSelectionObject.IsDialogCanceled = True
		End If
		Me.Close()
        Application.Exit()
	End Sub

	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Dim strErrDescription As String = String.Empty
		EvalSelection()
	End Sub

	''' <summary>
	''' Acts only while giAppEvaluationDomainCount is below 1; otherwise it returns and the dialog
	''' stays open. Each refusal (empty text, a name already listed, answering No, an unset result
	''' object or a failed save) also leaves the dialog open.
	''' </summary>
	Public Sub EvalSelection()
        Dim varLocalNameSpace As String
        If NTFSManagerCommon.giAppEvaluationDomainCount < 1 Then
            varLocalNameSpace = Trim(cboDomain.Text)
            If Not mGlob.ISEmpty(varLocalNameSpace) Then
                If Not DomainTreeHelpers.LookupEvaluationDomainList(varLocalNameSpace, NTFSManagerCommon.gvarAppEvaluationDomainList) Then
                    ' DefaultButton2 makes No the default answer, so pressing Enter does not
                    ' commit the choice.
                    If MsgBox("This evaluation version of NTFS Security Manager generates reports for a single domain only. The domain you select now will be the only domain used by this application for evaluation purposes." & vbNewLine & vbNewLine & "Do you wish to select " & mGlob.Quotes(varLocalNameSpace) & " domain for evaluating NTFS Security Manager?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "NTFS Security Manager") = MsgBoxResult.Yes Then
                        If Not mobjDomainSelectionObject Is Nothing Then
                            ' The list and the result object are updated only after the save
                            ' succeeds, so a failed save changes nothing and the user can retry.
                            If DomainTreeHelpers.SaveEvaluationDomainName(varLocalNameSpace) Then
                                DomainTreeHelpers.UpdateAppEvalDomainList(NTFSManagerCommon.gvarAppEvaluationDomainList, varLocalNameSpace)
                                mobjDomainSelectionObject.DomainName = varLocalNameSpace
                                mobjDomainSelectionObject.IsDialogCanceled = False
                                Me.Close()
                            Else
                                MsgBox("An error occurred saving your settings.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the stored domain list through GetDomainList, then reloads the combo from the same
    ''' source. That source is the .lst file path for MDB, or "NTFSSecurityManager-" plus the
    ''' computer name otherwise.
    ''' </summary>
    Private Sub cmdRefreshDomains_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefreshDomains.Click

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Window painting is suspended while the combo is rebuilt and released with 0 afterwards.
        mGlob.LockWindowUpdate(Me.Handle.ToInt32())
        DomainTreeHelpers.GetDomainList(CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)), True)
        LoadAllDomains(CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)))
        mGlob.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

	Private Sub frmAppEvalDomainSelectionForm_Activate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        On Error GoTo ErrHandler
		' On the first activation the window is locked and the domains are loaded; later
		' activations only rerun ButtonToggle.
		If mblnFormLoading = False Then
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
			mblnFormLoading = True
			Me.Refresh()
			mGlob.LockWindowUpdate(Me.Handle.ToInt32())
			LoadAllDomains(CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)))
		End If
		ButtonToggle()
' Reached on both success and error: unlocks painting and restores the cursor, and Resume Next
' keeps a cleanup error from reentering the handler.
ExitSub:
		On Error Resume Next
		mGlob.LockWindowUpdate(0)
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		Exit Sub
ErrHandler: 
		Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmAppEvalDomainSelectionForm_Activate")
		Resume ExitSub
	End Sub

	''' <summary>
	''' Clears the combo and the flag so the first Activated after loading fills the list.
	''' </summary>
	Private Sub frmAppEvalDomainSelectionForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		lblBanner.Text = cMsg
		cboDomain.Items.Clear()
		mblnFormLoading = False
	End Sub

	''' <summary>
	''' Chooses the connection from BackEndDatabase: ADODB on the .lst file for MDB, or
	''' OpenDBConnectionEx for SQL. The table is tblDomains under browser-service enumeration and
	''' tblADDomains otherwise, prefixed with "MainDB" for SQL, e.g. SQL with AD gives "Select *
	''' from [MainDBtblADDomains]".
	''' </summary>
	Private Sub LoadAllDomains(ByVal DBName As String)
        On Error GoTo ErrHandler

        Dim cn As Object
        Dim rs As Object
        Dim lngDomainCount As Integer
        Dim lRetValue As Boolean
		Dim lRetResult As Boolean
        cn = Nothing
		rs = Nothing
        lRetValue = False
		lRetResult = False

        Dim VTableName As Object
        Dim Dbcn As String
        Dbcn = String.Empty
        VTableName = String.Empty

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            VTableName = "MainDB"
        End If

		If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            cn = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")
            lRetValue = mGlob.OpenConnection(cn, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True))
            If lRetValue Then
                If NTFSManagerCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                    lRetResult = mGlob.OpenRecordSet(rs, "Select * from [tblDomains]", cn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                Else
                    lRetResult = mGlob.OpenRecordSet(rs, "Select * from [tblADDomains]", cn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                End If
            End If
        Else
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                lRetValue = mGlob.OpenDBConnectionEx(cn, "NTFSSecurityManager-" & My.Computer.Name)

                If lRetValue Then
                    If NTFSManagerCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                        lRetResult = mGlob.OpenRecordsetEx(cn, rs, "Select * from [" & VTableName & "tblDomains]")
                    Else
                        lRetResult = mGlob.OpenRecordsetEx(cn, rs, "Select * from [" & VTableName & "tblADDomains]")
                    End If
                End If
            End If
        End If
        ' If the connection or recordset failed to open, the combo keeps whatever items it already
        ' had.
        If lRetValue = True Then
			If lRetResult = True Then
				cboDomain.Items.Clear() 'Clear the combo box
                ' The placeholder always sits at index 0: the select prompt when rows exist, or
                ' the no-domain notice when the recordset is empty.
                If Not rs.EOF Then
                    cboDomain.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(SELECT_DOMAIN_NAME, SELECTION_NOT_AVAILABLE)) 'Add the empty item
                Else
                    cboDomain.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(NO_DOMAIN_NAME, SELECTION_NOT_AVAILABLE)) 'Add the empty item
                End If

                Do While Not rs.EOF
                    ' Items.Add returns the new item's index, which is used to attach item data 0
                    ' to that row.
                    lngDomainCount = cboDomain.Items.Add(rs("Domain Name").Value) 'Add the domain name to the list box
                    VB6.SetItemData(cboDomain, lngDomainCount, 0) 'Set the specific data for that item
                    rs.MoveNext()
                Loop
            End If
        End If

' Shared by the normal and error paths. Selecting index 0 shows the placeholder, and the resulting
' SelectedIndexChanged runs ButtonToggle, which keeps OK disabled for the select prompt.
LoadDomainErr:
        If cboDomain.Items.Count <> 0 Then
            cboDomain.SelectedIndex = 0 'Select the first item
        End If

        Call mGlob.CloseRecordset(rs, True)
        Call mGlob.CloseConnection(cn)

        Exit Sub
ErrHandler:

        Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadAllDomains")

        ' After logging, execution continues at the cleanup label, so a partly filled list still
        ' gets its first item selected and the recordset and connection are still closed.
        Resume LoadDomainErr
    End Sub

	''''''
	'''''' Button Toggle,toggling the OK button if the condition is satisfied
	''''''
	Private Sub ButtonToggle()
        ' Starts False, so OK stays disabled unless the list has items and the trimmed text is
        ' neither empty nor the select prompt; for example "  " trims to empty and disables OK.
        Dim pbCheck As Boolean
        If cboDomain.Items.Count <> 0 Then
            If Not (String.IsNullOrEmpty(cboDomain.Text.Trim()) OrElse cboDomain.Text.Trim() = SELECT_DOMAIN_NAME) Then
                pbCheck = True
            End If
        End If

		cmdOK.Enabled = pbCheck
	End Sub
End Class
End Namespace
