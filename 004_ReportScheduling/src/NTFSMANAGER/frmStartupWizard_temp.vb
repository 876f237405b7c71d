' Runs a three-step startup wizard that chooses where application data is stored and how computers
' are enumerated, and also hosts panels for domain credentials and forests. A step counter
' (Prefpanelno) and a last-step number (panelsno) drive ToggleFrames. Load, Next, Back and the
' enumeration option handler all call ToggleFrames, which brings the right panel forward and sets
' the Back, Next and Finish buttons. Arriving at the last step runs ValidateSQLSettings, which
' saves DatabaseDetails.xml and copies the server, user and mode into the shared
' ADConnectionManager; on SQL Server the first arrival also creates the working tables through the
' status updater's SQLDB process. Finish repeats the save in CheckSQLSettings, applies the
' enumeration and evaluation settings, then closes the form.
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports ReportScheduling
Imports System.IO
Namespace NTFSMANAGER
''' <summary>
''' Most routines wrap their work in Try/Catch and log failures through mGlob.WriteToLog with
''' MODULE_NAME and a routine label, so an error is recorded rather than shown and execution carries
''' on.
''' </summary>
Public Class frmStartupWizard_temp

#Region "----------------- Properties and Variables ---------------------"

    ''' <summary>
    ''' Module label passed to every WriteToLog call in this form.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFS Security ManagerNTFSMANAGER-Main-frmStartupWizard"
    ''' <summary>
    ''' Tag values compared with tree node tags in trvSettings_AfterSelect to choose which settings
    ''' panel and header to show.
    ''' </summary>
    Public Const APP_NODE As String = "ntfsauditnode"
    Public Const EMAIL_NODE As String = "emailnode"
    Public Const SQL_NODE As String = "sqlnode"
    Public Const CONNECTION_NODE As String = "connection"

    Public Const ENUMERATION_NODE As String = "enumeration"
    Public Const PROFILE_NODE As String = "profilemanager"
    ''' <summary>
    ''' Tag values of the connections toolbar items, matched in ConMgrOptions_ItemClicked;
    ''' PROPERTIES is matched but nothing is done for it.
    ''' </summary>
    Public Const NEW_CONNECTION As String = "newconnection"
    Public Const EDIT_CONNECTION As String = "editconnection"
    Public Const DELETE_CONNECTION As String = "deleteconnection"
    Public Const PROPERTIES As String = "properties"

    ''' <summary>
    ''' FOREST_NODE is a tree tag for the forest panel; the forest buttons are handled by their own
    ''' Click handlers rather than by these tag values.
    ''' </summary>
    Public Const FOREST_NODE As String = "forestnode"
    Public Const NEW_FOREST As String = "newforest"
    Public Const EDIT_FOREST As String = "editforest"
    Public Const DELETE_FOREST As String = "deleteforest"


    ''' <summary>
    ''' Backing store for EventId; it is only read and written through that property here.
    ''' </summary>
    Dim eventidvalue As String = String.Empty

    ''' <summary>
    ''' Backing store for ToSelectNodeTag.
    ''' </summary>
    Dim SelectedNode As String = String.Empty
    ''' <summary>
    ''' Declared WithEvents so Statusupdater_ProcessStart and Statusupdater_ProcessCancel receive
    ''' its events; starting a process named SQLDB on it is how table creation is launched.
    ''' </summary>
    Private WithEvents statusupdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
    ''' <summary>
    ''' Current wizard step: 1 is the welcome panel, 2 database settings, 3 computer enumeration.
    ''' Next and Back move it by one, and ToggleFrames shows the matching panel.
    ''' </summary>
    Dim Prefpanelno As Integer = 0
    ''' <summary>
    ''' Number of the last step. When Prefpanelno equals it, Finish is enabled and Next disabled.
    ''' Every assignment in this form sets it to 3.
    ''' </summary>
    Dim panelsno As Integer = 3
    ''' <summary>
    ''' True while Active Directory enumeration is chosen; set by optAD_CheckedChanged and
    ''' ToggleFrames.
    ''' </summary>
    Dim bADbaseenum As Boolean = False
    ''' <summary>
    ''' Set once CreatePreliminarySQLDatabases has run, so returning to step 3 does not create the
    ''' SQL tables again for as long as this form lives.
    ''' </summary>
    Dim bCheckedsql As Boolean = False
    ''' <summary>
    ''' Initial state for the show-at-startup check box, applied in Load and set by the one-argument
    ''' constructor.
    ''' </summary>
    Public Property ShowWizard As Boolean
    Public Property ToSelectNodeTag As String
        Get
            Return SelectedNode
        End Get
        Set(ByVal value As String)
            SelectedNode = value
        End Set
    End Property
    Public Property EventId As String
        Get
            Return eventidvalue
        End Get
        Set(ByVal value As String)
            eventidvalue = value
        End Set
    End Property

#End Region


    Private Sub mdiForm_Unload(ByVal e As Object, ByVal m As System.EventArgs)

        Try


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OK_Button_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Public counterpart of optMDBDatabase_CheckedChanged. It enables the server name,
    ''' authentication and credential controls only while SQL Server is the chosen store. It also
    ''' records the choice in ADConnectionManager.BackEndDatabase at once (0 for Access, 1 for SQL
    ''' Server) instead of waiting for validation.
    ''' </summary>
    Public Sub SetDataBaseOptions()
        Try
            SqlAuthOptionButton.Enabled = SqlServerOptionButton.Checked
            SqlServerNameBox.Enabled = SqlServerOptionButton.Checked
            WindowsAuthOptionButton.Enabled = SqlServerOptionButton.Checked
            SqlUserComboBox.Enabled = SqlServerOptionButton.Checked
            SqlPasswordBox.Enabled = SqlServerOptionButton.Checked
            ' Re-runs the credential toggle so the user and password boxes follow SQL
            ' authentication rather than the blanket SQL Server setting above.
            If SqlAuthOptionButton.Checked = True Then
                optSqlAuth_CheckedChanged(New Object(), New EventArgs())
            End If

            If AccessOptionButton.Checked = True Then
                ADConnectionManager.BackEndDatabase = 0
            ElseIf SqlServerOptionButton.Checked = True Then
                ADConnectionManager.BackEndDatabase = 1

                If ADConnectionManager.BackEndDatabase = 1 Then

                    ' Restores the saved mode. Any nonzero CurrentAuthMode means SQL
                    ' authentication and brings back the saved user name; 0 means Windows
                    ' authentication.
                    If ADConnectionManager.CurrentAuthMode <> 0 Then
                        SqlAuthOptionButton.Checked = True
                        SqlUserComboBox.Text = ADConnectionManager.SQLServerUserName
                    Else
                        WindowsAuthOptionButton.Checked = True
                    End If

                    ' Called directly because setting Checked to a value it already holds raises
                    ' no CheckedChanged, and without this call the credential boxes would keep the
                    ' blanket state from above.
                    optSqlAuth_CheckedChanged(New Object(), New EventArgs())
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetDataBaseOptions")
        End Try
    End Sub

    ''' <summary>
    ''' Closes the wizard without running the settings save that Finish performs; the dialog result
    ''' is still OK.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal e As Object, ByVal m As System.EventArgs) Handles CancelButton.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Cancel_Button_Click")

        End Try
    End Sub

    ''' <summary>
    ''' Each activation recomputes which edit, delete and connect buttons apply, so button state
    ''' matches the grids when the user returns to the form.
    ''' </summary>
    Private Sub mdiForm_activate(ByVal e As Object, ByVal m As System.EventArgs) Handles Me.Activated
        InvalidateEditItems()
    End Sub

    Private Sub EnsureEnum(ByVal e As Object, ByVal m As System.EventArgs) Handles Me.CausesValidationChanged

    End Sub

    ''' <summary>
    ''' Unchecks the main form's startup menu item that Load checked, so the item tracks whether the
    ''' wizard is open.
    ''' </summary>
    Private Sub frmConfigurationSettings_FormClosing(ByVal e As Object, ByVal m As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        MainForm.StartupEnableMenuItem.Checked = False
    End Sub

    ''' <summary>
    ''' Prepares the wizard at step 1. It mirrors the show-at-startup preference, loads the
    ''' connections and SQL settings from ADConnectionManager into the controls, then hands control
    ''' to ToggleFrames.
    ''' </summary>
    Private Sub frmConfigurationSettings_Load(ByVal e As Object, ByVal m As System.EventArgs) Handles MyBase.Load
        Try
            MainForm.StartupEnableMenuItem.Checked = True
            ' When this changes the box, its CheckStateChanged handler writes the preference back
            ' through SetStartupWizardVisibleSetting.
            If ShowWizard = True Then
                ShowAtStartupCheckBox.Checked = True
            Else
                ShowAtStartupCheckBox.Checked = False
            End If

            ' In Active Directory mode (1), the status of existing bindings is shown before the
            ' grid loads.
            If ADConnectionManager.EnumerationMode = 1 Then

                ADConnectionManager.ShowStatusForExistingBindings()
            End If
            ' Statusupdater_ProcessStart only does work for SQLDB, so starting a process named
            ' Load triggers no work in this form.
            statusupdater.StartProcess(Me, "Load", Nothing)
            ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
            InvalidateEditItems()
            ' Fills the user list and selects the saved SQL user; a change of selection fills the
            ' password box from the stored profile through the SelectedIndexChanged handler.
            LoadUserCreatedProfiles(SqlUserComboBox, ADConnectionManager.SQLServerUserName)
            SqlServerNameBox.Text = ADConnectionManager.SQLServerName
            ' Same mapping as elsewhere: CurrentAuthMode 0 selects Windows authentication, and any
            ' other value selects SQL authentication with the saved user name.
            If Not ADConnectionManager.CurrentAuthMode = 0 Then
                SqlAuthOptionButton.Checked = True
                SqlUserComboBox.Text = ADConnectionManager.SQLServerUserName
            Else
                WindowsAuthOptionButton.Checked = True
            End If


            ' Starts at the welcome step with only Next and Cancel available; ToggleFrames below
            ' recomputes the navigation buttons from Prefpanelno and panelsno.
            Prefpanelno = 1
            EmptyPanel.BringToFront()
            BackButton.Enabled = False
            NextButton.Enabled = True
            FinishButton.Enabled = False
            CancelButton.Enabled = True

            ' Welcome layout: the root split's first panel is hidden and the sub split's first
            ' panel shown. Step 2 reverses this.
            RootSplit.Panel1Collapsed = True
            SubSplit.Panel1Collapsed = False
            ' Either enumeration mode gives three steps.
            If ADConnectionManager.EnumerationMode = 1 Then
                panelsno = 3
            Else
                panelsno = 3
            End If
            ToggleFrames()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmConfigurationSettings_Load")

        End Try
    End Sub
    ''' <summary>
    ''' Enables Edit, Delete and Connect for connections and for forests only when the matching grid
    ''' has at least one row; an empty grid disables all three. It is called on activation and from
    ''' both grids' CellPainting, so it runs on every repaint.
    ''' </summary>
    Public Sub InvalidateEditItems()
        Try
            If ConnectionsGrid.Rows.Count > 0 Then
                editconnection.Enabled = True
                deleteconnection.Enabled = True
                ConnectButton.Enabled = True
            Else
                editconnection.Enabled = False
                deleteconnection.Enabled = False
                ConnectButton.Enabled = False
            End If

            If ForestsGrid.Rows.Count > 0 Then
                editForest.Enabled = True
                DeleteForest.Enabled = True
                ConnectForestButton.Enabled = True
            Else
                editForest.Enabled = False
                DeleteForest.Enabled = False
                ConnectForestButton.Enabled = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditItems")

        End Try
    End Sub

    ''' <summary>
    ''' Shows the settings panel and header text for a tree node, chosen by comparing the node's Tag
    ''' with the node constants. A tag that matches no constant leaves the panel and headers
    ''' unchanged.
    ''' </summary>
    Private Sub trvSettings_AfterSelect(ByVal e As Object, ByVal m As System.Windows.Forms.TreeViewEventArgs)

        Try
            If m.Node.Tag = APP_NODE Then

                EmptyPanel.BringToFront()
                EmptyDetailsLabel.Text = "Select a setting from the list of settings to configure."
                HeaderLabel.Text = "Welcome to NTFS Security Manager configuration settings"
                HeaderDescriptionLabel.Text = "Select a setting from the list of settings to configure."


            ElseIf m.Node.Tag = EMAIL_NODE Then

                HeaderLabel.Text = "E-mail Settings"
                HeaderDescriptionLabel.Text = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports through e-mail."

            ElseIf m.Node.Tag = PROFILE_NODE Then

                HeaderLabel.Text = "User Connection Profiles"
                HeaderDescriptionLabel.Text = "NTFS Security Manager can store user credential information as user profiles for Directory Servers using Windows Stored User Name and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."
                statusupdater.StartProcess(Me, "Load", Nothing)


            ElseIf m.Node.Tag = ENUMERATION_NODE Then

                EnumerationPanel.BringToFront()
                HeaderLabel.Text = "Computer Enumeration"
                HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
                ' Shows the stored mode in the radio buttons (0 browser service, 1 Active
                ' Directory); any other value checks neither button.
                If ADConnectionManager.EnumerationMode = 0 Then
                    BrowserOptionButton.Checked = True
                ElseIf ADConnectionManager.EnumerationMode = 1 Then
                    ADOptionButton.Checked = True
                End If
                InitializeEnumSettings()

            ElseIf m.Node.Tag = CONNECTION_NODE Then

                ' Domain credentials only apply to Active Directory enumeration, so other modes
                ' show the empty panel with an explanation.
                If ADConnectionManager.EnumerationMode = 1 Then

                    ConnectionPanel.BringToFront()

                Else
                    EmptyPanel.BringToFront()

                    EmptyDetailsLabel.Text = "This option is applicable for enumerating computers in a domain using Active Directory Services."
                End If

                HeaderLabel.Text = "Domain Credentials"
                HeaderDescriptionLabel.Text = "Manage alternate credentials for Domain / Directory Servers. The application by default uses the currently logged on user context to enumerate computers and shares and to collect NTFS permissions data. If you want to specify alternate Domain Administrator credentials you may do so by clicking on the 'Add ' button below. Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credentials for the selected domain."

            ElseIf m.Node.Tag = SQL_NODE Then

                SqlPanel.BringToFront()

                HeaderLabel.Text = "Database Settings"

                HeaderDescriptionLabel.Text = "Select an option for storing the application data either in MS Access or SQL server. If you choose SQL server, enter a SQL server running SQL Server 2005 / 2008 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database in the specified SQL server."


                ' Reloads the stored choice: BackEndDatabase 1 means SQL Server and anything else
                ' Access. For SQL authentication the user list is refilled with the saved user
                ' selected.
                If ADConnectionManager.BackEndDatabase = 1 Then

                    SqlServerOptionButton.Checked = True


                    If ADConnectionManager.CurrentAuthMode = 0 Then
                        WindowsAuthOptionButton.Checked = True
                    ElseIf ADConnectionManager.CurrentAuthMode = 1 Then
                        SqlAuthOptionButton.Checked = True
                        LoadUserCreatedProfiles(SqlUserComboBox, ADConnectionManager.SQLServerUserName)
                    End If

                Else
                    AccessOptionButton.Checked = True
                End If
            ElseIf m.Node.Tag = FOREST_NODE Then

                ' Brought forward first, then replaced by the empty panel when enumeration is not
                ' Active Directory.
                ForestPanel.BringToFront()
                If ADConnectionManager.EnumerationMode = 1 Then

                    ForestPanel.BringToFront()
                Else
                    EmptyPanel.BringToFront()

                    EmptyDetailsLabel.Text = "This option is applicable for enumerating computers in a domain using Active Directory Services."
                End If

                HeaderLabel.Text = "Domain Enumeration Manager"
                HeaderDescriptionLabel.Text = "Use the Enumeration Manager to manage forest through the application. Click Add to add a new forest. Select a forest in the List to Edit/Delete and Connect to the forest."

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvSettings_AfterSelect")
        End Try
    End Sub
    ''' <summary>
    ''' Shows the welcome panel or the enumeration panel with unnumbered headers for steps 1 and 3;
    ''' for any other step it changes nothing.
    ''' </summary>
    Public Sub SetPanelDescription()
        Try
            If Prefpanelno = 1 Then
                EmptyPanel.BringToFront()

                HeaderLabel.Text = "Welcome to NTFS Security Manager configuration settings"
                HeaderDescriptionLabel.Text = "Select a setting from the list of settings to configure."
            ElseIf Prefpanelno = 3 Then
                EnumerationPanel.BringToFront()

                HeaderLabel.Text = "Computer Enumeration"
                HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetPanelDescription")
        End Try
    End Sub
    ''' <summary>
    ''' Checks a trimmed address against fixed rules. It needs exactly one '@', neither first nor
    ''' last, and no leading or trailing dot and no '..'. The part after '@' must contain a dot and
    ''' must not start with '-', and the part before '@' must not end with a dot. Null or empty
    ''' input returns False.
    ''' </summary>
    Public Function IsValidMailAddress(ByVal EmailAddress As String) As Boolean

        Dim bFlg As Boolean = False
        Dim dummys() As String = {}
        Try
            If (Not String.IsNullOrEmpty(EmailAddress)) Then
                EmailAddress = EmailAddress.Trim()
                If (EmailAddress.Contains("@") = False) Then
                    ' Exit Function leaves the Try, but the Finally block still runs and returns
                    ' bFlg, which is still False at this point.
                    Exit Function
                End If
                If (EmailAddress.StartsWith(".") = True) Then
                    Exit Function
                End If
                If (EmailAddress.EndsWith(".") = True) Then
                    Exit Function
                End If
                If (EmailAddress.Contains("..") = True) Then
                    Exit Function
                End If
                If (EmailAddress.StartsWith("@") = True) Then
                    Exit Function
                End If
                If (EmailAddress.EndsWith("@") = True) Then
                    Exit Function
                End If
                ' With one '@' the split gives two parts (upper bound 1). Two '@' signs give three
                ' parts with upper bound 2, and the address is rejected.
                dummys = EmailAddress.Split("@"c)
                If (dummys.GetUpperBound(0) > 1) Then
                    Exit Function
                End If
                ' The earlier checks ensure an '@' that is neither first nor last and not doubled,
                ' so index 1 exists and is not empty.
                If (dummys(1).Contains(".") = False) Then
                    Exit Function
                End If
                If (dummys(1).StartsWith("-") = True) Then
                    Exit Function
                End If
                If (dummys(0).EndsWith(".") = True) Then
                    Exit Function
                End If

                bFlg = True
            End If
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsValidMailAddress")
            bFlg = False
        Finally
            ' Assigning in Finally means every exit path, including the early Exit Function calls
            ' and the Catch, returns the current bFlg.
            IsValidMailAddress = bFlg
        End Try
    End Function
    ''' <summary>
    ''' Creates or checks the working tables for the chosen store and posts progress text through
    ''' the status updater. It runs from Statusupdater_ProcessStart when a process named SQLDB
    ''' starts. For SQL Server (1) it checks DomainList, Filter and TempScheduleInfo through
    ''' CheckSQLDBTables. For Access (0) it uses CheckDb for the same three tables. Any other value
    ''' checks nothing and only posts the status messages.
    ''' </summary>
    Public Sub InitializeSQLDB()
        statusupdater.OnProcessStatusUpdate("Creating databases.....")
        Dim oDataHandler As New DataHandler
        If ADConnectionManager.BackEndDatabase = 1 Then

            oDataHandler.CheckSQLDBTables("DomainList")
            oDataHandler.CheckSQLDBTables("DomainList")
            oDataHandler.CheckSQLDBTables("Filter")
            oDataHandler.CheckSQLDBTables("TempScheduleInfo")
            statusupdater.OnProcessStatusUpdate("Finishing database creation.....")
        ElseIf ADConnectionManager.BackEndDatabase = 0 Then
            ' GStr_Path is set before the CheckDb calls so they work against the path returned by
            ' mGlob.CurrentPath.
            oDataHandler.GStr_Path = mGlob.CurrentPath("", True)
            oDataHandler.CheckDb("DomainList")
            oDataHandler.CheckDb("Filter")
            oDataHandler.CheckDb("TempScheduleInfo")
        End If
        statusupdater.OnProcessStatusUpdate("Checking evaluation status.....")
    End Sub
    ''' <summary>
    ''' Adds a profile name and description row to the profile XML file. When the file does not
    ''' exist, an empty data set is written there first, so CreateProfileXMLFile always has a file
    ''' to read.
    ''' </summary>
    Private Sub CheckandCreateProfileSettings(ByVal strFilePath As String, ByVal ProfileName As String, ByVal Description As String)
        Dim oData As New DataSet("NTFSAUDITORPROFILE")
        Try
            If File.Exists(strFilePath) = False Then
                oData.WriteXml(strFilePath)
            End If
            CreateProfileXMLFile(strFilePath, ProfileName, Description)
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateProfileSettings")

        Finally
            oData = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Reads the file into a data set and appends one row. If the file held no table, as with the
    ''' empty file written by CheckandCreateProfileSettings, it builds 'Profile Details' with the
    ''' columns 'Profile Name' and 'Description'. Otherwise it adds to the first table, filling the
    ''' first two columns by position. Names are not checked for duplicates, so adding the same name
    ''' twice stores two rows. The whole data set is then written back over the file.
    ''' </summary>
    Private Sub CreateProfileXMLFile(ByVal strFilePath As String, ByVal ProfileName As String, ByVal Description As String)
        Dim oData As New DataSet("NTFSAUDITORPROFILE")

        Try
            Dim mTable As DataTable
            Dim mRow As DataRow
            oData.ReadXml(strFilePath)

            If oData.Tables.Count <= 0 Then
                mTable = New DataTable("Profile Details")
                mTable.Columns.Add("Profile Name")
                mTable.Columns.Add("Description")
                mRow = mTable.NewRow()
                mRow(0) = ProfileName
                mRow(1) = Description
                mTable.Rows.Add(mRow)
                mRow = Nothing
                If oData.Tables.Contains(mTable.TableName) = False Then
                    oData.Tables.Add(mTable)
                End If
                mTable = Nothing
            Else
                Dim drFound As DataRow
                drFound = oData.Tables(0).NewRow
                drFound(0) = ProfileName
                drFound(1) = Description
                oData.Tables(0).Rows.Add(drFound)
                drFound = Nothing
            End If
            oData.AcceptChanges()
            oData.WriteXml(strFilePath)

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreateProfileXMLFile")

        Finally
            oData = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Description of the first 'Profile Details' row whose 'Profile Name' matches. It
    ''' returns an empty string when the file is missing, holds no tables, or has no match. A file
    ''' with tables but no 'Profile Details' table makes the lookup return Nothing; the resulting
    ''' exception is logged and the empty string returned.
    ''' </summary>
    Public Function FindDescription(ByVal ProfileName As String, ByVal FilePath As String) As String
        Dim str As String = String.Empty
        Dim oData As New DataSet("NTFSAUDITORPROFILE")
        Try
            Dim drRows() As DataRow
            If Not File.Exists(FilePath) Then
            Else
                oData.ReadXml(FilePath)
                If oData.Tables.Count > 0 Then
                    ' The column name is bracketed in the filter because it contains a space.
                    drRows = oData.Tables("Profile Details").Select("[Profile Name]=" & Quotes(ProfileName))
                    For Each dr As DataRow In drRows
                        str = dr("Description").ToString
                        Exit For
                    Next
                End If
            End If
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindDescription")

        End Try
        Return str
    End Function


    ''' <summary>
    ''' Deletes every 'Profile Details' row whose name matches and rewrites the file. The file is
    ''' rewritten even when nothing matched, as long as it held a table. The returned string is
    ''' always empty.
    ''' </summary>
    Public Function RemoveProfileDetails(ByVal ProfileName As String, ByVal FilePath As String) As String
        Dim str As String = String.Empty
        Dim oData As New DataSet("NTFSAUDITORPROFILE")
        Try
            Dim drRows() As DataRow
            If Not File.Exists(FilePath) Then
            Else
                oData.ReadXml(FilePath)
                If oData.Tables.Count > 0 Then
                    drRows = oData.Tables("Profile Details").Select("[Profile Name]=" & Quotes(ProfileName))
                    For Each drow As DataRow In drRows
                        ' Select returns a separate array, so removing rows from the table while
                        ' looping over that array does not disturb the loop.
                        oData.Tables("Profile Details").Rows.Remove(drow)
                        oData.AcceptChanges()
                    Next
                    oData.WriteXml(FilePath)
                End If
            End If
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveProfileDetails")

        End Try
        Return str
    End Function
    ''' <summary>
    ''' Handles both enumeration option buttons, so one switch can raise it for the button losing
    ''' the check and for the one gaining it; each pass reads the current state. It writes the mode
    ''' to ADConnectionManager (0 browser service, 1 Active Directory), mirrors it in bADbaseenum,
    ''' and enables the connection panel only for Active Directory.
    ''' </summary>
    Private Sub optAD_CheckedChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles BrowserOptionButton.CheckedChanged, ADOptionButton.CheckedChanged
        Dim strSelectedMode As String = String.Empty
        Try
            If BrowserOptionButton.Checked Then
                ADConnectionManager.EnumerationMode = 0
                strSelectedMode = "Browser Service"
                panelsno = 3
                bADbaseenum = False

                ' Finish is offered only on the last step: at step 3 of 3 Finish is enabled and
                ' Next disabled, and at earlier steps the reverse.
                If panelsno = Prefpanelno Then
                    FinishButton.Enabled = True
                    NextButton.Enabled = False
                Else
                    FinishButton.Enabled = False
                    NextButton.Enabled = True
                End If

            ElseIf ADOptionButton.Checked Then
                ADConnectionManager.EnumerationMode = 1
                strSelectedMode = "Active Directory"
                bADbaseenum = True
                panelsno = 3

                If panelsno = Prefpanelno Then

                    FinishButton.Enabled = True
                    NextButton.Enabled = False
                Else
                    FinishButton.Enabled = False
                    NextButton.Enabled = True
                End If

            End If

            ConnectionPanel.Enabled = ADOptionButton.Checked

            ' At step 3 this reruns ValidateSQLSettings, so changing the enumeration option there
            ' re-checks and re-saves the database settings. ToggleFrames then sets the option
            ' button that matches the value just stored, which raises no further change.
            ToggleFrames()
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optAD_CheckedChanged")

        End Try
    End Sub


    ''' <summary>
    ''' Dispatches toolbar clicks by item Tag. Edit and Delete act on the domain in the 'DomainName'
    ''' cell of the first selected row, and do nothing when the grid is empty or has no selection.
    ''' ADConnectionManager updates the grid it is given.
    ''' </summary>
    Private Sub ConMgrOptions_ItemClicked(ByVal e As Object, ByVal m As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ConnectionsToolbar.ItemClicked
        Dim DomainName As String
        Dim CName As String
        Try
            If m.ClickedItem.Tag = NEW_CONNECTION Then

                ADConnectionManager.MakeNewConnection(ConnectionsGrid)

            ElseIf m.ClickedItem.Tag = EDIT_CONNECTION Then

                If ConnectionsGrid.Rows.Count > 0 Then
                    If ConnectionsGrid.SelectedRows.Count > 0 Then
                        DomainName = ConnectionsGrid.SelectedRows(0).Cells("DomainName").Value.ToString
                        ADConnectionManager.EditExistingConnection(DomainName, ConnectionsGrid)
                    End If
                End If

            ElseIf m.ClickedItem.Tag = PROPERTIES Then

            ElseIf m.ClickedItem.Tag = DELETE_CONNECTION Then

                If ConnectionsGrid.Rows.Count > 0 Then
                    If ConnectionsGrid.SelectedRows.Count > 0 Then
                        CName = ConnectionsGrid.SelectedRows(0).Cells("DomainName").Value.ToString
                        ADConnectionManager.DeleteConnectionEntry(CName, ConnectionsGrid)
                    End If
                End If
            End If
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConMgrOptions_ItemClicked")

        End Try
    End Sub

    ''' <summary>
    ''' Reloads the connections grid from ADConnectionManager's stored connections.
    ''' </summary>
    Private Sub RefreshConnection_Click(ByVal e As Object, ByVal m As System.EventArgs) Handles RefreshConnectionsButton.Click
        Try
            ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshConnection_Click")

        End Try
    End Sub


    ''' <summary>
    ''' Runs the LDAPCONNECTION operation for the grid's connections with a status display, then
    ''' reloads the grid so it shows the resulting state.
    ''' </summary>
    Private Sub Connect_Click(ByVal e As Object, ByVal m As System.EventArgs) Handles ConnectButton.Click
        Try

            Dim sOperationName As String = "LDAPCONNECTION"

            ADConnectionManager.ShowProcessStatus(sOperationName, ConnectionsGrid)
            ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Connect_Click")

        End Try
    End Sub


    Private Sub Statusupdater_ProcessCancel(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessCancelEventArgs) Handles statusupdater.ProcessCancel

    End Sub

    ''' <summary>
    ''' Dispatches on the started process's name. Only SQLDB does work here, by running
    ''' InitializeSQLDB; the marquee style is set for every start, including Load.
    ''' </summary>
    Private Sub Statusupdater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles statusupdater.ProcessStart
        statusupdater.MarqueeStyle = True
        Dim st As String
        st = e.ProcessName
        Select Case st

            Case "SQLDB"
                InitializeSQLDB()
        End Select
    End Sub

    ''' <summary>
    ''' Runs on every cell repaint of the connections grid, so button state follows added or removed
    ''' rows without explicit calls after each edit.
    ''' </summary>
    Private Sub dgConnections_CellPainting(ByVal e As Object, ByVal m As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ConnectionsGrid.CellPainting
        InvalidateEditItems()
    End Sub

    Private Sub lblNetBrowserDesc_Click(ByVal e As Object, ByVal m As System.EventArgs)

    End Sub
    Private Sub chkShowTip_CheckStateChanged(ByVal e As Object, ByVal m As System.EventArgs)
        Try
            With ShowAtStartupCheckBox
                SetStartupWizardVisibleSetting(.Checked)
            End With

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkShowTip_CheckStateChanged")

        End Try
    End Sub

    ''' <summary>
    ''' Validates and saves the database choice. It acts only when Prefpanelno is 3 and returns
    ''' False otherwise. For SQL Server it needs a server name and, with SQL authentication, a user
    ''' name and password; it shows a tooltip on the missing field and saves only after
    ''' CheckSQLExistence succeeds for 'NTFSSecurityManager-' plus the computer name. Access needs
    ''' no input checks. Settings go to Settings\DatabaseDetails.xml and ADConnectionManager. A
    ''' False result makes ToggleFrames return to step 2.
    ''' </summary>
    Public Function ValidateSQLSettings() As Boolean
        Dim strSQLServerName As String = String.Empty
        Dim strSQLUserName As String = String.Empty
        Dim WinProfile As Boolean = False
        Dim strSQLPassword As String = String.Empty
        Dim DbCreated As Boolean = False
        Dim strProfileFilePath As String = String.Empty
        Try
            If Prefpanelno = 3 Then
                Dim ProfileFileName As String = "Settings"
                strProfileFilePath = System.IO.Path.Combine(mGlob.CurrentPath(ProfileFileName, True), "DatabaseDetails.xml")

                If SqlServerOptionButton.Checked = True Then
                    strSQLServerName = SqlServerNameBox.Text.Trim()
                    strSQLUserName = SqlUserComboBox.Text.Trim()
                    strSQLPassword = SqlPasswordBox.Text.Trim()
                    If Not String.IsNullOrEmpty(strSQLServerName) Then
                        If SqlAuthOptionButton.Checked = True Then

                            If Not String.IsNullOrEmpty(strSQLUserName) Then
                                If Not String.IsNullOrEmpty(strSQLPassword) Then
                                    WinProfile = False

                                    ' Mode 1 selects SQL authentication for the existence check.
                                    ' On success the credentials are stored as a profile, and the
                                    ' password is read back from the profile store into
                                    ' ADConnectionManager.
                                    If CheckSQLExistence(strSQLServerName, "NTFSSecurityManager-" & My.Computer.Name, 1, strSQLUserName, strSQLPassword) Then
                                        CheckandCreateDatabaseSettings(strProfileFilePath, "SQL", WinProfile, strSQLServerName, strSQLUserName, ADConnectionManager.EnumerationMode, 30, True)
                                        ProfileManagment.AddProfile(strSQLUserName, strSQLPassword)
                                        ADConnectionManager.SQLServerName = strSQLServerName
                                        ADConnectionManager.SQLServerUserName = strSQLUserName
                                        ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strSQLUserName)
                                        ADConnectionManager.CurrentAuthMode = 1
                                        ADConnectionManager.BackEndDatabase = 1
                                        DbCreated = True
                                    End If
                                Else
                                    ShowTip(ValidationToolTip, "For SQL authentication, password should not be empty.", SqlPasswordBox, "Invalid", ToolTipIcon.Warning)
                                    ShowTip(ValidationToolTip, "For SQL authentication, password should not be empty.", SqlPasswordBox, "Invalid", ToolTipIcon.Warning)
                                End If
                            Else
                                ShowTip(ValidationToolTip, "Enter user name.", SqlUserComboBox, "Invalid", ToolTipIcon.Warning)
                                ShowTip(ValidationToolTip, "Enter user name.", SqlUserComboBox, "Invalid", ToolTipIcon.Warning)
                            End If


                        Else
                            WinProfile = True
                            ' Mode 0 is Windows authentication. The typed user name and password
                            ' are passed, but no profile is saved and the stored user name is left
                            ' as it was.
                            If CheckSQLExistence(strSQLServerName, "NTFSSecurityManager-" & My.Computer.Name, 0, strSQLUserName, strSQLPassword) Then
                                CheckandCreateDatabaseSettings(strProfileFilePath, "SQL", WinProfile, strSQLServerName, strSQLUserName, ADConnectionManager.EnumerationMode, 30, True)

                                ADConnectionManager.SQLServerName = strSQLServerName
                                ADConnectionManager.CurrentAuthMode = 0
                                ADConnectionManager.BackEndDatabase = 1
                                DbCreated = True
                            End If
                        End If
                    Else
                        ShowTip(ValidationToolTip, "Enter SQL server name.", SqlServerNameBox, "Invalid", ToolTipIcon.Warning)
                        ShowTip(ValidationToolTip, "Enter SQL server name.", SqlServerNameBox, "Invalid", ToolTipIcon.Warning)
                    End If
                Else
                    ' With Access chosen, the SQL fields are still read and saved, so the file
                    ' keeps what was typed. The Windows flag follows the radio button.
                    strSQLServerName = SqlServerNameBox.Text.Trim()
                    strSQLUserName = SqlUserComboBox.Text.Trim()
                    strSQLPassword = SqlPasswordBox.Text.Trim()

                    If WindowsAuthOptionButton.Checked = True Then

                        WinProfile = True

                    Else
                        WinProfile = False

                    End If

                    CheckandCreateDatabaseSettings(strProfileFilePath, "MDB", WinProfile, strSQLServerName, strSQLUserName, ADConnectionManager.EnumerationMode, 30, True)

                    ADConnectionManager.BackEndDatabase = 0
                    DbCreated = True

                End If
            End If


        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateSQLSettings")

        End Try
        Return DbCreated


    End Function


    Private Sub optSqlAuth_CheckedChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles SqlAuthOptionButton.CheckedChanged
        Try
            ' IIf yields True only when SQL Server and SQL authentication are both checked; with
            ' SQL Server unchecked it picks the second value, which is False. For example, SQL
            ' Server with Windows authentication disables both boxes.
            SqlUserComboBox.Enabled = IIf(SqlServerOptionButton.Checked = True, SqlAuthOptionButton.Checked, SqlServerOptionButton.Checked)
            SqlPasswordBox.Enabled = IIf(SqlServerOptionButton.Checked = True, SqlAuthOptionButton.Checked, SqlServerOptionButton.Checked)

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optSqlAuth_CheckedChanged")

        End Try

    End Sub
    ''' <summary>
    ''' Reads 'SQLProfile Details' and returns the server, the Windows flag and the user through the
    ''' ByRef arguments; the string result is always empty. Rows with an empty SQLServerName are
    ''' skipped, and because the loop keeps overwriting, the last remaining row wins. A missing file
    ''' or a file with no tables leaves the arguments untouched.
    ''' </summary>
    Public Function FindSQLServerDetails(ByVal strFilePath As String, ByRef strSQLServerName As String, ByRef IsWindows As Boolean, ByRef strSQLUserName As String) As String
        Dim str As String = String.Empty
        Dim oData As New DataSet("SQLPROFILE")
        Try
            Dim drRows() As DataRow
            If Not File.Exists(strFilePath) Then
            Else
                oData.ReadXml(strFilePath)
                If oData.Tables.Count > 0 Then
                    drRows = oData.Tables("SQLProfile Details").Select("[SQLServerName]<>''")
                    For Each dr As DataRow In drRows
                        strSQLServerName = dr("SQLServerName").ToString
                        ' The stored text is converted to Boolean implicitly; text that does not
                        ' convert raises an exception, which is logged.
                        IsWindows = dr("SQLISWINDOWS").ToString
                        strSQLUserName = dr("SQLUserName").ToString
                    Next
                End If
            End If
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindSQLServerDetails")

        End Try
        Return str
    End Function



    ''' <summary>
    ''' Handles both store option buttons. It enables the server, authentication and credential
    ''' controls only for SQL Server. When SQL Server is chosen and was already the saved store, it
    ''' restores the saved authentication mode and user name. Unlike SetDataBaseOptions, it does not
    ''' change BackEndDatabase.
    ''' </summary>
    Private Sub optMDBDatabase_CheckedChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles AccessOptionButton.CheckedChanged, SqlServerOptionButton.CheckedChanged
        Try
            SqlAuthOptionButton.Enabled = SqlServerOptionButton.Checked
            SqlServerNameBox.Enabled = SqlServerOptionButton.Checked
            WindowsAuthOptionButton.Enabled = SqlServerOptionButton.Checked
            SqlUserComboBox.Enabled = SqlServerOptionButton.Checked
            SqlPasswordBox.Enabled = SqlServerOptionButton.Checked
            If SqlAuthOptionButton.Checked = True Then
                optSqlAuth_CheckedChanged(e, m)
            End If
            If AccessOptionButton.Checked = True Then

            ElseIf SqlServerOptionButton.Checked = True Then

                If ADConnectionManager.BackEndDatabase = 1 Then
                    If Not ADConnectionManager.CurrentAuthMode = 0 Then
                        SqlAuthOptionButton.Checked = True
                        SqlUserComboBox.Text = ADConnectionManager.SQLServerUserName
                    Else
                        WindowsAuthOptionButton.Checked = True
                    End If
                    ' Called explicitly because checking an already checked button raises no
                    ' event, and the blanket enabling above must be narrowed to SQL
                    ' authentication.
                    optSqlAuth_CheckedChanged(e, m)
                End If

            End If

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optMDBDatabase_CheckedChanged")

        End Try
    End Sub
    ''' <summary>
    ''' Fills the combo with the stored profile names, makes sure strUserNameToFind is listed, and
    ''' selects it. For example, profiles A and B with target C give the items A, B, C and
    ''' SelectedIndex 2; with target B nothing is added and index 1 is selected.
    ''' </summary>
    Public Sub LoadUserCreatedProfiles(ByRef cboUserName As ComboBox, ByVal strUserNameToFind As String)


        Dim iIndex As Integer = 0
        Dim ProfileList As New List(Of String)
        Try
            cboUserName.Items.Clear()
            ProfileList = ProfileManagment.GetProfiles()
            cboUserName.Items.AddRange(ProfileList.ToArray())

            If cboUserName.Items.Count > 0 Then
                iIndex = cboUserName.FindStringExact(strUserNameToFind)
                If iIndex = -1 Then
                    cboUserName.Items.Add(strUserNameToFind)
                End If

            Else
                cboUserName.Items.Add(strUserNameToFind)
            End If

            If cboUserName.Items.Count > 0 Then
                Dim iPos As Integer = 0
                iPos = cboUserName.FindStringExact(strUserNameToFind)
                ' SqlUserComboBox, the only combo passed here, raises SelectedIndexChanged when
                ' this changes the selection, and that handler loads the saved password for the
                ' chosen profile.
                cboUserName.SelectedIndex = iPos
            End If

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingProfiles")

        End Try
    End Sub

    ''' <summary>
    ''' Fills the password from the stored profile when the chosen name exists as a profile, and
    ''' clears it otherwise; an empty name leaves the box untouched.
    ''' </summary>
    Private Sub cboSQLUserName_SelectedIndexChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles SqlUserComboBox.SelectedIndexChanged
        Try
            If Not String.IsNullOrEmpty(SqlUserComboBox.Text) Then
                If ProfileManagment.IsProfileExists(SqlUserComboBox.Text) Then
                    SqlPasswordBox.Text = String.Empty
                    SqlPasswordBox.Text = ProfileManagment.GetPasswordForProfile(SqlUserComboBox.Text)

                Else
                    SqlPasswordBox.Text = String.Empty

                End If
            End If

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboSQLUserName_SelectedIndexChanged")

        End Try
    End Sub
    ''' <summary>
    ''' The server name is written only when SQL Server is selected, and the user name only with SQL
    ''' authentication; otherwise they go out empty. The file is the same DatabaseDetails.xml under
    ''' the Settings folder that ValidateSQLSettings writes.
    ''' </summary>
    Public Sub UpdateDatabaseSettings()
        Dim DBType As String
        Dim WinProfile As Boolean = False
        Dim strSQLServerName As String = String.Empty
        Dim strSQLUserName As String = String.Empty
        Try
            ' Any state other than Access being checked is saved as SQL.
            If AccessOptionButton.Checked = True Then
                DBType = "MDB"
            Else
                DBType = "SQL"
            End If
            If SqlServerOptionButton.Checked = True Then
                strSQLServerName = SqlServerNameBox.Text.Trim()
                If WindowsAuthOptionButton.Checked = True Then
                    WinProfile = True
                Else
                    WinProfile = False
                    strSQLUserName = SqlUserComboBox.Text.Trim()
                End If
            End If
            Dim ProfileFileName As String = "Settings"
            CheckandCreateDatabaseSettings(System.IO.Path.Combine(mGlob.CurrentPath(ProfileFileName, True), "DatabaseDetails.xml"), DBType, WinProfile, strSQLServerName, strSQLUserName, ADConnectionManager.EnumerationMode, 30, True)
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UpdateDatabaseSettings")

        End Try
    End Sub


    ''' <summary>
    ''' Adds a forest through ADConnectionManager, which receives the grid to update.
    ''' </summary>
    Private Sub newforest_Click(ByVal e As Object, ByVal m As System.EventArgs) Handles newforest.Click
        Try

            ADConnectionManager.MakeNewForestConnection(ForestsGrid)

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "newforest_Click")

        End Try
    End Sub


    ''' <summary>
    ''' Edit and Delete for forests use the 'forestDCName' cell of the first selected row, and do
    ''' nothing when the grid is empty or has no selection.
    ''' </summary>
    Private Sub editForest_Click(ByVal e As Object, ByVal m As System.EventArgs) Handles editForest.Click
        Try
            If ForestsGrid.Rows.Count > 0 Then
                If ForestsGrid.SelectedRows.Count > 0 Then

                    Dim DCName As String = ForestsGrid.SelectedRows(0).Cells("forestDCName").Value.ToString
                    ADConnectionManager.EditExistingForestConnection(DCName, ForestsGrid)
                End If
            End If
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "editForest_Click")

        End Try
    End Sub

    Private Sub DeleteForest_Click(ByVal e As Object, ByVal m As System.EventArgs) Handles DeleteForest.Click
        Try
            If ForestsGrid.Rows.Count > 0 Then
                If ForestsGrid.SelectedRows.Count > 0 Then
                    Dim DomainName As String = ForestsGrid.SelectedRows(0).Cells("forestDCName").Value.ToString

                    ADConnectionManager.DeleteForestConnectionEntry(DomainName, ForestsGrid)

                End If
            End If
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteForest_Click")

        End Try
    End Sub

    ''' <summary>
    ''' Reloads the forests grid from ADConnectionManager's stored forest connections.
    ''' </summary>
    Private Sub RefreshConnection_Click1(ByVal e As Object, ByVal m As System.EventArgs) Handles RefreshForestButton.Click
        Try
            ADConnectionManager.LoadExistingForestConnection(ForestsGrid)
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshConnection_Click")

        End Try
    End Sub

    ''' <summary>
    ''' Runs the LDAPFORESTCONNECTION operation with a status display, then reloads the forests grid
    ''' to show the result.
    ''' </summary>
    Private Sub ConnectForest_Click(ByVal e As Object, ByVal m As System.EventArgs) Handles ConnectForestButton.Click
        Try

            Dim sOperationName As String = "LDAPFORESTCONNECTION"


            ADConnectionManager.ShowProcessStatus(sOperationName, ForestsGrid)
            ADConnectionManager.LoadExistingForestConnection(ForestsGrid)

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectForest_Click")

        End Try
    End Sub
    ''' <summary>
    ''' Shows the panel for the current step and sets the navigation buttons. Step 1 shows the
    ''' welcome panel and restores the split layout. Step 2 shows database settings with the split
    ''' panels swapped and reloads the saved store and mode. Step 3 first validates and saves the
    ''' database settings, then shows enumeration. Headers read 'Step n-1 of panelsno-1', so step 2
    ''' of 3 displays 'Step 1 of 2'. The Finish/Next pair and Back are recomputed at the end.
    ''' </summary>
    Public Sub ToggleFrames()
        Try

            If Prefpanelno = 1 Then
                EmptyPanel.BringToFront()
                RootSplit.Panel1Collapsed = True
                SubSplit.Panel1Collapsed = False
            ElseIf Prefpanelno = 3 Then
                Dim bValidSQLSettigs As Boolean
                ' Validation happens on arrival at step 3, so it covers Next from step 2 and any
                ' other call made while at step 3.
                bValidSQLSettigs = ValidateSQLSettings()
                If bValidSQLSettigs Then
                    Dim iCreateDatabases As Integer = 0
                    If ADConnectionManager.BackEndDatabase = 1 Then
                        ' The SQL tables are created at most once per form:
                        ' CreatePreliminarySQLDatabases sets bCheckedsql, so later arrivals at
                        ' step 3 skip it. The Access store never takes this path.
                        If bCheckedsql = False Then
                            iCreateDatabases = 1
                        Else
                            iCreateDatabases = 0
                        End If

                    Else
                        iCreateDatabases = 0
                    End If
                    If iCreateDatabases = 1 Then
                        CreatePreliminarySQLDatabases()
                    End If
                    EnumerationPanel.BringToFront()
                    ' Concatenation binds more loosely than subtraction, so with Prefpanelno 3 and
                    ' panelsno 3 this reads 'Step 2 of 2 : Computer Enumeration'.
                    HeaderLabel.Text = "Step " & Prefpanelno - 1 & " of " & panelsno - 1 & Space(1) & ":" & Space(1) & "Computer Enumeration"
                    HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
                    ' When checking the matching button changes the selection,
                    ' optAD_CheckedChanged runs and calls ToggleFrames again, reaching this step a
                    ' second time. On that pass the button is already checked and no further event
                    ' follows.
                    If ADConnectionManager.EnumerationMode = 0 Then
                        BrowserOptionButton.Checked = True
                        bADbaseenum = False
                        panelsno = 3
                        If panelsno = Prefpanelno Then
                            FinishButton.Enabled = True
                            NextButton.Enabled = False
                        Else
                            FinishButton.Enabled = False
                            NextButton.Enabled = True
                        End If
                    ElseIf ADConnectionManager.EnumerationMode = 1 Then
                        ADOptionButton.Checked = True
                        bADbaseenum = True
                        panelsno = 3
                        If panelsno = Prefpanelno Then
                            FinishButton.Enabled = True
                            NextButton.Enabled = False
                        Else
                            FinishButton.Enabled = False
                            NextButton.Enabled = True
                        End If
                    End If


                Else
                    ' Failed validation steps back to 2 and exits before the button block. The
                    ' database panel stays in front with its buttons as they were, so the user can
                    ' correct the input.
                    Prefpanelno = Prefpanelno - 1
                    Exit Sub
                End If
            ElseIf bADbaseenum AndAlso (Prefpanelno = 3) Then
                If ADConnectionManager.EnumerationMode = 1 Then

                    ConnectionPanel.BringToFront()

                Else
                    EmptyPanel.BringToFront()

                    EmptyDetailsLabel.Text = "This option is applicable for enumerating computers in a domain using Active Directory Services."
                End If
                HeaderLabel.Text = "Step " & Prefpanelno - 1 & " of " & panelsno - 1 & Space(1) & ":" & Space(1) & "Domain Credentials"
                HeaderDescriptionLabel.Text = "Manage alternate credentials for Domain / Directory Servers. The application by default uses the currently logged on user context to enumerate computers and shares and to collect NTFS permissions data. If you want to specify alternate Domain Administrator credentials you may do so by clicking on the 'Add ' button below. Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credentials for the selected domain."
            ElseIf Prefpanelno = 2 Then
                ' Step 2 swaps the layout relative to step 1: the sub split's first panel is
                ' hidden and the root split's first panel shown.
                SqlPanel.BringToFront()
                SubSplit.Panel1Collapsed = True
                RootSplit.Panel1Collapsed = False
                HeaderLabel.Text = "Step " & Prefpanelno - 1 & " of " & panelsno - 1 & Space(1) & ":" & Space(1) & "Database Settings"
                HeaderDescriptionLabel.Text = "Select an option for storing the application data either in MS Access or SQL server. If you choose SQL server, enter a SQL server running SQL Server 2005 / 2008 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database in the specified SQL server."
                ' Reflects the saved store: SqlServerOptionButton for 1 and Access otherwise. When
                ' this changes a button, optMDBDatabase_CheckedChanged runs and enables the
                ' matching controls.
                If ADConnectionManager.BackEndDatabase = 1 Then
                    SqlServerOptionButton.Checked = True
                    If ADConnectionManager.CurrentAuthMode = 0 Then
                        WindowsAuthOptionButton.Checked = True
                    ElseIf ADConnectionManager.CurrentAuthMode = 1 Then
                        SqlAuthOptionButton.Checked = True
                        LoadUserCreatedProfiles(SqlUserComboBox, ADConnectionManager.SQLServerUserName)
                    End If
                Else
                    AccessOptionButton.Checked = True
                End If


            ElseIf bADbaseenum AndAlso (Prefpanelno = 41) Then
                ForestPanel.BringToFront()
                If ADConnectionManager.EnumerationMode = 1 Then

                    ForestPanel.BringToFront()
                Else
                    EmptyPanel.BringToFront()

                    EmptyDetailsLabel.Text = "This option is applicable for enumerating computers in a domain using Active Directory Services."
                End If
                HeaderLabel.Text = "Step " & Prefpanelno - 1 & " of " & panelsno - 1 & Space(1) & ":" & Space(1) & "Domain Enumeration Manager"
                HeaderDescriptionLabel.Text = "Use the Enumeration Manager to manage forest through the application. Click Add to add a new forest. Select a forest in the List to Edit/Delete and Connect to the forest."
            End If

            ' For example, at step 3 with panelsno 3 Finish is enabled and Next disabled, and at
            ' steps 1 and 2 the reverse. Back is available from step 2 on.
            If Prefpanelno = panelsno Then
                FinishButton.Enabled = True
                NextButton.Enabled = False

            Else
                FinishButton.Enabled = False
                NextButton.Enabled = True
            End If
            If Prefpanelno > 1 Then
                BackButton.Enabled = True
            Else
                BackButton.Enabled = False
            End If
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToggleFrames")

        End Try
    End Sub




    ''' <summary>
    ''' Advances one step while the current step is within 1 to panelsno, then lets ToggleFrames
    ''' show it. If step 3 fails validation, ToggleFrames moves it back to 2.
    ''' </summary>
    Private Sub cmdNext_Click(ByVal e As Object, ByVal m As System.EventArgs) Handles NextButton.Click
        Try

            If Prefpanelno >= 1 AndAlso Prefpanelno <= panelsno Then
                Prefpanelno += 1
            End If
            ToggleFrames()

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdNext_Click")

        End Try
    End Sub


    ''' <summary>
    ''' Moves back one step, never below 1. Going from 3 to 2 runs no validation, which happens only
    ''' on arrival at step 3.
    ''' </summary>
    Private Sub cmdBack_Click(ByVal e As Object, ByVal m As System.EventArgs) Handles BackButton.Click
        If Prefpanelno > 1 Then
            Prefpanelno -= 1
            ToggleFrames()
        End If

    End Sub

    ''' <summary>
    ''' Final save run by Finish. For SQL Server it stores the authentication mode, settings file,
    ''' profile and ADConnectionManager fields without calling CheckSQLExistence, and starts the
    ''' SQLDB process so the tables are checked again. It then applies the enumeration setting and
    ''' the evaluation check. It returns True unless an exception occurs first, or, in
    ''' application-evaluation mode with no evaluation domains, the user cancels the domain
    ''' selection dialog.
    ''' </summary>
    Public Function CheckSQLSettings() As Boolean
        CheckSQLSettings = False
        Dim strSQLServerName As String = String.Empty
        Dim strSQLUserName As String = String.Empty
        Dim WinProfile As Boolean = False
        Dim strSQLPassword As String = String.Empty
        Dim stprofilepath As String = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = 1 Then

                strSQLServerName = SqlServerNameBox.Text.Trim()
                strSQLUserName = SqlUserComboBox.Text.Trim()
                strSQLPassword = SqlPasswordBox.Text.Trim()
                ' Windows authentication is mode 0 and anything else mode 1. The profile below is
                ' added with whatever user name and password are typed.
                If WindowsAuthOptionButton.Checked = True Then
                    WinProfile = True
                    ADConnectionManager.CurrentAuthMode = 0
                Else
                    ADConnectionManager.CurrentAuthMode = 1


                End If


                Dim ProfileFileName As String = "Settings"
                stprofilepath = System.IO.Path.Combine(mGlob.CurrentPath(ProfileFileName, True), "DatabaseDetails.xml")
                CheckandCreateDatabaseSettings(stprofilepath, "SQL", WinProfile, strSQLServerName, strSQLUserName, ADConnectionManager.EnumerationMode, 30, True)
                ProfileManagment.AddProfile(strSQLUserName, strSQLPassword)
                ADConnectionManager.SQLServerName = strSQLServerName
                ADConnectionManager.SQLServerUserName = strSQLUserName
                ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strSQLUserName)
                ADConnectionManager.BackEndDatabase = 1
                statusupdater.StartProcess(Me, "SQLDB", Nothing)


            End If
            SetEnumerationSetting()
            mGlob.CheckEval(False)

            ' In application-evaluation mode, the domain count is reset to 0 and rebuilt from the
            ' evaluation domain list. An array with bounds 0 to 2 gives UBound 2 plus 1, a count
            ' of 3. A Nothing list skips setting the count after the reset.
            If mGlob.gVssEvalType = mGlob.VSSEvalType.ForAppEval Then
                NTFSManagerCommon.giAppEvaluationDomainCount = 0

                GetAppEvalDomainList(NTFSManagerCommon.gvarAppEvaluationDomainList)

                If IsNothing(NTFSManagerCommon.gvarAppEvaluationDomainList) = False Then
                    SetAppEvalDomainCount(UBound(NTFSManagerCommon.gvarAppEvaluationDomainList) + 1)
                End If
            End If

            CheckSQLSettings = True
            ' With no evaluation domains, the user must pick some in frmAppEvalDomainSelection;
            ' cancelling that dialog makes the result False.
            If mGlob.gVssEvalType = mGlob.VSSEvalType.ForAppEval Then
                If NTFSManagerCommon.giAppEvaluationDomainCount < 1 Then
                    Dim oTempSettingsObject As New DomainSelectionSettings
                    frmAppEvalDomainSelection.DomainSelectionObject = oTempSettingsObject
                    frmAppEvalDomainSelection.ShowDialog()
                    If oTempSettingsObject.IsDialogCanceled = False Then
                        CheckSQLSettings = True
                    Else
                        CheckSQLSettings = False
                    End If
                Else
                    CheckSQLSettings = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSQLSettings")
        End Try

    End Function
    ''' <summary>
    ''' Saves the SQL Server settings and starts the SQLDB process so InitializeSQLDB creates the
    ''' working tables, then sets bCheckedsql so ToggleFrames does not call this again. It does
    ''' nothing unless BackEndDatabase is 1.
    ''' </summary>
    Public Function CreatePreliminarySQLDatabases() As Boolean
        Dim strSQLServerName As String = String.Empty
        Dim strSQLUserName As String = String.Empty
        Dim WinProfile As Boolean = False
        Dim strSQLPassword As String = String.Empty
        Dim stprofilepath As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = 1 Then

                strSQLServerName = SqlServerNameBox.Text.Trim()
                strSQLUserName = SqlUserComboBox.Text.Trim()
                strSQLPassword = SqlPasswordBox.Text.Trim()

                If WindowsAuthOptionButton.Checked = True Then

                    WinProfile = True
                    ADConnectionManager.CurrentAuthMode = 0
                Else
                    ADConnectionManager.CurrentAuthMode = 1

                End If

                Dim ProfileFileName As String = "Settings"

                stprofilepath = System.IO.Path.Combine(mGlob.CurrentPath(ProfileFileName, True), "DatabaseDetails.xml")
                CheckandCreateDatabaseSettings(stprofilepath, "SQL", WinProfile, strSQLServerName, strSQLUserName, ADConnectionManager.EnumerationMode, 30, True)
                ProfileManagment.AddProfile(strSQLUserName, strSQLPassword)
                ADConnectionManager.SQLServerName = strSQLServerName
                ADConnectionManager.SQLServerUserName = strSQLUserName
                ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strSQLUserName)
                ADConnectionManager.BackEndDatabase = 1
                ' bCheckedsql is set only after StartProcess returns. If an exception is raised
                ' earlier, it stays False and the next arrival at step 3 tries again.
                statusupdater.StartProcess(Me, "SQLDB", Nothing)
                bCheckedsql = True
            End If


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreatePreliminarySQLDatabases")
        End Try

    End Function
    ''' <summary>
    ''' Saves the settings through CheckSQLSettings, then closes with OK whatever that call returns.
    ''' </summary>
    Private Sub cmdFinish_Click(ByVal e As Object, ByVal m As System.EventArgs) Handles FinishButton.Click
        CheckSQLSettings()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Lets the caller set ShowWizard before Load applies it to the show-at-startup box.
    ''' </summary>
    Public Sub New(ByVal ShowAppWizard As Boolean)
        InitializeComponent()
        ShowWizard = ShowAppWizard
    End Sub

    ''' <summary>
    ''' Saves the show-at-startup choice each time the box's check state changes, including when
    ''' Load sets it.
    ''' </summary>
    Private Sub chkShowTip_CheckStateChanged1(ByVal e As Object, ByVal m As EventArgs) Handles ShowAtStartupCheckBox.CheckStateChanged
        Try
            With ShowAtStartupCheckBox
                SetStartupWizardVisibleSetting(.Checked)
            End With
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkShowTip_CheckStateChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Same role as the connections grid handler, but for the forests grid.
    ''' </summary>
    Private Sub dgConnections_CellPainting1(ByVal e As Object, ByVal m As DataGridViewCellPaintingEventArgs) Handles ForestsGrid.CellPainting
        InvalidateEditItems()
    End Sub

    ''' <summary>
    ''' Adds the domains found in a forest as connections, then reloads the connections grid so they
    ''' appear.
    ''' </summary>
    Private Sub tsbAddForest_Click(ByVal e As Object, ByVal m As EventArgs) Handles AddDomainsButton.Click
        Try
            ADConnectionManager.EnumerateDomainsInForest()
            ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tsbAddForest_Click")
        End Try
    End Sub


End Class
End Namespace
