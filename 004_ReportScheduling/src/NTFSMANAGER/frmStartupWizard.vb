Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
''' --------------------------------------------------------------------------------------------------
''' Class: frmStartupWizard
''' 
''' <summary>
''' Startup configuration wizard.
''' </summary>
''' <remarks>
''' </remarks>
''' --------------------------------------------------------------------------------------------------
Partial Public Class frmStartupWizard

#Region "#### MEMBER VARIABLES ####"
    ''' <summary>
    ''' MODULE_NAME
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MODULE_NAME As String = "NTFS Security ManagerNTFSMANAGER-Main-frmStartupWizard"

    ''' <summary>
    ''' APP_NODE
    ''' </summary>
    ''' <remarks></remarks>
    Public Const APP_NODE As String = "ntfsauditnode"

    ''' <summary>
    ''' EMAIL_NODE
    ''' </summary>
    ''' <remarks></remarks>
    Public Const EMAIL_NODE As String = "emailnode"

    ''' <summary>
    ''' SQL_NODE
    ''' </summary>
    ''' <remarks></remarks>
    Public Const SQL_NODE As String = "sqlnode"

    ''' <summary>
    ''' CONNECTION_NODE
    ''' </summary>
    ''' <remarks></remarks>
    Public Const CONNECTION_NODE As String = "connection"

    ''' <summary>
    ''' ENUMERATION_NODE
    ''' </summary>
    ''' <remarks></remarks>
    Public Const ENUMERATION_NODE As String = "enumeration"

    ''' <summary>
    ''' PROFILE_NODE
    ''' </summary>
    ''' <remarks></remarks>
    Public Const PROFILE_NODE As String = "profilemanager"

    ''' <summary>
    ''' NEW_CONNECTION
    ''' </summary>
    ''' <remarks></remarks>
    Public Const NEW_CONNECTION As String = "newconnection"

    ''' <summary>
    ''' EDIT_CONNECTION
    ''' </summary>
    ''' <remarks></remarks>
    Public Const EDIT_CONNECTION As String = "editconnection"

    ''' <summary>
    ''' DELETE_CONNECTION
    ''' </summary>
    ''' <remarks></remarks>
    Public Const DELETE_CONNECTION As String = "deleteconnection"

    ''' <summary>
    ''' PROPERTIES
    ''' </summary>
    ''' <remarks></remarks>
    Public Const PROPERTIES As String = "properties"

    ''' <summary>
    ''' FOREST_NODE
    ''' </summary>
    ''' <remarks></remarks>
    Public Const FOREST_NODE As String = "forestnode"

    ''' <summary>
    ''' NEW_FOREST
    ''' </summary>
    ''' <remarks></remarks>
    Public Const NEW_FOREST As String = "newforest"

    ''' <summary>
    ''' EDIT_FOREST
    ''' </summary>
    ''' <remarks></remarks>
    Public Const EDIT_FOREST As String = "editforest"

    ''' <summary>
    ''' DELETE_FOREST
    ''' </summary>
    ''' <remarks></remarks>
    Public Const DELETE_FOREST As String = "deleteforest"

    ''' <summary>
    ''' m_strEventId
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_strEventId As String = String.Empty

    ''' <summary>
    ''' m_strNodeTag
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_strNodeTag As String = String.Empty
#End Region

#Region "Properties"

    ''' <summary>
    ''' EventId
    ''' </summary>
    ''' <remarks></remarks>
    Public Property EventId() As String
        Get
            Return m_strEventId
        End Get
        Set(ByVal value As String)
            m_strEventId = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' statusupdater
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents statusupdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)

    ''' <summary>
    ''' PageIndex
    ''' </summary>
    ''' <remarks></remarks>
    Dim PageIndex As Integer = 0

    ''' <summary>
    ''' MaxPages
    ''' </summary>
    ''' <remarks></remarks>
    Dim MaxPages As Integer = 3

#Region "User Constructor"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="frmStartupWizard" /> class.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Me.InitializeComponent()

    End Sub
    ''' <summary>
    ''' Initializes a new instance of the <see cref="frmStartupWizard" /> class.
    ''' </summary>
    ''' <param name="ShowAppWizard">if set to <c>true</c> [show app wizard].</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ShowAppWizard As Boolean)
        ' The value is kept for the Load handler, which reads ShowWizard.
        Me.InitializeComponent()
        ShowWizard = ShowAppWizard
    End Sub
#End Region

#Region "Member variables"

    ''' <summary>
    ''' m_IsAllCmptZero
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_IsAllCmptZero As Boolean = False
    ''' <summary>
    ''' m_IsSQLCreated
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_IsSQLCreated As Boolean = False
#End Region

#Region " PublicProperty ShowWizard "
    ''' <summary>
    ''' ShowWizard
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ShowWizard As Boolean
    ''' <summary>
    ''' Gets or sets a value indicating whether [show wizard].
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if [show wizard]; otherwise, <c>false</c>.
    ''' </value>
    ''' <remarks></remarks>
    Public Property ShowWizard() As Boolean
        Get
            Return m_ShowWizard
        End Get
        Set(ByVal value As Boolean)
            m_ShowWizard = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Gets or sets to select node tag.
    ''' </summary>
    ''' <value>To select node tag.</value>
    ''' <remarks></remarks>
    Public Property ToSelectNodeTag() As String
        Get
            Return m_strNodeTag
        End Get
        Set(ByVal value As String)
            m_strNodeTag = value
        End Set
    End Property

#Region "Configuration Form input validations"

#Region "General Settings"

    ''' <summary>
    ''' Handles the Click event of the OK_Button control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OK_Button_Click")
        End Try
    End Sub
