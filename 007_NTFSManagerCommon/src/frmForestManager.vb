' Lets the user pick a forest connection entry from a grid, bind to it, and show the result in the
' row's status cell. ADConnectionManager loads, adds, edits and deletes the entries. It also holds
' the shared ForestEnumUserName and ForestEnumPassword, which each connect path fills before
' binding. The OK button and the Connect item call StartProcess with "Connect"; the ProcessStart
' handler then shows a marquee and calls ConnectWithStatusUpdater. That method takes credentials
' from a saved profile, the temporary profile table or a password dialog, then binds.
' ConnectForClose repeats those steps without the status updater, and cancel uses
' IsProcessedConnection to return Retry when DomainToProcess is already connected.
Imports Pelvera.Windows.Application.UI
Imports System.ComponentModel

Public Class frmForestManager

    ''' <summary>
    ''' Passed to WriteToLog together with the method name so every logged error from this form can
    ''' be traced to it.
    ''' </summary>
    Public Const MODULE_NAME = "NTFSMANAGER-Main--frmForestManager"

    ''' <summary>
    ''' Empty by default; while empty, DisableConnect returns False and IsProcessedConnection does
    ''' nothing, so a caller must set DomainToProcess before showing the form for those checks to
    ''' apply.
    ''' </summary>
    Private _DomainToProcess As String = String.Empty
    ''' <summary>
    ''' Only stored and returned through EventId; no code in this form reads it.
    ''' </summary>
    Private _EventId As String = String.Empty

    ''' <summary>
    ''' Declared WithEvents so statusupdater_ProcessStart runs when StartProcess is called; its
    ''' UpdaterUI is used as the owner window for bindings and the password dialog during a connect.
    ''' </summary>
    Private WithEvents statusupdater As New ProcessStatusUpdater(False)

    Public Property EventId() As String

        Get
            Return _EventId
        End Get
        Set(ByVal Value As String)
            _EventId = Value
        End Set

    End Property

    Public Property DomainToProcess() As String

        Get
            Return _DomainToProcess
        End Get
        Set(ByVal Value As String)
            _DomainToProcess = Value
        End Set

    End Property

    ''' <summary>
    ''' Dispatches on the clicked item's Tag string; an item with any other tag does nothing. Edit
    ''' and delete act only on the first selected row and silently do nothing when the grid is empty
    ''' or nothing is selected.
    ''' </summary>
    Private Sub OptionsStrip_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles OptionsStrip.ItemClicked

        If (e.ClickedItem.Tag = "newforest") Then

            'adding new forest
            ADConnectionManager.MakeNewForestConnection(Me.dgConnectEntries)

        ElseIf (e.ClickedItem.Tag = "editforest") Then

            If (Me.dgConnectEntries.Rows.Count > 0) Then

                If (Me.dgConnectEntries.SelectedRows.Count > 0) Then

                    ' The forestDCName cell is the key the connection manager uses to find the
                    ' stored entry.
                    Dim strOrgName As String = Me.dgConnectEntries.SelectedRows(0).Cells("forestDCName").Value.ToString

                    'editing the forest
                    ADConnectionManager.EditExistingForestConnection(strOrgName, Me.dgConnectEntries)

                End If

            End If

        ElseIf (e.ClickedItem.Tag = "deleteforest") Then

            If (Me.dgConnectEntries.Rows.Count > 0) Then

                If (Me.dgConnectEntries.SelectedRows.Count > 0) Then

                    Dim strOrgName As String = Me.dgConnectEntries.SelectedRows(0).Cells("forestDCName").Value.ToString

                    ' The name is read before the row is removed, because after RemoveAt the
                    ' selection may point at a different row; the manager then receives a grid
                    ' that no longer contains the entry.
                    Me.dgConnectEntries.Rows.RemoveAt(Me.dgConnectEntries.SelectedRows(0).Index)

                    ADConnectionManager.DeleteForestConnectionEntry(strOrgName, Me.dgConnectEntries)

                End If

            End If

        End If

    End Sub


    ''' <summary>
    ''' Runs the connect through the status updater so progress is shown; an exception from
    ''' StartProcess is logged and not rethrown.
    ''' </summary>
    Private Sub CmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOK.Click
        Try
            statusupdater.StartProcess(Me, "Connect", Nothing)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CmdOK_Click")
        End Try
    End Sub


    ''' <summary>
    ''' Clears the shared credentials first so values from an earlier connection are not reused.
    ''' Credentials come from a saved profile named by the row's forestUserName cell if one exists.
    ''' Otherwise they come from the temporary profile table or a password prompt, and
    ''' ConnectToServer does the binding. Any exception is logged and the row status is left as it
    ''' was.
    ''' </summary>
    Public Sub ConnectWithStatusUpdater(ByVal parent As IWin32Window)

        Dim IsInScope As Boolean = False

        Try

            ADConnectionManager.ForestEnumUserName = String.Empty
            ADConnectionManager.ForestEnumPassword = String.Empty

            If (Me.dgConnectEntries.Rows.Count > 0) Then

                If (Me.dgConnectEntries.SelectedRows.Count > 0) Then

                    Dim strOrgName As String = Me.dgConnectEntries.SelectedRows(0).Cells("forestDCName").Value.ToString

                    Dim strLogonUserName As String = Me.dgConnectEntries.SelectedRows(0).Cells("forestUserName").Value.ToString
                    Dim strLogonPassword As String = String.Empty

                    If ProfileManagment.IsProfileExists(strLogonUserName) Then

                        strLogonPassword = ProfileManagment.GetPasswordForProfile(strLogonUserName)

                        ' The fourth argument is the same flag ConnectToServer passes as IsLocal;
                        ' the profile path always passes False. On success the profile credentials
                        ' become the shared forest credentials.
                        If (ADConnectionManager.MakeForestBinding(strOrgName, strLogonUserName, strLogonPassword, False, Me.statusupdater.UpdaterUI)) Then

                            'connected successfully
                            Me.dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Connected"
                            Me.dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = System.Drawing.Color.Green
                            ADConnectionManager.ForestEnumUserName = strLogonUserName
                            ADConnectionManager.ForestEnumPassword = strLogonPassword
                            ADConnectionManager.UpdateForestConnectionTable(strOrgName, "Connected")

                        Else

                            Me.dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Not Connected"
                            Me.dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = System.Drawing.Color.Red

                        End If

                    Else

                        ' With no saved profile, the shared user name defaults to the grid's
                        ' forestUserName; a temporary-table row for this DC name can replace both
                        ' user name and password below.
                        ADConnectionManager.FindLogonContextFromForestConnectionTable(strOrgName, IsInScope)
                        ADConnectionManager.ForestEnumUserName = strLogonUserName

                        If Not (ADConnectionManager.ForestTempProfileTable Is Nothing) Then

                            If (ADConnectionManager.ForestTempProfileTable.Rows.Count > 0) Then

                                ' Rows.Find looks up by the table's primary key using the DC name.
                                ' Column 1 holds the user name, column 2 the password and column 3
                                ' the in-scope flag, where any casing of "TRUE" counts.
                                Dim objRow As System.Data.DataRow = ADConnectionManager.ForestTempProfileTable.Rows.Find(strOrgName)

                                If Not (objRow Is Nothing) Then

                                    ADConnectionManager.ForestEnumUserName = objRow(1).ToString
                                    ADConnectionManager.ForestEnumPassword = objRow(2).ToString

                                    If String.Equals(objRow(3).ToString, "TRUE", StringComparison.InvariantCultureIgnoreCase) Then
                                        IsInScope = True
                                    End If

                                End If

                            End If

                        End If

                        ' A password is requested only when the entry is not in scope and no
                        ' password was found in the temporary table; if the user cancels,
                        ' ForestEnumPassword stays empty.
                        If (IsInScope = False) Then

                            If (String.IsNullOrEmpty(ADConnectionManager.ForestEnumPassword)) Then

                                Dim frmPassConct As New frmPasswordConnect(strOrgName, strLogonUserName)
                                ' Marks the dialog as used for forest enumeration; the same dialog
                                ' in ConnectForClose is shown without this flag.
                                frmPassConct.IsForestEnum = True

                                If (frmPassConct.ShowDialog(Me.statusupdater.UpdaterUI) = DialogResult.OK) Then
                                    ADConnectionManager.ForestEnumUserName = strLogonUserName
                                    ADConnectionManager.ForestEnumPassword = frmPassConct.txtPassword.Text
                                End If

                            End If


                        End If

                        ' Example: not in scope and the dialog was cancelled, so the password is
                        ' empty and no bind is attempted, leaving the status cell unchanged. When
                        ' in scope, ConnectToServer runs whatever the credentials hold.
                        If (IsInScope = False) Then

                            If (Not (String.IsNullOrEmpty(ADConnectionManager.ForestEnumUserName)) AndAlso Not (String.IsNullOrEmpty(ADConnectionManager.ForestEnumPassword))) Then
                                Me.ConnectToServer(strOrgName, IsInScope, parent)
                            End If

                        Else

                            'make connect to server
                            Me.ConnectToServer(strOrgName, IsInScope, parent)

                        End If

                    End If

                End If

            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectWithStatusUpdater")

        End Try

    End Sub

    ''' <summary>
    ''' IsProcessedConnection may set DialogResult to Retry before Close, so a caller using
    ''' ShowDialog can tell an already connected domain from a plain cancel.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        IsProcessedConnection()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Re-evaluates the edit and delete items each time the form is activated, since entries can
    ''' change while other dialogs are open.
    ''' </summary>
    Private Sub frmConnectionManager_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        Try

            InvalidateEditItems()

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmConnectionManager_Activated")

        End Try

    End Sub

    ''' <summary>
    ''' Fills the grid from the stored forest connections, then enables or disables edit and delete
    ''' depending on whether any rows were loaded.
    ''' </summary>
    Private Sub frmConnectionManager_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim lngCount As Long = 0
        Dim IsInScope As Boolean = False

        Try

            ADConnectionManager.LoadExistingForestConnection(Me.dgConnectEntries)

            InvalidateEditItems()

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmConnectionManager_Load")

        End Try

    End Sub

    ''' <summary>
    ''' Only the "Connect" process name is handled; the updater's window is passed as the parent so
    ''' any later bind or prompt is owned by the progress UI.
    ''' </summary>
    Private Sub statusupdater_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles statusupdater.ProcessStart

        statusupdater.MarqueeStyle = True
        statusupdater.OnProcessStatusUpdate("Connecting.....")

        Select Case e.ProcessName
            Case ("Connect")
                Me.ConnectWithStatusUpdater(statusupdater.UpdaterUI)
        End Select

    End Sub

    ''' <summary>
    ''' Returns True only when DomainToProcess equals, ignoring case, the DomainName of the selected
    ''' row. If that cell is Nothing and the grid has exactly one row, that row's DomainName is
    ''' compared instead. Example: DomainToProcess "corp.local" and selected DomainName "CORP.LOCAL"
    ''' gives True.
    ''' </summary>
    Public Function DisableConnect() As Boolean

        Dim SelectedDomainName As String = String.Empty

        ' Default result; it is also what the caller gets when an exception is logged in the Catch
        ' block.
        DisableConnect = False

        Try

            If Not (String.IsNullOrEmpty(Me.DomainToProcess)) Then

                If (Me.dgConnectEntries.Rows.Count > 0) Then

                    If (Me.dgConnectEntries.SelectedRows.Count > 0) Then

                        If (Me.dgConnectEntries.SelectedRows(0).Cells("DomainName").Value IsNot Nothing) Then

                            SelectedDomainName = Me.dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString

                            If Not (String.IsNullOrEmpty(SelectedDomainName)) Then

                                If (String.Equals(Me.DomainToProcess, SelectedDomainName, StringComparison.InvariantCultureIgnoreCase)) Then
                                    Return True
                                End If

                            End If

                        ElseIf (Me.dgConnectEntries.Rows.Count = 1) AndAlso (Me.dgConnectEntries.Rows(0).Cells("DomainName").Value IsNot Nothing) Then

                            SelectedDomainName = Me.dgConnectEntries.Rows(0).Cells("DomainName").Value.ToString

                            If Not (String.IsNullOrEmpty(SelectedDomainName)) Then

                                If (String.Equals(Me.DomainToProcess, SelectedDomainName, StringComparison.InvariantCultureIgnoreCase)) Then
                                    Return True
                                End If

                            End If

                        End If

                    End If

                End If

            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DisableConnect")

        End Try

    End Function

    ''' <summary>
    ''' Binds with the shared ForestEnumUserName and ForestEnumPassword rather than with parameters,
    ''' so callers must fill them first. The status is written to SelectedRows(0), so a selected row
    ''' is required; without one, the exception is logged.
    ''' </summary>
    Public Sub ConnectToServer(ByVal strDCName As String, ByVal IsLocal As Boolean, ByVal parent As IWin32Window)

        Try

            If (ADConnectionManager.MakeForestBinding(strDCName, ADConnectionManager.ForestEnumUserName, ADConnectionManager.ForestEnumPassword, IsLocal, parent)) Then

                Me.dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Connected"
                Me.dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Color.Green

                ' Saving the credentials lets a later connect find them through Rows.Find in the
                ' temporary table and skip the password prompt.
                ADConnectionManager.SaveInForestTempTable(strDCName, ADConnectionManager.ForestEnumUserName, ADConnectionManager.ForestEnumPassword, IsLocal)
                ADConnectionManager.UpdateForestConnectionTable(strDCName, "Connected")

            Else

                Me.dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Not Connected"
                Me.dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Color.Red

            End If


        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServer")

        End Try

    End Sub

    ''' <summary>
    ''' Enables the OK button unconditionally; it is called on every grid repaint.
    ''' </summary>
    Public Sub InValidateConnectionButton()

        Try

            Me.CmdOK.Enabled = True

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InValidateConnectionButton")

        End Try
    End Sub

    ''' <summary>
    ''' Edit and delete are enabled exactly when the grid has at least one row.
    ''' </summary>
    Public Sub InvalidateEditItems()

        Try

            If (Me.dgConnectEntries.Rows.Count > 0) Then

                Me.EditForest.Enabled = True
                Me.DeleteForest.Enabled = True

            Else

                Me.EditForest.Enabled = False
                Me.DeleteForest.Enabled = False

            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditItems")

        End Try

    End Sub


    ''' <summary>
    ''' Handles the grid's Paint event, so button states are refreshed whenever the grid redraws,
    ''' e.g. after rows are added or removed.
    ''' </summary>
    Private Sub frmConnectionManager_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles dgConnectEntries.Paint

        Me.InValidateConnectionButton()
        Me.InvalidateEditItems()

    End Sub

    ''' <summary>
    ''' The parameters shadow the form's grid and DomainToProcess, so any grid can be passed. The
    ''' method searches cell values for DomainToProcess and selects the matching row. When the
    ''' domain is empty or no cell matches, row 0 is selected.
    ''' </summary>
    Public Sub GetSelectDomainStatus(ByVal dgConnectEntries As DataGridView, ByVal DomainToProcess As String)

        Dim lRowCount As Integer

        Dim lCurrentRow As Long = 0

        Dim bolIsSetValue As Boolean = False

        Try

            Dim objCell As DataGridViewCell

            If (dgConnectEntries.Rows.Count > 0) Then

                If Not (String.IsNullOrEmpty(DomainToProcess)) Then

                    For lRowCount = 0 To dgConnectEntries.Rows.Count - 1

                        'For each cell
                        For Each objCell In dgConnectEntries.Rows(lRowCount).Cells

                            If (objCell.Value = DomainToProcess) Then

                                lCurrentRow = lRowCount

                                bolIsSetValue = True
                                Exit For
                            End If

                            If (bolIsSetValue = True) Then
                                Exit For
                            End If

                        Next

                    Next

                End If

                ' lCurrentRow starts at 0, which is why the first row is selected when nothing
                ' matched.
                dgConnectEntries.Rows(lCurrentRow).Selected = True


            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSelectDomainStatus")

        End Try

    End Sub

    ''' <summary>
    ''' Follows the same credential steps as ConnectWithStatusUpdater. The saved-profile path closes
    ''' the form with DialogResult OK after a successful bind. The temporary-table and prompt path
    ''' binds with Me.Parent as owner and leaves the form open.
    ''' </summary>
    Public Sub ConnectForClose()

        Dim IsInScope As Boolean = False

        Try

            ADConnectionManager.ForestEnumUserName = String.Empty
            ADConnectionManager.ForestEnumPassword = String.Empty

            If (Me.dgConnectEntries.Rows.Count > 0) Then

                If (Me.dgConnectEntries.SelectedRows.Count > 0) Then

                    Dim strOrgName As String = Me.dgConnectEntries.SelectedRows(0).Cells("forestDCName").Value.ToString

                    Dim strLogonUserName As String = Me.dgConnectEntries.SelectedRows(0).Cells("forestUserName").Value.ToString
                    Dim strLogonPassword As String = String.Empty

                    If ProfileManagment.IsProfileExists(strLogonUserName) Then

                        strLogonPassword = ProfileManagment.GetPasswordForProfile(strLogonUserName)

                        If (ADConnectionManager.MakeForestBinding(strOrgName, strLogonUserName, strLogonPassword, False, Me.statusupdater.UpdaterUI)) Then

                            'connected successfully
                            Me.dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Connected"
                            Me.dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.BackColor = Color.Green

                            ADConnectionManager.ForestEnumUserName = strLogonUserName
                            ADConnectionManager.ForestEnumPassword = strLogonPassword
                            ADConnectionManager.UpdateForestConnectionTable(strOrgName, "Connected")

                            ' Setting DialogResult before Close makes a modal ShowDialog call
                            ' return OK to its caller.
                            Me.DialogResult = DialogResult.OK
                            Me.Close()

                        Else

                            Me.dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Not Connected"
                            Me.dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Color.Red

                        End If

                    Else

                        ADConnectionManager.FindLogonContextFromForestConnectionTable(strOrgName, IsInScope)
                        ADConnectionManager.ForestEnumUserName = strLogonUserName

                        If Not (ADConnectionManager.ForestTempProfileTable Is Nothing) Then

                            If (ADConnectionManager.ForestTempProfileTable.Rows.Count > 0) Then

                                Dim objRow As System.Data.DataRow = ADConnectionManager.ForestTempProfileTable.Rows.Find(strOrgName)

                                If Not (objRow Is Nothing) Then

                                    ADConnectionManager.ForestEnumUserName = objRow(1).ToString
                                    ADConnectionManager.ForestEnumPassword = objRow(2).ToString

                                    If String.Equals(objRow(3).ToString, "TRUE", StringComparison.InvariantCultureIgnoreCase) Then
                                        IsInScope = True
                                    End If

                                End If

                            End If

                        End If

                        If (IsInScope = False) Then

                            If (String.IsNullOrEmpty(ADConnectionManager.ForestEnumPassword)) Then

                                ' Unlike ConnectWithStatusUpdater, IsForestEnum is not set on this
                                ' dialog.
                                Dim frmPassConct As New frmPasswordConnect(strOrgName, strLogonUserName)

                                If (frmPassConct.ShowDialog(Me.statusupdater.UpdaterUI) = DialogResult.OK) Then
                                    ADConnectionManager.ForestEnumUserName = strLogonUserName
                                    ADConnectionManager.ForestEnumPassword = frmPassConct.txtPassword.Text
                                End If

                            End If

                        End If

                        If (IsInScope = False) Then

                            If (Not (String.IsNullOrEmpty(ADConnectionManager.ForestEnumUserName)) AndAlso Not (String.IsNullOrEmpty(ADConnectionManager.ForestEnumPassword))) Then
                                Me.ConnectToServer(strOrgName, IsInScope, Me.Parent)
                            End If

                        Else

                            'make connect to server
                            Me.ConnectToServer(strOrgName, IsInScope, Me.Parent)

                        End If


                    End If

                End If

            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectForClose")

        End Try

    End Sub

    ''' <summary>
    ''' When DomainToProcess is set and the manager reports its domain controller as connected,
    ''' stored credentials are loaded into the shared fields and DialogResult becomes Retry.
    ''' Otherwise nothing changes.
    ''' </summary>
    Public Sub IsProcessedConnection()

        Dim strUserName As String = String.Empty
        Dim strPassword As String = String.Empty

        Try

            If Not (String.IsNullOrEmpty(_DomainToProcess)) Then

                If (ADConnectionManager.IsDomainControlerConnected(_DomainToProcess, strUserName)) Then

                    ' Cleared before the lookup so that credentials left over from another forest
                    ' do not survive if nothing is found.
                    ADConnectionManager.ForestEnumUserName = String.Empty
                    ADConnectionManager.ForestEnumPassword = String.Empty

                    ADConnectionManager.FindCredentialsofForestConnectionManager(_DomainToProcess, strUserName, strPassword)

                    ' The user name IsDomainControlerConnected returned in strUserName is handed back.
                    ADConnectionManager.ForestEnumUserName = strUserName
                    ADConnectionManager.ForestEnumPassword = strPassword

                    Me.DialogResult = DialogResult.Retry

                End If

            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsProcessedConnection")

        End Try

    End Sub

    Private Sub EditForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditForest.Click

    End Sub

    ''' <summary>
    ''' Starts the same "Connect" process as the OK button, but an exception from StartProcess is
    ''' not caught here.
    ''' </summary>
    Private Sub Connect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Connect.Click
        statusupdater.StartProcess(Me, "Connect", Nothing)
    End Sub

    Private Sub NewForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewForest.Click

    End Sub

End Class
