' Shows a dialog that lists saved domain profiles and lets the user create, edit, preview or
' delete one, and optionally choose one. A shared DomainProfile object loads the profiles the
' first time the form is activated, and again after a new profile is created. When no profiles
' exist, a placeholder message becomes the only list item and the edit, delete and preview buttons
' are disabled. Edit and preview open modal forms that receive AppPath, ErrorLogFileName and the
' selected name. The caller sets AppPath, ErrorLogFileName and ShowApply before showing the form,
' and after an OK result reads ProfileName to get the chosen entry.
Imports ShareSelection

Namespace NTFSManagerDomainScanner
Public Class frmDomainProfileManager
    Private Const m_ModuleName As String = "DomScanner-" + "frmDomainProfileManager"
    ''' <summary>
    ''' Placeholder shown as the only list item when there are no profiles; Apply compares the
    ''' selection against it so the placeholder is never returned as a profile name.
    ''' </summary>
    Private Const m_NoProfilesFound As String = "No Profiles available. Please Click New to create a profile..."
    '''''''''''''''''''''''''''''''''''''''''''
    ''Variables
    '''''''''''''''''''''''''''''''''''''''''''

    Private m_AppPath As String
    Private m_ErrorLogFileName As String
    ''' <summary>
    ''' Set on the first Activated event so the list is loaded once, not each time the form regains
    ''' focus.
    ''' </summary>
    Private m_Initialized As Boolean = False
    ''' <summary>
    ''' True while the list box holds only the placeholder entry.
    ''' </summary>
    Private m_EmptyProfile As Boolean = False
    ''' <summary>
    ''' Shared profile helper, re-initialized with AppPath and ErrorLogFileName before each load or
    ''' delete.
    ''' </summary>
    Private m_objDomainProfile As New DomainProfile
    Private m_ShowApplyButton As Boolean = False
    ''' <summary>
    ''' Receives the selected list entry when Apply succeeds; read back through ProfileName.
    ''' </summary>
    Private m_ProfilePath As String = String.Empty

    Public Sub New()
        InitializeComponent()
    End Sub
    Public Property ProfileName() As String
        Get
            Return m_ProfilePath
        End Get
        Set(ByVal value As String)
            m_ProfilePath = value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before the form is first activated, because Activated copies it to the Apply
    ''' button's visibility only once.
    ''' </summary>
    Public Property ShowApply() As Boolean
        Get
            Return m_ShowApplyButton
        End Get
        Set(ByVal value As Boolean)
            m_ShowApplyButton = value
        End Set
    End Property
    Friend Property AppPath() As String
        Get
            Return m_AppPath
        End Get
        Set(ByVal value As String)
            m_AppPath = value
        End Set
    End Property
    Friend Property ErrorLogFileName() As String
        Get
            Return m_ErrorLogFileName
        End Get
        Set(ByVal value As String)
            m_ErrorLogFileName = value
        End Set
    End Property

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        Dim intIndex As Int16
        On Error GoTo ErrHandler
        ' The placeholder entry counts as an item, so it passes these checks too.
        If ProfilesListBox.Items.Count > 0 Then
            If ProfilesListBox.SelectedIndex <> -1 Then
                Dim strDelItem As String = ProfilesListBox.SelectedItems(0).ToString
                ' DefaultButton2 makes No the default, so pressing Enter does not delete.
                If MsgBox("Do you want to delete profile " & NTFSManagerCommon.mGlob.Quotes(strDelItem) & "?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Domain Profile") = MsgBoxResult.Yes Then
                    m_objDomainProfile.Initialize(AppPath, ErrorLogFileName, "")
                    ' The index is saved before removal so a neighbouring entry can be selected
                    ' afterwards.
                    intIndex = CShort(ProfilesListBox.SelectedIndex)
                    ' The entry leaves the list only when the helper reports a successful delete;
                    ' on failure the list is unchanged.
                    If m_objDomainProfile.DeleteProfile(strDelItem) Then
                        ProfilesListBox.Items.RemoveAt(intIndex)
                    End If
                    If ProfilesListBox.Items.Count = 0 Then
                        EnableCommandButtons(False)
                    Else
                        EnableCommandButtons(True)
                        ''Selecting the next item in the list
                        If intIndex = ProfilesListBox.Items.Count Then
                            intIndex -= 1S
                        End If
                        ProfilesListBox.SelectedIndex = intIndex
                    End If
                End If
            End If
        End If
        ' Runs even when the user answered No, and restores the placeholder whenever the list ends
        ' up empty.
        If ProfilesListBox.Items.Count = 0 Then
            ProfilesListBox.Items.Add(m_NoProfilesFound)
            ProfilesListBox.SelectedIndex = 0
            m_EmptyProfile = True
        End If
        Exit Sub