#End Region

    '***********************************************************
    ' DESCRIPTION: Configuration Form input Validation
    '***********************************************************

    '***********************************************************
    ' DESCRIPTION: Connection settings
    '***********************************************************

    ''' <summary>
    ''' Sets the data base options.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetDataBaseOptions()
        Try

            ' This mirrors optMDBDatabase_CheckedChanged but also writes the choice into
            ' ADConnectionManager.
            SqlAuthRadio.Enabled = SqlDatabaseRadio.Checked
            SqlServerNameTextBox.Enabled = SqlDatabaseRadio.Checked
            WindowsAuthRadio.Enabled = SqlDatabaseRadio.Checked
            SqlUserNameComboBox.Enabled = SqlDatabaseRadio.Checked
            SqlPasswordTextBox.Enabled = SqlDatabaseRadio.Checked

            If SqlAuthRadio.Checked Then
                optSqlAuth_CheckedChanged(New Object, New EventArgs)
            End If

            ' BackEndDatabase uses 0 for Access and 1 for SQL Server. The same values are read in
            ' InitializeSQLDB and CheckSQLSettings.
            If AccessDatabaseRadio.Checked Then
                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
            ElseIf SqlDatabaseRadio.Checked Then
                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' A nonzero CurrentAuthMode selects SQL login and restores the saved user
                    ' name.
                    If ADConnectionManager.CurrentAuthMode <> DomainTreeHelpers.AuthenticationMode.WindowsAuthentication Then
                        SqlAuthRadio.Checked = True
                        SqlUserNameComboBox.Text = ADConnectionManager.SQLServerUserName
                    Else
                        WindowsAuthRadio.Checked = True
                    End If
                    optSqlAuth_CheckedChanged(New Object, New EventArgs)
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetDataBaseOptions")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Handles the Click event of the Cancel_Button control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            ' Close also reports OK, so a caller cannot tell Close from Finish by DialogResult.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Cancel_Button_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Activated event of the frmStartupWizard control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub frmStartupWizard_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Re-evaluated on activation because connection dialogs opened from this form may have
        ' changed the grid rows.
        InvalidateEditItems()

    End Sub

    ''' <summary>
    ''' Handles the CausesValidationChanged event of the frmStartupWizard control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub frmStartupWizard_CausesValidationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CausesValidationChanged

    End Sub

    ''' <summary>
    ''' Handles the FormClosed event of the frmStartupWizard control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.Forms.FormClosedEventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub frmStartupWizard_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The startup choice is saved on every close, whichever button closed the form.
        With StartupCheckBox
            DomainTreeHelpers.SetStartupWizardVisibleSetting(.Checked)
        End With

        'Update the View menu

        My.Forms.MainForm.tsmnuShowWizard.Checked = False
    End Sub

    ''' <summary>
    ''' Handles the Load event of the frmConfigurationSettings control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub frmConfigurationSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim strAuditorServer As String = String.Empty
        Dim strSQLName As String = String.Empty
        ' Any exception in this block is logged and skips every remaining step, including the page
        ' setup and ToggleFrames. One example is a stored LastlogonFilterDate outside the
        ' NumericUpDown range of 1 to 100, which the Value setter rejects.
        Try

            My.Forms.MainForm.tsmnuShowWizard.Checked = True

            ' Get the configuration settings
            LastlogonDaysNumeric.Value = ADConnectionManager.LastlogonFilterDate
            ' Assigning Checked raises CheckedChanged only on a change. The explicit If below also
            ' covers the case where the stored value equals the current one.
            IncludeLastlogonCheckBox.Checked = ADConnectionManager.IncludeLastlogonFilterDate

            If IncludeLastlogonCheckBox.Checked = True Then
                LastlogonDaysNumeric.Enabled = True
            ElseIf IncludeLastlogonCheckBox.Checked = False Then
                LastlogonDaysNumeric.Enabled = False
            End If

            If ShowWizard Then
                StartupCheckBox.Checked = True
            Else
                StartupCheckBox.Checked = False
            End If

            ' For the enumeration mode that AdRadio represents, binding status is shown before the
            ' grid is filled.
            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                ADConnectionManager.ShowStatusForExistingBindings()
            End If

            ' Only the process name "SQLDB" does work in statusupdater_ProcessStart. "Load" falls
            ' through the Select Case there.
            statusupdater.StartProcess(Me, "Load")

            ' The edit items are refreshed right after the grid is filled, so Edit, Delete and
            ' Connect match the loaded rows.
            ADConnectionManager.LoadExistingConnection(ConnectionsGrid)

            InvalidateEditItems()

            ' The profile list is loaded before the auth radio is set. Checking SqlAuthRadio then
            ' raises optSqlAuth_CheckedChanged against a combo box that is already filled.
            LoadUserCreatedProfiles(SqlUserNameComboBox, ADConnectionManager.SQLServerUserName)


            SqlServerNameTextBox.Text = ADConnectionManager.SQLServerName

            If ADConnectionManager.CurrentAuthMode <> DomainTreeHelpers.AuthenticationMode.WindowsAuthentication Then
                SqlAuthRadio.Checked = True
                SqlUserNameComboBox.Text = ADConnectionManager.SQLServerUserName
            Else
                WindowsAuthRadio.Checked = True
            End If

            ' The wizard always opens on the welcome page. ToggleFrames then sets the header text
            ' and the buttons for that page.
            PageIndex = 1
            EmptyPanel.BringToFront()
            BackButton.Enabled = False

            NextButton.Enabled = True

            FinishButton.Enabled = False

            CancelButton.Enabled = True

            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                MaxPages = 3
            Else
                MaxPages = 3
            End If

            ToggleFrames()

            ' The database choice starts as saved, so Next keeps it. A wizard opened at a settings
            ' node (ShowDatabaseSettings: SQL_NODE) starts on that node's page.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then SqlDatabaseRadio.Checked = True Else AccessDatabaseRadio.Checked = True
            If Not String.IsNullOrEmpty(ToSelectNodeTag) Then trvSettings_AfterSelect(Me, New TreeViewEventArgs(New TreeNode() With {.Tag = ToSelectNodeTag}))
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmConfigurationSettings_Load")
        End Try
    End Sub

