' Runs the dialog that creates or edits a computer scan profile. The user picks one of four
' criteria: hand-picked Domain\Computer names, a Windows-version mask with optional domains, or a
' computer-name or IP-address list imported from a text file. The caller sets the properties,
' including the ScanProfile object and the creation disposition, before the form loads. Load
' builds the DomainDataManager from them and empties the cached server and domain tables, and the
' first Activated event fills the controls from a stored profile in edit mode. Imported entries
' live in m_objImportedComputerList, which the import, verify, validation and save steps all read.
' OK validates the chosen criterion, shapes its data in PrepareProfileData, saves it through
' CreateProfileByType and reports the outcome back through the profile object's DialogResult.
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSManagerCommon
Imports NTFSManagerDomainScanner

Namespace ShareSelection
Friend Class ScanProfileForm

    ''' <summary>
    ''' Banner and note texts for the criteria frames; Load copies them into labels.
    ''' </summary>
    Private Const DSO_COMPUTER_LIST_SAMPLE_INPUT As String = "You can specify a computer list by using either the Import option or by selecting computers from the network. Or you may select specific versions of Windows."
    Private Const DSO_COMPUTER_LIST_SAMPLE_INPUT_NOTE As String = "Note: The file should contain computer names in the format 'Domain\Computer' with each entry in a separate line."
    Private Const DSO_IPADDR_LIST_SAMPLE_INPUT_NOTE As String = "Note: The file should contain valid IP addresses with each entry in a separate line."

    ''' <summary>
    ''' Indexes into the optProfileType option array. The same index selects the matching frame in
    ''' fraProfileCriteria, so each option and its frame must keep the same position.
    ''' </summary>
    Private Const PROFILE_CRITERIA_SELECTED_COMPUTERS As Short = 0
    Private Const PROFILE_CRITERIA_OS_FILTER As Short = 1
    Private Const PROFILE_CRITERIA_IMPORTED_COMPUTERS As Short = 2
    Private Const PROFILE_CRITERIA_IMPORTED_IPADDRESSES As Short = 3
    ''' <summary>
    ''' Indexes into the cmdBrowseFile, cmdImportEntries and cmdVerifyImportedList control arrays,
    ''' one for the computer-list tab and one for the IP-address tab.
    ''' </summary>
    Private Const IMPORT_TAB_COMPUTER As Short = 0
    Private Const IMPORT_TAB_IPADDRESS As Short = 1

''' <summary>
''' Name written with every log entry so that entries can be traced to this form.
''' </summary>
Private Const MODULE_NAME As String = "frmScanProfile"
''' <summary>
''' Character codes that txtProfileName_KeyPress accepts besides letters and digits. The four
''' hexadecimal constants below cover the bracket, underscore and hyphen characters listed in that
''' handler's comment.
''' </summary>
Private Const KEY_BACKSPACE As Short = 8
Private Const KEY_SPACE As Short = 32
Private Const KEY_OPEN_PAREN As Short = 40
Private Const KEY_CLOSE_PAREN As Short = 41
Private Const mc_lKey As Short = &H5B
Private Const mc_lNum As Short = &H5D
Private Const mc_lH As Short = &H2D
Private Const MC_LH1 As Short = &H5F

''' <summary>
''' Whether the dialog creates a new profile or edits one. The caller sets it through
''' creationDisposition, and Load, Activated and OK read it.
''' </summary>
Private m_CreationDisposition As ScanProfile.ScanProfileCreationDispositionEnum
''' <summary>
''' Profile object shared with the caller. It performs imports, existence checks and saving, and
''' carries IsDirty and DialogResult back when the form closes.
''' </summary>
Private m_ProfileObject As ScanProfile
Private m_sErrFileName As String
Private m_sAppPath As String
''' <summary>
''' Guards the Activated handler so that the profile is loaded on the first activation only, not
''' every time the form becomes active again.
''' </summary>
Private m_blnIsActivated As Boolean
''' <summary>
''' Name of the profile being edited. It is read in edit mode and passed to BrowseComputersForm.
''' </summary>
Private m_sProfileName As String
''' <summary>
''' Bit flags from the caller. Bit value 1 turns on the ping, domain and membership checks in
''' cmdAdd_Click.
''' </summary>
Private m_iFlags As Integer

