' Drives a step-by-step wizard in which the user picks servers and user or group accounts for a
' profile, then writes that profile to the database on Finish. The navigator built in the second
' constructor owns the wizard views inside HolderPanel and is given the same UserProfileInfo
' object, which this form reads back when saving. Each ViewActivated event retitles the form and
' enables only the buttons the current view allows. On Finish, existing rows for the profile name
' are deleted first. Then one summary row is inserted per selected server, one more with blank
' host and domain, and one detail row per selected account, each through its own connection to
' either the MDB or the other back end.
Imports NTFSManagerCommon

#Region " Namespace  Information "

Namespace NTFSManagerDomainScanner
#End Region

    Public Class frmAccountProfile

#Region " Constants "

        ''' <summary>
        ''' Step texts for the wizard; the labels on screen are set from the current view's Title
        ''' and Description in the ViewActivated handler.
        ''' </summary>
        Public Const STEP1 As String = "Select servers to view users and groups."
        Public Const STEP2 As String = "Select User/Group Account(s)"
        Public Const DESCRIPTION2 As String = "Select the user and/or group accounts for which you would like to view the permissions on files/folders."
#End Region

#Region " Private Members "

        ''' <summary>
        ''' Declared WithEvents so that _navigator_ViewActivated can handle its ViewActivated event;
        ''' it is assigned only in the constructor that takes a UserProfileInfo.
        ''' </summary>
        Private WithEvents _navigator As Pelvera.Windows.Application.UI.NavigatorBase
        Private strDatabasePath As String
        Private strProfileName As String
        Private objuserprofileObject As UserProfile
        Private objUserProfInfoObject As UserProfileInfo


#End Region

#Region " Properties "

        ''' <summary>
        ''' Profile state shared with ExportWizardNavigator; the Finish handler reads the profile
        ''' name, database path, log file, selected servers and selected accounts from it.
        ''' </summary>
        Public Property UserProfInfoObject() As UserProfileInfo
            Get
                Return Me.objUserProfInfoObject
            End Get
            Set(ByVal value As UserProfileInfo)
                Me.objUserProfInfoObject = value

            End Set
        End Property

#End Region

#Region " Implementation "

#Region " Constructor "

        Public Sub New()

            MyBase.New()

            ' This call is required by the Win Form Designer.
            Me.InitializeComponent()

        End Sub

        ''' <summary>
        ''' The property is set before InitializeComponent, and the navigator is created after it
        ''' because it needs HolderPanel, which exists only once the designer code has run.
        ''' </summary>
        Public Sub New(ByVal objUserInfoObject As UserProfileInfo)


            MyBase.New()

            Me.UserProfInfoObject = objUserInfoObject

            ' This call is required by the Win Form Designer.
            Me.InitializeComponent()


            ' Add any initialization after the InitializeComponent() call.
            Me._navigator = New ExportWizardNavigator(HolderPanel, Me.UserProfInfoObject)


        End Sub
#End Region

#Region " Private Methods "
        ''' <summary>
        ''' Runs each time the navigator shows a view: the header labels take the view's Title and
        ''' Description, and each wizard button follows the matching Supports flag of the view.
        ''' </summary>
        Private Sub _navigator_ViewActivated(ByVal sender As Object, _
       ByVal e As Pelvera.Windows.Application.UI.ViewActivatedEventArgs) _
       Handles _navigator.ViewActivated


            Dim strLabel As String = String.Empty
            ' CurrentStep and MaxStep are zero-based, so CurrentStep 1 with MaxStep 3 gives "Step
            ' 2 of 4: ".
            strLabel = "Step " + CStr(e.CurrentStep + 1) + _
            " of " + CStr(e.MaxStep + 1) + ": "

            Dim objCurrentView As Pelvera.Windows.Application.UI.FormView = _
            CType(e.View, Pelvera.Windows.Application.UI.FormView)

            Me.StepLabel.Text = objCurrentView.Title
            Me.DescriptionLabel.Text = objCurrentView.Description

            strLabel = String.Empty

            If objCurrentView IsNot Nothing Then
                ' The same view object, used through its transition interface, decides which
                ' buttons are valid on this step.
                Dim objTransition As Pelvera.Windows.Application.UI.IWizardViewTransition = e.View


                Me.FinishButton.Enabled = objTransition.SupportsFinish
                Me.CloseButton.Enabled = objTransition.SupportsCancel
                Me.BackButton.Enabled = objTransition.SupportsBack
                Me.NextButton.Enabled = objTransition.SupportsNext

            Else
                Me.FinishButton.Enabled = False
                Me.CloseButton.Enabled = False
                Me.BackButton.Enabled = False
                Me.NextButton.Enabled = True
            End If


        End Sub
