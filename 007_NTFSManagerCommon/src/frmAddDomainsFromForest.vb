' Lets the user name a forest, choose either the current Windows user or an alternate account with
' a password, list the forest's domains in a checkbox tree, and register the chosen domains as
' connections. View Domains validates the input and starts the updater process "MakeConnection".
' Updater_ProcessStart routes that process to ConnectToDCWithUpdater, which binds to the forest,
' resolves the PDC name, fills lsAvailableDomains and stores the credential profile.
' LoadCollectedDomains then turns that dictionary into checked tree nodes. OK collects the checked
' nodes into lsSelectedDomains and saves each one; when none is checked it starts "AllDomains",
' which fetches the list again and saves every domain. ConnectInfo must be set before the form
' loads for edit mode to prefill the fields.
Imports Pelvera.Windows.Application.UI
Imports System.Runtime.InteropServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.IO
Imports System.DirectoryServices



Public Class frmAddDomainsFromForest

    ''' <summary>
    ''' Values compared with ConnectInfo.OperationMode; Edit makes the form prefill the forest name
    ''' and credentials and lock the name field.
    ''' </summary>
    Public Enum Mode As Integer
        Create = 0
        Edit = 1
    End Enum


    ''' <summary>
    ''' Shown in lblDescription when the form loads.
    ''' </summary>
    Public Const DESCRIPTION As String = "Specify a Forest Name. The Forest Name will be used to retrieve domains present in the forest. Clear the 'Log on using current user' checkbox to specify alternate credentials for connecting to the forest."
    ''' <summary>
    ''' Passed to every WriteToLog call here so that log entries can be traced to this form.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSMANAGER-Main-frmAddDomainsFromForest"
    ''' <summary>
    ''' Raises ProcessStart for the names given to StartProcess; its UpdaterUI is the owner window
    ''' for error message boxes and is handed to the ADConnectionManager calls that take it.
    ''' </summary>
    Private WithEvents Updater As New ProcessStatusUpdater(False)
    ''' <summary>
    ''' Tag given to domain nodes in the tree; AddSelecetedPermisisonstoList collects only nodes
    ''' whose Tag starts with this text.
    ''' </summary>
    Public Const DOM_ITEM As String = "DomItem"
    Public Const FOREST_ITEM As String = "ForestItem"
    ''' <summary>
    ''' Set and read only through OperationMode; the edit logic in this form reads
    ''' ConnectInfo.OperationMode instead.
    ''' </summary>
    Private _OperationMode As Integer
    ''' <summary>
    ''' Grid written by AddNewRowToGrid, which fills cells 0, 1 and 2 with domain, user name and
    ''' password, so it needs at least three columns.
    ''' </summary>
    Private _HideGrid As DataGridView
    ''' <summary>
    ''' When present and in Edit mode, its DCName, Connect, UserName and StoreApplet values prefill
    ''' the form.
    ''' </summary>
    Dim connectionDetails As ForestConnectSelInfo

    ''' <summary>
    ''' Passed unchanged as the first argument of GetADDomainListUsingContextFromForest in
    ''' cmkOK_Click.
    ''' </summary>
    Private _Cleanup As Boolean = False

    ''' <summary>
    ''' Set by trvDomains_KeyDown when a key is to be ignored; trvDomains_NodeMouseClick then skips
    ''' one click and clears the flag.
    ''' </summary>
    Private _DetectInvalidKeyStroke As Boolean

    ''' <summary>
    ''' Maps domain name to forest name; each successful fetch replaces the whole dictionary, and a
    ''' failed fetch leaves the previous one in place.
    ''' </summary>
    Private lsAvailableDomains As New Dictionary(Of String, String)
    ''' <summary>
    ''' Filled from checked tree nodes; keys are domain names and duplicates are skipped. Nothing in
    ''' this form clears it, so entries stay for the life of the form instance.
    ''' </summary>
    Private lsSelectedDomains As New Dictionary(Of String, String)

    ''' <summary>
    ''' Taken from the dictionary values while domains are loaded; cmdOK_Click saves every selected
    ''' domain under this one forest name.
    ''' </summary>
    Private _CurrentForest As String = String.Empty


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property CurrentForest() As String
        Get
            Return _CurrentForest
        End Get
        Set(ByVal value As String)
            _CurrentForest = value
        End Set
    End Property

    Public Property Cleanup() As Boolean
        Get
            Return _Cleanup
        End Get
        Set(ByVal value As Boolean)
            _Cleanup = value
        End Set
    End Property

    Public Property ConnectInfo() As ForestConnectSelInfo
        Get
            Return connectionDetails
        End Get
        Set(ByVal value As ForestConnectSelInfo)
            connectionDetails = value
        End Set
    End Property

    Public Property OperationMode() As Integer
        Get
            Return _OperationMode
        End Get
        Set(ByVal value As Integer)
            _OperationMode = value
        End Set
    End Property

    Public Property HideGrid() As DataGridView
        Get
            Return _HideGrid
        End Get
        Set(ByVal value As DataGridView)
            _HideGrid = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters: profiles load first so the current user is selected, the checkbox handler
    ''' then enables or disables the credential fields, storing defaults to on, and the edit prefill
    ''' runs last so that its values override those defaults.
    ''' </summary>
    Private Sub frmAddConnections_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblDescription.Text = DESCRIPTION

        LoadExistingProfiles()
        ' Called directly because CheckedChanged does not fire for the checkbox's initial state,
        ' so the credential fields would otherwise keep their designer state.
        chkConnectas_CheckedChanged(sender, New System.EventArgs())
        chkStoreApplet.Checked = True


        If Not ConnectInfo Is Nothing Then
            If ConnectInfo.OperationMode = Mode.Edit Then
                MakeEditSelection()

            End If
        End If


    End Sub


    ''' <summary>
    ''' Load existing profiles to the combo
    ''' </summary>
    Public Sub LoadExistingProfiles()
        ' The combo gets the stored profiles plus the current Windows user if missing, and then
        ' that user is selected. Example: profiles {"DOM\a"} with user "DOM\b" give {"DOM\a",
        ' "DOM\b"} and SelectedIndex 1. FindStringExact ignores case, so "dom\b" would count as
        ' already present.
        Dim Profiles As New List(Of String)
        Dim lindex As Integer = 0
        Try


            cboUserName.Items.Clear()
            Profiles = ProfileManagment.GetProfiles

            cboUserName.Items.AddRange(Profiles.ToArray)

            ' Both branches leave the current user in the list, so the count check below always
            ' passes.
            If cboUserName.Items.Count > 0 Then

                lindex = cboUserName.FindStringExact(My.User.Name)
                If lindex = -1 Then
                    cboUserName.Items.Add(My.User.Name)

                End If
            Else
                cboUserName.Items.Add(My.User.Name)
            End If

            If cboUserName.Items.Count > 0 Then
                ' A change of index raises cboUserName_SelectedIndexChanged, which fills the
                ' password from the saved profile.
                cboUserName.SelectedIndex = cboUserName.FindStringExact(My.User.Name)
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingProfiles")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the domain list into the combo.
    ''' </summary>
    ''' <param name="objCombo">combo to fill with the domains</param>
    Public Sub LoadDomains(ByRef objCombo As ComboBox)
        ' Lists the children of the WinNT provider root, one per domain or workgroup the provider
        ' can see. Each name goes after a placeholder, and the placeholder is left selected. Each
        ' child is disposed inside the loop, and the root is disposed in Finally even when the
        ' enumeration throws.
        Dim root As DirectoryEntry = Nothing

        Try
            'clear the combo before operation
            objCombo.Items.Clear()
            ' Index 0 is always this placeholder, so callers must treat SelectedIndex 0 as
            ' "nothing chosen".
            objCombo.Items.Add("------SELECT A DOMAIN------")

            root = New DirectoryEntry("WinNT:")

            Dim entry As DirectoryEntry
            For Each entry In root.Children
                If Not String.IsNullOrEmpty(entry.Name.ToString) Then

                    objCombo.Items.Add(entry.Name)

                End If
                entry.Dispose()
            Next

            If objCombo.Items.Count > 0 Then objCombo.SelectedIndex = 0

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDomains")
        Finally
            If root IsNot Nothing Then root.Dispose()
            root = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as LoadDomains for a given list of controller names: a placeholder at index 0,
    ''' then each non-empty name. Null or empty entries are skipped, and a Nothing list throws
    ''' inside the Try, so the combo keeps only the placeholder and the error is logged.
    ''' </summary>
    Public Sub LoadDomainControllers(ByRef objCombo As ComboBox, ByVal Dclist As List(Of String))


        Try
            'clear the combo before operation
            objCombo.Items.Clear()
            objCombo.Items.Add("---SELECT A DOMAIN CONTROLLER---")

            For Each Domaincontroller As String In Dclist
                If Not String.IsNullOrEmpty(Domaincontroller) Then
                    objCombo.Items.Add(Domaincontroller)
                End If
            Next


            If objCombo.Items.Count > 0 Then objCombo.SelectedIndex = 0

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDomainControllers")
        End Try

    End Sub

    ''' <summary>
    ''' The user name, password and store-profile controls are usable only when the current-user box
    ''' is cleared.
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
    ''' Validates the input, builds a forest context (with the typed credentials unless the current
    ''' user is used) and binds with GetForest. That call throws when the forest can't be reached or
    ''' the credentials are rejected; the exception is logged and the form stays open. The domain
    ''' list is fetched next, then the profile is written, either always (store checked) or only to
    ''' refresh an existing profile. The typed password is trimmed here.
    ''' </summary>
    Private Sub cmkOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim CheckUsingAdmin As Boolean = False
        Dim UserName As String = String.Empty
        Dim Password As String = String.Empty
        Dim Applet As Boolean = False


        Try


            If ValidateConnectionDetails() Then


                Dim dncContext As System.DirectoryServices.ActiveDirectory.DirectoryContext
                Dim ForestContext As System.DirectoryServices.ActiveDirectory.Forest
                Dim ForestName As String = String.Empty

                ForestName = txtDomainName.Text

                If chkConnectas.Checked Then
                    CheckUsingAdmin = True

                    UserName = My.User.Name
                Else
                    CheckUsingAdmin = False
                    UserName = cboUserName.Text.Trim.ToString

                End If

                If chkStoreApplet.Checked Then
                    Applet = True

                Else
                    Applet = False
                End If

                If CheckUsingAdmin Then
                    ' The current-user context built below takes no credentials, so this value
                    ' goes only to the domain-list call and the profile logic.
                    Password = System.Net.CredentialCache.DefaultNetworkCredentials.Password
                Else
                    Password = txtPassword.Text.Trim
                End If


                If CheckUsingAdmin Then
                    dncContext = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.Forest, ForestName)
                Else
                    dncContext = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.Forest, ForestName, UserName, Password)

                End If

                ForestContext = System.DirectoryServices.ActiveDirectory.Forest.GetForest(dncContext)
                ADConnectionManager.GetADDomainListUsingContextFromForest(Cleanup, False, ForestName, UserName, Password, False)

                If Applet Then
                    ProfileManagment.AddProfile(UserName, Password)
                Else
                    If ProfileManagment.IsProfileExists(UserName) Then
                        ProfileManagment.AddProfile(UserName, Password)
                    End If

                End If

                ' Reached only when every call above returned without throwing.
                Me.DialogResult = DialogResult.OK
                Me.Close()

            End If
        Catch ex As System.Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmkOK_Click")

        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Clears the password, then fills it from the saved profile for the typed or selected name.
    ''' Without a profile, and only in edit mode with a non-empty temp table, the row keyed by
    ''' ConnectInfo.DCName supplies the password from column index 2. Rows.Find needs the temp table
    ''' to have a primary key.
    ''' </summary>
    Private Sub cboUserName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboUserName.SelectedIndexChanged

        Try

            If cboUserName.Items.Count > 0 Then
                txtPassword.Clear()

                If Not String.IsNullOrEmpty(cboUserName.Text.ToString) Then

                    If ProfileManagment.IsProfileExists(cboUserName.Text.ToString) Then

                        txtPassword.Text = ProfileManagment.GetPasswordForProfile(cboUserName.Text.ToString)
                    Else

                        If ADConnectionManager.ForestTempProfileTable.Rows.Count > 0 Then
                            Dim row As DataRow = Nothing

                            If (ConnectInfo IsNot Nothing) Then
                                If (ConnectInfo.OperationMode = Mode.Edit) Then
                                    row = ADConnectionManager.ForestTempProfileTable.Rows.Find(ConnectInfo.DCName)
                                End If

                            End If


                            If row IsNot Nothing Then
                                txtPassword.Text = row.Item(2).ToString

                            End If
                        End If

                    End If


                End If


            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboUserName_SelectedIndexChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Checks that a forest name is given and that the credentials are valid
    ''' </summary>
    Private Function ValidateConnectionDetails() As Boolean
        ' Requires a forest name that is not blank after trimming, then defers the credential
        ' checks to ValidateContextDetails. On the first failed check a tip is shown next to the
        ' offending control and False is returned.
        Dim bReturn As Boolean = False
        Try
            If String.IsNullOrEmpty(txtDomainName.Text.Trim.ToString) Then
                ShowTip(StatusTip, "Enter a domain controller name.", txtDomainName, "NTFS Security Manager", ToolTipIcon.Info)
                ShowTip(StatusTip, "Enter a domain controller name.", txtDomainName, "NTFS Security Manager", ToolTipIcon.Info)
                bReturn = False
                Return bReturn
            End If

            bReturn = True
            If ValidateContextDetails() Then
                bReturn = True
                Return bReturn
            End If
            bReturn = False

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateConnectionDetails")
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Checks the alternate user name and password when the current user is not used
    ''' </summary>
    Public Function ValidateContextDetails() As Boolean
        Dim bReturn As Boolean = False
        Try
            ' When the current user is used, no user name or password is required. Otherwise the
            ' trimmed user name must be non-blank and pass IsValidAccountName, and the password
            ' must be non-empty; spaces count as password characters.
            If Not chkConnectas.Checked Then
                If String.IsNullOrEmpty(cboUserName.Text.Trim.ToString) Then
                    ShowTip(StatusTip, "Enter a valid user name in domain\username format.", cboUserName, "NTFS Security Manager", ToolTipIcon.Info)
                    ShowTip(StatusTip, "Enter a valid user name in domain\username format.", cboUserName, "NTFS Security Manager", ToolTipIcon.Info)
                    bReturn = False
                    Return bReturn
                End If

                If IsValidAccountName(cboUserName.Text.Trim.ToString) Then
                    bReturn = True
                    If String.IsNullOrEmpty(txtPassword.Text) Then
                        ShowTip(StatusTip, "Password field cannot be empty.", txtPassword, "NTFS Security Manager", ToolTipIcon.Info)
                        ShowTip(StatusTip, "Password field cannot be empty.", txtPassword, "NTFS Security Manager", ToolTipIcon.Info)
                        bReturn = False
                        Return bReturn
                    End If
                    bReturn = True
                Else
                    bReturn = False
                    ShowTip(StatusTip, "Enter a valid user name in domain\username format.", cboUserName, "NTFS Security Manager", ToolTipIcon.Info)
                    ShowTip(StatusTip, "Enter a valid user name in domain\username format.", cboUserName, "NTFS Security Manager", ToolTipIcon.Info)
                End If
            Else
                bReturn = True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateContextDetails")
        End Try

        Return bReturn
    End Function


    ''' <summary>
    ''' Creates the connection settings file if it does not exist
    ''' </summary>
    Private Function CheckandCreateForestConnectionSettings(ByVal path As String, ByVal domainname As String, ByVal Listindex As Integer, ByVal bLogOnUsingcredeantials As Boolean, ByVal UserName As String, ByVal Applet As Boolean, ByVal strConnectionStatus As String) As Boolean
        ' Writes an empty dataset only when the file at path is missing, which gives an XML file
        ' whose root element is CONNECTIONPROFILE. An existing file is not read or changed. The
        ' result is True in both cases and False only when the write throws, for example on a
        ' missing folder or denied access.
        Dim bReturn As Boolean

        Dim dataset As New DataSet("CONNECTIONPROFILE")
        bReturn = False
        Try
            If Not File.Exists(path) Then
                dataset.WriteXml(path)
                bReturn = True
            Else
                bReturn = True
            End If
        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateForestConnectionSettings")
        Finally
            dataset = Nothing

        End Try

        Return bReturn
    End Function


    ''' <summary>
    ''' If operation is previously selected connection then the old values are being filled in the respective fields
    ''' </summary>
    Public Sub MakeEditSelection()
        ' Prefills the form from ConnectInfo in edit mode. The forest name becomes read-only, and
        ' blnShowTree stays False, so the forest-name label ends up disabled. When the stored
        ' connection used alternate credentials, the current-user box is cleared; its
        ' CheckedChanged handler enables the credential fields, which then get the stored user,
        ' store flag and password.
        Dim blnShowTree As Boolean = False
        Try

            If ConnectInfo.OperationMode = Mode.Edit Then
                txtDomainName.Text = ConnectInfo.DCName
                txtDomainName.ReadOnly = True

                If (blnShowTree) Then
                    InvalidateEditSelection(True)
                Else
                    InvalidateEditSelection(False)
                End If

                If Not ConnectInfo.Connect Then
                    chkConnectas.Checked = False
                    cboUserName.Text = ConnectInfo.UserName
                    chkStoreApplet.Checked = ConnectInfo.StoreApplet
                    ' Called explicitly because setting cboUserName.Text need not change
                    ' SelectedIndex, so the index-changed handler may not run.
                    LoadEditPassword()
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeEditSelection")
        End Try

    End Sub

    ''' <summary>
    ''' Adds a new row to the hidden grid
    ''' </summary>
    Public Sub AddNewRowToGrid(ByVal DomainName As String, ByVal UserName As String, ByVal Password As String)
        ' Rows.Add returns the index of the new row, which replaces the count read just before. If
        ' HideGrid is unset or has fewer than three columns, the exception is logged and no cells
        ' are filled.
        Dim rowindex As Integer = 0
        Try
            rowindex = _HideGrid.Rows.Count
            rowindex = _HideGrid.Rows.Add()
            _HideGrid.Rows(rowindex).Cells(0).Value = DomainName
            _HideGrid.Rows(rowindex).Cells(1).Value = UserName
            _HideGrid.Rows(rowindex).Cells(2).Value = Password


            _HideGrid.Update()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddNewRowToGrid")
        End Try
    End Sub


    ''' <summary>
    ''' Runs when the updater starts "MakeConnection". It validates again, builds the credentials as
    ''' cmkOK_Click does, and binds with GetForest as a reachability and credential test before
    ''' disposing the forest object. It then looks up the PDC name and replaces lsAvailableDomains
    ''' with the domain list fetched through it. Any exception shows its message over the updater
    ''' window and is logged, and the previous domain list is kept.
    ''' </summary>
    Public Sub ConnectToDCWithUpdater()

        Dim CheckUsingAdmin As Boolean = False
        Dim UserName As String = String.Empty
        Dim Password As String = String.Empty
        Dim Applet As Boolean = False
        Dim _PDCName As String = String.Empty

        Try
            Updater.OnProcessStatusUpdate("Initializing connection...")

            Updater.OnProcessStatusUpdate("Validating connection details ...")

            If ValidateConnectionDetails() Then


                Dim dncContext As System.DirectoryServices.ActiveDirectory.DirectoryContext
                Dim ForestContext As System.DirectoryServices.ActiveDirectory.Forest
                Dim ForestName As String = String.Empty

                ForestName = txtDomainName.Text

                If chkConnectas.Checked Then
                    CheckUsingAdmin = True

                    UserName = My.User.Name
                Else
                    CheckUsingAdmin = False
                    UserName = cboUserName.Text.Trim.ToString

                End If

                If chkStoreApplet.Checked Then
                    Applet = True

                Else
                    Applet = False
                End If

                If CheckUsingAdmin Then
                    Password = System.Net.CredentialCache.DefaultNetworkCredentials.Password
                Else
                    ' Unlike cmkOK_Click and SaveForestConnectionWithUpdater, this password is not
                    ' trimmed, so leading or trailing spaces reach the directory calls.
                    Password = txtPassword.Text
                End If


                If CheckUsingAdmin Then
                    dncContext = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.Forest, ForestName)
                Else
                    dncContext = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.Forest, ForestName, UserName, Password)

                End If

                ForestContext = System.DirectoryServices.ActiveDirectory.Forest.GetForest(dncContext)
                ForestContext.Dispose()



                'OK Assume GC is found 
                'Get the PDC name and try to pass
                _PDCName = GetPDCName(ForestName, False)
                ' Every double backslash is removed, for example "\\DC01.corp.local" becomes
                ' "DC01.corp.local"; an empty result is passed on as an empty string.
                If Not String.IsNullOrEmpty(_PDCName) Then
                    _PDCName = _PDCName.Replace("\\", "").Trim()

                End If


                lsAvailableDomains = ADConnectionManager.GetADDomainListUsingForestName(_PDCName, False, ForestName, UserName, Password, CheckUsingAdmin, Updater.UpdaterUI)

                ' For alternate credentials, with the store option checked, the profile is always
                ' written. Without it, an existing profile is only refreshed with the new password,
                ' and no new profile is created.
                If Applet AndAlso Not CheckUsingAdmin Then
                    ProfileManagment.AddProfile(UserName, Password)
                Else
                    If ProfileManagment.IsProfileExists(UserName) AndAlso Not CheckUsingAdmin Then
                        ProfileManagment.AddProfile(UserName, Password)
                    End If

                End If

            End If


        Catch ex As Exception

            MessageBox.Show(Updater.UpdaterUI, ex.Message, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToDcWithUpdater")

        End Try
    End Sub

    ''' <summary>
    ''' Does not call ValidateConnectionDetails; it relies on MakeForestBinding to test the forest
    ''' name and credentials. The status is "Connected" only after binding succeeds. Only then is
    ''' the profile written, the forest's temp-table entry removed, the settings file ensured and a
    ''' row saved to the forest connection table with port 0. The form closes with OK only when that
    ''' save reports success, and otherwise stays open.
    ''' </summary>
    Public Sub SaveForestConnectionWithUpdater()

        Dim DefaultPort As Integer = 0
        Dim CheckUsingAdmin As Boolean = False
        Dim UserName As String = String.Empty
        Dim Password As String = String.Empty
        Dim Applet As Boolean = False
        Dim DomainName As String = String.Empty
        Dim strConnectionStatus As String = String.Empty

        Try
            Updater.OnProcessStatusUpdate("Initializing connection...")

            Updater.OnProcessStatusUpdate("Validating...")

            If chkConnectas.Checked Then
                CheckUsingAdmin = True

                UserName = My.User.Name
            Else
                CheckUsingAdmin = False
                UserName = cboUserName.Text.Trim.ToString

            End If

            If chkStoreApplet.Checked Then
                Applet = True

            Else
                Applet = False
            End If

            strConnectionStatus = "Not Connected"

            If CheckUsingAdmin Then
                Password = System.Net.CredentialCache.DefaultNetworkCredentials.Password
            Else
                Password = txtPassword.Text.Trim
            End If

            DomainName = txtDomainName.Text

            Updater.OnProcessStatusUpdate("Contacting global catalog server:" & Space(1) & DomainName)

            If ADConnectionManager.MakeForestBinding(DomainName, UserName, Password, CheckUsingAdmin, Updater.UpdaterUI) Then

                strConnectionStatus = "Connected"


                If Applet Then

                    ProfileManagment.AddProfile(UserName, Password)
                    ' The temp-table entry is dropped only when the credentials were written to a
                    ' profile; with no profile written, it stays for later password lookups.
                    ADConnectionManager.RemoveEntryFromForestTempTable(DomainName)

                Else

                    'Check if the profile is present or not

                    If ProfileManagment.IsProfileExists(UserName) Then
                        ProfileManagment.AddProfile(UserName, Password)

                        ADConnectionManager.RemoveEntryFromForestTempTable(DomainName)
                    End If

                End If


                Updater.OnProcessStatusUpdate("Saving connection details....")


                ' The file ForestConnectionDetails.xml sits in the settings folder returned by
                ' CurrentPath.
                If CheckandCreateForestConnectionSettings(Path.Combine(CurrentPath("Settings", True), "ForestConnectionDetails.xml"), DomainName, DefaultPort, CheckUsingAdmin, UserName, Applet, strConnectionStatus) Then
                    Dim blnEditMode As Boolean = False

                    ' A Nothing ConnectInfo counts as create, so the save adds a new entry rather
                    ' than editing one.
                    If (Not ConnectInfo Is Nothing) Then
                        If (ConnectInfo.OperationMode = Mode.Edit) Then
                            blnEditMode = True
                        End If
                    End If

                    If ADConnectionManager.SaveInForestConnectionTable(Updater.UpdaterUI, DomainName, DefaultPort, CheckUsingAdmin, UserName, Applet, strConnectionStatus, Password, blnEditMode) Then

                        Me.DialogResult = DialogResult.OK
                        Me.Close()

                    End If
                End If

            End If


        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToDCWithUpdater")
        End Try

    End Sub


    ''' <summary>
    ''' Shows a marquee progress bar, then runs the work for the process name. These names must
    ''' match the strings given to StartProcess in cmdViewDomains_Click and cmdOK_Click; any other
    ''' name does nothing.
    ''' </summary>
    Private Sub Updater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles Updater.ProcessStart
        Updater.MarqueeStyle = True
        Updater.ShowProgressBar = True
        Select Case e.ProcessName
            Case "MakeConnection"
                ConnectToDCWithUpdater()
            Case "AllDomains"
                ConnectToDCWithUpdaterForAllDomains()
        End Select


    End Sub


    ''' <summary>
    ''' Works like the user-name index handler, but reads the profile password through SelectedItem
    ''' and reads ConnectInfo without a Nothing check. That holds because its only caller here,
    ''' MakeEditSelection, already used ConnectInfo.
    ''' </summary>
    Public Sub LoadEditPassword()


        Try
            If cboUserName.Items.Count > 0 Then
                txtPassword.Clear()

                If Not String.IsNullOrEmpty(cboUserName.Text.ToString) Then

                    If ProfileManagment.IsProfileExists(cboUserName.Text.ToString) Then

                        txtPassword.Text = ProfileManagment.GetPasswordForProfile(cboUserName.SelectedItem.ToString)
                    Else

                        If ADConnectionManager.ForestTempProfileTable.Rows.Count > 0 Then
                            Dim row As DataRow = Nothing


                            If ConnectInfo.OperationMode = Mode.Edit Then
                                row = ADConnectionManager.ForestTempProfileTable.Rows.Find(ConnectInfo.DCName)
                            End If

                            If row IsNot Nothing Then
                                txtPassword.Text = row.Item(2).ToString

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
    ''' Only the forest-name label is toggled; the read-only state of the text box is set elsewhere.
    ''' </summary>
    Public Sub InvalidateEditSelection(ByVal isEnabled As Boolean)
        Try
            lblDomainName.Enabled = isEnabled

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditSelection")
        End Try

    End Sub

    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        ' Opens the compiled help file from the application folder at the profile-manager settings
        ' topic.
        System.Diagnostics.Process.Start("hh.exe", Application.StartupPath & "\NTFS Security Manager.chm" & "::/how-do-i-use-ntfs-security-auditor/profile-manager/profile-manager-settings.htm")
    End Sub


    ''' <summary>
    ''' After validation, each checked domain is saved with the forest in CurrentForest, port 0,
    ''' status "Not Connected", an empty password and the combo's user text; that text is used even
    ''' when the current-user box is checked. With nothing checked, including when the tree was
    ''' never filled, the "AllDomains" process fetches and saves every domain. The form then closes
    ''' with OK.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            If ValidateConnectionDetails() Then
                CollectSelectedNodes()
                If lsSelectedDomains.Keys.Count > 0 Then

                    For Each Dname As String In lsSelectedDomains.Keys
                        Dim ForestName As String = String.Empty
                        lsSelectedDomains.TryGetValue(Dname, ForestName)


                        ADConnectionManager.SaveInConnectionTableForEnumDomains(Dname, CurrentForest, 0, False, cboUserName.Text, True, "Not Connected", "", False)
                    Next

                Else
                    'if selected domain count is 0
                    Updater.StartProcess(Nothing, "AllDomains", Nothing)
                End If

                Me.DialogResult = DialogResult.OK
                Me.Close()

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdOK_Click")
        End Try

    End Sub
    Private Sub cmdViewDomains_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdViewDomains.Click

        If ValidateConnectionDetails() Then
            ' The domain list is fetched only when validation passes, but the tree below is
            ' rebuilt from lsAvailableDomains in either case, from whatever it holds when that
            ' line runs.
            Updater.StartProcess(Nothing, "MakeConnection", Nothing)
        End If

        LoadCollectedDomains(lsAvailableDomains)

        grpDomains.Visible = True

    End Sub

    ''' <summary>
    ''' Rebuilds the tree as one root node per domain, keyed and labelled by the domain name, tagged
    ''' DOM_ITEM and checked by default. The group title and CurrentForest follow each entry's
    ''' forest, so the last entry decides both. Example: {"a.corp":"corp", "b.corp":"corp"} gives
    ''' two checked nodes titled "Domains in forest [ corp ]". An empty dictionary leaves an empty
    ''' tree with the title and CurrentForest unchanged.
    ''' </summary>
    Public Sub LoadCollectedDomains(ByVal lsDomainList As Dictionary(Of String, String))

        Try


            trvDomains.Nodes.Clear()

            For Each DomainName As String In lsDomainList.Keys

                Dim ForestName As String = String.Empty
                lsDomainList.TryGetValue(DomainName, ForestName)

                grpDomains.Text = "Domains in forest [ " & ForestName & " ]"
                CurrentForest = ForestName

                ' Tree node keys compare without regard to case, so names that differ only in case
                ' produce a single node.
                If Not trvDomains.Nodes.ContainsKey(DomainName) Then
                    trvDomains.Nodes.Add(DomainName, DomainName).Tag = DOM_ITEM
                    trvDomains.Nodes(DomainName).Checked = True
                End If

            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadCollectedDomains")
        End Try

    End Sub

    ''' <summary>
    ''' Saves every domain in the dictionary with the same fixed arguments cmdOK_Click uses, under
    ''' the given user name; CurrentForest ends as the last entry's forest.
    ''' </summary>
    Public Sub LoadAllCollectedDomains(ByVal lsDomainList As Dictionary(Of String, String), ByVal strUserName As String)

        Try

            For Each DomainName As String In lsDomainList.Keys

                Dim ForestName As String = String.Empty
                lsDomainList.TryGetValue(DomainName, ForestName)

                CurrentForest = ForestName
                ADConnectionManager.SaveInConnectionTableForEnumDomains(DomainName, CurrentForest, 0, False, strUserName, True, "Not Connected", "", False)


            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadAllCollectedDomains")
        End Try

    End Sub

    ''' <summary>
    ''' For a selected node whose image key is not "Report", IgnoreKeyboardInputForNodeSelection
    ''' decides whether the key counts. If it does, the node is flipped, its descendants and
    ''' ancestors are updated from the flipped state, and then the node is flipped back. Its own
    ''' state therefore ends where it started, while the related nodes move. Domain nodes added by
    ''' LoadCollectedDomains have no image key, so they always take this path.
    ''' </summary>
    Private Sub trvDomains_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles trvDomains.KeyDown
        Dim KeyCode As Short
        Dim Shift As Short

        KeyCode = e.KeyCode
        Shift = e.KeyData \ &H10000
        _DetectInvalidKeyStroke = False

        Dim CurNode As TreeNode
        If Not trvDomains.SelectedNode Is Nothing Then
            If trvDomains.SelectedNode.ImageKey <> "Report" Then
                ' A True result means the key is ignored; the flag then makes the next node mouse
                ' click be skipped.
                _DetectInvalidKeyStroke = IgnoreKeyboardInputForNodeSelection(KeyCode)
                If _DetectInvalidKeyStroke = False Then
                    KeyCode = 0
                    CurNode = trvDomains.SelectedNode

                    CurNode.Checked = IIf(CurNode.Checked = True, False, True)

                    If CurNode.GetNodeCount(False) = 0 Then

                        SetParentNode(CurNode)
                    Else
                        SetChildNodes(CurNode, CurNode.Checked)
                        If CurNode.Parent IsNot Nothing Then SetParentNode(CurNode)
                    End If

                    CurNode.Checked = IIf(CurNode.Checked = True, False, True)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Walks up from ANode's parent, checking each ancestor only when GetChildSelCount equals its
    ''' direct child count. Example: a parent with 3 children, 2 of them checked, is unchecked; with
    ''' all 3 checked it is checked. Root nodes return at once, which covers every node of the flat
    ''' domain tree built here.
    ''' </summary>
    Public Sub SetParentNode(ByRef ANode As TreeNode)
        Dim PrntNode As TreeNode
        If (ANode.Parent Is Nothing) Then Return
        If ANode.Checked And ANode.Checked = False Then Return

        PrntNode = ANode.Parent
        Do While Not PrntNode Is Nothing
            If PrntNode.GetNodeCount(False) = GetChildSelCount(PrntNode) Then
                PrntNode.Checked = True
            Else
                PrntNode.Checked = False
            End If
            PrntNode = PrntNode.Parent
        Loop
    End Sub

    ''' <summary>
    ''' Sets ANode's children, grandchildren and great-grandchildren to blnCheck and returns how
    ''' many of them actually changed; deeper levels are left alone. Example: children c1 checked
    ''' and c2 unchecked with blnCheck True give a count of 1. A leaf grandchild goes through two
    ''' identical blocks, but the second finds it already set, so it is counted once.
    ''' </summary>
    Public Function SetChildNodes(ByRef ANode As TreeNode, ByRef blnCheck As Boolean) As Short
        Dim tNode As TreeNode = Nothing
        Dim cNode As TreeNode
        Dim Cnt As Short = Nothing
        cNode = ANode.FirstNode

        Do While Not cNode Is Nothing

            If cNode.GetNodeCount(False) > 0 Then
                If cNode.Checked = True Or cNode.Checked = False Then
                    If cNode.Checked <> IIf(blnCheck = True, True, False) Then Cnt += 1
                    cNode.Checked = IIf(blnCheck = True, True, False)
                End If
                tNode = cNode.FirstNode
                Do While tNode IsNot Nothing
                    If tNode.Checked = True Or tNode.Checked = False Then
                        If tNode.Checked <> IIf(blnCheck = True, True, False) Then Cnt += 1
                        tNode.Checked = IIf(blnCheck = True, True, False)
                    End If

                    If tNode.GetNodeCount(False) > 0 Then
                        Dim lNode As TreeNode
                        lNode = tNode.FirstNode
                        Do While lNode IsNot Nothing
                            If lNode.Checked = True Or lNode.Checked = False Then
                                If lNode.Checked <> IIf(blnCheck = True, True, False) Then Cnt += 1
                                lNode.Checked = IIf(blnCheck = True, True, False)
                            End If
                            lNode = lNode.NextNode
                        Loop
                    Else
                        If tNode.Checked = True Or tNode.Checked = False Then
                            If tNode.Checked <> IIf(blnCheck = True, True, False) Then Cnt += 1
                            tNode.Checked = IIf(blnCheck = True, True, False)
                        End If
                    End If
                    tNode = tNode.NextNode
                Loop
            Else
                If cNode.Checked = True Or cNode.Checked = False Then
                    If cNode.Checked <> IIf(blnCheck = True, True, False) Then Cnt += 1
                    cNode.Checked = IIf(blnCheck = True, True, False)
                End If
            End If
            cNode = cNode.NextNode
        Loop

        Return Cnt
    End Function

    ''' <summary>
    ''' The first click after an ignored keystroke is swallowed and clears the flag. Other
    ''' non-"Report" nodes push their current check state to their ancestors and, if they have
    ''' children, to their descendants as well; a "Report" node is only focused and selected.
    ''' </summary>
    Private Sub trvDomains_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles trvDomains.NodeMouseClick

        Dim CurNode As TreeNode = e.Node

        If _DetectInvalidKeyStroke = True Then
            _DetectInvalidKeyStroke = False

            Exit Sub
        End If

        If CurNode.ImageKey <> "Report" Then

            If CurNode.GetNodeCount(False) = 0 Then
                SetParentNode(CurNode)
            Else
                SetChildNodes(CurNode, CurNode.Checked)

                If CurNode.Parent IsNot Nothing Then SetParentNode(CurNode)
            End If
        Else
            trvDomains.Focus()
            trvDomains.SelectedNode = CurNode


        End If

    End Sub

    ''' <summary>
    ''' Each checked root is added, and SearchSubNodes then visits the same root again and recurses
    ''' through it. The repeats do no harm because AddSelecetedPermisisonstoList skips keys already
    ''' present.
    ''' </summary>
    Public Sub CollectSelectedNodes()

        Dim PresentNode As TreeNode
        For Each PresentNode In trvDomains.Nodes
            If PresentNode.Checked Then
                AddSelecetedPermisisonstoList(PresentNode)
            End If
            SearchSubNodes(PresentNode)
        Next
    End Sub

    ''' <summary>
    ''' Each checked child is added here, and the recursive call tests it once more, so every
    ''' checked node below the root is visited twice.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode)
        Dim ChildNode As TreeNode
        Try
            If PresentNode.Checked Then
                AddSelecetedPermisisonstoList(PresentNode)
            End If

            If PresentNode.Nodes.Count > 0 Then

                For Each ChildNode In PresentNode.Nodes
                    If ChildNode.Checked Then
                        AddSelecetedPermisisonstoList(ChildNode)
                    End If
                    SearchSubNodes(ChildNode)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSubNode")
        End Try

    End Sub

    ''' <summary>
    ''' Adds the node under its text, with the parent's text as the forest, or an empty forest for a
    ''' root node. Example: root "a.corp" tagged "DomItem" stores "a.corp" with an empty forest. A
    ''' node without a Tag leaves ItemType Nothing, so StartsWith throws; the exception is logged
    ''' and the node is skipped.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoList(ByVal CurrentNode As TreeNode)
        Dim ItemType As String = String.Empty
        Dim Value As String = String.Empty
        Dim Key As String = String.Empty
        Dim ForestName As String = String.Empty
        Try

            ItemType = CurrentNode.Tag

            If CurrentNode.Parent IsNot Nothing Then
                ForestName = CurrentNode.Parent.Text
            End If
            Key = CurrentNode.Text

            If ItemType.StartsWith(DOM_ITEM) Then

                If Not lsSelectedDomains.ContainsKey(Key) Then
                    lsSelectedDomains.Add(Key, ForestName)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddSelecetedPermisisonstoList")
        End Try
    End Sub


    ''' <summary>
    ''' Runs when the updater starts "AllDomains". It follows the same validation, credential,
    ''' binding, PDC lookup and profile steps as ConnectToDCWithUpdater, then saves every fetched
    ''' domain through LoadAllCollectedDomains. The user name saved is My.User.Name when the
    ''' current-user box is checked. Any exception ends the run before the saving step, shows its
    ''' message over the updater window and is logged.
    ''' </summary>
    Public Sub ConnectToDCWithUpdaterForAllDomains()

        Dim CheckUsingAdmin As Boolean = False
        Dim UserName As String = String.Empty
        Dim Password As String = String.Empty
        Dim Applet As Boolean = False
        Dim _PDCName As String = String.Empty

        Try
            Updater.OnProcessStatusUpdate("Initializing connection...")

            Updater.OnProcessStatusUpdate("Validating connection details ...")

            If ValidateConnectionDetails() Then


                Dim dncContext As System.DirectoryServices.ActiveDirectory.DirectoryContext
                Dim ForestContext As System.DirectoryServices.ActiveDirectory.Forest
                Dim ForestName As String = String.Empty

                ForestName = txtDomainName.Text

                If chkConnectas.Checked Then
                    CheckUsingAdmin = True

                    UserName = My.User.Name
                Else
                    CheckUsingAdmin = False
                    UserName = cboUserName.Text.Trim.ToString

                End If

                If chkStoreApplet.Checked Then
                    Applet = True

                Else
                    Applet = False
                End If

                If CheckUsingAdmin Then
                    Password = System.Net.CredentialCache.DefaultNetworkCredentials.Password
                Else
                    Password = txtPassword.Text
                End If


                If CheckUsingAdmin Then
                    dncContext = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.Forest, ForestName)
                Else
                    dncContext = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.Forest, ForestName, UserName, Password)

                End If

                ForestContext = System.DirectoryServices.ActiveDirectory.Forest.GetForest(dncContext)



                'OK Assume GC is found 
                'Get the PDC name and try to pass
                ForestContext.Dispose()
                _PDCName = String.Empty
                _PDCName = GetPDCName(ForestName, False)
                If Not String.IsNullOrEmpty(_PDCName) Then
                    _PDCName = _PDCName.Replace("\\", "").Trim()

                End If


                lsAvailableDomains = ADConnectionManager.GetADDomainListUsingForestName(_PDCName, False, ForestName, UserName, Password, CheckUsingAdmin, Updater.UpdaterUI)

                If Applet AndAlso Not CheckUsingAdmin Then
                    ProfileManagment.AddProfile(UserName, Password)
                Else
                    If ProfileManagment.IsProfileExists(UserName) AndAlso Not CheckUsingAdmin Then
                        ProfileManagment.AddProfile(UserName, Password)
                    End If

                End If


                ' Saves from the freshly fetched dictionary, not from the tree, so domains
                ' unchecked in the tree are saved too.
                LoadAllCollectedDomains(lsAvailableDomains, UserName)

            End If


        Catch ex As Exception

            MessageBox.Show(Updater.UpdaterUI, ex.Message, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToDcWithUpdaterForAllDomains")

        End Try
    End Sub

End Class
