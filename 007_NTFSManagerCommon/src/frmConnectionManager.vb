' Shows the stored domain connections in the grid dgConnectEntries, lets the user add, edit and
' delete them, and binds to the selected domain with credentials. A connect starts on the status
' updater: the ProcessStart handler uses the process name to choose ConnectWithStatusUpdater or
' ConnectWithStatusUpdaterForPresentDomains. Credentials are resolved in this order: a saved
' profile password, then the domain's row in ADConnectionManager.TempProfileTable, then a password
' prompt. The chosen pair goes into the shared ADConnectionManager.ServerEnumUserName and
' ServerEnumPassword, which ConnectToServer reads back. The caller learns the outcome from
' DialogResult: OK after a successful bind, or Retry when Cancel finds the targeted domain already
' connected.
Imports System
Imports System.Data
Imports Pelvera.Windows.Application.UI


''' <summary>
''' The form has two modes, chosen by DomainToProcess: empty for general credential management, or
''' set to one domain, which adds the CmdOK connect path and changes the title.
''' </summary>
Public Class frmConnectionManager

    ''' <summary>
    ''' Passed as the module tag to WriteToLog from every catch block in this form.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSMANAGER-Main--frmConnectionManager"

    ''' <summary>
    ''' Backing field for DomainToProcess. Load uses it for the title, Activated and Load use it to
    ''' select a row, DisableConnect compares it with the selected row, and IsProcessedConnection
    ''' reads it directly.
    ''' </summary>
    Private mstrDomainToProcess As String = String.Empty
    ''' <summary>
    '''   Selected domain 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DomainToProcess() As String
        Get
            Return mstrDomainToProcess
        End Get
        Set(ByVal value As String)
            mstrDomainToProcess = value
        End Set
    End Property

    Private mstrEventId As String = String.Empty
    ''' <summary>
    '''    Progress bar status update event
    ''' </summary>
    ''' <remarks></remarks>
    Public Property EventId() As String
        Get
            Return mstrEventId
        End Get
        Set(ByVal value As String)
            mstrEventId = value
        End Set
    End Property

    ''' <summary>
    ''' WithEvents lets statusupdater_ProcessStart handle this updater's ProcessStart. Its UpdaterUI
    ''' is the owner window for the bind calls and the password dialog, so they appear over the
    ''' progress display.
    ''' </summary>
    Private WithEvents statusupdater As New ProcessStatusUpdater(False)
    ''' <summary>
    ''' Dispatches on the Tag of the clicked strip item. Edit and delete act only when at least one
    ''' row is selected; with no selection the click does nothing.
    ''' </summary>
    Private Sub OptionsStrip_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles OptionsStrip.ItemClicked
        Try
            If e.ClickedItem.Tag = "newconnection" Then
                Call ADConnectionManager.MakeNewConnection(dgConnectEntries)
            ElseIf e.ClickedItem.Tag = "editconnection" Then
                If dgConnectEntries.Rows.Count > 0 Then
                    If dgConnectEntries.SelectedRows.Count > 0 Then

                        ' The DomainName cell of the first selected row is the key handed to the
                        ' edit routine together with the grid.
                        Dim strExistingDomain As String = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString()

                        Call ADConnectionManager.EditExistingConnection(strExistingDomain, dgConnectEntries)
                    End If
                End If
            ElseIf e.ClickedItem.Tag = "deleteconnection" Then
                If dgConnectEntries.Rows.Count > 0 Then
                    If dgConnectEntries.SelectedRows.Count > 0 Then

                        ' The domain name must be read before RemoveAt, because after the removal
                        ' SelectedRows(0) no longer refers to this row.
                        Dim strExistingDomain As String = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString()
                        dgConnectEntries.Rows.RemoveAt(dgConnectEntries.SelectedRows(0).Index)

                        Call ADConnectionManager.DeleteConnectionEntry(strExistingDomain, dgConnectEntries)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Exceptions are swallowed and logged under the procedure tag ToolStrip1_ItemClicked,
            ' so searches in the log must use that name.
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToolStrip1_ItemClicked")
        End Try
    End Sub

    ''' <summary>
    ''' Runs from ProcessStart for "Connect". A saved profile for the row's UserName takes
    ''' precedence. Otherwise credentials come from the temp profile table or a prompt, and
    ''' ConnectToServer performs the bind with parent as owner.
    ''' </summary>
    Public Sub ConnectWithStatusUpdater(ByVal parent As IWin32Window)

        Dim IsProfileAdmin As Boolean = False
        Dim strForestName As String = String.Empty

        Try
            ' Clearing both shared values first keeps credentials from an earlier attempt out of
            ' this one; the empty-password checks further down depend on it.
            ADConnectionManager.ServerEnumUserName = String.Empty
            ADConnectionManager.ServerEnumPassword = String.Empty

            If (dgConnectEntries.Rows.Count > 0) AndAlso (dgConnectEntries.SelectedRows.Count > 0) Then
                Dim strDomainName As String = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString()
                Dim strLogonID As String = dgConnectEntries.SelectedRows(0).Cells("UserName").Value.ToString()
                Dim strPassword As String = String.Empty
                ' Profile path: the stored profile password is used with IsLocal False. On success
                ' the shared credentials are set to this pair and the form closes with OK; on
                ' failure the row is marked Not Connected and the form stays open.
                If ProfileManagment.IsProfileExists(strLogonID) Then
                    strPassword = ProfileManagment.GetPasswordForProfile(strLogonID)
                    If ADConnectionManager.MakeBinding(strDomainName, strLogonID, strPassword, False, statusupdater.UpdaterUI, strForestName) Then
                        dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
                        dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.BackColor = System.Drawing.Color.Green
                        ADConnectionManager.ServerEnumUserName = strLogonID
                        ADConnectionManager.ServerEnumPassword = strPassword
                        ADConnectionManager.UpdateConnectionTable(strDomainName, "Connected")
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    Else
                        dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
                        dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Red
                    End If
                Else
                    ' No-profile path: the row's logon is the default user, and a TempProfileTable
                    ' row found by the domain primary key overrides it. Columns 1, 2 and 3 supply
                    ' user, password and an admin flag compared with "TRUE" ignoring case.
                    Call ADConnectionManager.FindLogonContextFromConnectionTable(strDomainName, IsProfileAdmin)
                    ADConnectionManager.ServerEnumUserName = strLogonID
                    If Not ADConnectionManager.TempProfileTable Is Nothing Then
                        If ADConnectionManager.TempProfileTable.Rows.Count > 0 Then
                            Dim datarow As DataRow = Nothing
                            datarow = ADConnectionManager.TempProfileTable.Rows.Find(strDomainName)
                            If Not datarow Is Nothing Then
                                ADConnectionManager.ServerEnumUserName = datarow.Item(1).ToString()
                                ADConnectionManager.ServerEnumPassword = datarow.Item(2).ToString()
                                ' Example: a row ("corp.local", "CORP\ops", "pw1", "True") sets
                                ' the user to CORP\ops and the password to pw1, and marks the
                                ' connection as admin, so no prompt appears.
                                If String.Equals(datarow.Item(3).ToString(), "TRUE", StringComparison.InvariantCultureIgnoreCase) Then
                                    IsProfileAdmin = True
                                End If
                            End If
                        End If
                    End If
                    ' The prompt appears only for a non-admin connection with no password so far.
                    ' If the user cancels it, the password stays empty and the check below skips
                    ' the bind without any message.
                    If IsProfileAdmin = False Then
                        If String.IsNullOrEmpty(ADConnectionManager.ServerEnumPassword) Then
                            PromptForPassword(strDomainName, strLogonID)
                        End If
                    End If

                    ' An admin connection binds even with empty credentials, passing IsLocal True
                    ' to MakeBinding. A non-admin connection needs both user and password to be
                    ' non-empty.
                    If IsProfileAdmin Then
                        Call ConnectToServer(strDomainName, IsProfileAdmin, parent)
                    Else
                        If (Not String.IsNullOrEmpty(ADConnectionManager.ServerEnumUserName) AndAlso Not String.IsNullOrEmpty(ADConnectionManager.ServerEnumPassword)) Then
                            Call ConnectToServer(strDomainName, IsProfileAdmin, parent)
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectWithStatusUpdater")
        End Try

    End Sub

    ''' <summary>
    ''' Asks for the password of strLogonID on strDomainName. On OK the logon and the password as
    ''' typed become ServerEnumUserName and ServerEnumPassword; on Cancel both stay as they are.
    ''' </summary>
    Private Sub PromptForPassword(ByVal strDomainName As String, ByVal strLogonID As String)
        ' txtPassword is read inside the Using block because the dialog is disposed at End Using.
        ' Its owner is the updater UI, so it opens above the progress display.
        Using objPassword As New frmPasswordConnect(strDomainName, strLogonID)
            Dim objReturn As DialogResult = objPassword.ShowDialog(statusupdater.UpdaterUI)
            If objReturn = Windows.Forms.DialogResult.OK Then
                ADConnectionManager.ServerEnumUserName = strLogonID
                ADConnectionManager.ServerEnumPassword = objPassword.txtPassword.Text
            End If
        End Using
    End Sub

    ''' <summary>
    ''' IsProcessedConnection may set DialogResult to Retry before Close, so the caller sees Retry
    ''' instead of a plain cancel when the targeted domain is already connected.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        IsProcessedConnection()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every activation, not just the first, so the row for DomainToProcess is selected
    ''' again and the buttons are reset each time the form regains focus. A targeted domain shows
    ''' CmdOK and disables tsbConnect; otherwise the reverse applies.
    ''' </summary>
    Private Sub frmConnectionManager_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        Try
            ADConnectionManager.SelectDomainInGrid(dgConnectEntries, DomainToProcess)
            InvalidateEditItems()
            If String.IsNullOrEmpty(DomainToProcess) Then
                tsbConnect.Enabled = True
                CmdOK.Visible = False
            Else
                tsbConnect.Enabled = False
                CmdOK.Visible = True
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmConnectionManager_Activated")
        End Try

    End Sub

   
    ''' <summary>
    ''' Sets the title and help text, fills the grid from the stored connections, then selects the
    ''' targeted domain and updates the edit and delete buttons.
    ''' </summary>
    Private Sub frmConnectionManager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    Dim lngExists As Long = 0
    Dim IsProfileName As Boolean = False

        Try
            If Not String.IsNullOrEmpty(DomainToProcess) Then
                ' Example: DomainToProcess "corp.local" gives the title "Connection credentials
                ' for 'corp.local'".
                Me.Text = "Connection credentials for" + Space(1) + "'" + DomainToProcess + "'"
            Else
                Me.Text = "Domain Credentials"
            End If

            lblDescription.Text = "Manage alternate credentials for Domain / Directory Servers. " & _
            "The application by default uses the currently logged on user context to " & _
            "enumerate computers and shares and to collect NTFS permissions data. " & _
            "If you want to specify alternate Domain Administrator credentials you may do so " & _
            "by clicking on the 'Add " & _
            "' button below. Click 'Add domains from forest' option to enumerate " & _
            "domains from a different forest and then supply necessary credentials " & _
            "for the selected domain."

            ' The grid is filled before the select call because selecting needs the rows to exist.
            ADConnectionManager.LoadExistingConnection(dgConnectEntries)
            ADConnectionManager.SelectDomainInGrid(dgConnectEntries, DomainToProcess)
            InvalidateEditItems()

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmConnectionManager_Load")
        End Try

    End Sub
    ''' <summary>
    ''' Raised by the updater after StartProcess. It switches to marquee style, shows the initial
    ''' text, and then runs the routine for the process name. A name other than "Connect" or
    ''' "ConnectDom" only shows the marquee.
    ''' </summary>
    Private Sub statusupdater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles statusupdater.ProcessStart
        statusupdater.MarqueeStyle = True
        statusupdater.OnProcessStatusUpdate("Connecting.....")
        Select Case e.ProcessName
            Case "Connect"
                Call ConnectWithStatusUpdater(statusupdater.UpdaterUI)
            Case "ConnectDom"
                Call ConnectWithStatusUpdaterForPresentDomains(statusupdater.UpdaterUI)
        End Select
    End Sub

    ''' <summary>
    ''' InitializeComponent must run before any handler touches dgConnectEntries or the strip
    ''' buttons.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Returns True only when DomainToProcess is set and equals the grid's domain, ignoring case.
    ''' InValidateConnectionButton uses True to enable CmdOK. Example: a target of "CORP.local" and
    ''' a selected row of "corp.local" give True.
    ''' </summary>
    Public Function DisableConnect() As Boolean
        Dim DomaininGrid As String = String.Empty
        ' Set before Try, so an exception or any failed condition returns False.
        DisableConnect = False
        Try
            If (Not String.IsNullOrEmpty(DomainToProcess)) AndAlso (dgConnectEntries.Rows.Count > 0) AndAlso _
                (dgConnectEntries.SelectedRows.Count > 0) Then
                If Not dgConnectEntries.SelectedRows(0).Cells("DomainName").Value Is Nothing Then
                    DomaininGrid = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString()
                    If Not String.IsNullOrEmpty(DomaininGrid) Then
                        If String.Equals(DomainToProcess, DomaininGrid, StringComparison.InvariantCultureIgnoreCase) Then
                            DisableConnect = True
                        End If
                    End If
                ElseIf (dgConnectEntries.Rows.Count = 1) AndAlso Not (dgConnectEntries.Rows(0).Cells("DomainName").Value Is Nothing) Then
                    DomaininGrid = dgConnectEntries.Rows(0).Cells("DomainName").Value.ToString()
                    If Not String.IsNullOrEmpty(DomaininGrid) Then
                        If String.Equals(DomainToProcess, DomaininGrid, StringComparison.InvariantCultureIgnoreCase) Then
                            DisableConnect = True
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DisableConnect")
        End Try
    End Function

    ''' <summary>
    '''   Connect to alternate domains
    ''' </summary>
    ''' <param name="strDomainName">Represents selected domain name to connect</param>
    ''' <param name="IsLocal">Represents whether user is domain admin for default logged in session</param>
    ''' <remarks></remarks>
    Public Sub ConnectToServer(ByVal strDomainName As String, ByVal IsLocal As Boolean, ByVal parent As IWin32Window)
        ' Binds with the shared credentials the caller left in ServerEnumUserName and
        ' ServerEnumPassword. It relies on a selected row, which every caller in this form checks
        ' for first. On success it records the credentials and IsLocal through SaveInTempTable,
        ' marks the domain Connected and closes with OK; on failure the form stays open.
        Try
            Dim strLogonID As String = ADConnectionManager.ServerEnumUserName
            Dim strPwd As String = ADConnectionManager.ServerEnumPassword
            If ADConnectionManager.MakeBinding(strDomainName, strLogonID, strPwd, IsLocal, parent, Nothing) Then
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Green
                ADConnectionManager.SaveInTempTable(strDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, IsLocal)
                ADConnectionManager.UpdateConnectionTable(strDomainName, "Connected")

                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Red
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServer")
        End Try
    End Sub


    ''' <summary>
    ''' CmdOK is enabled exactly when DisableConnect returns True, meaning the selected row is the
    ''' targeted domain.
    ''' </summary>
    Public Sub InValidateConnectionButton()
        Try
            If Me.DisableConnect Then
                CmdOK.Enabled = True
            Else
                CmdOK.Enabled = False
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InValidateConnectionButton")
        End Try
    End Sub
    ''' <summary>
    ''' Edit and delete are enabled whenever the grid has any row, selected or not.
    ''' </summary>
    Public Sub InvalidateEditItems()
        Try
            If dgConnectEntries.Rows.Count > 0 Then
                EditConnection.Enabled = True
                DeleteConnection.Enabled = True
            Else
                EditConnection.Enabled = False
                DeleteConnection.Enabled = False
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditItems")
        End Try
    End Sub


    Private Sub dgConnectEntries_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgConnectEntries.CellClick

    End Sub
    Private Sub dgConnectEntries_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgConnectEntries.CellContentClick

    End Sub
    Private Sub dgConnectEntries_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgConnectEntries.CellEnter

    End Sub
    Private Sub dgConnectEntries_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgConnectEntries.CellValueChanged

    End Sub

    Private Sub dgConnectEntries_EditModeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgConnectEntries.EditModeChanged

    End Sub
   
    ''' <summary>
    ''' Re-evaluating on every repaint keeps the buttons in step with selection changes and added or
    ''' removed rows without separate handlers. This makes both routines run often, so they must
    ''' stay cheap.
    ''' </summary>
    Private Sub dgConnectEntries_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles dgConnectEntries.Paint
        Call InValidateConnectionButton()
        Call InvalidateEditItems()
    End Sub
    ''' <summary>
    ''' The parameters shadow the form's grid field and DomainToProcess property. Cells are compared
    ''' with late-bound "=", so any cell equal to the domain counts, not only DomainName.
    ''' </summary>
    Public Sub GetSelectDomainStatus(ByVal dgConnectEntries As DataGridView, ByVal DomainToProcess As String)
        Dim lngExists As Long = 0
        Dim IsDomainFound As Boolean = False
        Try
            If dgConnectEntries.Rows.Count > 0 Then
                If Not String.IsNullOrEmpty(DomainToProcess) Then
                    For intCount As Integer = 0 To dgConnectEntries.Rows.Count - 1
                        For Each objcell As DataGridViewCell In dgConnectEntries.Rows(intCount).Cells
                            If objcell.Value = DomainToProcess Then
                                lngExists = intCount
                                IsDomainFound = True
                                Exit For
                            End If
                            If IsDomainFound Then
                                Exit For
                            End If
                        Next
                    Next
                End If
                ' lngExists starts at 0, so row 0 is selected when nothing matches or
                ' DomainToProcess is empty.
                dgConnectEntries.Rows(lngExists).Selected = True
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSelectDomainStatus")
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same credential order as ConnectWithStatusUpdater, but passes Me.Parent as the
    ''' owner to ConnectToServer instead of a window supplied by the caller.
    ''' </summary>
    Public Sub ConnectForClose()
        Dim IsProfileAdmin As Boolean = False

        Try
            ADConnectionManager.ServerEnumUserName = String.Empty
            ADConnectionManager.ServerEnumPassword = String.Empty

            If (dgConnectEntries.Rows.Count > 0) AndAlso (dgConnectEntries.SelectedRows.Count > 0) Then
                Dim strDomainName As String = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString()
                Dim strLogonID As String = dgConnectEntries.SelectedRows(0).Cells("UserName").Value.ToString()
                Dim strPassword As String = String.Empty
                If ProfileManagment.IsProfileExists(strLogonID) Then
                    strPassword = ProfileManagment.GetPasswordForProfile(strLogonID)
                    Dim strForestName As String = Nothing
                    If ADConnectionManager.MakeBinding(strDomainName, strLogonID, strPassword, False, statusupdater.UpdaterUI, strForestName) Then
                        dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
                        dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.BackColor = System.Drawing.Color.Green
                        ADConnectionManager.ServerEnumUserName = strLogonID
                        ADConnectionManager.ServerEnumPassword = strPassword
                        ADConnectionManager.UpdateConnectionTable(strDomainName, "Connected")
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    Else
                        dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
                        dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Red
                    End If
                Else
                    Call ADConnectionManager.FindLogonContextFromConnectionTable(strDomainName, IsProfileAdmin)
                    ADConnectionManager.ServerEnumUserName = strLogonID
                    If Not ADConnectionManager.TempProfileTable Is Nothing Then
                        If ADConnectionManager.TempProfileTable.Rows.Count > 0 Then
                            Dim datarow As DataRow = Nothing
                            datarow = ADConnectionManager.TempProfileTable.Rows.Find(strDomainName)
                            If Not datarow Is Nothing Then
                                ADConnectionManager.ServerEnumUserName = datarow.Item(1).ToString()
                                ADConnectionManager.ServerEnumPassword = datarow.Item(2).ToString()
                                If String.Equals(datarow.Item(3).ToString(), "TRUE", StringComparison.InvariantCultureIgnoreCase) Then
                                    IsProfileAdmin = True
                                End If
                            End If
                        End If
                    End If
                    If IsProfileAdmin = False Then
                        If String.IsNullOrEmpty(ADConnectionManager.ServerEnumPassword) Then
                            PromptForPassword(strDomainName, strLogonID)
                        End If
                    End If

                    If IsProfileAdmin Then
                        Call ConnectToServer(strDomainName, IsProfileAdmin, Me.Parent)
                    Else
                        If (Not String.IsNullOrEmpty(ADConnectionManager.ServerEnumUserName) AndAlso Not String.IsNullOrEmpty(ADConnectionManager.ServerEnumPassword)) Then
                            Call ConnectToServer(strDomainName, IsProfileAdmin, Me.Parent)
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectForClose")
        End Try
    End Sub

    ''' <summary>
    ''' When the targeted domain already reports as connected, loads its stored credentials into the
    ''' shared values and sets DialogResult to Retry. Otherwise it leaves the shared values and
    ''' DialogResult unchanged.
    ''' </summary>
    Public Sub IsProcessedConnection()
        Dim strUserName As String
        Dim strPassword As String = String.Empty
        strUserName = String.Empty
        Try
            If (Not String.IsNullOrEmpty(mstrDomainToProcess)) AndAlso (ADConnectionManager.IsDomainConnected(mstrDomainToProcess, strUserName)) Then
                ' Cleared first so a failed credential lookup cannot leave an older pair in place.
                ADConnectionManager.ServerEnumUserName = String.Empty
                ADConnectionManager.ServerEnumPassword = String.Empty
                ADConnectionManager.FindCredentailsOfConnectionManager(mstrDomainToProcess, strUserName, strPassword)
                ' Whatever strUserName holds after the two calls becomes the user name.
                ADConnectionManager.ServerEnumUserName = strUserName
                ADConnectionManager.ServerEnumPassword = strPassword
                Me.DialogResult = Windows.Forms.DialogResult.Retry
            End If


        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsProcessedConnection")
        End Try
    End Sub
    ''' <summary>
    ''' Only starts the "Connect" process with this form as owner; the connect work runs in the
    ''' ProcessStart handler.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOK.Click
        statusupdater.StartProcess(Me, "Connect", Nothing)
    End Sub

    ''' <summary>
    ''' Runs the status step named "LDAPCONNECTION" on the grid, then reloads the stored connections
    ''' so the grid shows their current state.
    ''' </summary>
    Private Sub tsbConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbConnect.Click
        Dim objDatagrid As DataGridView
        objDatagrid = dgConnectEntries
        Call ADConnectionManager.ShowProcessStatus("LDAPCONNECTION", objDatagrid)
        dgConnectEntries = objDatagrid
        objDatagrid = dgConnectEntries
        ADConnectionManager.LoadExistingConnection(objDatagrid)
        dgConnectEntries = objDatagrid
    End Sub