''' <summary>
''' Cache helper created in Load. It owns the domain and server tables that cmdAdd_Click and
''' LoadAllDomains query and refill.
''' </summary>
Private m_objADSearch As DomainDataManager
''' <summary>
''' Entries read by the last import or loaded from a saved profile; the store is created on first
''' use. It is typed Object, so TotalItemsCount, ErrorItemsCount and RemoveAll are resolved at run
''' time. It is released after a successful save and when the form closes.
''' </summary>
Private m_objImportedComputerList As Object

    ''' <summary>
    ''' Refreshes the Import and Verify buttons of whichever import tab is active. Import needs a
    ''' non-blank file name; Verify needs at least one entry in the imported store. It does nothing
    ''' for the selected-computer and OS-filter criteria.
    ''' </summary>
    Private Sub cmdOKCheckStatus()
        If _optProfileType_2.Checked Then
            If NTFSManagerCommon.mGlob.ISEmpty(VB.Trim(txtComputerListFileName.Text)) = False Then
                _cmdImportEntries_0.Enabled = True
            Else
                _cmdImportEntries_0.Enabled = False
            End If

            ' A store that exists but holds zero items, for example after an import that read
            ' nothing, still leaves Verify disabled.
            If m_objImportedComputerList IsNot Nothing Then
                If m_objImportedComputerList.TotalItemsCount > 0 Then
                    _cmdVerifyImportedList_0.Enabled = True
                Else
                    _cmdVerifyImportedList_0.Enabled = False
                End If
            Else
                _cmdVerifyImportedList_0.Enabled = False
            End If
        ElseIf _optProfileType_3.Checked Then
            If NTFSManagerCommon.mGlob.ISEmpty(VB.Trim(txtIPAddressListFileName.Text)) = False Then
                _cmdImportEntries_1.Enabled = True
            Else
                _cmdImportEntries_1.Enabled = False
            End If

            If m_objImportedComputerList IsNot Nothing Then
                If m_objImportedComputerList.TotalItemsCount > 0 Then
                    _cmdVerifyImportedList_1.Enabled = True
                Else
                    _cmdVerifyImportedList_1.Enabled = False
                End If
            Else
                _cmdVerifyImportedList_1.Enabled = False
            End If
        End If
    End Sub

	''' <summary>
	''' Shared import handler for the indexed cmdImportEntries array. It takes the file and profile
	''' type from whichever import option is checked, not from the button index.
	''' </summary>
	Private Sub cmdImportEntries_Click(ByVal o As Object, ByVal e As EventArgs)
		Dim ProfileType As ScanProfile.ScanProfileTypeEnum
		Dim Index As Short = cmdImportEntries.GetIndex(CType(o, System.Windows.Forms.Button))
		On Error GoTo ERROR_HANDLER

		Dim sProfileName As String, sFileName As String = "", sMsgString As String

		sMsgString = ""

		sProfileName = VB.Trim(txtProfileName.Text)

		' If neither import option is checked, ProfileType keeps its default value and sFileName
		' stays empty, and both are passed to ImportData unchanged.
		If optProfileType(PROFILE_CRITERIA_IMPORTED_COMPUTERS).Checked = True Then
            ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList
            sFileName = VB.Trim(txtComputerListFileName.Text)
        ElseIf optProfileType(PROFILE_CRITERIA_IMPORTED_IPADDRESSES).Checked = True Then
            ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList
            sFileName = VB.Trim(txtIPAddressListFileName.Text)
        End If

        ' The store is created lazily and then reused, so repeated imports go into the same
        ' object.
        If m_objImportedComputerList Is Nothing Then
            m_objImportedComputerList = New HostInfoStore
        End If

        ' ImportData fills the store from the text file. True means the file was processed even if
        ' some entries were rejected; ErrorItemsCount reports those next.
        If m_ProfileObject.ImportData(sProfileName, ProfileType, m_objImportedComputerList, ScanProfileConstants.ImportDataSource.ImportDataFromTextFile, sFileName) = True Then

            Call cmdOKCheckStatus()

            ' When entries were rejected, the verify list opens straight away so the user can see
            ' which lines failed.
            If m_objImportedComputerList.ErrorItemsCount = 0 Then
                MsgBox("Imported successfully.", MsgBoxStyle.Information, "Scan Profile (Computers)")
            Else
                MsgBox("Few errrors were encountered during the import process.", MsgBoxStyle.Information, "Scan Profile (Computers)")

                Call _cmdVerifyImportedList_0_Click(cmdVerifyImportedList(Index), New System.EventArgs())

            End If
        Else
            If ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
                sMsgString = "Unable to import IP addresses. "
            ElseIf ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Then
                sMsgString = "Unable to import computer list. "
            End If
            sMsgString = sMsgString & "The file is either invalid or does not contain valid entries."

            MsgBox(sMsgString, MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
        End If

' The normal path and the error path both end here, so the button states always reflect the store
' after an attempt, including a failed one.
CLEAR_VARIABLES:
        Call cmdOKCheckStatus()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

' Errors are logged only when a log file name was given; no message box is shown on this path.
ERROR_HANDLER:
        If NTFSManagerCommon.mGlob.ISEmpty(m_sErrFileName) = False Then
            Call ScanUtilities.WriteToLogFile(m_sErrFileName, Err.Number, Err.Description, MODULE_NAME, "cmdImportEntries_Click", Nothing)
        End If
        Resume CLEAR_VARIABLES
    End Sub

    ''' <summary>
    ''' Reloads the entries of an edited imported profile from the stored profile data rather than
    ''' from the text file. It fills m_objImportedComputerList so that Verify and validation see the
    ''' saved list. The type is read from the option that LoadProfileDetails has already checked, so
    ''' this must run after that method.
    ''' </summary>
    Private Function LoadImportedList() As Boolean
        Dim bSuccess As Boolean
        Dim ProfileType As ScanProfile.ScanProfileTypeEnum
        Dim sProfileName As String = VB.Trim(txtProfileName.Text)

        If optProfileType(PROFILE_CRITERIA_IMPORTED_COMPUTERS).Checked = True Then
            ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList
        ElseIf optProfileType(PROFILE_CRITERIA_IMPORTED_IPADDRESSES).Checked = True Then
            ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList
        End If

        If m_objImportedComputerList Is Nothing Then
            m_objImportedComputerList = New HostInfoStore
        End If

        ' Source value 0 differs from the text-file source used by the import buttons. The target
        ' is the SavedProfiles.dat path for the MDB back end; otherwise it is a connection name
        ' built from the machine name, for example NTFSSecurityManager-PC01.
        bSuccess = m_ProfileObject.ImportData(sProfileName, ProfileType, m_objImportedComputerList, 0, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath("SavedProfiles.dat", True), "NTFSSecurityManager-" & My.Computer.Name))

        LoadImportedList = bSuccess
    End Function

    ''' <summary>
    ''' Caller-set flags kept in m_iFlags; cmdAdd_Click tests bit value 1.
    ''' </summary>
    Public Property Flags() As Integer
        Set(ByVal Value As Integer)
            m_iFlags = Value
        End Set
        Get
            Flags = m_iFlags
        End Get
    End Property

	''' <summary>
	''' Log file path. When it is empty, every handler skips logging. Load copies it into
	''' DomainDataManager, so it must be set before the form loads.
	''' </summary>
	Public Property ErrorLogFileName() As String
		Set(ByVal Value As String)
			m_sErrFileName = Value
		End Set
		Get
			ErrorLogFileName = m_sErrFileName
		End Get
	End Property

	''' <summary>
	''' Must be set before the form loads, because Load hands it to DomainDataManager. The save,
	''' cancel and import paths all call into it.
	''' </summary>
	Public WriteOnly Property ProfileObject As ScanProfile
		Set(ByVal Value As ScanProfile)
			m_ProfileObject = Value
		End Set
	End Property

	''' <summary>
	''' Chooses create or edit mode. Load uses it to lock or unlock the name field, and Activated
	''' uses it to decide whether to load a stored profile.
	''' </summary>
	Public Property creationDisposition() As ScanProfile.ScanProfileCreationDispositionEnum
		Set(ByVal Value As ScanProfile.ScanProfileCreationDispositionEnum)
			m_CreationDisposition = Value
		End Set
		Get
			creationDisposition = m_CreationDisposition
		End Get
	End Property

	''' <summary>
	''' Application path forwarded to DomainDataManager, BrowseComputersForm and EntryImportForm.
	''' </summary>
	Public Property AppPath() As String
		Set(ByVal Value As String)
			m_sAppPath = Value
		End Set
		Get
			AppPath = m_sAppPath
		End Get
	End Property

	''' <summary>
	''' Name of the profile to load in edit mode. In create mode the saved name comes from
	''' txtProfileName instead.
	''' </summary>
	Public Property ProfileName() As String
		Set(ByVal Value As String)
			m_sProfileName = Value
		End Set
		Get
			ProfileName = m_sProfileName
		End Get
	End Property

	''' <summary>
	''' Indexed browse handler. The button index chooses which text box receives the file picked in
	''' the shared open-file dialog.
	''' </summary>
	Private Sub cmdBrowseFile_Click(ByVal o As Object, ByVal e As EventArgs)
		Dim sFileName As String

		Dim Index As Short = cmdBrowseFile.GetIndex(CType(o, System.Windows.Forms.Button))

		dlgOpenOpen.Title = "Select File"
		dlgOpenOpen.Filter = "Text Documents (*.txt)| *.txt"
		dlgOpenOpen.CheckFileExists = True
		dlgOpenOpen.CheckPathExists = True
		' Clearing the name first means a cancelled dialog leaves an empty name, so the text box
		' keeps its previous value.
		dlgOpenOpen.FileName = vbNullString

		Call dlgOpenOpen.ShowDialog()
		sFileName = VB.Trim(dlgOpenOpen.FileName)

		If NTFSManagerCommon.mGlob.ISEmpty(sFileName) = False Then
			If Index = IMPORT_TAB_COMPUTER Then
				txtComputerListFileName.Text = sFileName
			ElseIf Index = IMPORT_TAB_IPADDRESS Then
				txtIPAddressListFileName.Text = sFileName
			End If
			Call cmdOKCheckStatus()
		End If
	End Sub

	''' <summary>
	''' The result is reported through the profile object, not the form's own DialogResult. IsDirty
	''' is reset to False before closing, as on the OK path.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal o As Object, ByVal e As EventArgs) Handles cmdCancel.Click
		m_ProfileObject.IsDirty = False
		m_ProfileObject.DialogResult = ScanProfile.ScanProfileDialogResultEnum.spDialogResultCancel

		Me.Close()
	End Sub

	''' <summary>
	''' Validates and saves the profile, and closes the form only when saving succeeded; any failure
	''' leaves the dialog open for correction. The steps run in this order: pending-add check, name
	''' check, paint lock, validation, data preparation, save, state report, then the shared
	''' cleanup.
	''' </summary>
	Private Sub cmdOK_Click(ByVal o As Object, ByVal e As EventArgs) Handles cmdOk.Click
		Dim bDataSaved As Boolean
		Dim nSelectedWindowsVersion As Integer
		On Error GoTo ERROR_HANDLER

		Dim iErrorNumber As Integer
		Dim ProfileType As ScanProfile.ScanProfileTypeEnum
		Dim sErrDescription As String
		Dim sMsgString As String
		Dim arrValues As Object, arrValues1 As Object

		Dim bIsValid As Boolean, bSuccess As Boolean
		Dim ProfileName As String

		arrValues = Nothing
		arrValues1 = Nothing
		sMsgString = ""
		bIsValid = True

		'Just because we are here, doesn't mean computer name was added
		If Me.ActiveControl Is Nothing = False Then
			' When focus is still in txtComputer and it holds text, OK adds that computer instead
			' of saving, and the user must press OK again to save.
			If VB.LCase(Me.ActiveControl.Name) = "txtcomputer" Then
				If Len(VB.Trim(txtComputer.Text)) <> 0 Then
					Call cmdAdd_Click(cmdAdd, New System.EventArgs())
					bIsValid = False
				End If
			End If
		End If

		If bIsValid = False Then
			Exit Sub
		End If

		' IsDirty is cleared before validation, so an early return also leaves it False.
		m_ProfileObject.IsDirty = False
		ProfileName = VB.Trim(txtProfileName.Text)

		' Maps the checked option to a profile type. The OS filter splits into two types depending
		' on the domain check box. With no option checked the type is spTypeUnknown, which
		' IsProfileDetailsValid rejects.
		If optProfileType(PROFILE_CRITERIA_IMPORTED_COMPUTERS).Checked = True Then
			ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList
		ElseIf optProfileType(PROFILE_CRITERIA_SELECTED_COMPUTERS).Checked = True Then
			ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList
		ElseIf optProfileType(PROFILE_CRITERIA_OS_FILTER).Checked = True Then
			If chkSelectDomains.CheckState = System.Windows.Forms.CheckState.Checked Then
				ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains
			Else
				ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains
			End If
		ElseIf optProfileType(PROFILE_CRITERIA_IMPORTED_IPADDRESSES).Checked = True Then
			ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList
		Else
			ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeUnknown
		End If

		If NTFSManagerCommon.mGlob.ISEmpty(ProfileName) = True Then
			MsgBox("Profile name cannot be empty.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
			txtProfileName.Focus()
			Exit Sub
		Else
			' The duplicate-name check runs only when creating. In edit mode the name field is
			' read-only, and the existing profile is updated through CreateProfileByType.
			If m_CreationDisposition = ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew Then
				If m_ProfileObject.ScanProfileExists(ProfileName) = True Then
					MsgBox("A Profile called " & NTFSManagerCommon.mGlob.Quotes(ProfileName) & " already exists.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
					Exit Sub
				End If
			End If
		End If

		' Painting is locked from here on. Every later path, including the error path, reaches the
		' LockWindowUpdate(0) call in cleanup; the early exits above all happen before the lock.
		NTFSManagerCommon.mGlob.LockWindowUpdate(Me.Handle.ToInt32())

		bSuccess = False
		If IsProfileDetailsValid(ProfileName, ProfileType) = True Then
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

			'Prepare the data to be saved
			If PrepareProfileData((ProfileType), arrValues, arrValues1) = True Then

				' CreateProfileByType receives the values shaped by PrepareProfileData. The
				' imported store is passed for every profile type.
				bDataSaved = m_ProfileObject.CreateProfileByType(ProfileName, ProfileType, m_CreationDisposition, arrValues, arrValues1, m_objImportedComputerList)
				If bDataSaved = True Then
					If m_CreationDisposition = ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew Then
						sMsgString = "Profile created successfully."
					ElseIf m_CreationDisposition = ScanProfile.ScanProfileCreationDispositionEnum.spDispositionEditExisting Then
						sMsgString = NTFSManagerCommon.mGlob.Quotes(ProfileName) & " has been updated."
					End If

					' For the OS filter types, arrValues holds the Windows-version mask, for
					' example 320 when Windows Vista (64) and Windows 7 (256) are checked. For
					' other types, 0 goes to SetProfileState.
					If ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then
						nSelectedWindowsVersion = arrValues
					End If

					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

					MsgBox(sMsgString, MsgBoxStyle.Information, "Scan Profile (Computers)")

					m_ProfileObject.DialogResult = ScanProfile.ScanProfileDialogResultEnum.spDialogResultApply

					Call m_ProfileObject.SetProfileState(ProfileName, ProfileType, True, nSelectedWindowsVersion)

					bSuccess = True
				End If
			End If
		End If

' Cleanup shared with the error path. On Error Resume Next keeps a failure here from jumping back
' into the handler.
CLEAR_VARIABLES:
		On Error Resume Next
		If ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList Then
			If IsNothing(arrValues) = False Then
				arrValues = Nothing
			End If
		End If

		If ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
			If IsNothing(arrValues1) = False Then
				arrValues1 = Nothing
			End If
		End If

        ' After a successful save, the store is emptied and released. After a failed save it is
        ' kept, so the user can retry without importing again.
        If bDataSaved = True Then
            If m_objImportedComputerList Is Nothing = False Then
                Call m_objImportedComputerList.RemoveAll()
                m_objImportedComputerList = Nothing
            End If
        End If

		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

		NTFSManagerCommon.mGlob.LockWindowUpdate(0)

		' Only a completed save closes the form. Validation failures and errors leave it open.
		If bSuccess = True Then
			Me.Close()
		End If
		Exit Sub

' The error number and text are copied into locals so that the log entry and the message box use
' the same values even if a later call resets Err.
ERROR_HANDLER:
		iErrorNumber = Err.Number
		sErrDescription = Err.Description

		If NTFSManagerCommon.mGlob.ISEmpty(m_sErrFileName) = False Then
			Call ScanUtilities.WriteToLogFile(m_sErrFileName, iErrorNumber, sErrDescription, MODULE_NAME, "cmdOK_Click", Nothing)
		End If

		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		MsgBox("The following error occurred saving the profile:" & vbCrLf & sErrDescription, MsgBoxStyle.Exclamation, "Scan Profile (Computers)")

		Resume CLEAR_VARIABLES
	End Sub

	''' <summary>
	''' Fills lstDomainList when domains are enumerated through the browser service. GetDomainList
	''' first refreshes the cached domain table. The table is then read through the back end in use:
	''' the MDB file through DomainDataManager, or the SQL connection through the mGlob helpers.
	''' </summary>
	Private Function LoadAllDomains() As Boolean
		On Error GoTo ERROR_HANDLER

		Dim rsDomains As Object, dbLocal As Object

		Dim bSuccess As Boolean, bConnected As Boolean, bRecordFound As Boolean

		dbLocal = Nothing
		rsDomains = Nothing

		bConnected = False
		bRecordFound = False
		bSuccess = False

		Call lstDomainList.Items.Clear()

        ' Same choice as elsewhere: MDB uses the Hosts.lst file path, and other back ends use a
        ' connection name built from the machine name.
        If m_objADSearch.GetDomainList(IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) = True Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bConnected = m_objADSearch.OpenConnection(dbLocal, NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True))
            Else
                bConnected = NTFSManagerCommon.mGlob.OpenDBConnectionEx(dbLocal, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If bConnected = True Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    ' The non-MDB table name carries the SCPRCOMP prefix, matching the prefix Load
                    ' uses when it clears the table.
                    bRecordFound = m_objADSearch.OpenRecordSet(rsDomains, "SELECT [Domain Name] FROM [tblDomains]", dbLocal, ScanProfileConstants.CursorType.adOpenForwardOnly, ScanProfileConstants.LockType.adLockReadOnly, ScanProfileConstants.CursorLocation.adUseServer)
                Else
                    bRecordFound = NTFSManagerCommon.mGlob.OpenRecordsetEx(dbLocal, rsDomains, "SELECT [Domain Name] FROM [SCPRCOMPtblDomains]")
                End If

                If bRecordFound = True Then
                    ' The forward-only, read-only recordset is read once, in order, and each
                    ' domain name is added to the list.
                    Do While Not rsDomains.EOF
                        Call lstDomainList.Items.Add(rsDomains("Domain Name").Value)
                        Call rsDomains.MoveNext()
                    Loop
                End If
            End If

        End If

' The recordset is closed before its connection, each with the helper of the back end that opened
' it. Either step is skipped if that object was never opened.
CLEAR_VARIABLES:
        If rsDomains Is Nothing = False Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                Call m_objADSearch.CloseRecordset(rsDomains, True)
            Else
                Call NTFSManagerCommon.mGlob.CloseRecordsetEx(rsDomains)
            End If
        End If

		If dbLocal Is Nothing = False Then
			If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
				Call m_objADSearch.CloseConnection(dbLocal)
			Else
				Call NTFSManagerCommon.mGlob.CloseDBConnectionEx(dbLocal)
			End If
		End If

		' Selecting the first domain gives the list a current item; an empty list produces a
		' warning instead.
		If lstDomainList.Items.Count > 0 Then
			lstDomainList.SelectedIndex = 0
		Else
			MsgBox("No domains were found.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
		End If
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

		LoadAllDomains = bSuccess
		Exit Function

ERROR_HANDLER:
        If NTFSManagerCommon.mGlob.ISEmpty(m_sErrFileName) = False Then
            Call ScanUtilities.WriteToLogFile(m_sErrFileName, Err.Number, Err.Description, MODULE_NAME, "LoadAllDomains", Nothing)
        End If
		Resume CLEAR_VARIABLES
	End Function

	''' <summary>
	''' Fills the form once, on first activation, after Load has run and the form is visible, with
	''' painting locked while it works. Edit mode loads the stored settings and then, for the two
	''' imported types, the stored list. Create mode checks the selected-computers option, which
	''' shows its frame through optProfileType_CheckedChanged.
	''' </summary>
	Private Sub frmScanProfile_Activated(ByVal o As Object, ByVal e As EventArgs) Handles MyBase.Activated
		Dim sProfileType As ScanProfile.ScanProfileTypeEnum

		Dim varAdditionalInfo As Object, varDomainList As Object
		varAdditionalInfo = Nothing
		varDomainList = Nothing

        ' Activated fires each time the form becomes active again, for example after a child
        ' dialog closes; the flag limits loading to the first time.
        If m_blnIsActivated = False Then
            m_blnIsActivated = True
            ' Refresh paints the form before the paint lock and the loading that follows.
            Me.Refresh()

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Call NTFSManagerCommon.mGlob.LockWindowUpdate(Me.Handle.ToInt32())
            If m_CreationDisposition = ScanProfile.ScanProfileCreationDispositionEnum.spDispositionEditExisting Then
                ' GetProfileSettings returns the type and two variant values. varAdditionalInfo
                ' holds the file name, the computer array or the OS mask, depending on the type,
                ' and varDomainList holds the domain array.
                If m_ProfileObject.GetProfileSettings(m_sProfileName, sProfileType, varAdditionalInfo, varDomainList) = True Then
                    If LoadProfileDetails(m_sProfileName, sProfileType, varAdditionalInfo, varDomainList) = True Then
                        If sProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Or sProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
                            If LoadImportedList() = True Then
                                Call cmdOKCheckStatus()
                            Else
                                MsgBox("Unable to load imported list.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
                            End If
                        End If
                    Else
                        MsgBox("Unable to load Profile Details.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
                    End If
                Else
                    MsgBox("Unable to load Profile Details.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
                End If
            Else
                optProfileType(PROFILE_CRITERIA_SELECTED_COMPUTERS).Checked = True
            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Call NTFSManagerCommon.mGlob.LockWindowUpdate(0)
        End If

        ' These references are dropped only for the types that store arrays in them.
        If sProfileType = ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList Then
            If IsNothing(varAdditionalInfo) = False Then
                varAdditionalInfo = Nothing
            End If
        End If

        If sProfileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
            If IsNothing(varDomainList) = False Then
                varDomainList = Nothing
            End If
        End If

	End Sub

	''' <summary>
	''' Resets the controls, creates the DomainDataManager from the properties the caller set, and
	''' applies edit or create mode. It then fills the Windows-version list and empties the cached
	''' server and domain tables. All frames start hidden; the first Activated event checks an
	''' option and so shows one.
	''' </summary>
	Private Sub frmScanProfile_Load(ByVal o As Object, ByVal e As EventArgs) Handles MyBase.Load
		Dim Index As Short
        Dim strDBPrefix As String = String.Empty

        'Set the label text and properties
        lblBanner.Text = DSO_COMPUTER_LIST_SAMPLE_INPUT
		lblComputerNote.Text = DSO_COMPUTER_LIST_SAMPLE_INPUT_NOTE
		lblIPAddrNote.Text = DSO_IPADDR_LIST_SAMPLE_INPUT_NOTE

		lblIPAddrListSample.Font = VB6.FontChangeUnderline(lblIPAddrListSample.Font, True)
		lblIPAddrListSample.ForeColor = System.Drawing.Color.Blue

		lblComputerListSample.Font = VB6.FontChangeUnderline(lblComputerListSample.Font, True)
		lblComputerListSample.ForeColor = System.Drawing.Color.Blue

		' Import and Verify stay disabled until cmdOKCheckStatus finds a file name or imported
		' entries.
		For Index = 0 To cmdImportEntries.Count() - 1
			cmdImportEntries(Index).Enabled = False
		Next

		For Index = 0 To cmdVerifyImportedList.Count() - 1
			cmdVerifyImportedList(Index).Enabled = False
		Next

		Me.Text = "Scan Profile (Computers)"

		m_blnIsActivated = False

		txtComputerListFileName.ReadOnly = True

		txtComputer.Text = vbNullString

        Call lstDomainList.Items.Clear()
		Call lstComputers.Items.Clear()

        'Hide all the frame
		For Index = 0 To fraProfileCriteria.Count() - 1
			fraProfileCriteria(Index).Visible = False
        Next

		' This reads AppPath, ErrorLogFileName and the profile object, so all three must be set
		' before the form is shown.
		m_objADSearch = New DomainDataManager
		m_objADSearch.AppPath = AppPath
		m_objADSearch.ErrorLogFileName = ErrorLogFileName
		m_objADSearch.ProfileObject = m_ProfileObject

        If m_CreationDisposition = ScanProfile.ScanProfileCreationDispositionEnum.spDispositionEditExisting Then
            'Profile Name will be locked in Edit mode
            Me.Text = "Scan Profile - " & m_sProfileName
            txtProfileName.ReadOnly = True
        ElseIf m_CreationDisposition = ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew Then
            txtProfileName.ReadOnly = False
        End If

        'Load all the valid OS versions
        Call LoadWindowsVersion()

        'Default selection of Domain list
        Call chkSelectDomains_CheckStateChanged(chkSelectDomains, New System.EventArgs())

		cmdAdd.Enabled = False

		If lstComputers.Items.Count = 0 Then
			cmdRemove.Enabled = False
		Else
			cmdRemove.Enabled = True
		End If

        ' Only the SQL back end uses the SCPRCOMP prefix on table names; the MDB tables have none.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
            strDBPrefix = "SCPRCOMP"
        End If

        ' Emptying both cache tables at start makes the lookups in cmdAdd_Click fetch fresh data,
        ' because they refill a table only when its count is zero.
        Call m_objADSearch.DeleteRecords("[" & strDBPrefix & "tblServers]", (IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityManager-" & My.Computer.Name)), "")
        Call m_objADSearch.DeleteRecords("[" & strDBPrefix & "tblDomains]", (IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True), "NTFSSecurityManager-" & My.Computer.Name)), "")
    End Sub

	''' <summary>
	''' Releases the cache helper and the imported store when the form closes.
	''' </summary>
	Private Sub frmScanProfile_FormClosed(ByVal o As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
		m_objADSearch = Nothing
		m_objImportedComputerList = Nothing
	End Sub

	''' <summary>
	''' Opens a modal sample of the computer-list file format near the import frame. The position is
	''' worked out in twips and converted back to pixels; at 96 DPI, which is 15 twips per pixel,
	''' the 30-twip offset equals the 2-pixel offset used by the IP-address handler.
	''' </summary>
	Private Sub lblComputerListSample_Click(ByVal o As Object, ByVal e As EventArgs) Handles lblComputerListSample.Click
		Dim m_frmSampleView As SampleForm

		m_frmSampleView = New SampleForm
        m_frmSampleView.SetInfo(ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList)
		m_frmSampleView.Top = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Top) + (VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(fraProfileCriteria(PROFILE_CRITERIA_IMPORTED_COMPUTERS).Height)) + (VB6.PixelsToTwipsY(lblIPAddrListSample.Top) - VB6.PixelsToTwipsY(lblIPAddrListSample.Height))))
		m_frmSampleView.Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Left) + VB6.PixelsToTwipsX(fraProfileCriteria(PROFILE_CRITERIA_IMPORTED_COMPUTERS).Left) + VB6.PixelsToTwipsX(lblIPAddrListSample.Left) + 30))

		m_frmSampleView.ShowDialog()

		m_frmSampleView = Nothing
	End Sub

	''' <summary>
	''' Opens the same sample view for the IP-address format, positioned in pixels from the frame
	''' and the sample label.
	''' </summary>
	Private Sub lblIPAddrListSample_Click(ByVal o As Object, ByVal e As EventArgs) Handles lblIPAddrListSample.Click
		Dim m_frmSampleView As SampleForm

		m_frmSampleView = New SampleForm

        m_frmSampleView.SetInfo(ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList)

		m_frmSampleView.Top = Me.Top + Me.ClientRectangle.Height - Me.fraProfileCriteria(PROFILE_CRITERIA_IMPORTED_IPADDRESSES).Height + Me.lblIPAddrListSample.Top - lblIPAddrListSample.Height
		m_frmSampleView.Left = Me.Left + Me.fraProfileCriteria(PROFILE_CRITERIA_IMPORTED_IPADDRESSES).Left + Me.lblIPAddrListSample.Left + 2

		m_frmSampleView.ShowDialog()

		m_frmSampleView = Nothing
	End Sub

	''' <summary>
	''' RadioButton raises CheckedChanged both for the option being cleared and for the one being
	''' checked, so only the newly checked option acts. It hides every frame, then shows the frame
	''' whose index equals the option index.
	''' </summary>
	Private Sub optProfileType_CheckedChanged(ByVal o As Object, ByVal e As EventArgs) Handles optProfileType.CheckedChanged
		If o.Checked Then

			Dim Index As Short
			Dim sCriteria As Short = optProfileType.GetIndex(CType(o, System.Windows.Forms.RadioButton))


			For Index = 0 To fraProfileCriteria.Count() - 1
				fraProfileCriteria(Index).Visible = False
			Next

            ' Domains are loaded the first time the OS filter frame is shown while the list is
            ' empty. The enumeration mode decides between the browser-service cache and Active
            ' Directory.
            If sCriteria = PROFILE_CRITERIA_OS_FILTER Then
                If lstDomainList.Items.Count = 0 Then
                    If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.BrowserService Then
                        Call LoadAllDomains()
                    Else
                        Call LoadAllDomainsForAD()
                    End If
                End If
            End If

            'Display the appropriate frame
            fraProfileCriteria(sCriteria).Visible = True
            ' BringToFront puts the shown frame on top of the z-order.
            Call fraProfileCriteria(sCriteria).BringToFront()
        End If
	End Sub

	''' <summary>
	''' Turns the chosen criterion's controls into the two values that CreateProfileByType receives.
	''' Both imported types pass their file name, and selected computers pass a string array of
	''' lstComputers. The OS filter passes a Short bit mask in arrValues and, when domains are used,
	''' a string array of checked domains in arrValues1. It returns False for an empty computer
	''' list, an unmatched type or an error.
	''' </summary>
	Private Function PrepareProfileData(ByVal ProfileType As ScanProfile.ScanProfileTypeEnum, ByRef arrValues As Object, ByRef arrValues1 As Object) As Boolean
		On Error GoTo ERROR_HANDLER

		Dim bIsDataPrepared As Boolean
		Dim Index As Short
		Dim iListCount As Integer
		Dim Index2 As Integer
		Dim iDomainIndex As Integer

		bIsDataPrepared = False
		' Both ByRef outputs are cleared first, so a value left from an earlier call is never
		' passed on.
		If IsNothing(arrValues) = False Then
			arrValues = Nothing
		End If

		If IsNothing(arrValues1) = False Then
			arrValues1 = Nothing
		End If

		If ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Then
			arrValues = VB.Trim(txtComputerListFileName.Text)
			bIsDataPrepared = True
		ElseIf ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList Then
			If lstComputers.Items.Count > 0 Then
				iListCount = lstComputers.Items.Count - 1
				' Sizing the array to Count - 1 gives one slot per item; for example, three items
				' give bounds 0 to 2.
				ReDim arrValues(iListCount)

				For Index2 = 0 To iListCount
					arrValues(Index2) = lstComputers.Items(Index2).ToString()
				Next

				bIsDataPrepared = True
			End If
		ElseIf ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then
			iListCount = lstOSVersions.Items.Count - 1

			Index = 0
			' The bits from FilterOSVersion are distinct powers of two, so adding them gives the
			' same result as OR-ing them. For example, Windows Server 2008 (128) plus Windows XP
			' Professional (16) gives 144. All twelve together give 4095, which fits in the Short.
			For Index2 = 0 To iListCount
				If lstOSVersions.GetItemChecked(Index2) = True Then
					Index = Index + FilterOSVersion(Index2)
				End If
			Next
            arrValues = Index

            If ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
                If chkSelectDomains.CheckState = System.Windows.Forms.CheckState.Checked Then
                    ' IsProfileDetailsValid has already required at least one checked domain, so
                    ' the upper bound is 0 or more. iDomainIndex packs the checked names to the
                    ' front in list order.
                    ReDim arrValues1(lstDomainList.CheckedIndices.Count - 1)

                    iDomainIndex = 0
                    For Index2 = 0 To lstDomainList.Items.Count - 1
                        If lstDomainList.GetItemChecked(Index2) = True Then
                            arrValues1(iDomainIndex) = lstDomainList.Items(Index2).ToString()
                            iDomainIndex = iDomainIndex + 1
                        End If
                    Next
                End If
            End If

            bIsDataPrepared = True
        ElseIf ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
            arrValues = VB.Trim(txtIPAddressListFileName.Text)
            bIsDataPrepared = True
        End If