#Region "DB Configuration Form Settings"

    ''' <summary>
    ''' Invalidates the edit items.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InvalidateEditItems()
        Try
            ' Edit, Delete and Connect need at least one row. The Add button stays enabled at all
            ' times.
            If ConnectionsGrid.Rows.Count > 0 Then
                editconnection.Enabled = True
                deleteconnection.Enabled = True
                ConnectButton.Enabled = True
            Else
                editconnection.Enabled = False
                deleteconnection.Enabled = False
                ConnectButton.Enabled = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditItems")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the AfterSelect event of the trvSettings control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.Forms.TreeViewEventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub trvSettings_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        Try

            ' Node tags are compared with the *_NODE constants. A tag that matches none of them
            ' leaves the panels and headers unchanged.
            If e.Node.Tag = APP_NODE Then
                EmptyPanel.BringToFront()
                EmptyDetailsLabel.Text = "Select a setting from the list of settings to configure."
                HeaderLabel.Text = "Welcome to NTFS Security Manager configuration settings"
                HeaderDescriptionLabel.Text = "Select a setting from the list of settings to configure."


            ElseIf e.Node.Tag = EMAIL_NODE Then
                HeaderLabel.Text = "E-mail Settings"
                HeaderDescriptionLabel.Text = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports through e-mail."

            ElseIf e.Node.Tag = PROFILE_NODE Then
                HeaderLabel.Text = "User Connection Profiles"
                HeaderDescriptionLabel.Text = "NTFS Security Manager can store user credential information as user profiles for Directory Servers using Windows Stored User Name and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."
                statusupdater.StartProcess(Me, "Load")

            ElseIf e.Node.Tag = ENUMERATION_NODE Then
                EnumerationPanel.BringToFront()
                HeaderLabel.Text = "Computer Enumeration"
                HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                    NetBrowserRadio.Checked = True
                ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                    AdRadio.Checked = True
                End If
                DomainTreeHelpers.InitializeEnumSettings()

            ElseIf e.Node.Tag = CONNECTION_NODE Then
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                    ConnectionsPanel.BringToFront()
                Else
                    EmptyPanel.BringToFront()
                    EmptyDetailsLabel.Text = _
                        "This option is applicable for enumerating computers in a domain using Active Directory Services."
                End If

                HeaderLabel.Text = "Domain Credentials"
                HeaderDescriptionLabel.Text =
                               "Manage alternate credentials for Domain / Directory Servers. The application by default uses the currently logged on user context to enumerate computers and shares and to collect NTFS permissions data. If you want to specify alternate Domain Administrator credentials you may do so by clicking on the 'Add ' button below. Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credentials for the selected domain."

            ElseIf e.Node.Tag = SQL_NODE Then
                SqlPanel.BringToFront()
                HeaderLabel.Text = "Database Settings"
                HeaderDescriptionLabel.Text = _
                    "Select an option for storing the application data either in MS Access or SQL server. If you choose SQL server, enter a SQL server running SQL Server 2005 / 2008 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database in the specified SQL server."
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    SqlDatabaseRadio.Checked = True
                    If ADConnectionManager.CurrentAuthMode = DomainTreeHelpers.AuthenticationMode.WindowsAuthentication Then
                        WindowsAuthRadio.Checked = True
                    ElseIf ADConnectionManager.CurrentAuthMode = DomainTreeHelpers.AuthenticationMode.SQLAuthentication Then
                        SqlAuthRadio.Checked = True
                        LoadUserCreatedProfiles(SqlUserNameComboBox, ADConnectionManager.SQLServerUserName)
                    End If
                Else
                    AccessDatabaseRadio.Checked = True
                End If
            ElseIf e.Node.Tag = FOREST_NODE Then
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then

                Else
                    EmptyPanel.BringToFront()
                    EmptyDetailsLabel.Text = _
                        "This option is applicable for enumerating computers in a domain using Active Directory Services."
                End If

                HeaderLabel.Text = "Domain Enumeration Manager"
                HeaderDescriptionLabel.Text = "Use the Enumeration Manager to manage forest through the application. Click Add to add a new forest. Select a forest in the List to Edit/Delete and Connect to the forest."

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvSettings_AfterSelect")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the panel description.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetPanelDescription()
        Try
            If PageIndex = 1 Then
                EmptyPanel.BringToFront()
                HeaderLabel.Text = "Welcome to NTFS Security Manager configuration settings"
                HeaderDescriptionLabel.Text = "Select a setting from the list of settings to configure."
            ElseIf PageIndex = 2 Then
                EnumerationPanel.BringToFront()
                HeaderLabel.Text = "Computer Enumeration"
                HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetPanelDescription")
        End Try
    End Sub

    ''' <summary>
    ''' Validates the e-mail address.
    ''' </summary>
    ''' <param name="EmailAddress">The e mail address.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsValidMailAddress(ByVal EmailAddress As String) As Boolean
        Dim blnresult As Boolean = False
        Dim temp(-1) As String
        Try
            If Not String.IsNullOrEmpty(EmailAddress) Then
                'trim leading and trailing spaces
                EmailAddress = EmailAddress.Trim()
                If Not EmailAddress.Contains("@") Then Exit Try 'no '@'
                If EmailAddress.StartsWith("."c) Then Exit Try 'can't start with a .
                If EmailAddress.EndsWith("."c) Then Exit Try 'can't end with a .
                If EmailAddress.Contains("..") Then Exit Try 'can't have more than 1 . in a row
                If EmailAddress.StartsWith("@"c) Then Exit Try 'can't start with a @
                If EmailAddress.EndsWith("@"c) Then Exit Try 'can't end with a @
                ' Splitting on @ gives one part more than the number of @ signs. "a@@b.com" gives
                ' three parts, an upper bound of 2, and is rejected.
                temp = EmailAddress.Split(New Char() {"@"c})
                If temp.GetUpperBound(0) > 1 Then Exit Try 'can't have more than 1 @
                If Not temp(1).Contains("."c) Then Exit Try 'must have . bewteen domain and tld
                If temp(1).StartsWith("-"c) Then Exit Try 'domain part can't start with a -
                If temp(0).EndsWith("."c) Then Exit Try 'local part can't end with a .
                blnresult = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsValidMailAddress")
            'not a format error, some other exception occurred
            blnresult = False
        Finally
            ' Exit Try still runs Finally, so every early exit returns the False set at the start.
            IsValidMailAddress = blnresult
        End Try
    End Function