#Region "Connect With Present Domains"
    ''' <summary>
    '''   Connect with the credentials stored in Connection Manager
    ''' </summary>
    ''' <param name="parent">represents owner window of the progress dialog</param>
    ''' <remarks></remarks>
    Public Sub ConnectWithStatusUpdaterForPresentDomains(ByVal parent As IWin32Window)
        ' Differs from ConnectWithStatusUpdater in three ways. The admin flag from
        ' FindLogonContextFromConnectionTable goes into the profile bind, the form stays open
        ' after success, and the grid is reloaded at the end.
        Dim IsProfileAdmin As Boolean = False
        Try
            ADConnectionManager.ServerEnumUserName = String.Empty
            ADConnectionManager.ServerEnumPassword = String.Empty

            If (dgConnectEntries.Rows.Count > 0) AndAlso (dgConnectEntries.SelectedRows.Count > 0) Then
                Dim strDomainName As String = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString()
                Dim strLogonID As String = dgConnectEntries.SelectedRows(0).Cells("UserName").Value.ToString()
                Dim strPassword As String = String.Empty

                Call ADConnectionManager.FindLogonContextFromConnectionTable(strDomainName, IsProfileAdmin)
                If ProfileManagment.IsProfileExists(strLogonID) Then
                    strPassword = ProfileManagment.GetPasswordForProfile(strLogonID)
                    If ADConnectionManager.MakeBinding(strDomainName, strLogonID, strPassword, IsProfileAdmin, statusupdater.UpdaterUI, Nothing) Then
                        dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
                        dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.BackColor = System.Drawing.Color.Green
                        ADConnectionManager.ServerEnumUserName = strLogonID
                        ADConnectionManager.ServerEnumPassword = strPassword
                        ADConnectionManager.UpdateConnectionTable(strDomainName, "Connected")
                    Else
                        dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
                        dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Red
                    End If
                Else

                    Call ADConnectionManager.FindLogonContextFromConnectionTable(strDomainName, IsProfileAdmin)
                    ADConnectionManager.ServerEnumUserName = strLogonID
                    If Not ADConnectionManager.TempProfileTable Is Nothing Then
                        If ADConnectionManager.TempProfileTable.Rows.Count > 0 Then
                            Dim datarow As DataRow = Nothing
                            datarow = ADConnectionManager.TempProfileTable.Rows.Find(strDomainName)
                            If Not datarow Is Nothing Then
                                ADConnectionManager.ServerEnumUserName = datarow.Item(1).ToString()
                                ADConnectionManager.ServerEnumPassword = datarow.Item(2).ToString()
                                If String.Equals(datarow.Item(3).ToString(), "TRUE", StringComparison.InvariantCultureIgnoreCase) Then
                                    IsProfileAdmin = True
                                End If
                            End If
                        End If
                    End If
                    If IsProfileAdmin = False Then
                        If String.IsNullOrEmpty(ADConnectionManager.ServerEnumPassword) Then
                            PromptForPassword(strDomainName, strLogonID)
                        End If
                    End If

                    If IsProfileAdmin Then
                        Call ConnectToServerForPresentDomains(strDomainName, IsProfileAdmin, parent)

                    Else
                        If (Not String.IsNullOrEmpty(ADConnectionManager.ServerEnumUserName) AndAlso Not String.IsNullOrEmpty(ADConnectionManager.ServerEnumPassword)) Then
                            Call ConnectToServerForPresentDomains(strDomainName, IsProfileAdmin, parent)
                        End If
                    End If

                End If

            End If
            ' The reload runs on every path without an exception, including when no row is
            ' selected, so the status cells are refreshed from the stored table.
            ADConnectionManager.LoadExistingConnection(dgConnectEntries)
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectWithStatusUpdaterForPresentDomains")
        End Try
    End Sub
    ''' <summary>
    '''    Connect to domain in  "Present Logon Context"
    ''' </summary>
    ''' <param name="strDomainName">Represent domain name to connect to </param>
    ''' <param name="IsLocal">Represent whether the profile is admin profile</param>
    ''' <remarks></remarks>
    Public Sub ConnectToServerForPresentDomains(ByVal strDomainName As String, ByVal IsLocal As Boolean, ByVal parent As IWin32Window)
        ' Same bind and bookkeeping as ConnectToServer, except that it neither sets DialogResult
        ' nor closes the form, so several domains can be connected in one session.
        Try
            Dim strLogonID As String = ADConnectionManager.ServerEnumUserName
            Dim strPwd As String = ADConnectionManager.ServerEnumPassword
            If ADConnectionManager.MakeBinding(strDomainName, strLogonID, strPwd, IsLocal, parent, Nothing) Then
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Green
                ADConnectionManager.SaveInTempTable(strDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, IsLocal)

                ADConnectionManager.UpdateConnectionTable(strDomainName, "Connected")
            Else
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Red
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServerForPresentDomains")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Enumerates the domains of a forest, then reloads the grid so the new entries appear and can
    ''' be given credentials.
    ''' </summary>
    Private Sub tsbAddForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbAddForest.Click
        Try
            ADConnectionManager.EnumerateDomainsInForest()
            ADConnectionManager.LoadExistingConnection(dgConnectEntries)
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tsbAddForest_Click")
        End Try
    End Sub
End Class
