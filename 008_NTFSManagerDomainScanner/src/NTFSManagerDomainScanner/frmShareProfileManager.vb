' Manages saved share scan profiles: a list box shows the profile names read from the database,
' and buttons create, edit, preview or delete the selected one. A single ShareProfileInfo object,
' given to the constructor, is handed to every frmShareProfile dialog opened here. Its
' OperationMode and ProfileName are reset before a new profile is made, and set to 1 and the
' selected name before an edit. After a change, ReLoadProfiles refills the list and then
' recomputes which buttons are enabled. With no profiles, a fixed placeholder sentence is listed
' and selected, and EnableButtons matches that exact text to disable the per-profile buttons.
Imports NTFSManagerCommon
Imports ShareSelection
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSManagerDomainScanner
Public Class frmShareProfileManager
    ''' <summary>
    ''' Passed to every log call so entries show which form raised them.
    ''' </summary>
    Public Const MODULE_NAME As String = "frmShareProfileManager"

    'Private variables
    Private m_objShareProfileInfo As ShareProfileInfo
    ' Constant Variables
    Public Const CAPTION As String = "Scan Profile (Shares)"
    'Public Property declarations

    Public Property ShareProfObject() As ShareProfileInfo
        Get
            ShareProfObject = m_objShareProfileInfo
        End Get
        Set(ByVal value As ShareProfileInfo)
            m_objShareProfileInfo = value
        End Set
    End Property

    ''' <summary>
    ''' ReLoadProfiles fills the list; selecting index 0 means SelectedItem is not Nothing when
    ''' EnableButtons reads it.
    ''' </summary>
    Private Sub frmShareProfileManager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ReLoadProfiles()


            If lstProfiles.Items.Count > 0 Then
                lstProfiles.SelectedIndex = 0
            End If
            If lstProfiles.Items.Count = 0 Then
                lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
            End If

            EnableButtons()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmShareProfileManager_Load")
        End Try
    End Sub
    ''' <summary>
    ''' Enables Delete, Preview and Edit only when a real profile is selected. For example, a
    ''' selected "Weekly" sets bFlag True, while the lone placeholder leaves it False. If nothing is
    ''' selected, SelectedItem.ToString throws. The error is logged and the buttons keep their
    ''' previous state.
    ''' </summary>
    Public Sub EnableButtons()
        Dim bFlag As Boolean
        Try
            bFlag = False
            If lstProfiles.Items.Count = 0 Then
                lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
            End If
            If lstProfiles.Items.Count > 0 Then
                ' The placeholder is told apart only by this exact string, so it must match the
                ' text added elsewhere in this form.
                If lstProfiles.SelectedItem.ToString() = "No profiles available. Please Click New to create a profile..." Then
                    bFlag = False
                Else
                    bFlag = True
                End If
            End If
            DeleteButton.Enabled = bFlag
            PreviewButton.Enabled = bFlag
            EditButton.Enabled = bFlag

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnableButtons")
        End Try

    End Sub
    ''' <summary>
    ''' Replaces the list contents with the given names and always leaves index 0 selected, which is
    ''' the placeholder when the list is empty.
    ''' </summary>
    Public Sub LoadExistingProfiles(ByVal VarProfile As System.Collections.Generic.List(Of String))
        Dim strProfile As String

        Try
            lstProfiles.Items.Clear()
            For Each strProfile In VarProfile
                lstProfiles.Items.Add(strProfile)
            Next
            If lstProfiles.Items.Count = 0 Then
                lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
            End If
            If lstProfiles.Items.Count > 0 Then
                lstProfiles.SelectedIndex = 0
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoaDExistingProfiles")
        End Try
    End Sub
    ''' <summary>
    ''' Clears the shared object's mode and name so the dialog starts from a blank profile. The list
    ''' is reloaded and success reported only when the dialog returns OK.
    ''' </summary>
    Private Sub CmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewButton.Click
        Try
            Dim objfrm As frmShareProfile
            Dim dRet As DialogResult


            ResetPreviousItems(ShareProfObject)
            objfrm = New frmShareProfile(ShareProfObject)
            objfrm.ShowDialog()
            dRet = objfrm.DialogResult
            objfrm = Nothing
            If dRet = DialogResult.OK Then
                MessageBox.Show("Profile created successfully.", CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Call ReLoadProfiles()
            End If

        Catch ex As Exception
            ' Logs to the shared object's ErrorLogFile, so that object must not be Nothing here.
            ScanUtilities.WriteToLogFile(m_objShareProfileInfo.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the same blank-profile dialog as New, but reloads the list whatever the dialog returns
    ''' and shows no message. The strNewProfileName argument is not read.
    ''' </summary>
    Public Sub CreateNewAccountProfile(ByRef strNewProfileName As String)
        Dim objfrm As frmShareProfile
        Dim dRet As DialogResult

        Try
            ResetPreviousItems(ShareProfObject)
            objfrm = New frmShareProfile(ShareProfObject)
            dRet = objfrm.ShowDialog()
            objfrm = Nothing
            ReLoadProfiles()
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(m_objShareProfileInfo.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "CreateNewAccountProfile", String.Empty)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the dialog closes with OK. An empty or Nothing name skips the dialog
    ''' and returns False. It does not set OperationMode, so the dialog sees whatever value the
    ''' shared object already holds.
    ''' </summary>
    Public Function EditProfile(ByVal profileName As String) As Boolean

        Dim objfrm As frmShareProfile
        Dim dRet As DialogResult
        Dim dict As System.Collections.Generic.Dictionary(Of String, System.Collections.Generic.List(Of String)) = New System.Collections.Generic.Dictionary(Of String, System.Collections.Generic.List(Of String))
        Dim blResult As Boolean = False
        Try
            If Not String.IsNullOrEmpty(profileName) Then
                ' Reads the named profile's stored details from the database, passing the same
                ' shared object that the dialog receives next.
                ScanUtilities.GetSavedShareProfilesDetails(profileName, ShareProfObject.DatabasePath, ShareProfObject, ShareProfObject.ErrorLogFile)

                objfrm = New frmShareProfile(ShareProfObject)
                objfrm.Text = "Scan Profile (Shares)-" & Space(1) & profileName
                dRet = objfrm.ShowDialog()
                If (dRet = DialogResult.OK) Then
                    blResult = True
                End If

                objfrm = Nothing
            End If
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(m_objShareProfileInfo.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "EditProfile", String.Empty)
        End Try
        EditProfile = blResult
    End Function
    ''' <summary>
    ''' Mode 0 with an empty name is the state set before creating a profile; the edit path sets
    ''' mode 1 afterwards.
    ''' </summary>
    Public Sub ResetPreviousItems(ByVal objUserProfileInfoObject As ShareProfileInfo)
        Try
            objUserProfileInfoObject.OperationMode = 0
            objUserProfileInfoObject.ProfileName = String.Empty

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ResetPreviousItems")
        End Try
    End Sub
    ''' <summary>
    ''' Has no handler of its own, so database or list errors rise to the calling event's Try block.
    ''' </summary>
    Public Sub ReLoadProfiles()
        Dim arrofAllProfiles As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)()
        'Reload the profiles
        ScanUtilities.GetShareSavedProfileListFromDB(ShareProfObject.DatabasePath, arrofAllProfiles, ShareProfObject.ErrorLogFile)
        LoadExistingProfiles(arrofAllProfiles)
        EnableButtons()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The object is stored before InitializeComponent, so it is in place by the time Load calls
    ''' ReLoadProfiles.
    ''' </summary>
    Public Sub New(ByVal objuserprof As ShareProfileInfo)

        ShareProfObject = objuserprof

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Deletes only after the user confirms. The list is reloaded then, and EnableButtons runs
    ''' either way, disabling the buttons if the last profile was removed.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        Try
            If lstProfiles.Items.Count > 0 Then
                If Not lstProfiles.SelectedItem Is Nothing Then
                    If Not String.IsNullOrEmpty(lstProfiles.SelectedItem.ToString()) Then

                        If MessageBox.Show("Do you want to delete profile" & Space(1) & "'" & lstProfiles.SelectedItem.ToString() & "'?", CAPTION, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            DeleteShareProfileInDB(ShareProfObject.DatabasePath, lstProfiles.SelectedItem.ToString(), ShareProfObject.ErrorLogFile)
                            Call ReLoadProfiles()
                        End If

                    End If
                End If
            End If

            EnableButtons()
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(ShareProfObject.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "SaveProfileInDB", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Picks the table name and connection routine by back end: OpenConnection for MDB,
    ''' OpenDBConnectionEx otherwise. On any error it jumps to Err_, logs when a log file is given,
    ''' and resumes at Exit_ for cleanup.
    ''' </summary>
    Private Function DeleteShareProfileInDB(ByVal databasePath As String, ByVal ProfileName As String, ByVal ErrorLogFile As String) As Boolean
        On Error GoTo Err_

        Dim bRet As Boolean
        Dim bOpen As Boolean
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        bRet = False
        bOpen = False
        Dim blResult As Boolean = False
        Dim QueryParam As String = String.Empty
        Dim sQueryString As String = String.Empty

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            bOpen = OpenConnection(cn, databasePath)
            QueryParam = "[tblShareSavedProfileDetails]"
        Else
            bOpen = OpenDBConnectionEx(cn, databasePath)
            QueryParam = "[SCPRSHAREtblShareSavedProfileDetails]"
        End If

        If bOpen Then
            ' The profile name goes through Quotes before being placed in the WHERE clause.
            ' adExecuteNoRecords is passed because a DELETE returns no rows.
            cn.Execute("DELETE FROM " & QueryParam & " WHERE [Profile Name] = " & NTFSManagerCommon.mGlob.Quotes(ProfileName), , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(cn)
            Else
                CloseDBConnectionEx(cn)
            End If
        End If
' Reached both after a normal run and through Resume from Err_. Objects still set are closed with
' the routine matching the back end.
Exit_:
        DeleteShareProfileInDB = blResult
        If Not rs Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(rs)
            Else
                CloseRecordsetEx(rs)
            End If
        End If
        If Not cn Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(cn)
            Else
                CloseDBConnectionEx(cn)
            End If
        End If

        Exit Function
Err_:
        ' Logging is skipped when no error log file path is supplied.
        If Not NTFSManagerCommon.mGlob.ISEmpty(ErrorLogFile) Then
            ScanUtilities.WriteToLogFile(ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "DeleteShareProfileInDB", Nothing)
        End If
        blResult = False : Resume Exit_

    End Function

    ''' <summary>
    ''' Loads the saved shares of the selected profile and shows them in a modal ReportHostsForm
    ''' titled with the profile name.
    ''' </summary>
    Private Sub cmdPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewButton.Click
        Dim arrofAllProfiles As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)()
        Dim objfrm As ReportHostsForm
        Try
            If lstProfiles.Items.Count > 0 Then
                If Not lstProfiles.SelectedItem Is Nothing Then
                    If Not String.IsNullOrEmpty(lstProfiles.SelectedItem.ToString()) Then

                        arrofAllProfiles = ScanUtilities.GetProfileSavedShares(lstProfiles.SelectedItem.ToString(), m_objShareProfileInfo.DatabasePath)

                        objfrm = New ReportHostsForm
                        objfrm.Text = "Preview -" & Space(1) & lstProfiles.SelectedItem.ToString()
                        objfrm.LoadSelectedShares(arrofAllProfiles, lstProfiles.SelectedItem.ToString())
                        objfrm.ShowDialog()
                        objfrm = Nothing
                    End If
                End If
            End If
        Catch ex As Exception
            ScanUtilities.WriteToLogFile(m_objShareProfileInfo.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        Finally
            objfrm = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' ResetPreviousItems runs first, then the saved shares, mode 1 and the selected name are put
    ''' on the shared object before the dialog opens, so the dialog edits this profile rather than a
    ''' new one. The list is not reloaded afterwards.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditButton.Click
        Dim savedShares As List(Of ShareDomainWrapper) = New List(Of ShareDomainWrapper)
        Try
            If lstProfiles.Items.Count > 0 Then
                If Not lstProfiles.SelectedItem Is Nothing Then
                    If Not String.IsNullOrEmpty(lstProfiles.SelectedItem.ToString()) Then

                        Dim objfrm As frmShareProfile
                        Dim dRet As DialogResult
                        ResetPreviousItems(ShareProfObject)
                        ' The profile's saved shares replace ShareDomWrapper on the shared object,
                        ' so the dialog starts from what the database holds.
                        savedShares = ScanUtilities.GetShareProfileSavedShares(lstProfiles.SelectedItem.ToString(), ShareProfObject.DatabasePath)
                        ShareProfObject.ShareDomWrapper = savedShares
                        ShareProfObject.OperationMode = 1
                        ShareProfObject.ProfileName = lstProfiles.SelectedItem.ToString()

                        ' Details are read after the mode and name are set, and use the same
                        ' object the dialog gets.
                        ScanUtilities.GetSavedShareProfilesDetails(lstProfiles.SelectedItem.ToString(), ShareProfObject.DatabasePath, ShareProfObject, ShareProfObject.ErrorLogFile)

                        objfrm = New frmShareProfile(ShareProfObject)

                        objfrm.Text = "Scan Profile (Shares)-" & Space(1) & lstProfiles.SelectedItem.ToString()

                        dRet = objfrm.ShowDialog()
                        ' The confirmation appears only on OK. Cancelling leaves the message
                        ' unshown but keeps the values already loaded into the shared object.
                        If (dRet = Windows.Forms.DialogResult.OK) Then
                            MessageBox.Show("'" & lstProfiles.SelectedItem.ToString() & "'" & Space(1) & "has been updated.", CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        objfrm = Nothing
                    End If
                End If
            End If



        Catch ex As Exception
            ScanUtilities.WriteToLogFile(m_objShareProfileInfo.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        End Try
    End Sub
End Class
End Namespace
