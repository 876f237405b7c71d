' A dialog that collects a domain name and either the current Windows identity or alternate
' credentials, checks them, and binds to the domain through ADConnectionManager. Clicking OK runs
' ValidateConnectionDetails, which calls ValidateContextDetails. If both pass, it asks the status
' updater to start a process named "MakeConnection". The updater's ProcessStart event sends that
' name to ConnectToServerWithUpdater, which binds, updates the stored passwords, makes sure the
' settings file exists, saves the connection and closes the form with OK. A caller can set
' ConnectInfo before showing the form; in Edit mode the Load handler fills the domain and
' credentials from it. Passwords for a user name come from the profile store first and from
' ADConnectionManager.TempProfileTable second, looked up by domain.
Imports System.IO
Imports System.Data
Imports System.Drawing
Imports System.Resources
Imports System.ComponentModel
Imports System.Xml
Imports System.DirectoryServices
Public Class frmEnumeration

    '---------------------------------------------------------------
    '	Name	:   frmEnumeration
    '	Purpose	:   Enables the user for selecting the domain
    ' 			    and making connection with the Domain
    ' 	Date	:   21st April 2006
    '---------------------------------------------------------------
    Public Enum Mode
        ''' <summary>
        ''' These values are compared with ConnectInfo.OperationMode; only Edit (1) changes
        ''' behaviour, by prefilling the form and by looking up temporary passwords under the
        ''' original domain.
        ''' </summary>
        Create = 0
        Edit = 1
    End Enum

#Region "Declarations"
    ''' <summary>
    ''' Copied into lblDescription when the form loads.
    ''' </summary>
    Public Const DESCRIPTION As String = "Specify a Domain name to retrieve computers present in domain. Clear the 'Log on using current user' checkbox to specify alternate credentials for connecting to the domain."
    Public Const HEADER As String = " The Directory Server name will be used to retrieve servers present in domain. Select or enter domain name, user account to connect to the directory server."
    Public Const MODULE_NAME As String = "NTFSManager-Main-frmEnumeration"
    ''' <summary>
    ''' Declared WithEvents so Updater_ProcessStart receives ProcessStart; the connection work runs
    ''' from that event, not directly from the OK click.
    ''' </summary>
    Private WithEvents Updater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
    ''' <summary>
    ''' Only exposed through OperationMode; the form's own logic reads ConnectInfo.OperationMode
    ''' instead of this field.
    ''' </summary>
    Private _OP_Mode As Integer
    ''' <summary>
    ''' Read only by AddNewRowToGrid, so it must be assigned before that method is called; otherwise
    ''' the access throws, and the error is logged and swallowed.
    ''' </summary>
    Private _GridView As DataGridView
    ''' <summary>
    ''' Nothing means a plain create dialog: the Edit prefill and the store-password warning are
    ''' both skipped when no connection info was supplied.
    ''' </summary>
    Private _connectInfo As ConnectionSelInfo = Nothing
    'property to hold the domain name entered by the user
    Private _DomainName As String = String.Empty