#End Region
#Region "Control Event Handlers"
        Private Sub frmExportWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Shows the first wizard view; the ViewActivated handler then sets the labels and
            ' buttons.
            Me._navigator.StartNavigation()

        End Sub
        Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
            ' The navigator decides from the current view whether it can move; the string command
            ' only names the direction.
            Me._navigator.Navigate("next")

        End Sub

        Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackButton.Click
            Me._navigator.Navigate("back")
        End Sub

        Private Sub cmdFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FinishButton.Click
            Dim blnSaved As Boolean = True
            ' Nothing is saved unless Navigate("finish") returns True.
            If Me._navigator.Navigate("finish") Then
                ' Deletes the existing summary and detail rows for this profile name first, so
                ' saving a profile again replaces its rows instead of adding to them; its result
                ' is not combined into blnSaved.
                SaveUserProfileDetails(Me.UserProfInfoObject.ProfileName, Me.UserProfInfoObject.DatabasePath, Me.UserProfInfoObject.ErrorLogFileName)

                'set selected servers
                For Each strKeys As String In Me.UserProfInfoObject.SelectedServers.Keys
                    Dim strdomainname As String = String.Empty
                    ' SelectedServers maps server name to domain name; a server whose domain is
                    ' empty gets no row.
                    Me.UserProfInfoObject.SelectedServers.TryGetValue(strKeys, strdomainname)
                    If Not String.IsNullOrEmpty(strdomainname) Then

                        ' And, not AndAlso, so every save still runs after one fails, and blnSaved
                        ' stays True only if all of them succeed; True, False, True leaves it
                        ' False.
                        blnSaved = SaveProfileInDB(Me.UserProfInfoObject, strdomainname, strKeys) And blnSaved

                    End If
                Next
                ' After the per-server rows, one more summary row with an empty host and domain is
                ' written for the profile.
                blnSaved = SaveProfileInDB(Me.UserProfInfoObject, "", "") And blnSaved

                'set selected useraccounts 
                For Each struserName As String In Me.UserProfInfoObject.SelectedUserAccounts.Keys

                    Dim objList As New List(Of String)
                    ' SelectedUserAccounts maps an account name to a list whose first item is the
                    ' account type and whose second is its host; SaveUserName reads both from that
                    ' list.
                    Me.UserProfInfoObject.SelectedUserAccounts.TryGetValue(struserName, objList)

                    If Not String.IsNullOrEmpty(struserName) Then

                        Dim strType As String = String.Empty
                        If (objList.Count > 0) Then
                            strType = objList.Item(0).ToString()
                        End If

                        blnSaved = SaveUserName(Me.UserProfInfoObject.ProfileName, Me.UserProfInfoObject, struserName, objList) And blnSaved
                    End If
                Next

                ' Set only when every save call wrote its row; after a failed insert the dialog
                ' stays open and the error is in the error log, when one is set.
                If blnSaved Then Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        End Sub

        Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
            ' Closes without saving; no delete or insert runs from this path.
            Me.Close()
        End Sub
