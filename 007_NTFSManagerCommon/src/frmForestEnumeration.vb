' Collects a global catalog or domain controller name and a choice between the current logon and
' alternate credentials, then connects to the forest and saves the connection. Load fills the user
' list from ProfileManagment, matches the credential controls to chkConnectas, and in edit mode
' prefills everything from ConnectInfo. cmdOK_Click validates on the UI thread, then starts the
' "MakeConnection" process on Updater. Updater's ProcessStart handler runs ConnectToDCWithUpdater,
' which binds through ADConnectionManager, updates stored profiles, makes sure the settings XML
' exists, saves the connection row and closes with OK only if that save succeeds. Passwords are
' taken from saved profiles or, in edit mode, from ADConnectionManager.ForestTempProfileTable
' keyed by the DC name.
Imports Pelvera.Windows.Application.UI
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

Public Class frmForestEnumeration

#Region "DECLARATIONS"

    ''' <summary>
    ''' Placed in lblDescription when the form loads.
    ''' </summary>
    Public Const DESCRIPTION As String = "Specify a Domain Controller name." & _
                                  "The DC Name will be used to retrieve domains " & _
                                  "present in the forest." & _
                                  "Check 'Log on using current user' to specify alternate " & _
                                  "credentials for connecting to the forest."
    ''' <summary>
    ''' Passed to WriteToLog by every catch block in this form as the source tag, together with the
    ''' failing method's name.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSMANAGER-Main-frmEnumeration"

#End Region

#Region "ENUMS"

    ''' <summary>
    ''' Compared against ConnectInfo.OperationMode: Edit prefills the form, makes the server name
    ''' read-only and is passed on as the edit flag to SaveInForestConnectionTable.
    ''' </summary>
    Public Enum Mode
        Create
        Edit
    End Enum

#End Region