#Region "Create and Alter databasetable"
    ''' <summary>
    ''' Initializes the SQLDB.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializeSQLDB()
        ' Both backends check the same three tables: DomainList, Filter and TempScheduleInfo. Any
        ' BackEndDatabase other than 0 or 1 checks none of them.
        statusupdater.OnProcessStatusUpdate("Creating databases.....")

        Dim oDBHandler As New NTFSManagerAnalyser.DataHandler
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            oDBHandler.CheckSQLDBTables("DomainList")
            oDBHandler.CheckSQLDBTables("DomainList")
            oDBHandler.CheckSQLDBTables("Filter")
            oDBHandler.CheckSQLDBTables("TempScheduleInfo")
            statusupdater.OnProcessStatusUpdate("Finishing database creation.....")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' The Access path is set on the handler before any CheckDb call.
            oDBHandler.GStr_Path = mGlob.CurrentPath("")
            oDBHandler.CheckDb("DomainList")
            oDBHandler.CheckDb("Filter")
            oDBHandler.CheckDb("TempScheduleInfo")
        End If

        statusupdater.OnProcessStatusUpdate("Checking evaluation status.....")

    End Sub

    ''' <summary>
    ''' Checks and creates the profile xml file.
    ''' </summary>
    ''' <param name="strFilePath">The string file path.</param>
    ''' <param name="strProfileName">Name of the string profile.</param>
    ''' <param name="ProfileDescription">The profile description.</param>
    ''' <remarks></remarks>
    Private Sub CheckandCreateProfileSettings(ByVal strFilePath As String, ByVal strProfileName As String, ByVal ProfileDescription As String)
        Dim dsExportSettings As New DataSet("NTFSAUDITORPROFILE")
        Try
            ' An empty DataSet writes a file containing only its root element, so the ReadXml in
            ' CreateProfileXMLFile always has a file to read.
            If Not System.IO.File.Exists(strFilePath) Then dsExportSettings.WriteXml(strFilePath)
            CreateProfileXMLFile(strFilePath, strProfileName, ProfileDescription)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateProfileSettings")
        Finally
            dsExportSettings = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Create profile base on user input
    ''' </summary>
    ''' <param name="strFilePath">The string file path.</param>
    ''' <param name="strProfileName">Name of the string profile.</param>
    ''' <param name="ProfileDescription">The profile description.</param>
    ''' <remarks></remarks>
    Private Sub CreateProfileXMLFile(ByVal strFilePath As String, ByVal strProfileName As String, ByVal ProfileDescription As String)
        Dim dsExportSettings As New DataSet("NTFSAUDITORPROFILE")
        Dim dtProfileDetails As DataTable
        Dim oDRProfile As DataRow
        Dim oDRNewProfile As DataRow
        Try

            dsExportSettings.ReadXml(strFilePath)
            ' A file with no tables gets a new "Profile Details" table with a name column and a
            ' description column.
            If dsExportSettings.Tables.Count <= 0 Then
                dtProfileDetails = New DataTable("Profile Details")

                dtProfileDetails.Columns.Add("Profile Name")
                dtProfileDetails.Columns.Add("Description")
                oDRProfile = dtProfileDetails.NewRow
                oDRProfile.Item(0) = strProfileName
                oDRProfile.Item(1) = ProfileDescription
                dtProfileDetails.Rows.Add(oDRProfile)
                oDRProfile = Nothing

                If Not dsExportSettings.Tables.Contains(dtProfileDetails.TableName) Then dsExportSettings.Tables.Add(dtProfileDetails)

                dtProfileDetails = Nothing


            Else

                ' An existing file is appended to by position. The first table's column 0 takes
                ' the name and column 1 takes the description. Adding a name that already exists
                ' stores a second row.
                oDRNewProfile = dsExportSettings.Tables().Item(0).NewRow()
                oDRNewProfile.Item(0) = strProfileName
                oDRNewProfile.Item(1) = ProfileDescription
                dsExportSettings.Tables().Item(0).Rows.Add(oDRNewProfile)
                oDRNewProfile = Nothing
            End If
            dsExportSettings.AcceptChanges()
            ' The whole DataSet is rewritten to the same path, replacing the previous file.
            dsExportSettings.WriteXml(strFilePath)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreateProfileXMLFile")
        Finally
            dsExportSettings = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Finds the description.
    ''' </summary>
    ''' <param name="ProfileName">Name of the profile.</param>
    ''' <param name="FilePath">The file path.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindDescription(ByVal ProfileName As String, ByVal FilePath As String) As String
        Dim FindRows() As DataRow
        Dim ProfileRow As DataRow
        Dim strDescription As String = String.Empty
        Dim dsExportSettings As New DataSet("NTFSAUDITORPROFILE")
        Try
            ' Returns String.Empty when the file is missing, has no tables, or has no matching
            ' row. A file without a "Profile Details" table raises an exception that is logged,
            ' and String.Empty is returned.
            If Not System.IO.File.Exists(FilePath) Then Exit Try

            dsExportSettings.ReadXml(FilePath)
            If dsExportSettings.Tables.Count <= 0 Then Exit Try
            FindRows = dsExportSettings.Tables("Profile Details").Select("[Profile Name]=" & mGlob.Quotes(ProfileName))
            ' With duplicate names, only the first matching row's description is returned.
            For Each ProfileRow In FindRows
                strDescription = ProfileRow("Description").ToString
                Exit For
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindDescription")
        End Try
        Return strDescription
    End Function

    ''' <summary>
    ''' Removes the profile details.
    ''' </summary>
    ''' <param name="ProfileName">Name of the profile.</param>
    ''' <param name="FilePath">The file path.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemoveProfileDetails(ByVal ProfileName As String, ByVal FilePath As String) As String
        Dim FindRows() As DataRow
        Dim ProfileRow As DataRow
        Dim strDescription As String = String.Empty
        Dim dsExportSettings As New DataSet("NTFSAUDITORPROFILE")
        Try
            If Not System.IO.File.Exists(FilePath) Then Exit Try

            dsExportSettings.ReadXml(FilePath)
            If dsExportSettings.Tables.Count <= 0 Then Exit Try
            FindRows = dsExportSettings.Tables("Profile Details").Select("[Profile Name]=" & mGlob.Quotes(ProfileName))
            ' The loop walks the array returned by Select, not the live Rows collection, so
            ' removing rows inside the loop does not disturb it. Every row with the name is
            ' removed.
            For Each ProfileRow In FindRows
                dsExportSettings.Tables("Profile Details").Rows.Remove(ProfileRow)
                dsExportSettings.AcceptChanges()
            Next
            ' The file is rewritten even when nothing matched.
            dsExportSettings.WriteXml(FilePath)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveProfileDetails")
        End Try
        ' This returns String.Empty on every path. Callers get nothing back from it.
        Return strDescription
    End Function

#End Region

#Region "Enumeration Settings"

    ''' <summary>
    ''' Handles the CheckedChanged event of the optAD control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub optAD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdRadio.CheckedChanged, NetBrowserRadio.CheckedChanged
        Dim strMode As String = String.Empty
        Try
            ' The event fires for both radios on every switch, once for the radio being unchecked
            ' and once for the one being checked. The work below depends only on the final Checked
            ' state.
            If NetBrowserRadio.Checked Then

                ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService
                strMode = "Browser Service"
                MaxPages = 3
                m_IsAllCmptZero = False
                If MaxPages = PageIndex Then
                    FinishButton.Enabled = True
                    NextButton.Enabled = False
                Else
                    FinishButton.Enabled = False
                    NextButton.Enabled = True
                End If

                ' Browser enumeration clears and locks the last-logon filter. Switching back to
                ' Active Directory re-enables the checkbox but does not re-check it.
                IncludeLastlogonCheckBox.Enabled = False
                DaysLabel.Enabled = False
                IncludeLastlogonCheckBox.Checked = False
                LastlogonDaysNumeric.Enabled = False

            ElseIf AdRadio.Checked Then

                ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory
                strMode = "Active Directory"
                m_IsAllCmptZero = True
                MaxPages = 3
                If MaxPages = PageIndex Then
                    FinishButton.Enabled = True
                    NextButton.Enabled = False
                Else
                    FinishButton.Enabled = False
                    NextButton.Enabled = True
                End If

                IncludeLastlogonCheckBox.Enabled = True
                DaysLabel.Enabled = True
            End If

            ' ToggleFrames re-runs the current page's logic. On page 2 that includes
            ' ValidateSQLSettings.
            ConnectionsPanel.Enabled = True
            ToggleFrames()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optAD_CheckedChanged")
        End Try
    End Sub

#End Region

