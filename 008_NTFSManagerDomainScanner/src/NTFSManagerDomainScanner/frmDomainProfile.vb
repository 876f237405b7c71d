' Collects the settings for a domain profile in a dialog and saves them through a DomainProfile
' instance. The domain names come either from a text file or from a list the user builds by typing
' or browsing. The caller sets ProfileName, DomainProfileMode, AppPath and ErrorLogFileName before
' showing the form, because Load passes ProfileName to LoadProfileDetails, which refills the
' controls from the stored profile when editing. In import mode the file is parsed into two
' dictionaries, accepted names and errors, and the OK handler will not save until the first one
' holds entries. Most handlers catch their own exceptions and write them to the error log instead
' of showing them.
Imports ShareSelection

Namespace NTFSManagerDomainScanner
Public Class frmDomainProfile
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Module tag written into every error-log entry this form produces, alongside the name of the
    ''' failing procedure.
    ''' </summary>
    Private Const cModuleFileName As String = "DomScanner-frmDomainProfile"
    Private m_AppPath As String
    Private m_strErrorLogFileName As String
    Dim m_strProfileName As String = String.Empty
    ''' <summary>
    ''' Performs the validation, import, lookup and save work for the form; LoadProfileDetails
    ''' initializes it in edit mode, and cmdOK_Click copies the log file name and application path
    ''' onto it before saving.
    ''' </summary>
    Private clsProfileMgr As New DomainProfile

    ''' <summary>
    ''' Filled by ImportDomainNamesFromTextFile; it is cleared whenever the file is reread or a
    ''' different file is chosen. Its Count decides which import message appears and whether an
    ''' imported profile may be saved.
    ''' </summary>
    Private dctImportedDomains As New Dictionary(Of String, String)
    ''' <summary>
    ''' Receives the problems reported by the same import call; it is cleared together with
    ''' dctImportedDomains so the two always describe the same read of the file.
    ''' </summary>
    Private dctErrorList As New Dictionary(Of String, String)
    ''' <summary>
    ''' Accumulates names checked in the browse dialog. It lives for the life of the form and
    ''' cmdAddFrom_Click does not clear it, so later browses iterate earlier results too.
    ''' </summary>
    Private lstDomains As New List(Of String)

    ''' <summary>
    ''' Create-new or edit-existing; LoadProfileDetails, DisableEditControls and the success message
    ''' in cmdOK_Click all branch on it.
    ''' </summary>
    Private m_eProfileMode As DomainProfile.DomainProfileCreationDispositionEnum
    ''' <summary>
    ''' Starts as whatever the caller sets. In edit mode it may be replaced by the value stored in
    ''' the profile database, and a successful browse replaces it with the method chosen there. It
    ''' is only passed on when saving a manual list.
    ''' </summary>
    Private m_eProfileScanType As DomainProfile.DomainProfileScanTypeEnum

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property DomainProfileScanType() As DomainProfile.DomainProfileScanTypeEnum
        Get
            Return m_eProfileScanType
        End Get
        Set(ByVal Value As DomainProfile.DomainProfileScanTypeEnum)
            m_eProfileScanType = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form loads: Load copies it into the name box, and in edit mode it is
    ''' the key used to look up the stored profile.
    ''' </summary>
    Public Property ProfileName() As String
        Get
            ProfileName = m_strProfileName
        End Get
        Set(ByVal Value As String)
            m_strProfileName = Value
        End Set
    End Property

    Public Property DomainProfileMode() As DomainProfile.DomainProfileCreationDispositionEnum
        Get
            Return m_eProfileMode
        End Get
        Set(ByVal Value As DomainProfile.DomainProfileCreationDispositionEnum)
            m_eProfileMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed to the profile manager and to the browse dialog, and forwarded to the import viewer.
    ''' </summary>
    Friend Property AppPath() As String
        Get
            AppPath = m_AppPath
        End Get
        Set(ByVal Value As String)
            m_AppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Target of every WriteToLogFile call in this form; if it is unset, failures have no log file
    ''' to go to.
    ''' </summary>
    Friend Property ErrorLogFileName() As String
        Get
            ErrorLogFileName = m_strErrorLogFileName
        End Get
        Set(ByVal Value As String)
            m_strErrorLogFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Inside each Catch, Err.Number and Err.Description describe the caught exception, because
    ''' Visual Basic fills the Err object when it enters the handler.
    ''' </summary>
    Private Sub frmDomainProfile_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            AddDomainButton.Enabled = False
            lsbDomains.Items.Clear()
            ' Checking the manual-entry option makes the toggle below take its second branch
            ' unless ImportOption is also checked. In edit mode LoadProfileDetails may then check
            ' ImportOption instead.
            DomainNameOption.Checked = True

            If ImportOption.Checked = True Then
                ImportFileGroup.BringToFront()
                ImportFileGroup.Enabled = True
                DomainNameGroup.Enabled = False
            ElseIf DomainNameOption.Checked = True Then
                DomainNameGroup.BringToFront()
                DomainNameGroup.Enabled = True
                ImportFileGroup.Enabled = False
            End If

            ' The view button is only useful once a file path exists, because viewing rereads that
            ' file.
            If Trim(txtFileName.Text).Length > 0 Then
                VerifyImportedButton.Enabled = True
            Else
                VerifyImportedButton.Enabled = False
            End If

            ' Runs last so that, in edit mode, the stored profile's type and data override the
            ' defaults set above.
            LoadProfileDetails(ProfileName)

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, cModuleFileName, "frmDomainProfile_Load", "")

        End Try
    End Sub

    ''
    Private Sub cmdBrowseFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BrowseFileButton.Click
        ''*********************************************************
        ''* Procedure    : cmdBrowseFile_Click
        ''* Purpose      : To display the file open dialog  
        ''* Arguments    : 
        ''*********************************************************
        Dim ofd As New OpenFileDialog
        Try
            With ofd
                .CheckFileExists = True
                .CheckPathExists = True
                .Filter = "Text Documents (*.txt)| *.txt"
                .Multiselect = False
                .Title = "Select file"
                .ValidateNames = True
                .ShowDialog()
            End With
            ' Cancelling the dialog leaves FileName empty, which clears any path chosen before.
            ' The dialog result is not checked.
            ' Entries imported from a different file are dropped so they cannot be saved with this one.
            If Not String.Equals(Trim(ofd.FileName), Trim(txtFileName.Text)) Then
                dctImportedDomains.Clear()
                dctErrorList.Clear()
            End If
            txtFileName.Text = Trim(ofd.FileName)

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, cModuleFileName, "cmdBrowseFile_Click", "")

        Finally
            ofd = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Opens the sample picture for an imported list as a modal dialog positioned relative to this
    ''' form's controls.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles SampleLinkLabel.LinkClicked
        Dim frmViewSample As SampleForm
        Try
            frmViewSample = New SampleForm()
            frmViewSample._imgDomainList.BringToFront()
            frmViewSample.SetDomProfileInfo(DomainProfile.DomainProfileTypeEnum.spTypeImportedComputerList)
            ' Example: form Top 100, client height 400, ImportOption.Top 250 and label height 13
            ' give a sample Top of 100 + 400 − 250 − 13 = 237.
            frmViewSample.Top = Me.Top + Me.ClientRectangle.Height - ImportOption.Top - FileNameLabel.Height
            ' Example: form Left 200, ImportOption.Left 12 and FileNameLabel.Left 8 give 200 + 12
            ' + 8 + 2 = 222.
            frmViewSample.Left = Me.Left + ImportOption.Left + FileNameLabel.Left + 2
            frmViewSample.ShowDialog()

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, cModuleFileName, "LinkLabel1_LinkClicked", "")

        Finally
            frmViewSample = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Import button handler. It parses the chosen file and reports the outcome; when the
    ''' dictionaries hold any errors it opens the viewer so they can be inspected.
    ''' </summary>
    Private Sub cmdVerify_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ImportButton.Click
        Dim strFileErrorInDoc As String = String.Empty
        Try
            ' Both dictionaries are emptied even when the file turns out not to exist, so a
            ' missing file also removes the entries from any earlier import and the OK handler
            ' will refuse to save.
            dctImportedDomains.Clear()
            dctErrorList.Clear()
            If System.IO.File.Exists(Trim(txtFileName.Text)) = True Then
                'before verifying the list make sure that no old settings are present.
                clsProfileMgr.ImportDomainNamesFromTextFile(Trim(txtFileName.Text), dctImportedDomains, dctErrorList)

                ' Outcome table: 3 names and 0 errors means success; 0 and 0 means nothing usable
                ' was found; 0 names with 2 errors means a failed import; 3 names with 1 error
                ' falls through to the last branch.
                If dctImportedDomains.Count > 0 And dctErrorList.Count = 0 Then
                    MessageBox.Show("Imported successfully.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf dctImportedDomains.Count = 0 And dctErrorList.Count = 0 Then
                    MessageBox.Show("No valid domain name entries found. The profile cannot be saved.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf dctImportedDomains.Count = 0 And dctErrorList.Count > 0 Then
                    MessageBox.Show("Errrors were encountered during the import process.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Called directly with placeholder arguments; the viewer rereads the file
                    ' itself instead of using the dictionaries just filled here.
                    CmdViewImported_Click(New Object, New System.EventArgs)

                ElseIf dctImportedDomains.Count > 0 Or dctErrorList.Count > 0 Then
                    MessageBox.Show("Few errrors were encountered during the import process.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    CmdViewImported_Click(New Object, New System.EventArgs)
                End If
            Else
                MessageBox.Show("Unable to import domain list. The file is either invalid or does not contain valid entries.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' Same rule as in Load: the view button follows whether a file path is present.
            If Trim(txtFileName.Text).Length > 0 Then
                VerifyImportedButton.Enabled = True
            Else
                VerifyImportedButton.Enabled = False
            End If

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, cModuleFileName, "cmdVerify_Click", "")

        End Try
    End Sub

    ''' <summary>
    ''' Opens the import viewer. It always parses the current file path afresh into the form's
    ''' dictionaries, so what is shown and what a later OK saves reflect the file as it is at this
    ''' moment.
    ''' </summary>
    Private Sub CmdViewImported_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VerifyImportedButton.Click
        ''*********************************************************
        ''* Procedure    : CmdViewImported_Click
        ''* Purpose      : To display the imported domain list 
        ''* Arguments    : 
        ''*********************************************************
        Dim oDomProfile As New DomainImportForm
        Dim eProfileType As DomainProfile.DomainProfileTypeEnum
        Dim eAnalysisMode As ScanProfileConstants.ImportDataSource
        Dim strProfileDBPath As String = String.Empty

        Try
            ' The option decides the profile type and data source handed to the viewer; only the
            ' manual-entry mode supplies the profile database path.
            If ImportOption.Checked = True Then
                eProfileType = DomainProfile.DomainProfileTypeEnum.spTypeImportedComputerList
                eAnalysisMode = ScanProfileConstants.ImportDataSource.ImportDataFromTextFile
            ElseIf DomainNameOption.Checked = True Then
                eProfileType = DomainProfile.DomainProfileTypeEnum.spTypeSelectedComputerList
                eAnalysisMode = ScanProfileConstants.ImportDataSource.ImportDataFromDatabase
                ' If neither option is checked, eProfileType and eAnalysisMode keep their default
                ' values and the database path stays empty.
                strProfileDBPath = NTFSManagerCommon.mGlob.CurrentPath("DomainProfiles.dat", True)
            End If
            dctImportedDomains.Clear()
            dctErrorList.Clear()
            clsProfileMgr.ImportDomainNamesFromTextFile(Trim(txtFileName.Text), dctImportedDomains, dctErrorList)
            oDomProfile.SetInfo(m_AppPath, m_strErrorLogFileName, Trim(ProfileNameTextBox.Text), eProfileType, eAnalysisMode, strProfileDBPath, dctImportedDomains, dctErrorList)
            oDomProfile.ShowDialog()

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, cModuleFileName, "CmdViewImported_Click", "")

        Finally
            oDomProfile = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Adds a typed name to the list box only after the profile manager accepts it. On rejection
    ''' the manager's message is shown and the text stays in the box to be corrected.
    ''' </summary>
    Private Sub cmdAddDomain_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddDomainButton.Click
        Dim strDomain As String = String.Empty
        Dim strErrMsg As String = String.Empty

        Try
            strDomain = DomainNameTextBox.Text.Trim()

            If clsProfileMgr.IsValidDomainName(strDomain, strErrMsg) = True Then
                ' Guards against the validator accepting an empty string; an empty entry is never
                ' added, though the text box is still cleared.
                If Not String.IsNullOrEmpty(strDomain) Then
                    ' ListBox.Items.Contains compares by string equality, which is case-sensitive,
                    ' so a typed name is skipped only when an identical entry is already listed.
                    If lsbDomains.Items.Contains(strDomain) = False Then
                        lsbDomains.Items.Add(strDomain)
                    End If
                End If
                DomainNameTextBox.Text = String.Empty
            Else
                MessageBox.Show(strErrMsg, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, cModuleFileName, "cmdAddDomain.Click", "")
        End Try
    End Sub

    ''' <summary>
    ''' Forces each typed character to upper case, so manually entered names are stored in capitals;
    ''' for example, 'a' (97) becomes 'A' (65).
    ''' </summary>
    Private Sub txtDomain_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles DomainNameTextBox.KeyPress
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
        ' Control keys such as Backspace (8) pass through unchanged, because UCase alters only
        ' letters.
        KeyAscii = CShort(Asc(UCase(Chr(KeyAscii))))
        eventArgs.KeyChar = Chr(KeyAscii)
        ' A character code of 0 is swallowed instead of being passed on to the text box.
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps Add disabled while the box holds only whitespace, matching the Trim that
    ''' cmdAddDomain_Click applies before validating.
    ''' </summary>
    Private Sub txtDomainName_TextChanged1(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DomainNameTextBox.TextChanged
        If Len(Trim(DomainNameTextBox.Text)) > 0 Then
            AddDomainButton.Enabled = True
        Else
            AddDomainButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Only DomainNameOption's change event is wired here. Because the body reads both options, it
    ''' enables the import group or the manual group according to whichever one is checked after the
    ''' change.
    ''' </summary>
    Private Sub optAppDefault_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DomainNameOption.CheckedChanged
        Try
            If ImportOption.Checked = True Then
                ImportFileGroup.BringToFront()
                ImportFileGroup.Enabled = True
                DomainNameGroup.Enabled = False
            ElseIf DomainNameOption.Checked = True Then
                DomainNameGroup.BringToFront()
                DomainNameGroup.Enabled = True
                ImportFileGroup.Enabled = False
            End If

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, cModuleFileName, "optAppDefault_CheckedChanged", "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the profile name is present and the chosen source has input. If
    ''' neither option is checked, or an exception occurs, it returns False and shows no message.
    ''' </summary>
    Public Function ValidateDomainProfileInput() As Boolean
        Dim blnReturnvalue As Boolean = False
        Dim strProfileName As String = String.Empty
        Dim strFileName As String = String.Empty
        Try

            strProfileName = ProfileNameTextBox.Text.Trim()
            ' Only the presence of a path is checked here. Whether entries were actually imported
            ' is tested separately in cmdOK_Click through dctImportedDomains.Count.
            strFileName = txtFileName.Text

            ' make sure the name is not empty
            If String.IsNullOrEmpty(strProfileName) Then
                MessageBox.Show("Profile name cannot be empty", "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Jumping to ReturnLine skips the remaining checks and returns the still-False
                ' result.
                GoTo ReturnLine
            End If

            If ImportOption.Checked Then
                If String.IsNullOrEmpty(strFileName) Then
                    MessageBox.Show("Click 'Import' to import domain list from the selected file.", "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    GoTo ReturnLine

                End If
                blnReturnvalue = True
            ElseIf DomainNameOption.Checked Then
                If lsbDomains.Items.Count = 0 Then
                    MessageBox.Show("Select a domain.", "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    GoTo ReturnLine
                End If
                blnReturnvalue = True
            End If


        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, cModuleFileName, "ValidateDomainProfileInput", "")

        End Try

ReturnLine:
        Return blnReturnvalue

    End Function


    ''' <summary>
    ''' Saves the profile by whichever source is selected. The dialog closes with OK only when the
    ''' manager reports a successful save; if the save returns False, the form stays open without a
    ''' message.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OkButton.Click
        ''*********************************************************
        ''* Procedure    : cmdOK_Click
        ''* Purpose      : Create a new profile or update the existing profile.
        ''* Arguments    :
        ''*********************************************************

        Dim strProfileName As String = String.Empty
        Dim strFileName As String = String.Empty
        Dim varMessage As String = String.Empty
        Dim lstDomList As List(Of String)
        Try
            strProfileName = ProfileNameTextBox.Text.Trim()
            strFileName = txtFileName.Text.Trim()

            If ValidateDomainProfileInput() Then
                'Set the log file path
                clsProfileMgr.ErrorLogFileName = ErrorLogFileName
                'Set the app path
                clsProfileMgr.AppPath = AppPath
                If ImportOption.Checked Then
                    ' A file path alone is not enough; Import or the view button must have filled
                    ' dctImportedDomains since the file was chosen or the form was opened.
                    If dctImportedDomains.Count > 0 Then
                        'Create new profile
                        If clsProfileMgr.SaveImportedDomainProfile(strProfileName, _
                             DomainProfile.DomainProfileTypeEnum.spTypeImportedComputerList, _
                              DomainProfileMode, strFileName, dctImportedDomains, _
                                DomainProfile.DomainProfileScanTypeEnum.spTypeUnknown) Then

                            If DomainProfileMode = DomainProfile.DomainProfileCreationDispositionEnum.spDispositionCreateNew Then
                                varMessage = "Profile created successfully."
                            ElseIf DomainProfileMode = DomainProfile.DomainProfileCreationDispositionEnum.spDispositionEditExisting Then
                                varMessage = NTFSManagerCommon.mGlob.Quotes(strProfileName) + " has been updated."
                            End If
                            Me.DialogResult = Windows.Forms.DialogResult.OK
                            Me.Close()
                        End If
                    Else
                        MessageBox.Show("No valid domain name entries found. The profile cannot be saved.", "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                ElseIf DomainNameOption.Checked Then
                    ' If the list is empty nothing happens here; ValidateDomainProfileInput has
                    ' already rejected that case with a message.
                    If lsbDomains.Items.Count > 0 Then
                        lstDomList = New List(Of String)
                        ' Copies the list box into a plain list while dropping exact duplicates;
                        ' for example, CORP, SALES, CORP becomes CORP, SALES.
                        For Each Name As String In lsbDomains.Items
                            If Not lstDomList.Contains(Name) Then
                                lstDomList.Add(Name)
                            End If
                        Next
                        'Create new profile
                        If clsProfileMgr.CreateProfileFromDomainList(strProfileName, _
                             DomainProfile.DomainProfileTypeEnum.spTypeSelectedComputerList, _
                              DomainProfileMode, lstDomList, DomainProfileScanType) Then

                            If DomainProfileMode = DomainProfile.DomainProfileCreationDispositionEnum.spDispositionCreateNew Then
                                varMessage = "Profile created successfully."
                            ElseIf DomainProfileMode = DomainProfile.DomainProfileCreationDispositionEnum.spDispositionEditExisting Then
                                varMessage = NTFSManagerCommon.mGlob.Quotes(strProfileName) + " has been updated."
                            End If
                            Me.DialogResult = Windows.Forms.DialogResult.OK

                            Me.Close()
                        End If
                    End If
                End If
            End If
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ' The message is set only after a successful save, so it appears after Close has been
            ' requested; validation failures and failed saves leave it empty.
            If Not String.IsNullOrEmpty(varMessage) Then
                MessageBox.Show(varMessage, "Domain Profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, cModuleFileName, "cmdOK_Click", "")

        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton.Click
        ''*********************************************************
        ''* Procedure    : cmdCancel_Click
        ''* Purpose      : To close the form 
        ''* Arguments    : 
        ''*********************************************************
        Try
            Close()

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, cModuleFileName, "cmdCancel_Click", "")

        End Try
    End Sub

    ''' <summary>
    ''' Removes only the first selected entry, even if several are selected; the Enabled state of
    ''' the remove button is not recalculated here.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
        ''*********************************************************
        ''* Procedure    : cmdRemove_Click
        ''* Purpose      : To remove the selected item from the domain list
        ''* Arguments    : 
        ''*********************************************************
        Try
            If lsbDomains.Items.Count > 0 Then
                If lsbDomains.SelectedItems.Count > 0 Then
                    lsbDomains.Items.Remove(lsbDomains.SelectedItems(0))
                End If
            End If

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, cModuleFileName, "cmdRemove_Click", "")

        End Try
    End Sub

    ''' <summary>
    ''' Opens the network browse dialog and, on OK, merges every checked tree node into the list
    ''' box; the scan method chosen in the dialog becomes this profile's scan type.
    ''' </summary>
    Private Sub cmdAddFrom_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFrom.Click
        ''*********************************************************
        ''* Procedure    : cmdAddFrom_Click
        ''* Purpose      : To add the domain name from the network neighborhood.
        ''* Arguments    : 
        ''*********************************************************
        Dim oDomain As frmBrowseDomains = Nothing
        Try
            oDomain = New frmBrowseDomains
            ' AppPath is handed over through the dialog's StatusText property.
            oDomain.StatusText = Me.AppPath
            oDomain.LogFilePath = ErrorLogFileName
            oDomain.CurrentScanType = DomainProfileScanType
            oDomain.CurrentMode = DomainProfileMode
            Dim Result As DialogResult = oDomain.ShowDialog()

            ' Cancelling the dialog leaves both the scan type and the list box as they were.
            If Result = System.Windows.Forms.DialogResult.OK Then
                If oDomain.BrowserServiceRadioButton.Checked Then
                    DomainProfileScanType = DomainProfile.DomainProfileScanTypeEnum.spTypeBrowserService
                ElseIf oDomain.AdsiRadioButton.Checked = True Then
                    DomainProfileScanType = DomainProfile.DomainProfileScanTypeEnum.spTypeAD
                End If
                ' The collected names are appended to lstDomains. A name removed from the list box
                ' after an earlier browse is therefore added back by the next successful browse.
                ReadCheckedNodesInTreeView(oDomain.DomainsTreeView, lstDomains)

                For Each sDomain As String In lstDomains
                    If lsbDomains.Items.Contains(sDomain) = False Then
                        lsbDomains.Items.Add(sDomain)
                    End If
                Next
            End If

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, cModuleFileName, "cmdAddFrom_Click", "")

        Finally
            ' The dialog is disposed here rather than just released, because its tree is read
            ' after ShowDialog returns and must stay alive until then.
            If oDomain IsNot Nothing Then oDomain.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Walks every top-level node and its descendants, collecting the text of checked nodes except
    ''' any named Enterprise, compared without regard to case. Returns True if at least one node
    ''' anywhere was checked, even if that node was Enterprise. Example: Enterprise checked, CORP
    ''' checked beneath it and SALES unchecked gives the list CORP and returns True.
    ''' </summary>
    Private Function ReadCheckedNodesInTreeView(ByRef tView As TreeView, ByRef pList As List(Of String)) As Boolean
        Dim blnOneNodeChecked As Boolean = False
        For Each tNode As TreeNode In tView.Nodes
            If tNode.Checked Then
                blnOneNodeChecked = True
                Dim strNodeText As String = tNode.Text
                If Not String.Equals(strNodeText, "Enterprise", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not pList.Contains(strNodeText) Then
                        pList.Add(strNodeText)
                    End If
                End If
            End If
            ' Recursion revisits this same node first, so each checked node is tested more than
            ' once; the Contains checks keep pList free of repeats.
            ReadCheckedNodesInTreeNode(tNode, blnOneNodeChecked, pList)
        Next
        Return blnOneNodeChecked
    End Function

    ''' <summary>
    ''' Depth-first helper that records this node when it is checked and then descends into each
    ''' child. blnOneNodeChecked is ByRef, so a check found at any depth reaches the caller.
    ''' </summary>
    Private Sub ReadCheckedNodesInTreeNode(ByVal tNode As TreeNode, ByRef blnOneNodeChecked As Boolean, ByRef pList As List(Of String))
        If tNode.Checked Then
            blnOneNodeChecked = True
            Dim strNodeText As String = tNode.Text
            If Not String.Equals(strNodeText, "Enterprise", StringComparison.InvariantCultureIgnoreCase) Then
                If Not pList.Contains(strNodeText) Then
                    pList.Add(strNodeText)
                End If
            End If
        End If
        For Each child_treeNode As TreeNode In tNode.Nodes
            ReadCheckedNodesInTreeNode(child_treeNode, blnOneNodeChecked, pList)
            ' Each child has already been handled by the recursive call above; testing it again
            ' here adds nothing new because of the Contains guard.
            If child_treeNode.Checked Then
                Dim strChildText As String = child_treeNode.Text
                If Not String.Equals(strChildText, "Enterprise", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not pList.Contains(strChildText) Then
                        pList.Add(strChildText)
                    End If
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Shows the profile name and, in edit mode only, loads the stored profile type together with
    ''' either the source file path or the saved domain list. The lookup key is Me.ProfileName, not
    ''' the strProfileName argument.
    ''' </summary>
    Public Sub LoadProfileDetails(ByVal strProfileName As String)
        Dim eProfileType As DomainProfile.DomainProfileTypeEnum
        Dim lstDomainList As New List(Of String)
        Dim blnStatus As Boolean = False
        Dim strProfileContents As String = String.Empty
        Try
            ProfileNameTextBox.Text = String.Empty
            ProfileNameTextBox.Text = Me.ProfileName

            ' if edit mode update the info
            If Me.DomainProfileMode = DomainProfile.DomainProfileCreationDispositionEnum.spDispositionEditExisting Then

                ' Must run before the Get calls below so the manager knows the application path
                ' and log file.
                clsProfileMgr.Initialize(AppPath, ErrorLogFileName, "")

                If clsProfileMgr.GetProfileType(Me.ProfileName, eProfileType) Then
                    If eProfileType = DomainProfile.DomainProfileTypeEnum.spTypeImportedComputerList Then
                        ImportOption.Checked = True
                        clsProfileMgr.GetProfileDataSourceName(Me.ProfileName, strProfileContents)
                        txtFileName.Text = String.Empty
                        ' Only the path is restored here. dctImportedDomains stays empty, so the
                        ' profile cannot be saved again until the file is reread through Import or
                        ' the view button.
                        txtFileName.Text = strProfileContents
                    ElseIf eProfileType = DomainProfile.DomainProfileTypeEnum.spTypeSelectedComputerList Then
                        DomainNameOption.Checked = True
                        ' Overwrites DomainProfileScanType with the value stored for this profile,
                        ' which cmdOK_Click later passes back when saving.
                        clsProfileMgr.GetProfileScanTypeFromDB(NTFSManagerCommon.mGlob.CurrentPath("DomainProfiles.dat", True), ProfileName, DomainProfileScanType)

                        clsProfileMgr.GetProfileDomainList(Me.ProfileName, lstDomainList)
                        lstDomains.Clear()
                        ' The stored list is merged into the list box, skipping names already
                        ' shown.
                        For Each sName As String In lstDomainList
                            If lsbDomains.Items.Contains(sName) = False Then
                                lsbDomains.Items.Add(sName)
                            End If
                        Next
                    End If
                End If

                'disable the editing controls
                DisableEditControls(eProfileType)

                ' Removal is allowed only when there is something to remove.
                If lsbDomains.Items.Count > 0 Then
                    cmdRemove.Enabled = True
                Else
                    cmdRemove.Enabled = False
                End If

            End If
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, cModuleFileName, "LoadProfileDetails", "")
        End Try
    End Sub

    ''' <summary>
    ''' Locks the profile name and, in edit mode, disables the source that the stored profile does
    ''' not use, so an existing profile cannot switch between an imported file and a manual list.
    ''' </summary>
    Public Function DisableEditControls(ByVal ProfileType As DomainProfile.DomainProfileTypeEnum) As Boolean
        Try

            ' Runs in any mode, so the name becomes read-only whenever this method is called.
            ProfileNameTextBox.ReadOnly = True

            If Me.DomainProfileMode = DomainProfile.DomainProfileCreationDispositionEnum.spDispositionEditExisting Then
                If ProfileType = DomainProfile.DomainProfileTypeEnum.spTypeImportedComputerList Then
                    DomainNameGroup.Enabled = False
                    DomainNameOption.Enabled = False
                    ImportFileGroup.Enabled = True
                    ImportOption.Enabled = True
                Else
                    DomainNameGroup.Enabled = True
                    DomainNameOption.Enabled = True
                    ImportFileGroup.Enabled = False
                    ImportOption.Enabled = False
                End If
            End If

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, cModuleFileName, "DisableEditControls", "")

        End Try
    End Function


    Private Sub grpImportFile_Enter(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles ImportFileGroup.Enter

    End Sub
End Class
End Namespace