' Logs only when a log file name is set, then leaves the method.
ErrHandler:
        If NTFSManagerCommon.mGlob.ISEmpty(ErrorLogFileName) = False Then
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, m_ModuleName, "cmdDelete_Click", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Runs the new-profile dialog on a temporary DomainProfile, then reloads the whole list so the
    ''' new entry appears, and selects the first item.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewButton.Click
        Try
            Dim objDomainProfile As New DomainProfile
            objDomainProfile.Initialize(AppPath, ErrorLogFileName, "")
            objDomainProfile.ShowDomainNewProfileDialog()
            objDomainProfile = Nothing
            LoadDomainProfiles()
            If ProfilesListBox.Items.Count > 0 Then
                ProfilesListBox.SelectedIndex = 0
                EnableCommandButtons(True)
            Else
                EnableCommandButtons(False)
                ProfilesListBox.Items.Add(m_NoProfilesFound)
                ProfilesListBox.SelectedIndex = 0
                m_EmptyProfile = True
            End If
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, m_ModuleName, "cmdNew_Click", "")
        End Try
    End Sub

    ''' <summary>
    ''' Activated fires each time the form gains focus; the flag limits the setup to the first time.
    ''' </summary>
    Private Sub frmDomainProfileManager_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If m_Initialized = False Then
            m_Initialized = True
            ApplyButton.Visible = m_ShowApplyButton
            LoadDomainProfiles()
            If ProfilesListBox.Items.Count > 0 Then
                ProfilesListBox.SelectedIndex = 0
                EnableCommandButtons(True)
            Else
                EnableCommandButtons(False)
                ProfilesListBox.Items.Add(m_NoProfilesFound)
                ProfilesListBox.SelectedIndex = 0
                m_EmptyProfile = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns on or off the three buttons that need a real profile selected; the return value is
    ''' always Nothing and callers ignore it.
    ''' </summary>
    Private Function EnableCommandButtons(ByVal Bool As Boolean)
        EditButton.Enabled = Bool
        DeleteButton.Enabled = Bool
        PreviewButton.Enabled = Bool
        Return Nothing
    End Function

    ''' <summary>
    ''' Clears the list and refills it from the profile helper, returning True only when the helper
    ''' supplies a list; callers add the placeholder when nothing was loaded.
    ''' </summary>
    Private Function LoadDomainProfiles() As Boolean
        On Error GoTo ErrHandler
        Dim DomainProfilesList As New List(Of String)
        Dim strProfile As String
        LoadDomainProfiles = False
        ProfilesListBox.Items.Clear()
        m_objDomainProfile.Initialize(AppPath, ErrorLogFileName, "")
        If m_objDomainProfile.GetSavedDomainProfiles(DomainProfilesList) Then
            If IsNothing(DomainProfilesList) = False Then
                If m_EmptyProfile Then
                    If ProfilesListBox.Items.Count > 0 Then
                        ProfilesListBox.Items.RemoveAt(0)
                        m_EmptyProfile = False
                    End If
                End If
                For Each strProfile In DomainProfilesList
                    ProfilesListBox.Items.Add(strProfile)
                Next
                LoadDomainProfiles = True
            End If
        End If
ExitFunction:
        Exit Function
' Logs the error if a log file is set, returns False, and resumes at the exit label, which also
' clears the error state.
ErrHandler:
        If NTFSManagerCommon.mGlob.ISEmpty(ErrorLogFileName) = False Then
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, m_ModuleName, "LoadDomainProfiles", Nothing)
        End If
        LoadDomainProfiles = False
        Resume ExitFunction
    End Function

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the preview form modally for the selected entry and disposes of it once it closes.
    ''' </summary>
    Private Sub cmdPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PreviewButton.Click
        Try
            Dim strPreviewProfilePath As String = String.Empty
            Dim frmPreview As DomainProfilePreviewForm
            ' Both operands are evaluated because And does not short-circuit; the selection is
            ' still required before the item is read.
            If ProfilesListBox.Items.Count > 0 And ProfilesListBox.SelectedItems.Count > 0 Then
                strPreviewProfilePath = ProfilesListBox.SelectedItems(0).ToString()
                frmPreview = New DomainProfilePreviewForm
                frmPreview.AppPath = AppPath
                frmPreview.ErrorLogFileName = ErrorLogFileName
                frmPreview.ProfileName = strPreviewProfilePath
                Dim dlg As DialogResult = frmPreview.ShowDialog
                frmPreview.Dispose()
                frmPreview = Nothing
            End If
        Catch
            ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, m_ModuleName, "cmdPreview_Click", Nothing)
        End Try
    End Sub

    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditButton.Click
        On Error GoTo ErrHandler
        Dim strEditProfilePath As String = String.Empty
        Dim frmEdit As frmDomainProfile
        If ProfilesListBox.Items.Count > 0 Then
            If ProfilesListBox.SelectedIndex <> -1 Then
                strEditProfilePath = ProfilesListBox.SelectedItems(0).ToString()
                frmEdit = New frmDomainProfile
                ' Opens the profile form in edit-existing mode for the selected name.
                frmEdit.DomainProfileMode = DomainProfile.DomainProfileCreationDispositionEnum.spDispositionEditExisting
                frmEdit.AppPath = AppPath
                frmEdit.ProfileName = strEditProfilePath
                frmEdit.ErrorLogFileName = ErrorLogFileName
                frmEdit.ShowDialog()
                frmEdit.Dispose()
                frmEdit = Nothing
            End If
        End If
        Exit Sub
ErrHandler:
        If NTFSManagerCommon.mGlob.ISEmpty(m_ErrorLogFileName) = False Then
            ScanUtilities.WriteToLogFile(m_ErrorLogFileName, Err.Number, Err.Description, m_ModuleName, "cmdEdit_Click", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Stores the selected entry and closes with OK, unless the selection is the placeholder
    ''' (compared without regard to case), in which case the form stays open.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click
        Try
            If ProfilesListBox.Items.Count > 0 Then
                If ProfilesListBox.SelectedIndex <> -1 Then
                    m_ProfilePath = ProfilesListBox.SelectedItems(0).ToString()
                    If String.Equals(m_ProfilePath, m_NoProfilesFound, StringComparison.InvariantCultureIgnoreCase) = False Then
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    End If
                End If
            End If
        Catch ex As Exception
            If NTFSManagerCommon.mGlob.ISEmpty(ErrorLogFileName) = False Then
                ScanUtilities.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, m_ModuleName, "cmdApply_Click", Nothing)
            End If
        End Try
    End Sub
End Class
End Namespace