#Region "Connection Settings"

    ''' <summary>
    ''' Handles the ItemClicked event of the ConMgrOptions control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.Forms.ToolStripItemClickedEventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub ConMgrOptions_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ConnectionsToolStrip.ItemClicked
        Dim strDomName As String
        Dim strForestName As String
        Try
            ' Items are matched by their designer Tag against the constants. Connect and Refresh
            ' have their own Click handlers, and "Add domains from forest" has no Tag, so none of
            ' them is handled here.
            If e.ClickedItem.Tag = NEW_CONNECTION Then
                'Launch Add new item form
                ADConnectionManager.MakeNewConnection(ConnectionsGrid)
            ElseIf e.ClickedItem.Tag = EDIT_CONNECTION Then
                If ConnectionsGrid.Rows.Count > 0 Then
                    If ConnectionsGrid.SelectedRows.Count > 0 Then
                        ' "DomainName" is the column's Name, not its header text. Only the first
                        ' selected row is used, and MultiSelect is off.
                        strDomName = ConnectionsGrid.SelectedRows(0).Cells("DomainName").Value.ToString
                        ADConnectionManager.EditExistingConnection(strDomName, ConnectionsGrid)
                    End If
                End If
            ElseIf e.ClickedItem.Tag = PROPERTIES Then
                Exit Try
            ElseIf e.ClickedItem.Tag = DELETE_CONNECTION Then
                If ConnectionsGrid.Rows.Count > 0 Then
                    If ConnectionsGrid.SelectedRows.Count > 0 Then
                        ' Delete is keyed by the domain name cell, the same key Edit uses.
                        strForestName = ConnectionsGrid.SelectedRows(0).Cells("DomainName").Value.ToString
                        ADConnectionManager.DeleteConnectionEntry(strForestName, ConnectionsGrid)
                    End If
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConMgrOptions_ItemClicked")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the RefreshConnection control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub RefreshConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshConnectionsButton.Click
        Try
            ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshConnection_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the Connect_Click control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub Connect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectButton.Click
        Try
            ' The grid is reloaded after connecting so the Status column shows the result.
            ADConnectionManager.ShowProcessStatus("LDAPCONNECTION", ConnectionsGrid)
            ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Connect_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the ProcessCancel event of the statusupdater control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="Pelvera.Windows.Application.UI.ProcessCancelEventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub statusupdater_ProcessCancel(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessCancelEventArgs) Handles statusupdater.ProcessCancel

    End Sub

    ''' <summary>
    ''' Handles the ProcessStart event of the statusupdater control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="Pelvera.Windows.Application.UI.ProcessStartEventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub statusupdater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles statusupdater.ProcessStart
        statusupdater.MarqueeStyle = True

        ' Only "SQLDB" creates or checks the database tables. Other process names only switch the
        ' status display to marquee.
        Select Case e.ProcessName

            Case "SQLDB"
                InitializeSQLDB()
        End Select
    End Sub

    ''' <summary>
    ''' Handles the CellPainting event of the Datagridview control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.Forms.DataGridViewCellPaintingEventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub Datagridview_CellPainting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ConnectionsGrid.CellPainting
        ' This runs on every cell paint, so the button states follow rows added or removed by
        ' ADConnectionManager without a separate event.
        InvalidateEditItems()
    End Sub

#End Region

    ''' <summary>
    ''' Handles the CheckStateChanged event of the chkStartup control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub chkStartup_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Handles the CheckStateChanged event of the chkShowTip control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub chkShowTip_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With StartupCheckBox
                DomainTreeHelpers.SetStartupWizardVisibleSetting(.Checked)
            End With

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkShowTip_CheckStateChanged")
        End Try
    End Sub


#Region "SQL Settings"



