' Manages saved user/group scan profiles through a list box whose entries come from the profile
' database. It lets the user create, edit, preview and delete profiles. Every action shares one
' UserProfileInfo object: ResetPreviousItems restores its defaults, the edit paths fill it from
' the database, and it is handed to a modal frmAccountProfile dialog. ReLoadProfiles rebuilds the
' list, which shows a placeholder entry when no profiles exist. EnableButtons keys off that
' placeholder to gate the Edit, Delete and Preview buttons. Errors are caught and written to the
' log file named by the shared object.
Imports NTFSManagerCommon
Imports ShareSelection

Namespace NTFSManagerDomainScanner
Public Class frmUserProfiles

    ''' <summary>
    ''' Passed as the module tag in every log entry written by this form.
    ''' </summary>
    Public Const MODULE_NAME As String = "frmUserProfiles"""
    'PURPOSE: Contains the UserProfile System Information
    Private m_UserProfileInfoObject As UserProfileInfo
    Public Const CAPTION As String = "Scan Profile (Users/Groups)"
    'PURPOSE: Holds the property UserProfileInfoObject
    Public Property UserProfileInfoObject() As UserProfileInfo

        Get
            UserProfileInfoObject = m_UserProfileInfoObject
        End Get
        Set(ByVal Value As UserProfileInfo)
            m_UserProfileInfoObject = Value
        End Set

    End Property


    ''' <summary>
    ''' Selects the first entry when profiles were loaded before the form is shown; otherwise it
    ''' inserts the placeholder so the list is never empty when EnableButtons runs.
    ''' </summary>
    Private Sub frmUserProfiles_Load(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles MyBase.Load

        If lstProfiles.Items.Count > 0 Then
            lstProfiles.SelectedIndex = 0
        End If
        If lstProfiles.Items.Count = 0 Then
            lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
            lstProfiles.SelectedIndex = 0
        End If
        'PURPOSE: Enables or Disables the Edit,Delete and Preview buttons 
        EnableButtons()

    End Sub

    ''' <summary>
    ''' The buttons are enabled only when a real profile is selected, so Delete, Edit and Preview
    ''' are never reachable while the placeholder entry is showing.
    ''' </summary>
    Public Sub EnableButtons()

        Try
            Dim bButtonState As Boolean = False

            ' This repeats the empty-list guard so the method is correct on its own, even when
            ' called after the list was cleared elsewhere.
            If lstProfiles.Items.Count = 0 Then
                lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
            End If

            If lstProfiles.Items.Count > 0 Then
                ' The exact placeholder text is the only marker of an empty list, so this string
                ' must match the one added in the Load event and in LoadExistingProfiles. If the
                ' list has items but none is selected, SelectedItem is Nothing and the Catch below
                ' logs the resulting exception.
                If lstProfiles.SelectedItem.ToString() = "No profiles available. Please Click New to create a profile..." Then
                    bButtonState = False
                Else
                    bButtonState = True
                End If
            End If

            DeleteButton.Enabled = bButtonState
            PreviewButton.Enabled = bButtonState
            EditButton.Enabled = bButtonState

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(UserProfileInfoObject.ErrorLogFileName, Err.Number, _
                           Err.Description, MODULE_NAME, "EnableButtons", String.Empty)
        End Try

    End Sub

    'PARAMETERS: ByVal VarProfile as System.Collections.Generic.List(Of String)
    Public Sub LoadExistingProfiles(ByVal VarProfile As System.Collections.Generic.List(Of String))

        Try

            Dim VarList As String

            ' Clears and refills the list from the given names. With ["A","B"] the list shows A
            ' and B with A selected; with an empty list the placeholder is added and selected.
            lstProfiles.Items.Clear()

            For Each VarList In VarProfile
                lstProfiles.Items.Add(VarList)
            Next

            If lstProfiles.Items.Count = 0 Then
                lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
            End If

            ' This also runs after the placeholder is added, so index 0 is selected in both cases.
            If lstProfiles.Items.Count > 0 Then
                lstProfiles.SelectedIndex = 0
            End If

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(UserProfileInfoObject.ErrorLogFileName, Err.Number, _
                           Err.Description, MODULE_NAME, "LoaDExistingProfiles", String.Empty)
        End Try

    End Sub


    ''' <summary>
    ''' Resets the shared object to create mode before opening the dialog, so settings from an
    ''' earlier edit do not carry over into a new profile.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewButton.Click

        Try

            ResetPreviousItems(UserProfileInfoObject)
            Dim objAccount As New frmAccountProfile(UserProfileInfoObject)
            objAccount.ShowDialog()
            If objAccount.DialogResult = Windows.Forms.DialogResult.OK Then
                MessageBox.Show("Profile created successfully.", frmUserProfiles.CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            objAccount = Nothing
            ' Reloads even when the dialog was cancelled, so the list always matches the database
            ' after the dialog closes.
            ReLoadProfiles()

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(m_UserProfileInfoObject.ErrorLogFileName, Err.Number, _
                           Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        End Try
    End Sub

    'PARAMETERS: ByRef strNewProfileName as System.String
    Public Sub CreateNewAccountProfile(ByRef strNewProfileName As String)
        Try

            ' The ByRef name is assigned only when the dialog returns OK; otherwise the caller's
            ' value is left unchanged. ProfileName was set to empty by the reset, so the value
            ' passed back is whatever the dialog left in the shared object.
            ResetPreviousItems(UserProfileInfoObject)
            Dim objAccount As New frmAccountProfile(UserProfileInfoObject)
            If objAccount.ShowDialog() = Windows.Forms.DialogResult.OK Then
                strNewProfileName = UserProfileInfoObject.ProfileName
            End If
            objAccount = Nothing
            ReLoadProfiles()

        Catch ex As Exception
            ScanUtilities.WriteToLogFile(m_UserProfileInfoObject.ErrorLogFileName, Err.Number, _
                           Err.Description, MODULE_NAME, "CreateNewAccountProfile", String.Empty)
        End Try

    End Sub

    'PARAMETERS: ByVal profileName as System.String
    Public Function EditProfile(ByVal profileName As String) As Boolean

        '***Selecting the Edit Option will display the Current Profile Property
        Dim objuserAccountColl As New Dictionary(Of String, List(Of String))
        ' The result is True only when the dialog closes with OK. An empty or Nothing name returns
        ' False without opening anything.
        Dim bResult As Boolean = False

        Try
            If Not String.IsNullOrEmpty(profileName) Then

                ' The reset must come first because it clears SelectedUserAccounts and sets create
                ' mode. The steps that follow then switch the object to edit mode and attach the
                ' freshly loaded accounts.
                ResetPreviousItems(UserProfileInfoObject)
                ScanUtilities.GetUserProfileSavedAccounts(profileName, UserProfileInfoObject.DatabasePath, _
                                            objuserAccountColl, UserProfileInfoObject.ErrorLogFileName)
                UserProfileInfoObject.SelectedUserAccounts = objuserAccountColl
                UserProfileInfoObject.OperationMode = UserProfileInfo.Modes.Edit
                UserProfileInfoObject.ProfileName = profileName
                ' ProfileName is set before this call, and the saved settings are loaded into the
                ' same object the dialog will display.
                ScanUtilities.GetSavedUserProfilesDetails(profileName, UserProfileInfoObject.DatabasePath, UserProfileInfoObject, _
                                            UserProfileInfoObject.ErrorLogFileName)
                Dim objAccount As New frmAccountProfile(UserProfileInfoObject)
                ' For the name "Admins" the title becomes "Scan Profile (Users/Groups)- Admins".
                objAccount.Text = "Scan Profile (Users/Groups)-" & Space(1) & profileName
                Dim objResult As DialogResult = objAccount.ShowDialog()
                If objResult = Windows.Forms.DialogResult.OK Then
                    bResult = True
                End If
                objAccount = Nothing
            End If
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(m_UserProfileInfoObject.ErrorLogFileName, Err.Number, _
                           Err.Description, MODULE_NAME, "EditProfile", String.Empty)
        End Try
        Return bResult

    End Function


    'PARAMETERS: ByVal objUserProfileInfoObject as NTFSManagerDomainScanner.UserProfileInfo
    Public Sub ResetPreviousItems(ByVal objUserProfileInfoObject As UserProfileInfo)

        '*****It will clears the variables 
        Try

            ' These are the defaults for a new profile: all three account types are included, the
            ' mode is Create, the profile type is Server, and the names and selections are empty.
            ' The object is changed in place, so every holder of it sees the reset.
            objUserProfileInfoObject.IsGlobalGroup = True
            objUserProfileInfoObject.IsLocalGroup = True
            objUserProfileInfoObject.IsUserAccount = True
            objUserProfileInfoObject.OperationMode = UserProfileInfo.Modes.Create
            objUserProfileInfoObject.ProfileName = String.Empty
            objUserProfileInfoObject.ScanProfileMode = UserProfileInfo.ProfileType.Server
            objUserProfileInfoObject.SelectedScanProfileName = String.Empty
            objUserProfileInfoObject.SelectedServers.Clear()
            objUserProfileInfoObject.SelectedUserAccounts.Clear()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, _
                       MODULE_NAME, "ResetPreviousItems")
        End Try

    End Sub

    ''' <summary>
    ''' Fetches the saved profile names from the database at DatabasePath, refills the list and then
    ''' re-evaluates the button states, in that order, because EnableButtons reads the new
    ''' selection.
    ''' </summary>
    Public Sub ReLoadProfiles()

        Dim varSavedProfile As New System.Collections.Generic.List(Of String)
        ScanUtilities.GetUserSavedProfileListFromDB(UserProfileInfoObject.DatabasePath, varSavedProfile, UserProfileInfoObject.ErrorLogFileName)
        LoadExistingProfiles(varSavedProfile)
        EnableButtons()

    End Sub

    Private Sub CmdClose_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles CloseButton.Click

        '**This Event will trigger by selection the CmdClose button
        '**By selecting the close button it will close the Form..
        Me.Close()

    End Sub

    Public Sub New()


        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' The info object is stored before the designer components are built. The parameterless
    ''' constructor leaves it Nothing, so callers of that constructor must set UserProfileInfoObject
    ''' before any action reads DatabasePath from it.
    ''' </summary>
    Public Sub New(ByVal objuserprof As UserProfileInfo)

        UserProfileInfoObject = objuserprof

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles DeleteButton.Click

        '******Deleting the current profile selected in the Lists box
        '****** A message box will be displayed with the 
        '****** Profile Name and when clicking YES the record will be deleted
        Try

            ' Each guard skips the action when the list is empty, nothing is selected, or the text
            ' is empty. Nothing is deleted unless the user answers Yes.
            If lstProfiles.Items.Count > 0 Then
                If Not (lstProfiles.SelectedItem Is Nothing) Then
                    If Not String.IsNullOrEmpty(lstProfiles.SelectedItem.ToString()) Then
                        If MessageBox.Show("Do you want to delete profile" & _
                                           Space(1) & "'" & lstProfiles.SelectedItem.ToString() & "'" & "?", _
                                           CAPTION, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                            'PURPOSE: Method used to delete the selected profiles from the database
                            DeleteProfileFromDB(UserProfileInfoObject.DatabasePath, lstProfiles.SelectedItem.ToString(), _
                                           UserProfileInfoObject.ErrorLogFileName)
                            ' Reloads so the deleted name disappears and the placeholder appears
                            ' if it was the last profile.
                            ReLoadProfiles()
                        End If
                    End If
                End If
            End If

            ' This runs whether or not anything was deleted, so the button states stay in step
            ' with the current selection.
            EnableButtons()
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(UserProfileInfoObject.ErrorLogFileName, Err.Number, _
                           Err.Description, MODULE_NAME, "SaveProfileInDB", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Removes one profile by name from both profile tables. It uses VB's On Error handling: any
    ''' failure jumps to ErrorHandler, which logs it and resumes at CleanUp, so the cleanup code
    ''' runs on both success and failure.
    ''' </summary>
    Private Function DeleteProfileFromDB(ByVal strDatabasePath As String, ByVal strProfileName As String, _
                                         ByVal strErrorLogFile As String) As Boolean
        On Error GoTo ErrorHandler
        Dim bResult As Boolean
        Dim bConnected As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        bResult = False
        bConnected = False
        Dim strDetailsTable As String = String.Empty
        Dim strProfilesTable As String = String.Empty

        ' The back end selects both the connection routine and the table names. The MDB back end
        ' uses the plain table names, while the other back end uses SCPRUSER-prefixed names.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            bConnected = mGlob.OpenConnection(objConnection, strDatabasePath)
            strDetailsTable = "[tblUserSavedProfileDetails]"
            strProfilesTable = "[tblUserSavedProfiles]"
        Else
            bConnected = mGlob.OpenDBConnectionEx(objConnection, strDatabasePath)
            strDetailsTable = "[SCPRUSERtblUserSavedProfileDetails]"
            strProfilesTable = "[SCPRUSERtblUserSavedProfiles]"
        End If

        If bConnected Then
            ' Detail rows are removed before the parent profile row. The name is wrapped by
            ' mGlob.Quotes before being concatenated into the SQL text.
            objConnection.Execute("DELETE FROM " & strDetailsTable & " WHERE [Profile Name] = " & NTFSManagerCommon.mGlob.Quotes(strProfileName), , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            objConnection.Execute("DELETE FROM " & strProfilesTable & " WHERE [Profile Name] = " & NTFSManagerCommon.mGlob.Quotes(strProfileName), , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objConnection)
            Else
                mGlob.CloseDBConnectionEx(objConnection)
            End If
        End If

' CleanUp sets the return value and closes any handles that are still open, using the close
' routine that matches the current back end.
CleanUp:
        DeleteProfileFromDB = bResult
        If objRecordset IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(objRecordset, True)
            Else
                mGlob.CloseRecordsetEx(objRecordset)
            End If
        End If
        If objConnection IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objConnection)
            Else
                mGlob.CloseDBConnectionEx(objConnection)
            End If
        End If
        Exit Function

' The error is logged only when a log file name was supplied. Execution then resumes at CleanUp
' instead of leaving the function early.
ErrorHandler:
        If Not NTFSManagerCommon.mGlob.ISEmpty(strErrorLogFile) Then
            ScanUtilities.WriteToLogFile(strErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "SaveProfileInDB", Nothing)
        End If
        bResult = False
        Resume CleanUp
    End Function


    Private Sub cmdPreview_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles PreviewButton.Click

        '***** Preview command button is enabled only when a user Profile is been selected in the 
        '*****  lists box it will display the profile Details..
        Dim objuserAccountColl As New Dictionary(Of String, List(Of String))

        Dim objPreview As ReportHostsForm
        Try
            If lstProfiles.Items.Count > 0 Then
                If Not (lstProfiles.SelectedItem Is Nothing) Then
                    If Not String.IsNullOrEmpty(lstProfiles.SelectedItem.ToString()) Then
                        ' Preview loads only the saved accounts of the selected profile into a
                        ' local dictionary. It does not reset or change the shared info object, so
                        ' it leaves any create or edit state untouched.
                        ScanUtilities.GetUserProfileSavedAccounts(lstProfiles.SelectedItem.ToString(), _
                                                    UserProfileInfoObject.DatabasePath, _
                                                    objuserAccountColl, UserProfileInfoObject.ErrorLogFileName)
                        objPreview = New ReportHostsForm
                        objPreview.Text = "Preview -" & Space(1) & lstProfiles.SelectedItem.ToString()
                        ' The account data is loaded into the report form before ShowDialog,
                        ' because the dialog is modal and blocks until it is closed.
                        objPreview.LoadSelectedUserAccounts(objuserAccountColl, lstProfiles.SelectedItem.ToString())
                        objPreview.ShowDialog()
                        objPreview = Nothing
                    End If
                End If
            End If
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(m_UserProfileInfoObject.ErrorLogFileName, Err.Number, _
                           Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        Finally
            objPreview = Nothing
        End Try

    End Sub

    Private Sub cmdEdit_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles EditButton.Click

        '**Selecting the Edit Option will display the Current Profile Property
        Dim objuserAccountColl As New Dictionary(Of String, List(Of String))
        Dim objProfile As frmAccountProfile
        Try
            If lstProfiles.Items.Count > 0 Then
                If Not (lstProfiles.SelectedItem Is Nothing) Then
                    If Not String.IsNullOrEmpty(lstProfiles.SelectedItem.ToString()) Then

                        ' This follows the same sequence as EditProfile: reset, load accounts,
                        ' switch to edit mode, set the name, then load the saved settings. It
                        ' takes the name from the list selection and reports success in a message
                        ' box instead of returning a flag.
                        ResetPreviousItems(UserProfileInfoObject)
                        ScanUtilities.GetUserProfileSavedAccounts(lstProfiles.SelectedItem.ToString(), UserProfileInfoObject.DatabasePath, _
                                                    objuserAccountColl, UserProfileInfoObject.ErrorLogFileName)

                        UserProfileInfoObject.SelectedUserAccounts = objuserAccountColl
                        UserProfileInfoObject.OperationMode = UserProfileInfo.Modes.Edit
                        UserProfileInfoObject.ProfileName = lstProfiles.SelectedItem.ToString()
                        ScanUtilities.GetSavedUserProfilesDetails(lstProfiles.SelectedItem.ToString(), UserProfileInfoObject.DatabasePath, UserProfileInfoObject, _
                                                    UserProfileInfoObject.ErrorLogFileName)

                        objProfile = New frmAccountProfile(UserProfileInfoObject)
                        ' For the selection "Admins" the dialog title becomes "Scan Profile
                        ' (Users/Groups)- Admins", the same as in EditProfile.
                        objProfile.Text = "Scan Profile (Users/Groups)-" & Space(1) & lstProfiles.SelectedItem.ToString()
                        Dim objResult As DialogResult = objProfile.ShowDialog()
                        If objResult = Windows.Forms.DialogResult.OK Then
                            MessageBox.Show("'" & lstProfiles.SelectedItem.ToString() & "'" & Space(1) & _
                                            "has been updated.", CAPTION, MessageBoxButtons.OK, _
                                            MessageBoxIcon.Information)
                        End If
                        objProfile = Nothing
                    End If
                End If
            End If
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(m_UserProfileInfoObject.ErrorLogFileName, Err.Number, _
                           Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        End Try

    End Sub
End Class
End Namespace