#Region "VARIABLES"

    ''' <summary>
    ''' Declared WithEvents so Updater_ProcessStart can handle its ProcessStart event; its UpdaterUI
    ''' is handed to ADConnectionManager so status and progress show while connecting.
    ''' </summary>
    Private WithEvents Updater As New ProcessStatusUpdater(False)
    ''' <summary>
    ''' Backs OperationMode; edit detection in this form reads ConnectInfo.OperationMode, not this
    ''' value.
    ''' </summary>
    Private mOMode As Integer
    ''' <summary>
    ''' Target of AddNewRowToGrid, which needs at least three columns here; if it is unset when rows
    ''' are added, the exception is caught and logged.
    ''' </summary>
    Private m_hiddenGrid As DataGridView
    ''' <summary>
    ''' Nothing means a new connection; it must be set before the form loads for edit mode to be
    ''' detected.
    ''' </summary>
    Private m_connectInfo As ForestConnectSelInfo
    ''' <summary>
    ''' Handed to ADConnectionManager.GetADDomainListUsingContext as its first argument.
    ''' </summary>
    Dim m_bCleanUp As Boolean = False

#End Region

#Region "PROPERTIES"

    Public Property Cleanup() As Boolean
        Get
            Return m_bCleanUp
        End Get
        Set(ByVal value As Boolean)
            m_bCleanUp = value
        End Set
    End Property

    Public Property ConnectInfo() As ForestConnectSelInfo
        Get
            Return m_connectInfo
        End Get
        Set(ByVal value As ForestConnectSelInfo)
            m_connectInfo = value
        End Set
    End Property

    Public Property OperationMode() As Integer
        Get
            Return mOMode
        End Get
        Set(ByVal Value As Integer)
            mOMode = Value
        End Set
    End Property

    Public Property HideGrid() As DataGridView
        Get
            Return m_hiddenGrid
        End Get
        Set(ByVal value As DataGridView)
            m_hiddenGrid = value
        End Set
    End Property

#End Region

#Region "METHODS"

    ''' <summary>
    ''' Order matters: profiles are loaded first, and selecting the current user fills the password.
    ''' The checkbox handler is then called directly because CheckedChanged does not fire when the
    ''' value is unchanged, so this syncs the enabled state. Edit prefill runs last so its user,
    ''' store flag and password override the defaults set above.
    ''' </summary>
    Private Sub frmEnumeratingDomains_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblDescription.Text = DESCRIPTION
        LoadExistingProfiles()
        chkConnectas_CheckedChanged(sender, New EventArgs)
        chkStoreApplet.Checked = True
        If Not ConnectInfo Is Nothing Then
            If ConnectInfo.OperationMode = Mode.Edit Then
                Call MakeEditSelection()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the user list and makes sure the current Windows user is present and selected.
    ''' Example: profiles {"CORP\a"} with current user "CORP\b" gives ["CORP\a", "CORP\b"] with
    ''' index 1 selected. That selection raises cboUserName_SelectedIndexChanged, which loads any
    ''' stored password.
    ''' </summary>
    Public Sub LoadExistingProfiles()
        Dim lstProfiles As New List(Of String)
        Dim index As Integer = 0
        Try
            cboUserName.Items.Clear()
            lstProfiles = ProfileManagment.GetProfiles()
            cboUserName.Items.AddRange(lstProfiles.ToArray)
            If cboUserName.Items.Count > 0 Then
                index = cboUserName.FindStringExact(My.User.Name)
                If index = -1 Then
                    cboUserName.Items.Add(My.User.Name)
                End If
            Else
                cboUserName.Items.Add(My.User.Name)
            End If
            ' After both branches above the current user is in the list, so FindStringExact finds
            ' a match here.
            If cboUserName.Items.Count > 0 Then
                cboUserName.SelectedIndex = cboUserName.FindStringExact(My.User.Name)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingProfiles")
        End Try
    End Sub

    ''' <summary>
    ''' Lists the children of the WinNT: provider, i.e. the domains and workgroups it can see. Index
    ''' 0 holds a placeholder and is selected, so callers must treat index 0 as "no domain chosen".
    ''' </summary>
    Public Sub LoadDomains(ByRef objCombo As ComboBox)
        Dim oRootDSE As DirectoryEntry = Nothing
        Dim oEntry As DirectoryEntry
        Try
            objCombo.Items.Clear()
            objCombo.Items.Add("------SELECT A DOMAIN------")
            oRootDSE = New DirectoryEntry("WinNT:")
            For Each oEntry In oRootDSE.Children
                Try
                    If Not String.IsNullOrEmpty(oEntry.Name.ToString) Then
                        objCombo.Items.Add(oEntry.Name)
                    End If
                Finally
                    ' Each child entry is disposed even when reading its name throws, so
                    ' enumeration failures do not leave directory handles open.
                    oEntry.Dispose()
                End Try
            Next
            If objCombo.Items.Count > 0 Then
                objCombo.SelectedIndex = 0
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDomains")
        Finally
            ' The root entry is released on every path, including after a logged failure.
            If oRootDSE IsNot Nothing Then oRootDSE.Dispose()
            oRootDSE = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same placeholder-at-index-0 pattern as LoadDomains, built from the caller's list with null
    ''' or empty names skipped. A Nothing list throws inside the loop, which is logged and leaves
    ''' only the placeholder with no selection.
    ''' </summary>
    Public Sub LoadDomainControllers(ByRef objCombo As ComboBox, ByVal Dclist As List(Of String))
        Try
            objCombo.Items.Clear()
            objCombo.Items.Add("---SELECT A DOMAIN CONTROLLER---")
            For Each Dc As String In Dclist
                If Not String.IsNullOrEmpty(Dc) Then
                    objCombo.Items.Add(Dc)
                End If
            Next
            If objCombo.Items.Count > 0 Then
                objCombo.SelectedIndex = 0
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDomainControllers")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Checked means connect as the logged-on user, so user name, password and store-profile
    ''' controls are disabled; unchecked enables them for alternate credentials.
    ''' </summary>
    Private Sub chkConnectas_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkConnectas.CheckedChanged
        Try
            cboUserName.Enabled = IIf(chkConnectas.Checked, False, True)
            txtPassword.Enabled = IIf(chkConnectas.Checked, False, True)
            chkStoreApplet.Enabled = IIf(chkConnectas.Checked, False, True)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkConnectas_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Validates, then checks the server by building a DirectoryServer context, with credentials
    ''' only when alternate ones are used. Forest.GetForest throws if the server or credentials are
    ''' rejected; the catch logs it and the profile save and close are skipped. The password here is
    ''' trimmed.
    ''' </summary>
    Private Sub cmkOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim isConnetUserSelected As Boolean = False
        Dim bStoreappletSelected As Boolean = False
        Dim strUserName As String = String.Empty
        Dim bConnected As Boolean = False
        Dim strPassword As String = String.Empty
        Try
            If ValidateConnectionDetails() = False Then Exit Sub
            Dim objContext As DirectoryContext
            Dim objForest As Forest
            Dim strGCSrvName As String = String.Empty
            strGCSrvName = Me.txtDomainName.Text
            If Me.chkConnectas.Checked = True Then
                isConnetUserSelected = True
                strUserName = My.User.Name
            Else
                isConnetUserSelected = False
                strUserName = cboUserName.Text.Trim.ToString
            End If
            If chkStoreApplet.Checked = True Then
                bStoreappletSelected = True
            Else
                bStoreappletSelected = False
            End If
            If isConnetUserSelected = True Then
                strPassword = System.Net.CredentialCache.DefaultNetworkCredentials.Password
            Else
                strPassword = txtPassword.Text.Trim
            End If
            If isConnetUserSelected Then
                objContext = New DirectoryContext(DirectoryContextType.DirectoryServer, strGCSrvName)
            Else
                objContext = New DirectoryContext(DirectoryContextType.DirectoryServer, strGCSrvName, strUserName, strPassword)
            End If
            objForest = Forest.GetForest(objContext)
            ' Cleanup is passed through, so the caller controls that behaviour by setting the
            ' property before OK.
            ADConnectionManager.GetADDomainListUsingContext(Cleanup, False, strGCSrvName, strUserName, strPassword)
            ' A profile is written when storing is requested. When it is not, an already existing
            ' profile is still overwritten so it matches the credentials just used.
            If bStoreappletSelected = True Then
                ProfileManagment.AddProfile(strUserName, strPassword)
            Else
                If ProfileManagment.IsProfileExists(strUserName) = True Then
                    ProfileManagment.AddProfile(strUserName, strPassword)
                End If
            End If
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmkOK_Click")
        Finally
        End Try
    End Sub

    Private Sub cmkCANCEL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Password lookup order: clear the field, then use the stored profile password if the user has
    ''' a profile. Otherwise, only in edit mode, use column 2 of the temp-table row whose primary
    ''' key is the DC name. Rows.Find needs the table to have a primary key; without one it throws,
    ''' and the exception is logged.
    ''' </summary>
    Private Sub cboUserName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboUserName.SelectedIndexChanged
        Dim dtRow As DataRow
        Try
            If cboUserName.Items.Count > 0 Then
                txtPassword.Clear()
                If Not String.IsNullOrEmpty(cboUserName.Text.ToString) Then
                    If ProfileManagment.IsProfileExists(cboUserName.Text.ToString) = True Then
                        txtPassword.Text = ProfileManagment.GetPasswordForProfile(cboUserName.Text.ToString)
                    Else
                        If ADConnectionManager.ForestTempProfileTable.Rows.Count > 0 Then
                            dtRow = Nothing
                            If Not ConnectInfo Is Nothing Then
                                If ConnectInfo.OperationMode = Mode.Edit Then
                                    dtRow = ADConnectionManager.ForestTempProfileTable.Rows.Find(ConnectInfo.DCName)
                                End If
                            End If
                            If Not dtRow Is Nothing Then
                                txtPassword.Text = dtRow(2).ToString
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboUserName_SelectedIndexChanged")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The server name must be non-blank after trimming, then the credential rules in
    ''' ValidateContextDetails decide. An exception before result is set leaves it False.
    ''' </summary>
    Private Function ValidateConnectionDetails() As Boolean
        Dim result As Boolean = False
        Try
            If String.IsNullOrEmpty(txtDomainName.Text.Trim.ToString) Then
                ShowTip(Me.StatusTip, "Enter a GC Server name.", Me.txtDomainName, "NTFS Security Manager", ToolTipIcon.Info)
                ShowTip(Me.StatusTip, "Enter a GC Server name.", Me.txtDomainName, "NTFS Security Manager", ToolTipIcon.Info)
                result = False
                Return result
            Else
                result = True
            End If
            If ValidateContextDetails() = True Then
                result = True
            Else
                result = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateConnectionDetails")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Current-user mode always passes. Alternate credentials need a non-blank user name that
    ''' IsValidAccountName accepts, then a non-empty password. The password is not trimmed, so a
    ''' spaces-only value passes, and ConnectToDCWithUpdater also uses it untrimmed.
    ''' </summary>
    Public Function ValidateContextDetails() As Boolean
        Dim result As Boolean = False
        Try
            If Me.chkConnectas.Checked = False Then
                If String.IsNullOrEmpty(cboUserName.Text.Trim.ToString) Then
                    ShowTip(Me.StatusTip, "Enter a valid user name in domain\username format.", Me.cboUserName, "NTFS Security Manager", ToolTipIcon.Info)
                    ShowTip(Me.StatusTip, "Enter a valid user name in domain\username format.", Me.cboUserName, "NTFS Security Manager", ToolTipIcon.Info)
                    result = False
                    Return result
                End If
                If IsValidAccountName(cboUserName.Text.Trim.ToString) = True Then
                    result = True
                    If String.IsNullOrEmpty(txtPassword.Text) Then
                        ShowTip(Me.StatusTip, "Password field cannot be empty.", Me.txtPassword, "NTFS Security Manager", ToolTipIcon.Info)
                        ShowTip(Me.StatusTip, "Password field cannot be empty.", Me.txtPassword, "NTFS Security Manager", ToolTipIcon.Info)
                        result = False
                        Return result
                    Else
                        result = True
                    End If
                Else
                    result = False
                    ShowTip(Me.StatusTip, "Enter a valid user name in domain\username format.", Me.cboUserName, "NTFS Security Manager", ToolTipIcon.Info)
                    ShowTip(Me.StatusTip, "Enter a valid user name in domain\username format.", Me.cboUserName, "NTFS Security Manager", ToolTipIcon.Info)
                    Return result
                End If
            Else
                result = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateContextDetails")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Only ensures the settings file exists: when missing, an empty DataSet named
    ''' CONNECTIONPROFILE is written there. It returns True whether or not the file already existed,
    ''' and False only when an exception occurs, such as an unwritable folder.
    ''' </summary>
    Private Function CheckandCreateForestConnectionSettings(ByVal ProfilePath As String, ByVal DomainName As String, ByVal ConnectionTypeID As Integer, ByVal bIsCurrentUser As Boolean, ByVal userName As String, ByVal storeApplet As Boolean, ByVal status As String) As Boolean
        Dim dsConnection As New DataSet("CONNECTIONPROFILE")
        Dim result As Boolean = False
        Try
            If Not System.IO.File.Exists(ProfilePath) Then
                dsConnection.WriteXml(ProfilePath)
                result = True
                Return result
            End If
            result = True
            Return result
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateForestConnectionSettings")
            Return result
        Finally
            dsConnection = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Requires ConnectInfo to be set; Load calls this only in that case. The server name is locked
    ''' so an edit cannot retarget the connection.
    ''' </summary>
    Public Sub MakeEditSelection()
        Dim isServerSetting As Boolean = False
        Try
            If ConnectInfo.OperationMode = Mode.Edit Then
                txtDomainName.Text = ConnectInfo.DCName
                txtDomainName.ReadOnly = True
                ' isServerSetting is False here, so the domain-name label is disabled in edit
                ' mode.
                If isServerSetting = True Then
                    InvalidateEditSelection(True)
                Else
                    InvalidateEditSelection(False)
                End If
                ' Connect False marks a saved alternate-credential connection. Unchecking
                ' chkConnectas raises CheckedChanged, which re-enables the credential controls
                ' before they are filled.
                If ConnectInfo.Connect = False Then
                    chkConnectas.Checked = False
                    cboUserName.Text = ConnectInfo.UserName
                    chkStoreApplet.Checked = ConnectInfo.StoreApplet
                    Call LoadEditPassword()
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeEditSelection")
        End Try
    End Sub

    ''' <summary>
    ''' Rows.Add returns the new row's index, which is used to fill cells 0 to 2 with domain, user
    ''' and password.
    ''' </summary>
    Public Sub AddNewRowToGrid(ByVal DomainName As String, ByVal UserName As String, ByVal Password As String)
        Dim DomainGridRowCount As Integer = 0
        Try
            DomainGridRowCount = HideGrid.Rows.Add()
            HideGrid.Rows(DomainGridRowCount).Cells(0).Value = DomainName
            HideGrid.Rows(DomainGridRowCount).Cells(1).Value = UserName
            HideGrid.Rows(DomainGridRowCount).Cells(2).Value = Password
            HideGrid.Update()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddNewRowToGrid")
        End Try
    End Sub

    ''' <summary>
    ''' Runs from Updater's ProcessStart event, not directly from a button. It gathers credentials
    ''' the same way the validator reads them, binds to the forest, updates profiles for alternate
    ''' credentials only, ensures the settings file exists, then saves the connection row. The form
    ''' closes with OK only when the save returns True; otherwise it stays open. lngPort stays 0 and
    ''' is passed through as the port.
    ''' </summary>
    Public Sub ConnectToDCWithUpdater()
        Dim strForestName As String = String.Empty
        Dim lngPort As Integer = 0
        Dim isConnetUserSelected As Boolean = False
        Dim bStoreappletSelected As Boolean = False
        Dim strUserName As String = String.Empty
        Dim msgStatus As String = String.Empty
        Dim bConnected As Boolean = False
        Dim strPassword As String = String.Empty
        Try
            Updater.OnProcessStatusUpdate("Initializing connection...")
            Updater.OnProcessStatusUpdate("Validating...")
            If chkConnectas.Checked = True Then
                isConnetUserSelected = True
                ' For the current logon the name is My.User.Name; the combo box text is ignored.
                strUserName = My.User.Name
            Else
                isConnetUserSelected = False
                strUserName = cboUserName.Text.Trim.ToString
            End If
            If chkStoreApplet.Checked = True Then
                bStoreappletSelected = True
            Else
                bStoreappletSelected = False
            End If
            msgStatus = "Not Connected"
            If isConnetUserSelected = True Then
                strPassword = System.Net.CredentialCache.DefaultNetworkCredentials.Password
            Else
                strPassword = txtPassword.Text
            End If
            strForestName = txtDomainName.Text
            Updater.OnProcessStatusUpdate("Contacting global catalog server:" + Space(1) + strForestName)
            ' If binding returns False, nothing is saved and the dialog stays open for another
            ' attempt.
            If ADConnectionManager.MakeForestBinding(strForestName, strUserName, strPassword, isConnetUserSelected, Updater.UpdaterUI) = True Then
                msgStatus = "Connected"
                ' Once a password is stored in a profile, the temp-table entry for this server is
                ' removed, so later lookups find the profile first.
                If bStoreappletSelected = True AndAlso Not isConnetUserSelected Then
                    ProfileManagment.AddProfile(strUserName, strPassword)
                    ADConnectionManager.RemoveEntryFromForestTempTable(strForestName)
                Else
                    ' For alternate credentials, an existing profile is overwritten with the password
                    ' just used, even when storing was not requested, so it stays in step with the
                    ' working credentials.
                    If ProfileManagment.IsProfileExists(strUserName) = True AndAlso Not isConnetUserSelected Then
                        ProfileManagment.AddProfile(strUserName, strPassword)
                        ADConnectionManager.RemoveEntryFromForestTempTable(strForestName)
                    End If
                End If
                Updater.OnProcessStatusUpdate("Saving connection details....")
                ' The file lives in the "Settings" folder returned by CurrentPath and is only
                ' created here if missing.
                If CheckandCreateForestConnectionSettings(IO.Path.Combine(CurrentPath("Settings", True), "ForestConnectionDetails.xml"), strForestName, lngPort, isConnetUserSelected, strUserName, bStoreappletSelected, msgStatus) = True Then
                    Dim bIsEditMode As Boolean = False
                    If Not ConnectInfo Is Nothing Then
                        If ConnectInfo.OperationMode = Mode.Edit Then
                            bIsEditMode = True
                        End If
                    End If
                    ' bIsEditMode tells the save to treat this as an edit of the existing
                    ' connection for this server rather than a new entry.
                    If ADConnectionManager.SaveInForestConnectionTable(Updater.UpdaterUI, strForestName, lngPort, isConnetUserSelected, strUserName, bStoreappletSelected, msgStatus, strPassword, bIsEditMode) = True Then
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToDCWithUpdater")
        End Try

    End Sub


    ''' <summary>
    ''' Shows a marquee progress bar, then dispatches on the process name. "MakeConnection" must
    ''' match the name cmdOK_Click passes to StartProcess.
    ''' </summary>
    Private Sub Updater_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles Updater.ProcessStart
        Updater.MarqueeStyle = True
        Updater.ShowProgressBar = True
        Select Case e.ProcessName
            Case "MakeConnection"
                Call ConnectToDCWithUpdater()
        End Select
    End Sub

    ''' <summary>
    ''' Same lookup as cboUserName_SelectedIndexChanged, but runs after MakeEditSelection sets the
    ''' user text. ConnectInfo is read without a Nothing check, so it is only called when
    ''' ConnectInfo is set.
    ''' </summary>
    Public Sub LoadEditPassword()
        Dim dtRow As DataRow
        Try
            If cboUserName.Items.Count > 0 Then
                txtPassword.Clear()
                If Not String.IsNullOrEmpty(cboUserName.Text.ToString) Then
                    If ProfileManagment.IsProfileExists(cboUserName.Text.ToString) = True Then
                        ' The profile is found by the combo text, but its password is read through
                        ' SelectedItem; if that throws, the field stays cleared and the error is
                        ' logged.
                        txtPassword.Text = ProfileManagment.GetPasswordForProfile(cboUserName.SelectedItem.ToString)
                    Else
                        If ADConnectionManager.ForestTempProfileTable.Rows.Count > 0 Then
                            dtRow = Nothing
                            If ConnectInfo.OperationMode = Mode.Edit Then
                                dtRow = ADConnectionManager.ForestTempProfileTable.Rows.Find(ConnectInfo.DCName)
                            End If
                            If Not dtRow Is Nothing Then
                                txtPassword.Text = dtRow(2).ToString
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadEditPassword")
        End Try
    End Sub

    ''' <summary>
    ''' Changes only the label's enabled state; the text box is locked separately through ReadOnly.
    ''' </summary>
    Public Sub InvalidateEditSelection(ByVal isEnabled As Boolean)
        Try
            lblDomainName.Enabled = isEnabled
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditSelection")
        End Try
    End Sub

    ''' <summary>
    ''' Opens a topic in the compiled help file next to the executable, using hh.exe with the
    ''' file::/topic syntax.
    ''' </summary>
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        System.Diagnostics.Process.Start("hh.exe", System.Windows.Forms.Application.StartupPath + "\NTFS Security Auditor.chm::/HowdoI/Profile Manager/Profile_Manager_Settings.htm")
    End Sub

    ''' <summary>
    ''' Validation runs here on the UI before the connection starts; StartProcess raises
    ''' ProcessStart, which runs ConnectToDCWithUpdater.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If ValidateConnectionDetails() = False Then Exit Sub
        Updater.StartProcess(Nothing, "MakeConnection", Nothing)
    End Sub

#End Region

End Class