#End Region
#Region " Save User Profile Details"
        ''' <summary>
        ''' Opens a connection for the configured back end and deletes the profile's rows from the
        ''' detail and summary tables, using the tbl tables for MDB and the SCPRUSER-prefixed tables
        ''' otherwise. The first delete uses the strProfileName argument and the second the shared
        ''' object's ProfileName, which are the same value when called from the Finish handler. If
        ''' the connection cannot be opened, nothing is deleted, and the close call runs in either
        ''' case.
        ''' </summary>
        Private Function SaveUserProfileDetails(ByVal strProfileName As String, ByVal strDatabasePath As String, ByVal strErrorLogFile As String) As Boolean
            Dim objConnection As Object = Nothing
            Dim blnSave As Boolean = False
            blnSave = False
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                blnSave = NTFSManagerCommon.mGlob.OpenConnection(objConnection, strDatabasePath)
            Else
                blnSave = NTFSManagerCommon.mGlob.OpenDBConnectionEx(objConnection, strDatabasePath)
            End If
            If blnSave Then

                If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                    objConnection.Execute("DELETE FROM [tblUserSavedProfileDetails] WHERE [Profile Name] = " + NTFSManagerCommon.mGlob.Quotes(strProfileName), , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                    objConnection.execute("DELETE FROM [tblUserSavedProfiles] WHERE [Profile Name] = " + NTFSManagerCommon.mGlob.Quotes(Me.UserProfInfoObject.ProfileName), , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                Else
                    objConnection.Execute("DELETE FROM [SCPRUSERtblUserSavedProfileDetails] WHERE [Profile Name] = " + NTFSManagerCommon.mGlob.Quotes(strProfileName), , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                    objConnection.execute("DELETE FROM [SCPRUSERtblUserSavedProfiles] WHERE [Profile Name] = " + NTFSManagerCommon.mGlob.Quotes(Me.UserProfInfoObject.ProfileName), , NTFSManagerCommon.mGlob.adExecuteNoRecords)
                End If

            End If
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                NTFSManagerCommon.mGlob.CloseConnection(objConnection)
            Else
                NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnection)
            End If

        End Function
#End Region
#Region " Execute Query "
        ''' <summary>
        ''' Runs one statement that returns no records against the chosen back end, opening and
        ''' closing its own connection; strProfileName is not part of the statement.
        ''' </summary>
        Private Function ExecuteQuery(ByVal strDatabasePath As String, ByVal strProfileName As String, ByVal strQuery As String) As Boolean
            Dim blnOpenDB As Boolean
            Dim objConnection As Object = Nothing
            blnOpenDB = False
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                blnOpenDB = NTFSManagerCommon.mGlob.OpenConnection(objConnection, strDatabasePath)
            Else
                blnOpenDB = NTFSManagerCommon.mGlob.OpenDBConnectionEx(objConnection, strDatabasePath)
            End If
            If blnOpenDB Then
                objConnection.Execute(strQuery, , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            End If
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                NTFSManagerCommon.mGlob.CloseConnection(objConnection)
            Else
                NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnection)
            End If

        End Function
#End Region
#Region " Save Profile in DB"
        ''' <summary>
        ''' Inserts one summary row for the profile, tagged with the given host and domain. It
        ''' returns True only after Update completes. Any runtime error jumps to ErrorHandler, which
        ''' logs it when a log file name is set and returns False.
        ''' </summary>
        Private Function SaveProfileInDB(ByVal objUserProfileInfo As UserProfileInfo, ByVal strDomainName As String, ByVal strservername As String) As Boolean
            Dim blnOpenDB As Boolean
            Dim blnSaved As Boolean
            Dim objconnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            On Error GoTo ErrorHandler

            blnSaved = False
            blnOpenDB = False
            Dim blnRecordset As Boolean = False
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                blnOpenDB = NTFSManagerCommon.mGlob.OpenConnection(objconnection, objUserProfileInfo.DatabasePath)
            Else
                blnOpenDB = NTFSManagerCommon.mGlob.OpenDBConnectionEx(objconnection, objUserProfileInfo.DatabasePath)
            End If
            If blnOpenDB Then


                If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                    ' WHERE 1=2 matches no rows, so the recordset opens empty and carries only the
                    ' table's columns, ready for AddNew.
                    blnRecordset = NTFSManagerCommon.mGlob.OpenRecordSet(objRecordset, _
                    "SELECT * FROM [tblUserSavedProfiles] WHERE 1=2", _
                    objconnection, 0, 3)
                Else
                    blnRecordset = NTFSManagerCommon.mGlob.OpenRecordsetEx(objconnection, objRecordset, _
                    "SELECT * FROM [SCPRUSERtblUserSavedProfiles] WHERE 1=2")
                End If
                If blnRecordset Then
                    objRecordset.AddNew()
                    objRecordset("Profile Name") = objUserProfileInfo.ProfileName
                    objRecordset("Profile Type") = objUserProfileInfo.ScanProfileMode

                    ' An empty or Nothing scan profile name is stored as an empty string rather
                    ' than left unset.
                    If (Not String.IsNullOrEmpty(objUserProfileInfo.SelectedScanProfileName)) Then
                        objRecordset("Scan Profile Name") = objUserProfileInfo.SelectedScanProfileName

                    Else
                        objRecordset("Scan Profile Name") = String.Empty
                    End If

                    objRecordset("Version") = objUserProfileInfo.ProductVersion
                    objRecordset("Is UserAccount") = objUserProfileInfo.IsUserAccount
                    objRecordset("Is LocalGroup") = objUserProfileInfo.IsLocalGroup
                    objRecordset("Is GlobalGroup") = objUserProfileInfo.IsGlobalGroup
                    ' The host gets the server name and the domain gets the domain name, which is
                    ' how the Finish handler passes them; both are empty for the extra row.
                    objRecordset("Host Name") = strservername
                    objRecordset("Domain Name") = strDomainName

                    objRecordset.Update()
                    blnSaved = True
                End If
            End If

            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                NTFSManagerCommon.mGlob.CloseConnection(objconnection)
            Else
                NTFSManagerCommon.mGlob.CloseDBConnectionEx(objconnection)
            End If

' Reached both on normal completion and through Resume from ErrorHandler, so the recordset and
' connection are released on every path and the result is taken from blnSaved.
ExitFunction:
            SaveProfileInDB = blnSaved
            If objRecordset IsNot Nothing Then
                If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                    NTFSManagerCommon.mGlob.CloseRecordset(objRecordset, True)
                Else
                    NTFSManagerCommon.mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If
            If objconnection IsNot Nothing Then
                If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                    NTFSManagerCommon.mGlob.CloseConnection(objconnection)
                Else
                    NTFSManagerCommon.mGlob.CloseDBConnectionEx(objconnection)
                End If
            End If
            Exit Function
ErrorHandler:
            'Error Handler
            If Not NTFSManagerCommon.mGlob.ISEmpty(objUserProfileInfo.ErrorLogFileName) Then
                ShareSelection.ScanUtilities.WriteToLogFile(objUserProfileInfo.ErrorLogFileName, Err.Number, _
                Err.Description, "mfunctions-DomainScanner", "SaveProfileInDB")
            End If

            blnSaved = False

            ' Resume clears the error state and continues at the cleanup label, which then returns
            ' False.
            Resume ExitFunction

        End Function
#End Region
#Region " Save Username "
        ''' <summary>
        ''' Inserts one detail row linking the profile to one account. The profile name comes from
        ''' objUserProfileInfo, not from strProfileName, and the database path comes from the form's
        ''' own profile object. For example, a list {"User", "\\SRV01"} stores Account Type "User"
        ''' and Host Name "SRV01".
        ''' </summary>
        Private Function SaveUserName(ByVal strProfileName As String, ByVal objUserProfileInfo As UserProfileInfo, ByVal strAccountname As String, ByVal objvalue As List(Of String)) As Boolean
            Dim blnOpenDB As Boolean
            Dim blnSaved As Boolean
            Dim objconnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            On Error GoTo ErrorHandler

            blnSaved = False
            blnOpenDB = False
            Dim blnRecordset As Boolean = False
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                blnOpenDB = NTFSManagerCommon.mGlob.OpenConnection(objconnection, Me.objUserProfInfoObject.DatabasePath)
            Else
                blnOpenDB = NTFSManagerCommon.mGlob.OpenDBConnectionEx(objconnection, Me.objUserProfInfoObject.DatabasePath)
            End If
            If blnOpenDB Then


                If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                    ' The same empty-recordset query as in SaveProfileInDB, here against the
                    ' detail table, so AddNew has the columns without loading any rows.
                    blnRecordset = NTFSManagerCommon.mGlob.OpenRecordSet(objRecordset, _
                    "SELECT * FROM [tblUserSavedProfileDetails] WHERE 1=2", _
                    objconnection, 0, 3)
                Else
                    blnRecordset = NTFSManagerCommon.mGlob.OpenRecordsetEx(objconnection, objRecordset, _
                    "SELECT * FROM [SCPRUSERtblUserSavedProfileDetails] WHERE 1=2")
                End If
                If blnRecordset Then

                    Dim strAccountType As String = String.Empty
                    Dim strDomainName As String = String.Empty
                    Dim strHostName As String = String.Empty
                    objRecordset.AddNew()
                    objRecordset("Profile Name") = objUserProfileInfo.ProfileName
                    objRecordset("Profile Type") = objUserProfileInfo.ScanProfileMode
                    If (Not String.IsNullOrEmpty(objUserProfileInfo.SelectedScanProfileName)) Then
                        objRecordset("Scan Profile Name") = objUserProfileInfo.SelectedScanProfileName

                    Else
                        objRecordset("Scan Profile Name") = String.Empty
                    End If
                    objRecordset("Account Name") = strAccountname

                    ' An empty list leaves both type and host empty, and the row is still written
                    ' with blank values.
                    If objvalue.Count > 0 Then
                        strAccountType = objvalue.Item(0).ToString()

                        ' Only a list with two or more items supplies a host; a one-item list
                        ' leaves Host Name empty.
                        If objvalue.Count >= 2 Then
                            strDomainName = objvalue.Item(1).ToString()
                        End If

                        ' A leading double backslash is stripped, so only the name after it is
                        ' stored.
                        If (strDomainName.StartsWith("\\")) Then

                            strDomainName = strDomainName.Remove(0, 2)
                        End If
                    End If

                    If Not String.IsNullOrEmpty(strAccountType) Then

                        objRecordset("Account Type") = strAccountType
                    Else
                        objRecordset("Account Type") = String.Empty
                    End If

                    If Not String.IsNullOrEmpty(strDomainName) Then

                        objRecordset("Host Name") = strDomainName
                    Else
                        objRecordset("Host Name") = String.Empty
                    End If
                    objRecordset.Update()
                    blnSaved = True
                End If
            End If

            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                NTFSManagerCommon.mGlob.CloseConnection(objconnection)
            Else
                NTFSManagerCommon.mGlob.CloseDBConnectionEx(objconnection)
            End If

' Shared exit for both the normal path and the error path; the result is set from blnSaved before
' the cleanup runs.
ExitFunction:
            SaveUserName = blnSaved
            If objRecordset IsNot Nothing Then
                If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                    NTFSManagerCommon.mGlob.CloseRecordset(objRecordset, True)
                Else
                    NTFSManagerCommon.mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If
            If objconnection IsNot Nothing Then
                If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                    NTFSManagerCommon.mGlob.CloseConnection(objconnection)
                Else
                    NTFSManagerCommon.mGlob.CloseDBConnectionEx(objconnection)
                End If
            End If
            Exit Function
ErrorHandler:
            'Error Handler
            If Not NTFSManagerCommon.mGlob.ISEmpty(Me.objUserProfInfoObject.ErrorLogFileName) Then
                ShareSelection.ScanUtilities.WriteToLogFile(Me.objUserProfInfoObject.ErrorLogFileName, Err.Number, _
                Err.Description, "mfunctions-DomainScanner", "SaveUserProfileDetails")
            End If

            blnSaved = False

            Resume ExitFunction

        End Function

#End Region

#End Region

    End Class
End Namespace