#End Region
#Region "Properties"
    ''' <summary>
    ''' Only stored here; the connection logic takes the domain from txtDomainName.
    ''' </summary>
    Property DomainToProcess() As String
        Get
            Return _DomainName
        End Get
        Set(ByVal value As String)
            _DomainName = value
        End Set
    End Property
    Public Property ConnectInfo() As ConnectionSelInfo
        Get
            Return _connectInfo
        End Get
        Set(value As ConnectionSelInfo)
            _connectInfo = value
        End Set
    End Property
    Public Property OperationMode() As Integer
        Get
            Return _OP_Mode
        End Get
        Set(ByVal value As Integer)
            _OP_Mode = value
        End Set
    End Property
    Public Property HideGrid() As DataGridView
        Get
            Return _GridView
        End Get
        Set(ByVal value As DataGridView)
            _GridView = value
        End Set
    End Property
#End Region
#Region "Form Events"
    ''' <summary>
    ''' The order matters. Profiles are loaded before anything selects a user, and the Edit prefill
    ''' runs last so it overrides the defaults set just above it.
    ''' </summary>
    Private Sub frmEnumeration_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        lblDescription.Text = DESCRIPTION
        mGlob.LoadExistingProfiles(cboUserName)
        ' CheckedChanged does not fire for the designer's initial value, so the handler is called
        ' by hand to match the enabled state of the credential controls to the checkbox.
        chkConnectas_CheckedChanged(sender, New System.EventArgs)
        ' A real change here raises chkStoreApplet_CheckedChanged, but that handler only warns
        ' when the box is cleared, so checking it shows nothing.
        chkStoreApplet.Checked = True
        'In case this form is opening with a connection info make the appropriate changes
        If Not Me.ConnectInfo Is Nothing Then
            If Me.ConnectInfo.OperationMode = Mode.Edit Then
                'Perform the necessary selections in the form
                MakeEditSelection()
            End If
        End If
    End Sub
    'Loading the domains configured in the AD via configured DC and display in the domain combo box
    Public Sub LoadDomains(ByRef objCombo As System.Windows.Forms.ComboBox)
        Dim objDscpl As DirectoryEntry
        Try
            objCombo.Items.Clear()
            ' The placeholder sits at index 0. After loading it is the selected entry, so callers
            ' must treat index 0 as no domain chosen.
            objCombo.Items.Add("------SELECT A DOMAIN------")
            ADConnectionManager.GetDomainsComboAD(objCombo, True, False, "", False)
            ' The count is at least one because of the placeholder, so index 0 is always selected
            ' when no exception occurs.
            If objCombo.Items.Count > 0 Then
                objCombo.SelectedIndex = 0
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description hold the caught exception's details; the error is
            ' logged and swallowed, so the combo may stay partly filled.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDomains")
        Finally
            objDscpl = Nothing
        End Try
    End Sub
    'Used to load the domain controllers combo box 
    Public Sub LoadDomainControllers(ByRef objCombo As System.Windows.Forms.ComboBox, Dclist As List(Of String))
        Try
            objCombo.Items.Clear()
            objCombo.Items.Add("------SELECT A DOMAIN CONTROLLER------")
            ' Null and empty names are skipped. For example, a list of "DC1", "", Nothing and
            ' "DC2" gives the placeholder plus two entries. A Nothing list throws at For Each,
            ' which is logged, and only the placeholder remains.
            For Each strnxt As String In Dclist
                If Not String.IsNullOrEmpty(strnxt) Then
                    objCombo.Items.Add(strnxt)
                End If
            Next
            If objCombo.Items.Count > 0 Then
                objCombo.SelectedIndex = 0
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDomainControllers")
        Finally
        End Try
    End Sub
    Private Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdRefresh_Click")
        End Try
    End Sub
    Private Sub OptDomainName_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OptDomainName_CheckedChanged")
        End Try
    End Sub
    Private Sub chkConnectas_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkConnectas.CheckedChanged
        Try

            ' IIf returns Object, which is converted to Boolean. Each line amounts to Not
            ' chkConnectas.Checked, so using the current user disables the alternate-credential
            ' fields.
            cboUserName.Enabled = IIf(chkConnectas.Checked, False, True)
            txtPassword.Enabled = IIf(chkConnectas.Checked, False, True)
            chkStoreApplet.Enabled = IIf(chkConnectas.Checked, False, True)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkConnectas_CheckedChanged")
        End Try
    End Sub
    Private Sub cmkOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            If ValidateConnectionDetails() Then
                ' The name "MakeConnection" must match the Case in Updater_ProcessStart; any other
                ' name would start nothing.
                Updater.StartProcess(Nothing, "MakeConnection", Nothing)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmkOK_Click")
        End Try
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Choosing a user clears the password and then refills it if a saved password is found.
    ''' Otherwise the field stays empty for the user to type.
    ''' </summary>
    Private Sub cboUserName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboUserName.SelectedIndexChanged
        Try
            If (cboUserName.Items.Count > 0) Then
                txtPassword.Clear()
                If Not String.IsNullOrEmpty(cboUserName.Text.ToString) Then
                    ' The permanent profile store takes priority; the temporary table is searched
                    ' only when no profile exists for this exact user text.
                    If ProfileManagment.IsProfileExists(cboUserName.Text.ToString) Then
                        txtPassword.Text = ProfileManagment.GetPasswordForProfile(cboUserName.Text.ToString)
                    Else
                        'Need to find the respective entry in the Temp Connections table and display the 
                        'Password accordingly
                        If ADConnectionManager.TempProfileTable.Rows.Count > 0 Then
                            Dim drCriteria As DataRow = Nothing
                            ' In Edit mode the lookup key is the original domain from ConnectInfo;
                            ' otherwise it is the trimmed domain textbox. Rows.Find needs the
                            ' table to have a primary key and returns Nothing when there is no
                            ' match.
                            If (Not ConnectInfo Is Nothing) AndAlso ConnectInfo.OperationMode = Mode.Edit Then
                                drCriteria = ADConnectionManager.TempProfileTable.Rows.Find(ConnectInfo.DomainName)
                            Else
                                drCriteria = ADConnectionManager.TempProfileTable.Rows.Find(txtDomainName.Text.Trim)
                            End If
                            If Not drCriteria Is Nothing Then
                                ' The third column of the matched row is shown as the password.
                                txtPassword.Text = drCriteria.Item(2).ToString
                            End If


                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboUserName_SelectedIndexChanged")
        End Try
    End Sub
#End Region
#Region "Functions"
    Private Function ValidateConnectionDetails() As Boolean
        Dim flag As Boolean = False
        Try
            ' The domain is checked before the credentials. Exit Function returns the function's
            ' implicit value, which is False for a Boolean, so a missing domain always fails
            ' validation.
            If String.IsNullOrEmpty(txtDomainName.Text.Trim.ToString) Then
                mGlob.ShowTip(Me.StatusTip, "Enter a domain name.", Me.txtDomainName, "NTFS Security Manager", ToolTipIcon.Info)
                flag = False
                Exit Function
            End If
            flag = True
            ' Once a domain is present, the result is simply whatever ValidateContextDetails
            ' returns.
            If ValidateContextDetails() Then
                flag = True
            Else
                flag = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateConnectionDetails")
        End Try
        Return flag
    End Function
    ''' <summary>
    ''' Validates only the credential choice, not the domain. With the current user checked it
    ''' returns True without reading any field. Otherwise, a blank user name gives False, a name
    ''' that mGlob.IsValidAccountName rejects gives False, a valid name with an empty password gives
    ''' False, and a valid name with any password gives True. Every failure shows a tip on the field
    ''' concerned.
    ''' </summary>
    Public Function ValidateContextDetails() As Boolean
        Dim flag As Boolean = False
        'This function needs to validate the context only
        Try
            If chkConnectas.Checked = False Then 'Means he has unchecked the switch context in the UI and wants other credentials
                'Empty user name?
                If String.IsNullOrEmpty(cboUserName.Text.Trim.ToString) Then
                    mGlob.ShowTip(Me.StatusTip, "Enter a valid user name in domain\username format.", Me.cboUserName, "NTFS Security Manager", ToolTipIcon.Info)
                    flag = False
                    Exit Function
                End If
                'Set the username
                If mGlob.IsValidAccountName(cboUserName.Text.Trim.ToString) Then
                    flag = True
                    'Set password
                    If String.IsNullOrEmpty(txtPassword.Text) Then
                        mGlob.ShowTip(Me.StatusTip, "Password field cannot be empty.", Me.txtPassword, "NTFS Security Manager", ToolTipIcon.Info)
                        flag = False
                        Exit Function
                    End If
                    flag = True
                Else
                    flag = False
                    mGlob.ShowTip(Me.StatusTip, "Enter a valid user name in domain\username format.", cboUserName, "NTFS Security Manager", ToolTipIcon.Info)
                    Exit Function
                End If


            Else 'So he wants to use his own credentials
                flag = True
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateContextDetails")
        End Try
        Return flag
    End Function
    ''' <summary>
    ''' Makes sure the settings file exists by writing an empty DataSet named CONNECTIONPROFILE as
    ''' XML when the file is missing. Returns True if the file already existed or was written, and
    ''' False if the write threw.
    ''' </summary>
    Private Function CheckandCreateConnectionSettings(ByVal strFileName As String, ByVal strDomain As String, ByVal intOty As Integer, ByVal blnUseCurrentUser As Boolean, ByVal strDomain_User As String, ByVal blnStorePassword As Boolean, ByVal strStatus As String) As Boolean
        Dim ds As DataSet = New DataSet("CONNECTIONPROFILE")
        CheckandCreateConnectionSettings = False
        Try
            If Not File.Exists(strFileName) Then
                'Create file
                ds.WriteXml(strFileName)
                CheckandCreateConnectionSettings = True
                Exit Function
            End If
            CheckandCreateConnectionSettings = True
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateConnectionSettings")
        Finally
            ds = Nothing
        End Try
    End Function
    ''' <summary>
    ''' If we have a connection info available enter the domain name so that the 
    ''' user may modify
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MakeEditSelection()
        Dim DomainExists As Boolean = False
        Try
            ' Disables domain detection, and unless SelectDomain is set, puts the edited domain in
            ' a read-only textbox so the domain of the connection being edited cannot be changed.
            If ConnectInfo.OperationMode = Mode.Edit Then
                'Enter the domain name and disable the textbox
                cmdDetectandSelect.Enabled = False
                If ConnectInfo.SelectDomain Then
                Else
                    txtDomainName.Text = ConnectInfo.DomainName
                    txtDomainName.ReadOnly = True

                End If


                If DomainExists = True Then
                    InvalidateEditSelection(True)
                Else
                    InvalidateEditSelection(False)
                End If

                ' When Connect is False, the alternate-credential controls are restored. Clearing
                ' chkConnectas fires its handler and enables the user, password and store fields.
                ' The user name is set before LoadEditPassword because that method looks up the
                ' password by the combo's text.
                If ConnectInfo.Connect = False Then

                    Me.chkConnectas.Checked = False
                    Me.cboUserName.Text = ConnectInfo.UserName
                    Me.chkStoreApplet.Checked = ConnectInfo.StoreApplet
                    LoadEditPassword()

                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeEditSelection")

        End Try

    End Sub
    ''' <summary>
    ''' Appends one row holding domain, user name and password in the first three cells of HideGrid.
    ''' The grid must be set and must have at least three columns; otherwise the exception is logged
    ''' and no values are written.
    ''' </summary>
    Public Sub AddNewRowToGrid(ByVal DomainName As String, ByVal UserName As String, ByVal Password As String)
        Dim i As Integer = 0
        Try
            i = HideGrid.Rows.Count
            ' Rows.Add returns the index of the new row, which is the index the cell writes below
            ' must target.
            i = HideGrid.Rows.Add()
            HideGrid.Rows(i).Cells(0).Value = DomainName
            HideGrid.Rows(i).Cells(1).Value = UserName
            HideGrid.Rows(i).Cells(2).Value = Password
            HideGrid.Update()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddNewRowToGrid")
        End Try
    End Sub
    Private Sub cboDomainList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboDomainList_SelectedIndexChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Runs from Updater_ProcessStart after validation has passed. It reads the form, binds, and on
    ''' success updates the stored passwords, makes sure the settings file exists and saves the
    ''' connection. The form closes with OK only when every step succeeds; any failure leaves it
    ''' open for another try.
    ''' </summary>
    Public Sub ConnectToServerWithUpdater()
        'blnUseCurrentUser :           true if connecting with the current user, false if alternate user
        'strDomain_User :              connection user name
        'blnSwitchContextDomain :      if used switch context
        Dim strDomain As String = String.Empty
        Dim intNumberofTries As Integer = 0
        Dim blnUseCurrentUser As Boolean = False
        Dim strDomain_User As String = String.Empty
        Dim blnSwitchContextDomain As Boolean = False
        Dim StrStatus As String = String.Empty
        Dim blnstoreApplet As Boolean = False
        Dim _domainPassword As String = String.Empty
        Dim _DCname As String = String.Empty
        Dim strForestName As String = String.Empty
        Dim isEditMode As Boolean
        Try
            'Validation begin
            Updater.OnProcessStatusUpdate("Initializing connection...")
            Updater.OnProcessStatusUpdate("Validating...")
            strDomain = txtDomainName.Text.Trim
            'check connecting user switch context
            If chkConnectas.Checked Then
                blnUseCurrentUser = True
                ' My.User.Name gives the identity of the Windows user running the application.
                strDomain_User = My.User.Name

            Else
                blnUseCurrentUser = False
                strDomain_User = cboUserName.Text.Trim.ToString
            End If
            If chkStoreApplet.Checked Then
                blnstoreApplet = True
            Else
                blnstoreApplet = False
            End If

            StrStatus = "Not Connected"
            If blnUseCurrentUser Then
                ' DefaultNetworkCredentials does not expose the logged-on user's password, so this
                ' is normally empty. As a result, the password-saving branches below, which need a
                ' non-empty password, are skipped for the current user.
                _domainPassword = System.Net.CredentialCache.DefaultNetworkCredentials.Password
            Else
                _domainPassword = Me.txtPassword.Text
            End If
            Updater.OnProcessStatusUpdate("Contacting domain:" & Space(1) & strDomain)
            ' strForestName starts empty and is passed on to SaveInConnectionTable after the bind.
            ' If the bind fails, nothing is saved and the form stays open.
            If ADConnectionManager.MakeBinding(strDomain, strDomain_User, _domainPassword, blnUseCurrentUser, Updater.UpdaterUI, strForestName) Then
                StrStatus = "Connected"
                ' With Store checked and a password present, the password is saved as a profile
                ' and the temporary entry for the domain is removed. Without Store, an existing
                ' profile for the same user is still overwritten so it keeps the latest password.
                ' Otherwise neither store is touched here.
                If blnstoreApplet And Not String.IsNullOrEmpty(_domainPassword) Then
                    'Add the password to the credential store. Before adding remove the temp entry
                    ProfileManagment.AddProfile(strDomain_User, _domainPassword)
                    ADConnectionManager.RemoveEntryFromTempTable(strDomain)

                ElseIf Not String.IsNullOrEmpty(_domainPassword) AndAlso ProfileManagment.IsProfileExists(strDomain_User) Then
                    'Profile existed and did not press store applet then we need to save the password again
                    ProfileManagment.AddProfile(strDomain_User, _domainPassword)
                    ADConnectionManager.RemoveEntryFromTempTable(strDomain)

                End If
                Updater.OnProcessStatusUpdate("Saving connection details....")
                ' If the settings file cannot be created, the connection is not saved and the form
                ' stays open.
                If CheckandCreateConnectionSettings(Path.Combine(mGlob.CurrentPath("Settings", True), "ConnectionDetails.xml"), strDomain, intNumberofTries, blnUseCurrentUser, strDomain_User, blnstoreApplet, StrStatus) Then
                    isEditMode = False
                    ' Edit mode is passed on so SaveInConnectionTable can tell an update of an
                    ' existing connection from a new one.
                    If ConnectInfo IsNot Nothing AndAlso ConnectInfo.OperationMode = Mode.Edit Then
                        isEditMode = True
                    End If
                    Dim connSavedinTable As Boolean = ADConnectionManager.SaveInConnectionTable(Updater.UpdaterUI, strDomain, strForestName, intNumberofTries, blnUseCurrentUser, strDomain_User, blnstoreApplet, StrStatus, _domainPassword, isEditMode)
                    ' The OK result is the caller's signal that a connection was saved.
                    If connSavedinTable Then
                        'Will be reacting to the close activity at the caller side
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    End If
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServerWithUpdater")
        End Try
    End Sub
#End Region

   
#Region "Updater Events"
    ''' <summary>
    ''' Switches the updater to a marquee progress bar, then dispatches on the process name; names
    ''' not listed here start nothing.
    ''' </summary>
    Private Sub Updater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles Updater.ProcessStart
        Updater.MarqueeStyle = True
        Updater.ShowProgressBar = True
        Select Case e.ProcessName
            Case "MakeConnection"
                ConnectToServerWithUpdater()

        End Select

    End Sub

#End Region


    'Handles the loading of the password from the other data grid for an edit operation
    Public Sub LoadEditPassword()
        'Find the user name matching in the temp password grid 
        Dim objDr As DataRow
        Try
            ' Called only from MakeEditSelection, where ConnectInfo is already set. It uses the
            ' same lookup order as cboUserName_SelectedIndexChanged: the profile store first, then
            ' the temporary table keyed by domain.
            If cboUserName.Items.Count > 0 Then
                txtPassword.Clear()
                If Not String.IsNullOrEmpty(cboUserName.Text.ToString) Then
                    If ProfileManagment.IsProfileExists(cboUserName.Text.ToString) Then
                        txtPassword.Text = ProfileManagment.GetPasswordForProfile(cboUserName.SelectedItem.ToString)
                    Else
                        'Need to find the respective entry in the Temp Connections table and display the 
                        'Password accordingly
                        If ADConnectionManager.TempProfileTable.Rows.Count > 0 Then
                            objDr = Nothing
                            If Me.ConnectInfo.OperationMode = Mode.Edit Then
                                objDr = ADConnectionManager.TempProfileTable.Rows.Find(ConnectInfo.DomainName)
                            Else
                                objDr = ADConnectionManager.TempProfileTable.Rows.Find(txtDomainName.Text.Trim)
                            End If
                            If Not objDr Is Nothing Then
                                txtPassword.Text = objDr.Item(2).ToString
                            End If


                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadEditPassword")

        End Try
    End Sub
    'Invalidate the controls in case we are launching in an edit fashion
    Public Sub InvalidateEditSelection(ByVal isEnabled As Boolean)
        Try
            ' Only the label's Enabled state is changed; the textbox itself is locked in
            ' MakeEditSelection.
            Me.lblDomainName.Enabled = isEnabled

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditSelection")
        End Try
    End Sub
 
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        ' hh.exe opens the compiled help file from the application's startup folder. The part
        ' after "::/" chooses the topic page inside the .chm.
        Process.Start("hh.exe", System.Windows.Forms.Application.StartupPath + "\" + "NTFS Security Manager.chm" + "::/how-do-i-use-ntfs-security-auditor/profile-manager/profile-manager-settings.htm")
    End Sub

    Private Sub chkStoreApplet_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStoreApplet.CheckedChanged
        Try
            ' The warning appears only in a create dialog that received connection info, and only
            ' when the box is cleared. Without ConnectInfo, or in Edit mode, clearing the box
            ' shows nothing.
            If Me.ConnectInfo IsNot Nothing Then
                If Me.ConnectInfo.OperationMode <> Mode.Edit Then
                    If chkStoreApplet.Checked = False Then
                        MessageBox.Show("Connection will be valid only for the current session.")
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkStoreApplet_CheckedChanged")
        End Try
    End Sub

    Private Sub cmdDetectandSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDetectandSelect.Click
        Dim objRes As DialogResult
        objRes = New DialogResult
        Try
            If objRes = Windows.Forms.DialogResult.OK Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdDetectandSelect_Click")
        End Try
    End Sub

    Private Sub chkDefaultDC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkDefaultDC_CheckedChanged")
        End Try
    End Sub

End Class