CLEAR_VARIABLES:
        PrepareProfileData = bIsDataPrepared
        Exit Function

' Failures are logged and reported as not prepared, which makes cmdOK_Click skip the save.
ERROR_HANDLER:
        bIsDataPrepared = False

        If NTFSManagerCommon.mGlob.ISEmpty(m_sErrFileName) = False Then
            Call ScanUtilities.WriteToLogFile(m_sErrFileName, Err.Number, Err.Description, MODULE_NAME, "PrepareProfileData", Nothing)
        End If

        Resume CLEAR_VARIABLES
    End Function

    ''' <summary>
    ''' Maps a position in lstOSVersions to its bit in the saved Windows-version mask, so the case
    ''' order must match the order in which LoadWindowsVersion adds items. Positions 0 to 7 run from
    ''' 128 down to 1, and later positions continue upward from 256. An index outside 0 to 11 yields
    ''' 0.
    ''' </summary>
    Private Function FilterOSVersion(ByVal nIndex As Integer) As Short
        Dim sOS As Short

        Select Case nIndex
            Case 0 'Windows Server 2008
                sOS = 128

            Case 1 'Windows Vista
                sOS = 64

            Case 2 'Windows 2003 Server
                sOS = 32

            Case 3 'Windows XP Professional
                sOS = 16

            Case 4 'Windows 2000 Professional
                sOS = 8

            Case 5 'Windows 2000 Server
                sOS = 4

            Case 6 'Windows NT Workstation
                sOS = 2

            Case 7 'Windows NT Server
                sOS = 1

            Case 8 'Windows 7
                sOS = 256

            Case 9 'Windows Server 2008 R2
                sOS = 512

            Case 10 'Windows 8
                sOS = 1024

            Case 11 'Windows Server 2012
                sOS = 2048

        End Select

        FilterOSVersion = sOS
    End Function

    ''' <summary>
    ''' Fills lstOSVersions in the fixed order that FilterOSVersion relies on. Inserting an item
    ''' anywhere but the end would shift the bit of every later item and change the meaning of saved
    ''' masks.
    ''' </summary>
    Private Sub LoadWindowsVersion()
        Try
            Call lstOSVersions.Items.Clear()

            Call lstOSVersions.Items.Add("Windows Server 2008")
            Call lstOSVersions.Items.Add("Windows Vista")
            Call lstOSVersions.Items.Add("Windows 2003 Server")
            Call lstOSVersions.Items.Add("Windows XP Professional")
            Call lstOSVersions.Items.Add("Windows 2000 Professional")
            Call lstOSVersions.Items.Add("Windows 2000 Server")
            Call lstOSVersions.Items.Add("Windows NT Workstation")
            Call lstOSVersions.Items.Add("Windows NT Server")
            Call lstOSVersions.Items.Add("Windows 7")
            Call lstOSVersions.Items.Add("Windows Server 2008 R2")
            Call lstOSVersions.Items.Add("Windows 8")
            Call lstOSVersions.Items.Add("Windows Server 2012")

        Catch ex As Exception
            ' Errors here go through mGlob.WriteToLog, not through the form's own error file.
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadWindowsVersion")
        End Try
    End Sub

    ''' <summary>
    ''' Checks that the chosen criterion has what saving needs. On a problem it shows a message and
    ''' moves focus to the control to fix; it returns True only when the checks for that type pass.
    ''' </summary>
    Private Function IsProfileDetailsValid(ByVal ProfileName As String, ByVal CriteriaType As ScanProfile.ScanProfileTypeEnum) As Boolean
		Dim bValid As Boolean, bSuccess As Boolean
		Dim I As Short
		Dim lstIndex As Short
		Dim errCount, importedLstCount As Integer
		bValid = False
		bSuccess = False

		If CriteriaType = ScanProfile.ScanProfileTypeEnum.spTypeUnknown Then
			MsgBox("Select a profile type.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
			optProfileType(PROFILE_CRITERIA_SELECTED_COMPUTERS).Focus()
		ElseIf CriteriaType = ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Then
			If ISEmpty(VB.Trim(Me.txtComputerListFileName.Text)) = True Then
				MsgBox("Specify file name to import computer list.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
				cmdBrowseFile(IMPORT_TAB_COMPUTER).Focus()
			ElseIf m_objImportedComputerList Is Nothing Then
				MsgBox("Click 'Import' to import computer list from the selected file.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
				If cmdImportEntries(IMPORT_TAB_COMPUTER).Enabled = True Then
					cmdImportEntries(IMPORT_TAB_COMPUTER).Focus()
				End If
			End If

			' An imported list passes when it has at least one entry not marked as an error. For
			' example, 10 items with 3 errors leave 7 and pass, while 4 items with 4 errors leave
			' 0 and fail.
			If m_objImportedComputerList IsNot Nothing Then
				importedLstCount = m_objImportedComputerList.TotalItemsCount
				errCount = m_objImportedComputerList.ErrorItemsCount

				If importedLstCount > 0 And importedLstCount - errCount > 0 Then
					bSuccess = True
				Else
					MsgBox("No valid computer name entries found. The profile cannot be saved.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
				End If
			End If
		ElseIf CriteriaType = ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList Then
			If lstComputers.Items.Count = 0 Then
				MsgBox("Select a computer.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
				txtComputer.Focus()
			Else
				bSuccess = True
			End If
        ElseIf CriteriaType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or CriteriaType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then
            ' At least one Windows version must be checked; bValid records whether any was found.
            lstIndex = lstOSVersions.Items.Count - 1

            For I = 0 To lstIndex
                If lstOSVersions.GetItemChecked(I) = True Then
                    bValid = True
                    bSuccess = True
                End If
            Next

            If bValid = False Then
                MsgBox("Select a Windows version.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
                lstOSVersions.Focus()
            End If

            ' When domains are used, the result is reset, and at least one checked domain is
            ' required as well.
            If CriteriaType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
                If bValid = True Then
                    bValid = False
                    bSuccess = False
                    'Check if atleast one domain is checked
                    For I = 0 To lstDomainList.Items.Count - 1
                        If lstDomainList.GetItemChecked(I) = True Then
                            bValid = True
                            bSuccess = True
                        End If
                    Next

                    If bValid = False Then
                        MsgBox("Select a domain.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
                        lstDomainList.Focus()
                    End If
                End If
            End If

        ElseIf CriteriaType = ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
            If ISEmpty(VB.Trim(Me.txtIPAddressListFileName.Text)) = True Then
                MsgBox("Specify file name to import IP addresses.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
                cmdBrowseFile(IMPORT_TAB_IPADDRESS).Focus()
            ElseIf m_objImportedComputerList Is Nothing Then
                MsgBox("Click 'Import' to import list of IP addresses from the selected file.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
                If cmdImportEntries(IMPORT_TAB_IPADDRESS).Enabled = True Then
                    cmdImportEntries(IMPORT_TAB_IPADDRESS).Focus()
                End If
            End If

            If m_objImportedComputerList IsNot Nothing Then
                importedLstCount = m_objImportedComputerList.TotalItemsCount
                errCount = m_objImportedComputerList.ErrorItemsCount

                If importedLstCount > 0 And importedLstCount - errCount > 0 Then
                    bSuccess = True
                Else
                    MsgBox("No valid IP address entries found. The profile cannot be saved.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
                End If
            End If
        End If

		IsProfileDetailsValid = bSuccess
	End Function

	''' <summary>
	''' Treats a file as usable when it opens for input and is not already at end of file. An empty
	''' file returns False, and an open failure is logged and returns False.
	''' </summary>
	Private Function IsValidFile(ByVal filename As String) As Boolean
		Dim iUnit As Short
		On Error GoTo ERROR_HANDLER

		Dim bIsValid As Boolean
		bIsValid = False

		If IsNothing(VB.Trim(filename)) = False Then
			iUnit = FreeFile()

			FileOpen(iUnit, filename, OpenMode.Input)
			If EOF(iUnit) = False Then
				bIsValid = True
			End If
		End If

CLEAR_VARIABLES:
        IsValidFile = bIsValid
        ' FreeFile hands out nonzero file numbers, so a nonzero unit means a number was taken, and
        ' it is closed before returning.
        If iUnit <> 0 Then
            FileClose(iUnit)
        End If

		Exit Function
ERROR_HANDLER:
		If NTFSManagerCommon.mGlob.ISEmpty(m_sErrFileName) = False Then
			Call ScanUtilities.WriteToLogFile(m_sErrFileName, Err.Number, Err.Description, MODULE_NAME, "IsValidFile", Nothing)
		End If
		bIsValid = False
		Resume CLEAR_VARIABLES
	End Function

	''' <summary>
	''' Adds a Domain\Computer name typed in txtComputer to lstComputers. The name is uppercased and
	''' checked for format and duplicates. When Flags bit 1 is set, the host is also pinged, the
	''' domain is looked up in the cached domain table, and membership is confirmed through
	''' DomainDataManager, with the cache tables filled on demand.
	''' </summary>
	Private Sub cmdAdd_Click(ByVal o As Object, ByVal e As EventArgs) Handles cmdAdd.Click
		Dim Index, iHostExists As Integer
		On Error GoTo ERROR_HANDLER

		Dim bSuccess, bComputerFound As Boolean

		Dim lngDomainCount As Integer
		Dim sFormattedComputerName, StrSQL, sDomainName, sHostList, sHostComputer As String
        Dim sErrDescription As String = ""
        Dim sComputerListTable As String
        Dim RS As Object = Nothing

		sHostList = String.Empty
		sComputerListTable = String.Empty

		' Selecting the whole text lets the user type over it directly after a rejected entry.
		txtComputer.SelectionStart = 0
		txtComputer.SelectionLength = Len(txtComputer.Text)

		sFormattedComputerName = VB.UCase(VB.Trim(txtComputer.Text))

        ' Quote characters are rejected because the domain part is later built into a SQL filter
        ' through NTFSManagerCommon.mGlob.Quotes.
        If ScanUtilities.IsValidHostName(sFormattedComputerName) = False OrElse InStr(sFormattedComputerName, """") > 0 OrElse InStr(sFormattedComputerName, "'") > 0 Then
            sErrDescription = "Enter a valid computer name in Domain\Computer format."
            MsgBox(sErrDescription, MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
            If txtComputer.Enabled = True Then
                txtComputer.Focus()
            End If
            Exit Sub
        End If

		' FindItem compares case-insensitively and the input is uppercased, so CORP\PC01 and
		' corp\pc01 count as the same entry.
		If FindItem(lstComputers, sFormattedComputerName, Index) = True Then
            sErrDescription = NTFSManagerCommon.mGlob.Quotes(sFormattedComputerName) & " already added to the computer list"
            MsgBox(sErrDescription, MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
            If txtComputer.Enabled = True Then
                txtComputer.Focus()
            End If
            Exit Sub
        End If

		' Splits at the first backslash: CORP\PC01 gives domain CORP and host PC01.
		sDomainName = Mid(sFormattedComputerName, 1, InStr(sFormattedComputerName, "\", CompareMethod.Binary) - 1)
		sHostComputer = Mid(sFormattedComputerName, InStr(sFormattedComputerName, "\", CompareMethod.Binary) + 1)

		If (m_iFlags And 1) = 1 Then
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

			' Ping Status = 0 -> Success
			bSuccess = IsHostAvailable(sHostComputer, iHostExists, RS)

			' If the ping query itself failed, RS holds the error number and text, which are
			' logged, and processing continues to the domain checks. A nonzero ping status instead
			' rejects the name and returns.
			If bSuccess = False Then
                If IsNothing(RS) = False Then
                    If NTFSManagerCommon.mGlob.ISEmpty(m_sErrFileName) = False Then
                        Call ScanUtilities.WriteToLogFile(m_sErrFileName, RS(0), RS(1), MODULE_NAME, "cmdAdd_Click", "Ping: " & sHostComputer)
                    End If
                End If
            ElseIf iHostExists > 0 Then
                'Ping Status = 0 -> Success, Failure -> Any other value
                sErrDescription = "The specified host was not found."
                If NTFSManagerCommon.mGlob.ISEmpty(m_sErrFileName) = False Then
                    ScanUtilities.WriteToLogFile(m_sErrFileName, -1, sErrDescription, MODULE_NAME, "cmdAdd_Click", Nothing)
                End If
                MsgBox(sErrDescription, MsgBoxStyle.Exclamation, "Scan Profile (Computers)")

                If txtComputer.Enabled = True Then
                    txtComputer.Focus()
                End If
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Exit Sub
            End If

            ' Filter on the domain part, used for both the domain table and the server table.
            StrSQL = "[Domain Name]=" & NTFSManagerCommon.mGlob.Quotes(sDomainName)

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                sHostList = "[tbldomains]"
                sComputerListTable = "[tblServers]"
            Else
                sHostList = "[SCPRCOMPtblDomains]"
                sComputerListTable = "[SCPRCOMPtblServers]"
            End If

            ' Get Domain count
            lngDomainCount = m_objADSearch.GetRecordCount(sHostList, NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True), "")

            'Look for domains
            If lngDomainCount = 0 Then
                ' An empty domain table is filled once, from the browser service or from Active
                ' Directory, before the domain is looked up.
                If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.BrowserService Then
                    bComputerFound = m_objADSearch.GetDomainList(NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True))
                Else
                    bComputerFound = m_objADSearch.GetDomainListAD(NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True))
                End If
            End If

            ' Counts the domain rows that match the typed domain; zero means the domain is
            ' unknown, and the name is rejected.
            lngDomainCount = m_objADSearch.GetRecordCount(sHostList, NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True), StrSQL)

            If lngDomainCount = 0 Then
                sErrDescription = "The domain " & NTFSManagerCommon.mGlob.Quotes(sDomainName) & " was not found."
                MsgBox(sErrDescription, MsgBoxStyle.Exclamation, "Scan Profile (Computers)")

                If txtComputer.Enabled = True Then
                    txtComputer.Focus()
                End If
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Exit Sub
            End If

            ' If no servers are cached for this domain, the domain's computer list is fetched
            ' first so that IsDomainMember has data to check.
            lngDomainCount = m_objADSearch.GetRecordCount(sComputerListTable, NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True), StrSQL)

            If lngDomainCount = 0 Then
                If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.BrowserService Then
                    bComputerFound = m_objADSearch.GetComputerList(NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True), sDomainName)
                Else
                    bComputerFound = m_objADSearch.GetComputerListAD(sDomainName)
                End If

            End If
            ' Membership alone decides the outcome; the values the fetch calls put in
            ' bComputerFound are overwritten here.
            bComputerFound = m_objADSearch.IsDomainMember(NTFSManagerCommon.mGlob.CurrentPath("Hosts.lst", True), sDomainName, sHostComputer)
        Else
            ' Without the flag, any well-formed name that is not a duplicate is accepted with no
            ' network checks.
            bComputerFound = True
        End If

        If bComputerFound = True Then
            Call lstComputers.Items.Add(sFormattedComputerName)
            txtComputer.Text = ""
        Else
            MsgBox("The specified host was not found in the " & NTFSManagerCommon.mGlob.Quotes(sDomainName) & " domain.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
        End If

        If txtComputer.Enabled = True Then
            txtComputer.Focus()
        End If

        ' Selects the last item, which is the one just added when the add succeeded, so that
        ' Remove acts on it.
        lstComputers.SelectedIndex = lstComputers.Items.Count - 1

        If lstComputers.Items.Count > 0 Then
            cmdRemove.Enabled = True
        Else
            cmdRemove.Enabled = False
        End If


' RS may hold the error array from IsHostAvailable; it is released on every path.
CLEAR_VARIABLES:
		If IsNothing(RS) = False Then
			RS = Nothing
		End If

		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		Exit Sub

ERROR_HANDLER:
        If NTFSManagerCommon.mGlob.ISEmpty(m_sErrFileName) = False Then
            Call ScanUtilities.WriteToLogFile(m_sErrFileName, Err.Number, Err.Description, MODULE_NAME, "cmdAdd_Click", Nothing)
        End If
        Resume CLEAR_VARIABLES

    End Sub

	''' <summary>
	''' Opens BrowseComputersForm modally and gives it lstComputers as SourceComputerListBox.
	''' Afterwards Remove is enabled according to how many items the list now holds.
	''' </summary>
	Private Sub cmdAddFrom_Click(ByVal o As Object, ByVal e As EventArgs) Handles cmdAddFrom.Click
		Dim ofrmImportComputerSource As BrowseComputersForm
		ofrmImportComputerSource = New BrowseComputersForm

		ofrmImportComputerSource.AppPath = AppPath
		ofrmImportComputerSource.ProfileName = m_sProfileName
		ofrmImportComputerSource.SourceComputerListBox = Me.lstComputers
		ofrmImportComputerSource.ErrorLogFileName = m_sErrFileName
		ofrmImportComputerSource.ProfileObject = m_ProfileObject
		Call ofrmImportComputerSource.ShowDialog()

		ofrmImportComputerSource = Nothing

		Call txtComputer.Focus()

		cmdRemove.Enabled = lstComputers.Items.Count > 0
    End Sub

	''' <summary>
	''' Removes the selected computer and keeps a nearby item selected. For example, removing index
	''' 4 of 5 items leaves 4 items, and the index is pulled back to 3, the new last item.
	''' </summary>
	Private Sub cmdRemove_Click(ByVal o As Object, ByVal e As EventArgs) Handles cmdRemove.Click
		Dim SelectedIndex As Short

		If Not lstComputers.SelectedIndex = -1 Then
			SelectedIndex = lstComputers.SelectedIndex

            Call lstComputers.Items.RemoveAt(SelectedIndex)

            If lstComputers.Items.Count = 0 Then
                cmdRemove.Enabled = False
            Else
                If SelectedIndex > lstComputers.Items.Count - 1 Then
                    SelectedIndex = lstComputers.Items.Count - 1
                End If
                lstComputers.SelectedIndex = SelectedIndex
                Call lstComputers.SetSelected(SelectedIndex, True)
            End If
        End If
	End Sub

	''' <summary>
	''' Add is enabled only while the box holds non-blank text.
	''' </summary>
	Private Sub txtComputer_TextChanged(ByVal o As Object, ByVal e As EventArgs) Handles txtComputer.TextChanged
		If Len(VB.Trim(txtComputer.Text)) > 0 Then
			cmdAdd.Enabled = True
		Else
			cmdAdd.Enabled = False
		End If
	End Sub

	''' <summary>
	''' Uppercases each character as it is typed; the key is swallowed only when its code is 0.
	''' </summary>
	Private Sub txtComputer_KeyPress(ByVal o As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtComputer.KeyPress
		Dim KeyAscii As Short = Asc(e.KeyChar)

		KeyAscii = Asc(VB.UCase(Chr(KeyAscii)))

		e.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then e.Handled = True
	End Sub

	''' <summary>
	''' Searches a list box from the top, ignoring case. It returns True with the first match's
	''' index in itmIndex, or False with itmIndex set to -1. It serves both the duplicate check on
	''' lstComputers and the re-checking of saved domains in lstDomainList.
	''' </summary>
	Private Function FindItem(ByRef oList As System.Windows.Forms.ListBox, ByVal sFindWhat As String, ByRef itmIndex As Integer) As Boolean
		Dim bFound As Boolean
		Dim Index As Short
		itmIndex = -1
		bFound = False

		For Index = 0 To oList.Items.Count - 1
			If VB.UCase(oList.Items.Item(Index).ToString()) = VB.UCase(sFindWhat) Then
				itmIndex = Index
				bFound = True
				Exit For
			End If
		Next

        FindItem = bFound
	End Function

	''' <summary>
	''' Sets the index passed by reference to 0.
	''' </summary>
	Private Sub RemoveZeroIndex(ByRef Index As Short)
		If Index <> 0 Then
			Index = 0
		End If
	End Sub

    ''' <summary>
    ''' Limits profile names to letters, digits and the punctuation listed below. A rejected key
    ''' becomes character 0 and is marked handled, so it never reaches the text box.
    ''' </summary>
    Private Sub txtProfileName_KeyPress(ByVal o As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtProfileName.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)

        ' Back space, space, ( ) [ ] _ -
        If Not (KeyAscii = KEY_BACKSPACE) And Not (KeyAscii = KEY_SPACE) And Not (KeyAscii = KEY_OPEN_PAREN) And Not (KeyAscii = KEY_CLOSE_PAREN) And Not (KeyAscii = mc_lKey) And Not (KeyAscii = mc_lNum) And Not (KeyAscii = MC_LH1) And Not (KeyAscii = mc_lH) Then
            ' Only '0'-'9', 'A'-'Z' and 'a'-'z' are allowed
            If KeyAscii >= 48 And KeyAscii <= 122 Then
                ' Within 48 to 122, codes 58 to 64 and 91 to 96 are not letters or digits. For
                ' example, ':' (58) and '^' (94) are dropped while 'a' (97) is kept.
                If KeyAscii > 57 And KeyAscii < 65 Then
                    KeyAscii = 0
                End If
                If KeyAscii > 90 And KeyAscii < 97 Then
                    KeyAscii = 0
                End If
            Else
                ' Codes outside 48 to 122, such as '.' (46), are dropped here.
                KeyAscii = 0
            End If
        End If

        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then e.Handled = True

    End Sub
    ''' <summary>
    ''' Pings sComputer through the WMI Win32_PingStatus class and returns the status code in
    ''' iPingStatus, where 0 means a reply. The return value only says whether the query produced a
    ''' status, not whether the host answered; cmdAdd_Click checks iPingStatus for that. On an
    ''' error, RS becomes a two-element array holding the error number and description.
    ''' </summary>
    Private Function IsHostAvailable(ByVal sComputer As String, ByRef iPingStatus As Integer, ByRef RS As Object) As Boolean
        Dim bAvail As Boolean
        On Error GoTo ERROR_HANDLER

        Dim NetSvc, AllSvcs, Svcs As Object

        Dim iErrNum As Integer, sErrDesc As String

        NetSvc = Nothing
        AllSvcs = Nothing
        Svcs = Nothing

        ' -1 marks that no result was read; any returned row sets a value of 0 or more.
        iPingStatus = -1

        If ScanUtilities.WMIOpenObjectEx(Nothing, "root\cimv2", Nothing, Nothing, NetSvc, RS) = True Then

            ' Ping Status = 0 -> Success
            ' Failure -> Any other value
            AllSvcs = NetSvc.ExecQuery("SELECT * FROM Win32_PingStatus WHERE Address = " & NTFSManagerCommon.mGlob.Quotes(sComputer))
            For Each Svcs In AllSvcs
                ' A null StatusCode is stored as 11003, a nonzero value, so cmdAdd_Click treats it
                ' as host not found.
                If IsDBNull(Svcs.StatusCode) = False Then
                    iPingStatus = Svcs.StatusCode
                Else
                    iPingStatus = 11003
                End If
            Next

            If iPingStatus >= 0 Then
                bAvail = True
            End If
        End If
CLEAR_VARIABLES:
        IsHostAvailable = bAvail

        NetSvc = Nothing
        AllSvcs = Nothing
        Exit Function

ERROR_HANDLER:
        iErrNum = Err.Number
        sErrDesc = Err.Description

        If NTFSManagerCommon.mGlob.ISEmpty(m_sErrFileName) = False Then
            Call ScanUtilities.WriteToLogFile(m_sErrFileName, iErrNum, sErrDesc, MODULE_NAME, "IsHostAvailable", Nothing)
        End If

        ReDim RS(1)
        RS(0) = iErrNum
        RS(1) = sErrDesc
        bAvail = False
        Resume CLEAR_VARIABLES
    End Function

	''' <summary>
	''' Puts a stored profile into the controls in edit mode. Checking the option first shows its
	''' frame and, for the OS filter, fills lstDomainList through optProfileType_CheckedChanged;
	''' LoadDomainList needs that list to find the saved domains. Afterwards the name is read-only
	''' and every option other than the checked one is disabled, so the profile type cannot change.
	''' </summary>
	Private Function LoadProfileDetails(ByVal ProfileName As Object, ByVal ProfileType As ScanProfile.ScanProfileTypeEnum, ByRef varAdditionalInfo As Object, ByRef varDomainList As Object) As Boolean
		On Error GoTo ERROR_HANDLER

		Dim bSuccess As Boolean
        bSuccess = False

		txtProfileName.Text = ProfileName

		If ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Then
			optProfileType(PROFILE_CRITERIA_IMPORTED_COMPUTERS).Checked = True

			Call SetFileName(varAdditionalInfo, ProfileType)
			Call cmdOKCheckStatus()

			bSuccess = True
		ElseIf ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeSelectedComputerList Then
			optProfileType(PROFILE_CRITERIA_SELECTED_COMPUTERS).Checked = True

            Call LoadComputerList(varAdditionalInfo)

            bSuccess = True
        ElseIf ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then
            optProfileType(PROFILE_CRITERIA_OS_FILTER).Checked = True

            ' Domain use cannot be toggled when editing. Setting CheckState below still fires
            ' chkSelectDomains_CheckStateChanged, which enables the domain list.
            chkSelectDomains.Enabled = False

            Call LoadOSVersion(varAdditionalInfo)

            If ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Then
                Call LoadDomainList(varDomainList)
                chkSelectDomains.CheckState = System.Windows.Forms.CheckState.Checked
            End If
            bSuccess = True
        ElseIf ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
            optProfileType(PROFILE_CRITERIA_IMPORTED_IPADDRESSES).Checked = True

            Call SetFileName(varAdditionalInfo, ProfileType)
            Call cmdOKCheckStatus()

            bSuccess = True
        End If

        cmdAdd.Enabled = False

		If lstComputers.Items.Count = 0 Then
			cmdRemove.Enabled = False
		Else
			lstComputers.SelectedIndex = 0
			cmdRemove.Enabled = True
		End If

		txtProfileName.ReadOnly = True

		Dim index As Short
		' Enabled mirrors Checked, so only the loaded type's option stays usable.
		For index = 0 To optProfileType.UBound()
			optProfileType(index).Enabled = optProfileType(index).Checked
		Next

CLEAR_VARIABLES:
		LoadProfileDetails = bSuccess
		Exit Function

ERROR_HANDLER:
		If NTFSManagerCommon.mGlob.ISEmpty(m_sErrFileName) = False Then
			Call ScanUtilities.WriteToLogFile(m_sErrFileName, Err.Number, Err.Description, MODULE_NAME, "LoadProfileDetails", Nothing)
		End If
		bSuccess = False
		Resume CLEAR_VARIABLES
    End Function

    ''' <summary>
    ''' Checks each saved domain that is present in lstDomainList. Saved names no longer in the list
    ''' are skipped without a message.
    ''' </summary>
    Private Sub LoadDomainList(ByRef varDomainList As Object)
		Dim itmIndex As Integer
		On Error GoTo ERROR_HANDLER

		Dim Index As Integer

		If IsNothing(varDomainList) = False Then

			For Index = 0 To UBound(varDomainList)
				If FindItem(lstDomainList, varDomainList(Index), itmIndex) = True Then
					Call lstDomainList.SetItemChecked(itmIndex, True)
				End If
			Next
		End If
		Exit Sub

ERROR_HANDLER:
		If NTFSManagerCommon.mGlob.ISEmpty(m_sErrFileName) = False Then
			Call ScanUtilities.WriteToLogFile(m_sErrFileName, Err.Number, Err.Description, MODULE_NAME, "LoadDomainList", Nothing)
		End If
	End Sub
    ''' <summary>
    ''' Shows the saved file name in the text box of the matching import tab. The box is cleared
    ''' first, so a missing value leaves it empty.
    ''' </summary>
    Private Sub SetFileName(ByVal varFileName As Object, ByVal ProfileType As ScanProfile.ScanProfileTypeEnum)
        If ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Then
            txtComputerListFileName.Text = vbNullString
            If IsNothing(varFileName) = False Then
                txtComputerListFileName.Text = varFileName
            End If
        ElseIf ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
            txtIPAddressListFileName.Text = vbNullString
            If IsNothing(varFileName) = False Then
                txtIPAddressListFileName.Text = varFileName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the Windows-version checks from a saved mask, checking an item when its bit is set.
    ''' For example, mask 144 checks the items with bits 128 and 16 and clears the rest.
    ''' </summary>
    Private Sub LoadOSVersion(ByVal varOSVersionMask As Object)
        If IsNothing(varOSVersionMask) = False Then
            Dim iIndex As Short
            Dim iLastIndex As Short = lstOSVersions.Items.Count - 1

            For iIndex = 0 To iLastIndex
                Call lstOSVersions.SetItemChecked(iIndex, False)
            Next

            For iIndex = 0 To iLastIndex
                If (varOSVersionMask And FilterOSVersion(iIndex)) = FilterOSVersion(iIndex) Then
                    lstOSVersions.SetItemChecked(iIndex, True)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Replaces lstComputers with the saved array in its stored order; a missing value leaves the
    ''' list unchanged.
    ''' </summary>
    Private Sub LoadComputerList(ByVal varComputerList As Object)
        If IsNothing(varComputerList) = False Then
            Call lstComputers.Items.Clear()
            Dim Index As Integer
            Dim iLastIndex As Integer = UBound(varComputerList)
            For Index = 0 To iLastIndex
                Call lstComputers.Items.Insert(Index, varComputerList(Index))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills lstDomainList from the domain list that ADConnectionManager returns for Active
    ''' Directory. It selects the first entry, or warns when there is none.
    ''' </summary>
    Private Function LoadAllDomainsForAD() As Boolean
        On Error GoTo ERROR_HANDLER

        Dim bSuccess, bRecordFound As Boolean
        Dim listOfValues As New List(Of String)

        bSuccess = False
        Call lstDomainList.Items.Clear()

        bRecordFound = False
        Call ADConnectionManager.GetDomainsADForScanProfile(listOfValues, bRecordFound)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        For Each sVal As String In listOfValues
            Call lstDomainList.Items.Add(sVal)
        Next

CLEAR_VARIABLES:

        If lstDomainList.Items.Count > 0 Then
            lstDomainList.SelectedIndex = 0
        Else
            MsgBox("No domains were found.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        LoadAllDomainsForAD = bSuccess
        Exit Function

ERROR_HANDLER:
        If NTFSManagerCommon.mGlob.ISEmpty(m_sErrFileName) = False Then
            Call ScanUtilities.WriteToLogFile(m_sErrFileName, Err.Number, Err.Description, MODULE_NAME, "LoadAllDomainsForAD", Nothing)
        End If
        Resume CLEAR_VARIABLES
    End Function

    ''' <summary>
    ''' Acts only in Active Directory mode. It re-enumerates the forest's domains and, if that
    ''' succeeds, reloads the list, which clears any checked domains.
    ''' </summary>
    Private Sub imgRefresh_Click(ByVal o As Object, ByVal e As EventArgs)

        If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            If ADConnectionManager.EnumerateDomainsInForest() = True Then
                Call LoadAllDomainsForAD()
            End If
        End If
    End Sub

	''' <summary>
	''' The domain list is usable only while the check box is checked; Load calls this once to apply
	''' the starting state.
	''' </summary>
	Private Sub chkSelectDomains_CheckStateChanged(ByVal o As Object, ByVal e As EventArgs) Handles chkSelectDomains.CheckStateChanged
		If chkSelectDomains.CheckState = System.Windows.Forms.CheckState.Checked Then
			lstDomainList.Enabled = True
		Else
			lstDomainList.Enabled = False
		End If
	End Sub

    ''' <summary>
    ''' Browse handler for the IP-address tab, with the same dialog setup as the indexed handler but
    ''' a fixed target text box.
    ''' </summary>
    Private Sub cmdBrowseFile_1_Click(ByVal o As Object, ByVal e As EventArgs) Handles _cmdBrowseFile_1.Click
        Dim sFileName As String

        dlgOpenOpen.Title = "Select File"
        dlgOpenOpen.Filter = "Text Documents (*.txt)| *.txt"
        dlgOpenOpen.CheckFileExists = True
        dlgOpenOpen.CheckPathExists = True
        dlgOpenOpen.FileName = vbNullString

        Call dlgOpenOpen.ShowDialog()
        sFileName = VB.Trim(dlgOpenOpen.FileName)

        If NTFSManagerCommon.mGlob.ISEmpty(sFileName) = False Then
            txtIPAddressListFileName.Text = sFileName
            Call cmdOKCheckStatus()
        End If

    End Sub

    ''' <summary>
    ''' Import handler for the IP-address tab. It follows the same flow as the indexed handler with
    ''' the type fixed to IP addresses, and its entries go into the shared
    ''' m_objImportedComputerList.
    ''' </summary>
    Private Sub cmdImportEntries_1_Click(ByVal o As Object, ByVal e As EventArgs) Handles _cmdImportEntries_1.Click
        On Error GoTo ERROR_HANDLER

        Dim sProfileName As String, sFileName As String = "", sMsgString As String
        Dim ProfileType As ScanProfile.ScanProfileTypeEnum

        sMsgString = ""

        sProfileName = VB.Trim(txtProfileName.Text)

        ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList
        sFileName = VB.Trim(txtIPAddressListFileName.Text)

        If m_objImportedComputerList Is Nothing Then
            m_objImportedComputerList = New HostInfoStore
        End If

        If m_ProfileObject.ImportData(sProfileName, ProfileType, m_objImportedComputerList, ScanProfileConstants.ImportDataSource.ImportDataFromTextFile, sFileName) = True Then

            Call cmdOKCheckStatus()

            If m_objImportedComputerList.ErrorItemsCount = 0 Then
                MsgBox("Imported successfully.", MsgBoxStyle.Information, "Scan Profile (Computers)")
            Else
                MsgBox("Few errrors were encountered during the import process.", MsgBoxStyle.Information, "Scan Profile (Computers)")

                Call _cmdVerifyImportedList_1_Click(_cmdVerifyImportedList_1, New System.EventArgs())

            End If
        Else
            sMsgString = "Unable to import IP addresses. "
            sMsgString = sMsgString & "The file is either invalid or does not contain valid entries."

            MsgBox(sMsgString, MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
        End If

CLEAR_VARIABLES:
        Call cmdOKCheckStatus()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

ERROR_HANDLER:
        If NTFSManagerCommon.mGlob.ISEmpty(m_sErrFileName) = False Then
            Call ScanUtilities.WriteToLogFile(m_sErrFileName, Err.Number, Err.Description, MODULE_NAME, "cmdImportEntries_Click", Nothing)
        End If
        Resume CLEAR_VARIABLES

    End Sub

    ''' <summary>
    ''' Opens EntryImportForm modally on the current imported store for the IP-address type, with an
    ''' unspecified source and an empty default path.
    ''' </summary>
    Private Sub _cmdVerifyImportedList_1_Click(ByVal o As Object, ByVal e As EventArgs) Handles _cmdVerifyImportedList_1.Click
        Dim iFromWhere As ScanProfileConstants.ImportDataSource
        Dim frmViewImportList As EntryImportForm

        Dim ProfileType As ScanProfile.ScanProfileTypeEnum = ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList
        iFromWhere = ScanProfileConstants.ImportDataSource.ImportDataSourceUnspecified
        Dim sDefPath As String = ""

        frmViewImportList = New EntryImportForm

        Call frmViewImportList.SetInfo(m_sAppPath, m_sErrFileName, VB.Trim(txtProfileName.Text), ProfileType, iFromWhere, sDefPath, m_ProfileObject, m_objImportedComputerList)
        Call frmViewImportList.ShowDialog()

        frmViewImportList = Nothing
    End Sub

	''' <summary>
	''' Browse handler for the computer-list tab; the chosen file goes into txtComputerListFileName.
	''' </summary>
	Private Sub cmdBrowseFile_0_Click(ByVal o As Object, ByVal e As EventArgs) Handles _cmdBrowseFile_0.Click

		Dim sFileName As String

		dlgOpenOpen.Title = "Select File"
		dlgOpenOpen.Filter = "Text Documents (*.txt)| *.txt"
		dlgOpenOpen.CheckFileExists = True
		dlgOpenOpen.CheckPathExists = True

		dlgOpenOpen.FileName = vbNullString

		Call dlgOpenOpen.ShowDialog()
		sFileName = VB.Trim(dlgOpenOpen.FileName)

		If NTFSManagerCommon.mGlob.ISEmpty(sFileName) = False Then
			txtComputerListFileName.Text = sFileName
			Call cmdOKCheckStatus()
		End If
	End Sub

    ''' <summary>
    ''' Import handler for the computer-list tab, with the same flow as cmdImportEntries_1_Click but
    ''' the type fixed to computer names.
    ''' </summary>
    Private Sub cmdImportEntries_0_Click(ByVal o As Object, ByVal e As EventArgs) Handles _cmdImportEntries_0.Click
        On Error GoTo ERROR_HANDLER

        Dim sProfileName As String, sFileName As String = "", sMsgString As String
        Dim ProfileType As ScanProfile.ScanProfileTypeEnum

        sMsgString = ""

        sProfileName = VB.Trim(txtProfileName.Text)

        ProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList
        sFileName = VB.Trim(txtComputerListFileName.Text)

        If m_objImportedComputerList Is Nothing Then
            m_objImportedComputerList = New HostInfoStore
        End If

        If m_ProfileObject.ImportData(sProfileName, ProfileType, m_objImportedComputerList, ScanProfileConstants.ImportDataSource.ImportDataFromTextFile, sFileName) = True Then

            Call cmdOKCheckStatus()

            If m_objImportedComputerList.ErrorItemsCount = 0 Then
                MsgBox("Imported successfully.", MsgBoxStyle.Information, "Scan Profile (Computers)")
            Else
                MsgBox("Few errrors were encountered during the import process.", MsgBoxStyle.Information, "Scan Profile (Computers)")

                Call _cmdVerifyImportedList_0_Click(_cmdVerifyImportedList_0, New System.EventArgs())

            End If
        Else
            sMsgString = "Unable to import computer list. "
            sMsgString = sMsgString & "The file is either invalid or does not contain valid entries."

            MsgBox(sMsgString, MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
        End If

CLEAR_VARIABLES:
        Call cmdOKCheckStatus()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

ERROR_HANDLER:
        If NTFSManagerCommon.mGlob.ISEmpty(m_sErrFileName) = False Then
            Call ScanUtilities.WriteToLogFile(m_sErrFileName, Err.Number, Err.Description, MODULE_NAME, "cmdImportEntries_Click", Nothing)
        End If
        Resume CLEAR_VARIABLES

    End Sub

    ''' <summary>
    ''' Opens EntryImportForm modally on the imported store for the computer-list type, passing the
    ''' profile name typed so far.
    ''' </summary>
    Private Sub _cmdVerifyImportedList_0_Click(ByVal o As Object, ByVal e As EventArgs) Handles _cmdVerifyImportedList_0.Click
        Dim iFromWhere As ScanProfileConstants.ImportDataSource
        Dim frmViewImportList As EntryImportForm

        Dim ProfileType As ScanProfile.ScanProfileTypeEnum = ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList
        iFromWhere = ScanProfileConstants.ImportDataSource.ImportDataSourceUnspecified
        Dim sDefPath As String = ""

        frmViewImportList = New EntryImportForm

        Call frmViewImportList.SetInfo(m_sAppPath, m_sErrFileName, VB.Trim(txtProfileName.Text), ProfileType, iFromWhere, sDefPath, m_ProfileObject, m_objImportedComputerList)
        Call frmViewImportList.ShowDialog()

        frmViewImportList = Nothing
    End Sub

End Class
End Namespace