#Region "MDB and SQL GUI Settings"

    ''' <summary>
    ''' Validates the SQL settings.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ValidateSQLSettings() As Boolean
        Dim strSQLServerName As String = String.Empty
        Dim strUSerName As String = String.Empty
        Dim IsWindowsAuthentication As Boolean = False
        Dim strPassword As String = String.Empty
        Dim strAutoAuditorSettings As String
        Dim strFilePath As String = String.Empty
        Dim blnIsSQLCreate As Boolean = False

        Try

            ' Acts only while the wizard is on page 2. On any other page this returns False and
            ' writes nothing.
            If PageIndex = 2 Then

                strAutoAuditorSettings = "Settings"
                ' The settings file is DatabaseDetails.xml in the folder mGlob.CurrentPath returns
                ' for "Settings". The same path is built in CheckSQLSettings,
                ' CreatePreliminarySQLDatabases and UpdateDatabaseSettings.
                strFilePath = IO.Path.Combine(mGlob.CurrentPath(strAutoAuditorSettings), "DatabaseDetails.xml")

                ' In the SQL branch, an empty server, user or password shows a warning tip and
                ' leaves the result False, which keeps the wizard on the same page.
                If SqlDatabaseRadio.Checked Then
                    'SQL
                    strSQLServerName = SqlServerNameTextBox.Text.Trim
                    strUSerName = SqlUserNameComboBox.Text.Trim
                    ' The password is trimmed like the other fields, so leading and trailing
                    ' spaces are never part of the stored password.
                    strPassword = SqlPasswordTextBox.Text.Trim
                    If Not String.IsNullOrEmpty(strSQLServerName) Then
                        If SqlAuthRadio.Checked Then
                            If Not String.IsNullOrEmpty(strUSerName) Then
                                If Not String.IsNullOrEmpty(strPassword) Then
                                    IsWindowsAuthentication = False

                                    ' The database name is derived from the machine name. On a
                                    ' computer named PC01 it is "NTFSSecurityManager-PC01". The
                                    ' third argument is 1 here for SQL login and 0 below for
                                    ' Windows login.
                                    If mGlob.CheckSQLExistence(strSQLServerName, "NTFSSecurityManager-" & My.Computer.Name, 1, strUSerName, strPassword) Then
                                        DomainTreeHelpers.CheckandCreateDatabaseSettings(strFilePath, "SQL", IsWindowsAuthentication, strSQLServerName, strUSerName, ADConnectionManager.EnumerationMode, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate)
                                        ' The password is stored in the profile store first and
                                        ' then read back, so ADConnectionManager holds whatever
                                        ' GetPasswordForProfile returns for this user.
                                        ProfileManagment.AddProfile(strUSerName, strPassword)
                                        ADConnectionManager.SQLServerName = strSQLServerName
                                        ADConnectionManager.SQLServerUserName = strUSerName
                                        ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strUSerName)
                                        ADConnectionManager.CurrentAuthMode = DomainTreeHelpers.AuthenticationMode.SQLAuthentication
                                        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                                        blnIsSQLCreate = True
                                    End If
                                Else
                                    mGlob.ShowTip(HelpToolTip, "For SQL authentication, password should not be empty.", SqlPasswordTextBox, "Invalid", ToolTipIcon.Warning)
                                End If
                            Else
                                mGlob.ShowTip(HelpToolTip, "Enter user name.", SqlUserNameComboBox, "Invalid", ToolTipIcon.Warning)
                            End If
                        Else
                            IsWindowsAuthentication = True

                            ' With Windows authentication, the user name and password are passed
                            ' through but not required to be filled in.
                            If mGlob.CheckSQLExistence(strSQLServerName, "NTFSSecurityManager-" & My.Computer.Name, 0, strUSerName, strPassword) Then
                                DomainTreeHelpers.CheckandCreateDatabaseSettings(strFilePath, "SQL", IsWindowsAuthentication, strSQLServerName, strUSerName, ADConnectionManager.EnumerationMode, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate)
                                ADConnectionManager.CurrentAuthMode = DomainTreeHelpers.AuthenticationMode.WindowsAuthentication
                                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                                blnIsSQLCreate = True

                            End If
                        End If
                    Else
                        mGlob.ShowTip(HelpToolTip, "Enter SQL server name.", SqlServerNameTextBox, "Invalid", ToolTipIcon.Warning)
                    End If
                Else
                    ' MDB 
                    strSQLServerName = SqlServerNameTextBox.Text.Trim
                    strUSerName = SqlUserNameComboBox.Text.Trim
                    strPassword = SqlPasswordTextBox.Text.Trim

                    If WindowsAuthRadio.Checked Then
                        IsWindowsAuthentication = True
                    Else
                        IsWindowsAuthentication = False
                    End If
                    ' The Access branch always succeeds and still records whatever is in the SQL
                    ' text fields.
                    DomainTreeHelpers.CheckandCreateDatabaseSettings(strFilePath, "MDB", IsWindowsAuthentication, strSQLServerName, strUSerName, ADConnectionManager.EnumerationMode, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate)
                    ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
                    blnIsSQLCreate = True
                End If

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateSQLSettings")
        End Try
        ' The result is False when any check fails, when CheckSQLExistence returns False, or when
        ' an exception is logged.
        Return blnIsSQLCreate
    End Function

    ''' <summary>
    ''' Handles the CheckedChanged event of the optSqlAuth control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub optSqlAuth_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SqlAuthRadio.CheckedChanged
        Try
            ' User name and password are enabled only when both SQL Server storage and SQL login
            ' are selected. When Access is selected, the third IIf argument is False. The two auth
            ' radios share SqlGroupBox, so switching to Windows login unchecks SqlAuthRadio and
            ' also reaches this handler.
            SqlUserNameComboBox.Enabled = IIf(SqlDatabaseRadio.Checked, SqlAuthRadio.Checked, SqlDatabaseRadio.Checked)
            SqlPasswordTextBox.Enabled = IIf(SqlDatabaseRadio.Checked, SqlAuthRadio.Checked, SqlDatabaseRadio.Checked)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optSqlAuth_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Finds the SQL server details.
    ''' </summary>
    ''' <param name="strFilePath">The string file path.</param>
    ''' <param name="strSQLServerName">Name of the string SQL server.</param>
    ''' <param name="IsWindows">if set to <c>true</c> [is windows].</param>
    ''' <param name="strSQLUserName">Name of the string SQL user.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindSQLServerDetails(ByVal strFilePath As String, ByRef strSQLServerName As String, ByRef IsWindows As Boolean, ByRef strSQLUserName As String) As String
        Dim FindRows() As DataRow
        Dim ProfileRow As DataRow
        Dim strDescription As String = String.Empty
        Dim dsSQLProfile As New DataSet("SQLPROFILE")
        Try
            If Not System.IO.File.Exists(strFilePath) Then Exit Try

            dsSQLProfile.ReadXml(strFilePath)
            If dsSQLProfile.Tables.Count <= 0 Then Exit Try
            ' Only rows with a non-empty SQLServerName are read. Results come back through the
            ' ByRef parameters, and the last matching row wins.
            FindRows = dsSQLProfile.Tables("SQLProfile Details").Select("[SQLServerName]<>''")
            For Each ProfileRow In FindRows
                strSQLServerName = ProfileRow("SQLServerName").ToString
                ' The stored text must be a Boolean string such as "True" or "False". Any other
                ' text throws, is logged, and leaves the outputs as the earlier rows set them.
                IsWindows = CType(ProfileRow("SQLISWINDOWS").ToString, Boolean)
                strSQLUserName = ProfileRow("SQLUserName").ToString
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindSQLServerDetails")
        End Try
        ' This returns String.Empty on every path.
        Return strDescription
    End Function

    ''' <summary>
    ''' Handles the CheckedChanged event of the optMDBDatabase control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub optMDBDatabase_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AccessDatabaseRadio.CheckedChanged, SqlDatabaseRadio.CheckedChanged
        Try

            ' The blanket enable by database type comes first. The call below then narrows the
            ' user and password fields to SQL login, so the order of these steps matters.
            SqlAuthRadio.Enabled = SqlDatabaseRadio.Checked
            SqlServerNameTextBox.Enabled = SqlDatabaseRadio.Checked
            WindowsAuthRadio.Enabled = SqlDatabaseRadio.Checked
            SqlUserNameComboBox.Enabled = SqlDatabaseRadio.Checked
            SqlPasswordTextBox.Enabled = SqlDatabaseRadio.Checked

            If SqlAuthRadio.Checked Then
                optSqlAuth_CheckedChanged(sender, e)
            End If

            If AccessDatabaseRadio.Checked Then

            ElseIf SqlDatabaseRadio.Checked Then

                ' The saved auth mode is restored only when the stored backend is already SQL. A
                ' first switch from Access leaves the radios as they were.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    If ADConnectionManager.CurrentAuthMode <> DomainTreeHelpers.AuthenticationMode.WindowsAuthentication Then
                        SqlAuthRadio.Checked = True
                        SqlUserNameComboBox.Text = ADConnectionManager.SQLServerUserName
                    Else
                        WindowsAuthRadio.Checked = True
                    End If
                    optSqlAuth_CheckedChanged(sender, e)
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optMDBDatabase_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user created profiles.
    ''' </summary>
    ''' <param name="cboUserName">Name of the CBO user.</param>
    ''' <param name="strUserNameToFind">The string user name to find.</param>
    ''' <remarks></remarks>
    Public Sub LoadUserCreatedProfiles(ByRef cboUserName As ComboBox, ByVal strUserNameToFind As String)
        ' Rebuilds the list from the profile store and makes sure the requested name is present,
        ' then selects it. Selecting it raises SelectedIndexChanged, which fills in the stored
        ' password.
        Dim intCurrentProfileItem As Integer
        Dim obtained As New List(Of String)
        intCurrentProfileItem = 0
        Try
            cboUserName.Items.Clear()
            obtained = ProfileManagment.GetProfiles()
            cboUserName.Items.AddRange(obtained.ToArray)

            ' FindStringExact ignores case, so a name that differs only in case from a stored
            ' profile is not added a second time.
            If cboUserName.Items.Count > 0 Then
                intCurrentProfileItem = cboUserName.FindStringExact(strUserNameToFind)
                If intCurrentProfileItem = -1 Then
                    cboUserName.Items.Add(strUserNameToFind)
                End If
            Else
                cboUserName.Items.Add(strUserNameToFind)
            End If

            ' The name was added above if it was missing, so the second search finds it.
            If cboUserName.Items.Count > 0 Then
                Dim intPos As Integer = 0
                intPos = cboUserName.FindStringExact(strUserNameToFind)
                cboUserName.SelectedIndex = intPos
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingProfiles")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the SelectedIndexChanged event of the cboSQLUserName control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub cboSQLUserName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SqlUserNameComboBox.SelectedIndexChanged
        Try
            ' Empty text leaves the password box untouched. A name with no stored profile clears
            ' the password box.
            If Not String.IsNullOrEmpty(SqlUserNameComboBox.Text) Then
                If ProfileManagment.IsProfileExists(SqlUserNameComboBox.Text) Then
                    SqlPasswordTextBox.Text = String.Empty
                    SqlPasswordTextBox.Text = ProfileManagment.GetPasswordForProfile(SqlUserNameComboBox.Text)
                Else
                    SqlPasswordTextBox.Text = String.Empty
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboSQLUserName_SelectedIndexChanged")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Updates the database settings.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateDatabaseSettings()
        Dim IsWindows As Boolean = False
        Dim strServerName As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim DBType As String = String.Empty
        Dim strAutoAuditorSettings As String

        Try
            ' Any state other than Access being selected is saved as SQL.
            If AccessDatabaseRadio.Checked Then
                DBType = "MDB"
            Else

                DBType = "SQL"
            End If

            If SqlDatabaseRadio.Checked Then
                strServerName = SqlServerNameTextBox.Text.Trim
                If WindowsAuthRadio.Checked Then

                    IsWindows = True
                Else
                    IsWindows = False

                    strUserName = SqlUserNameComboBox.Text.Trim

                End If
            End If
            strAutoAuditorSettings = "Settings"
            DomainTreeHelpers.CheckandCreateDatabaseSettings(IO.Path.Combine(mGlob.CurrentPath(strAutoAuditorSettings), "DatabaseDetails.xml"), DBType, IsWindows, _
                                       strServerName, strUserName, ADConnectionManager.EnumerationMode, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UpdateDatabaseSettings")
        End Try
    End Sub
#End Region

#Region "Forest List View"

    ''' <summary>
    ''' Handles the Click event of the newforest control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub newforest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles newforest.Click
        Try


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "newforest_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Handles the Click event of the editForest control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub editForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles editForest.Click
        Try


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "editForest_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the DeleteForest control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub DeleteForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteForest.Click
        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteForest_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Handles the Click event of the RefreshForest control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub RefreshForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshForestButton.Click
        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshConnection_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the ConnectForest_Click control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub ConnectForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectForestButton.Click
        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectForest_Click")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Toggles frames.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ToggleFrames()
        ' Drives the page flow from PageIndex. Page 1 is the welcome panel, page 2 validates the
        ' database choice and then shows computer enumeration, and page 3 shows domain
        ' credentials. Every handler that changes PageIndex or the enumeration radios calls this
        ' method, so it can run several times for a single click.
        Try
            With Me

                If PageIndex = 1 Then
                    EmptyPanel.BringToFront()
                    HeaderLabel.Text = ""
                    HeaderDescriptionLabel.Text = "Welcome to NTFS Security Manager configuration wizard. The wizard will guide you through the process of configuring NTFS Security Manager."
                ElseIf PageIndex = 3 Then
                    ConnectionsPanel.BringToFront()
                    ' The step number leaves out the welcome page. With PageIndex 3 and MaxPages 3
                    ' this reads "Step 2 of 2 : Domain Credentials". Arithmetic binds tighter than
                    ' &, so the subtractions happen before concatenation.
                    HeaderLabel.Text = "Step " & PageIndex - 1 & " of " & MaxPages - 1 & Space(1) & ":" & Space(1) & "Domain Credentials"
                    HeaderDescriptionLabel.Text = "Manage alternate credentials for Domain / Directory Servers. The application by default uses the currently logged on user context to enumerate computers and shares and to collect NTFS permissions data. If you want to specify alternate Domain Administrator credentials you may do so by clicking on the 'Add ' button below. Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credentials for the selected domain."
                ElseIf PageIndex = 2 Then
                    ' Reaching page 2 is where the database settings are checked and saved. Code
                    ' that wants to leave page 1 therefore depends on ValidateSQLSettings
                    ' returning True.
                    If ValidateSQLSettings() = True Then
                        ' This is 1 only for a SQL backend whose databases have not been created
                        ' yet by this form. CreatePreliminarySQLDatabases sets m_IsSQLCreated, so
                        ' going Back and then Next again does not repeat the creation.
                        Dim iResult As Integer = If(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL AndAlso m_IsSQLCreated = False, 1, 0)
                        If iResult = 1 Then
                            CreatePreliminarySQLDatabases()

                        End If
                        EnumerationPanel.BringToFront()
                        HeaderLabel.Text = "Step " & PageIndex - 1 & " of " & MaxPages - 1 & Space(1) & ":" & Space(1) & "Computer Enumeration"
                        HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."

                        ' Setting Checked raises optAD_CheckedChanged only when the value actually
                        ' changes. That handler writes EnumerationMode and calls ToggleFrames
                        ' again, which on page 2 runs ValidateSQLSettings a second time.
                        If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                            NetBrowserRadio.Checked = True
                            m_IsAllCmptZero = False
                        ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                            AdRadio.Checked = True
                            m_IsAllCmptZero = True
                        End If
                    Else
                        ' When validation fails, the index is stepped back so it matches the panel
                        ' still in front. Return skips the Next, Finish and Back updates below, so
                        ' the buttons keep the state they had before the click.
                        PageIndex = PageIndex - 1
                        Return
                    End If

                ElseIf m_IsAllCmptZero = True AndAlso PageIndex = 41 Then

                    If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then

                    Else
                        EmptyPanel.BringToFront()
                        EmptyDetailsLabel.Text = "This option is applicable for enumerating computers in a domain using Active Directory Services."

                    End If


                    HeaderLabel.Text = "Step " & PageIndex - 1 & " of " & MaxPages - 1 & Space(1) & ":" & Space(1) & "Domain Enumeration Manager"
                    HeaderDescriptionLabel.Text = "Use the Enumeration Manager to manage forest through the application. Click Add to add a new forest. Select a forest in the List to Edit/Delete and Connect to the forest."
                End If

                ' Finish is offered only on the last page. Every other page offers Next instead,
                ' so the two buttons are never both enabled by this method.
                If MaxPages = PageIndex Then
                    FinishButton.Enabled = True
                    NextButton.Enabled = False
                Else
                    FinishButton.Enabled = False
                    NextButton.Enabled = True
                End If

                ' Back is disabled only on the welcome page.
                If PageIndex > 1 Then
                    BackButton.Enabled = True
                Else
                    BackButton.Enabled = False
                End If

            End With
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToggleFrames")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the cmdNext control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        Try

            ' Next is disabled on the last page, so the index normally stops at MaxPages.
            ' ToggleFrames runs even when the guard leaves the index unchanged.
            If PageIndex >= 1 AndAlso PageIndex <= MaxPages Then
                PageIndex = PageIndex + 1
            End If

            ToggleFrames()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdNext_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the cmdBack control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackButton.Click
        ' The index never drops below 1. Stepping back onto page 2 runs the page 2 branch of
        ' ToggleFrames again, including ValidateSQLSettings.
        If PageIndex > 1 Then
            PageIndex = PageIndex - 1
            ToggleFrames()
        End If

    End Sub

    ''' <summary>
    ''' Checks the SQL settings.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckSQLSettings() As Boolean
        Dim bResult As Boolean = False
        Dim strSQLServerName As String = String.Empty
        Dim strUSerName As String = String.Empty
        Dim IsWindowsAuthentication As Boolean = False
        Dim strPassword As String = String.Empty
        Dim strFilePath As String = String.Empty
        Dim strAutoAuditorSettings As String

        Try
            ' Database work is done only for the SQL backend. The enumeration and evaluation steps
            ' below run for both backends.
            If ADConnectionManager.BackEndDatabase = 1 Then
                'SQL
                strSQLServerName = SqlServerNameTextBox.Text.Trim
                strUSerName = SqlUserNameComboBox.Text.Trim
                strPassword = SqlPasswordTextBox.Text.Trim
                If WindowsAuthRadio.Checked Then
                    ADConnectionManager.CurrentAuthMode = DomainTreeHelpers.AuthenticationMode.WindowsAuthentication
                Else
                    ADConnectionManager.CurrentAuthMode = DomainTreeHelpers.AuthenticationMode.SQLAuthentication
                End If

                strAutoAuditorSettings = "Settings"
                strFilePath = IO.Path.Combine(mGlob.CurrentPath(strAutoAuditorSettings), "DatabaseDetails.xml")


                DomainTreeHelpers.CheckandCreateDatabaseSettings(strFilePath, "SQL", IsWindowsAuthentication, strSQLServerName, strUSerName, ADConnectionManager.EnumerationMode, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate)
                ProfileManagment.AddProfile(strUSerName, strPassword)
                ADConnectionManager.SQLServerName = strSQLServerName
                ADConnectionManager.SQLServerUserName = strUSerName
                ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strUSerName)
                ADConnectionManager.BackEndDatabase = 1
                ' Starting "SQLDB" leads to InitializeSQLDB through statusupdater_ProcessStart.
                statusupdater.StartProcess(Me, "SQLDB")
            End If

            DomainTreeHelpers.SetEnumerationSetting()
            mGlob.CheckEval(False)
            'Evaluation part:
            If mGlob.gVssEvalType = mGlob.VSSEvalType.VssEvalTypeEval Then
                DomainTreeHelpers.GetAppEvalComputerListCount(NTFSManagerCommon.giAppEvaluationComputerCount)
            End If

            ' The result is False only when an exception was logged before this line.
            bResult = True

            If mGlob.gVssEvalType = mGlob.VSSEvalType.VssEvalTypeEval Then
                bResult = True

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSQLSettings")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Creates the preliminary SQL databases.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreatePreliminarySQLDatabases() As Boolean
        '================================================================
        Dim bResult As Boolean
        '================================================================
        Dim strSQLServerName As String = String.Empty
        Dim strUSerName As String = String.Empty
        Dim IsWindowsAuthentication As Boolean = False
        Dim strPassword As String = String.Empty
        Dim strAutoAuditorSettings As String
        Dim strFilePath As String = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                'SQL
                strSQLServerName = SqlServerNameTextBox.Text.Trim
                strUSerName = SqlUserNameComboBox.Text.Trim
                strPassword = SqlPasswordTextBox.Text.Trim
                If WindowsAuthRadio.Checked Then
                    ADConnectionManager.CurrentAuthMode = DomainTreeHelpers.AuthenticationMode.WindowsAuthentication
                Else
                    ADConnectionManager.CurrentAuthMode = DomainTreeHelpers.AuthenticationMode.SQLAuthentication
                End If

                strAutoAuditorSettings = "Settings"
                strFilePath = IO.Path.Combine(mGlob.CurrentPath(strAutoAuditorSettings), "DatabaseDetails.xml")


                DomainTreeHelpers.CheckandCreateDatabaseSettings(strFilePath, "SQL", IsWindowsAuthentication, strSQLServerName, strUSerName, ADConnectionManager.EnumerationMode, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate)
                ProfileManagment.AddProfile(strUSerName, strPassword)
                ADConnectionManager.SQLServerName = strSQLServerName
                ADConnectionManager.SQLServerUserName = strUSerName
                ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strUSerName)
                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL

                statusupdater.StartProcess(Me, "SQLDB")
                ' Marks the databases as created for this form, which stops ToggleFrames from
                ' creating them again.
                m_IsSQLCreated = True

            End If


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreatePreliminarySQLDatabases")
        End Try
        Return bResult
    End Function

#End Region

    ''' <summary>
    ''' Handles the Click event of the cmdFinish control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub cmdFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FinishButton.Click
        ' The filter values are copied before CheckSQLSettings because, for a SQL backend, it
        ' writes them into DatabaseDetails.xml.
        ADConnectionManager.LastlogonFilterDate = LastlogonDaysNumeric.Value
        If IncludeLastlogonCheckBox.Checked Then
            ADConnectionManager.IncludeLastlogonFilterDate = True
        Else
            ADConnectionManager.IncludeLastlogonFilterDate = False
        End If

        ' The return value is not checked. The form closes with OK either way.
        CheckSQLSettings()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Handles the CheckStateChanged event of the StartupCheckBox control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub StartupCheckBox_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartupCheckBox.CheckStateChanged
        Try
            With StartupCheckBox
                ' The setting is saved on every toggle, and FormClosed saves it again on close.
                DomainTreeHelpers.SetStartupWizardVisibleSetting(.Checked)
            End With

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkShowTip_CheckStateChanged")
        End Try
    End Sub


#Region "#### LISTVIEW COLUMN PAINTING ####"

    Private Sub Datagridview_CellPainting2(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ForestsGrid.CellPainting
        ' The forests grid paint also calls this, but the method reads only ConnectionsGrid rows.
        InvalidateEditItems()
    End Sub

    ''' <summary>
    ''' Handles the Click event of the tsbAddForest control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub tsbAddForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddForestDomainsButton.Click
        Try
            ' The grid is reloaded so domains added from the forest appear.
            ADConnectionManager.EnumerateDomainsInForest()
            ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tsbAddForest_Click")
        End Try
    End Sub
#End Region

#Region "#### COMBO BOX SELECTION ####"


    ''' <summary>
    ''' Handles the Click event of the lblADDesc control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub lblNetBrowserDesc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdDescriptionLabel.Click
        'Should be empty
    End Sub

    ''' <summary>
    ''' Handles the SelectedIndexChanged event of the cmbScanFilters control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub cmbScanFilters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Should be empty
    End Sub


#End Region

#Region "#### CHECK BOX CHECKED ####"


    ''' <summary>
    ''' Handles the CheckedChanged event of the chkIncludeLastlogonFilterDate control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    ''' <remarks></remarks>
    Private Sub chkIncludeLastlogonFilterDate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncludeLastlogonCheckBox.CheckedChanged
        ' The day count can be edited only while the filter is on. DaysLabel is not changed here.
        If IncludeLastlogonCheckBox.Checked Then
            LastlogonDaysNumeric.Enabled = True
        Else
            LastlogonDaysNumeric.Enabled = False
        End If
    End Sub


#End Region
End Class
End Namespace
