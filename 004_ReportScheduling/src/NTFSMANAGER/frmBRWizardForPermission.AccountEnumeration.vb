' Drives the account-enumeration part of the permission wizard form: three radio buttons (user,
' group, server) decide which combo boxes, tree and buttons are live, and cmdCancel is enabled
' only when the active mode has a usable selection. Account rows are read from an Access (OleDb)
' or SQL Server back end, chosen by ADConnectionManager.BackEndDatabase at each step, and bound to
' a DataGridView through a DataSet table named ResultTable. Accounts typed into FileNameTextBox or
' taken from a profile dictionary are collected in list views, and the balloon help on HelpToolTip
' is cleared again by mouse clicks. Other helpers check per-host status rows, prepare the
' enumerator tables and write shared-folder rows for a report ID. Several handlers log caught
' errors through mGlob.WriteToLog, while the data-loading routines use On Error Resume Next and
' carry on past failures.
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills objgrdview with the accounts recorded for one server, optionally limited to the
    ''' account types in strFilter. strFilter is pasted into an IN (...) clause as it stands, so it
    ''' must already be a comma-separated list of quoted values such as 'User'. The server name goes
    ''' in as a parameter.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)
        ' Any failing step is skipped and the next statement runs, so a failed open or fill leaves
        ' the grid unbound rather than raising an error.
        On Error Resume Next
        'call the generic routine to fill datagrid
        Dim adpAccounts As System.Data.OleDb.OleDbDataAdapter
        Dim cnAccounts As System.Data.OleDb.OleDbConnection
        Dim cnSQLAccounts As SqlClient.SqlConnection
        Dim dtsAccounts As DataSet
        Dim strQuery As String = String.Empty

        ' The query is built first for whichever back end is active; if BackEndDatabase matches
        ' neither option, strQuery stays empty and no connection is opened below.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' Only the filtered form has an ORDER BY, so unfiltered rows come back in whatever
            ' order the database returns them.
            If ISEmpty(strFilter) Then
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] " & _
                "where [ServerName] = ?"
            Else : strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] " & _
                "where [ServerName] = ? And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If ISEmpty(strFilter) Then
                ' Doubling any "]" in the database name keeps it valid inside the [ ] identifier
                ' quotes, and the three-part [db].dbo.[table] name ties the query to strDBName.
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & _
                Replace(strDBName, "]", "]]") & "].dbo.[EnumerationtblAllAccounts] " & _
                "where [ServerName] = @ServerName"
            Else
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & _
                Replace(strDBName, "]", "]]") & "].dbo.[EnumerationtblAllAccounts] " & _
                "where [ServerName] = @ServerName And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If

        cnAccounts = Nothing
        adpAccounts = Nothing
        cnSQLAccounts = Nothing

        ' The grid is unbound before loading so that, if the load fails, no rows from an earlier
        ' call stay on screen.
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' For Access, strDBName is passed to the connection helper instead of being written
            ' into the query text.
            If OpenOLEDBConnection(cnAccounts, strDBName) Then
                adpAccounts = New System.Data.OleDb.OleDbDataAdapter(strQuery, cnAccounts)
                ' OleDb parameters are positional, so "?" only labels the one placeholder. Stored
                ' server names carry a leading double backslash, e.g. strServerName "FS01" is
                ' matched as "\\FS01".
                adpAccounts.SelectCommand.Parameters.AddWithValue("?", "\\" & strServerName)
                dtsAccounts = New DataSet
                adpAccounts.Fill(dtsAccounts, "ResultTable")
                objgrdview.DataSource = dtsAccounts.Tables("ResultTable")
            End If
            ' Close runs whether or not the open succeeded.
            CloseOLEDBConnection(cnAccounts)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' The SQL branch passes an empty name to the connection helper; the database is chosen
            ' by the qualified table name in strQuery.
            If OpenSQLConnection(cnSQLAccounts, "") Then
                Dim adpSQLAccounts As SqlClient.SqlDataAdapter
                adpSQLAccounts = New SqlClient.SqlDataAdapter(strQuery, cnSQLAccounts)
                ' Same leading double-backslash convention as the OleDb branch, here bound to the
                ' named @ServerName parameter.
                adpSQLAccounts.SelectCommand.Parameters.AddWithValue("@ServerName", "\\" & strServerName)
                dtsAccounts = New DataSet
                adpSQLAccounts.Fill(dtsAccounts, "ResultTable")
                objgrdview.DataSource = dtsAccounts.Tables("ResultTable")
                adpSQLAccounts = Nothing
            End If
            CloseSQLConnection(cnSQLAccounts, False)
        End If

    End Sub

    ''' <summary>
    ''' Has no body; UpdateControlStates also handles UserRadioButton.CheckedChanged and does the
    ''' work for that event.
    ''' </summary>
    Private Sub HandleEmptyClick(sender As Object, e As EventArgs) Handles UserRadioButton.CheckedChanged

    End Sub

    ''' <summary>
    ''' Runs on every mode change: each radio button enables only its own controls, so user mode
    ''' owns ServerComboBox and its two profile buttons, group mode owns the server tree, and server
    ''' mode owns ReportComboBox and its buttons.
    ''' </summary>
    Private Sub UpdateControlStates(sender As Object, e As EventArgs) Handles UserRadioButton.CheckedChanged, GroupRadioButton.CheckedChanged, ServerRadioButton.CheckedChanged
        tvwUserListServers.Enabled = GroupRadioButton.Checked
        ServerComboBox.Enabled = UserRadioButton.Checked
        ReportButton.Enabled = UserRadioButton.Checked
        BrowseFoldersButton.Enabled = UserRadioButton.Checked
        ReportComboBox.Enabled = ServerRadioButton.Checked
        NextButton.Enabled = ServerRadioButton.Checked
        HelpButton.Enabled = ServerRadioButton.Checked
        If GroupRadioButton.Checked = True Then
            ' In group mode cmdCancel follows HasCheckedNode on the tree, but only when a node is
            ' selected; with no selected node the previous state is kept.
            If tvwUserListServers.SelectedNode IsNot Nothing Then
                cmdCancel.Enabled = HasCheckedNode(tvwUserListServers)
            End If
        End If
        ' The two combo-box handlers are called directly so cmdCancel is recomputed for user and
        ' server mode too; each acts only when its own radio button is checked.
        UpdateCancelButtonState(sender, e)
        UpdateHostProfileButtonState(sender, e)
        ' The enumerate button needs both EnumerationMode equal to 1 and group mode; any other
        ' combination disables it.
        If ADConnectionManager.EnumerationMode = 1 And GroupRadioButton.Checked = True Then
            EnumerateToolButton.Enabled = True
        Else : EnumerateToolButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Opens the scan-profile dialog in create-new mode, seeded with the text of the selected
    ''' ServerComboBox entry. Nothing happens when the list is empty or nothing is selected.
    ''' </summary>
    Private Sub NewProfile_Click(sender As Object, e As EventArgs) Handles ReportButton.Click
        Dim strProfileName As String = String.Empty
        Dim strMessage As String = String.Empty
        Try
            If ServerComboBox.Items.Count > 0 Then
                If ServerComboBox.SelectedIndex >= 0 Then
                    strProfileName = GetItemString(ServerComboBox, ServerComboBox.SelectedIndex)
                    InvokeScanProfileDialog(ServerComboBox, strProfileName, NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionCreateNew, strMessage, 1)
                End If
            End If
        Catch ex As Exception
            ' Inside a Catch block VB fills the Err object from the caught exception, so
            ' Err.Number and Err.Description describe that exception.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "Newprofile_Click_1")
        End Try
    End Sub

    ''' <summary>
    ''' Same guards as NewProfile_Click plus one more: entries whose item data is -1 are skipped, so
    ''' only entries with another item data value reach the edit-existing dialog.
    ''' </summary>
    Private Sub EditProfile_Click(sender As Object, e As EventArgs) Handles BrowseFoldersButton.Click
        Dim strProfileName As String = String.Empty
        Dim strMessage As String = String.Empty

        Try
            If ServerComboBox.Items.Count > 0 Then
                If ServerComboBox.SelectedIndex >= 0 Then
                    If GetItemData(ServerComboBox, ServerComboBox.SelectedIndex) <> -1 Then
                        strProfileName = GetItemString(ServerComboBox, ServerComboBox.SelectedIndex)
                        InvokeScanProfileDialog(ServerComboBox, strProfileName, NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionEditExisting, strMessage, 1)
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "Editprofile_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Enables cmdCancel in user mode when a real profile is selected: a Nothing selection, the
    ''' "--Select a Profile--" entry or blank text all disable it. When the combo box is empty, or
    ''' another mode is active, the button is left as it was.
    ''' </summary>
    Private Sub UpdateCancelButtonState(sender As Object, e As EventArgs) Handles ServerComboBox.SelectedIndexChanged
        If UserRadioButton.Checked = True Then
            If ServerComboBox.Items.Count > 0 Then
                If ServerComboBox.SelectedItem IsNot Nothing AndAlso ServerComboBox.SelectedItem.ToString() <> "--Select a Profile--" AndAlso Not (ServerComboBox.SelectedItem.ToString() = "") Then
                    cmdCancel.Enabled = True
                Else
                    cmdCancel.Enabled = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when at least one host has no status row for the report, and adds each such
    ''' host to NonComputers once. Returns False when every host has a row or the list is empty. On
    ''' an exception the value set so far is returned.
    ''' </summary>
    Private Function CheckReportStatusForHosts(ByVal LstServerNames As List(Of String), ByRef StrReportName As String, ByRef strSrc As String, ByRef NonComputers As List(Of String)) As Boolean
        Dim server As String
        Dim StrDBPrefix As String = String.Empty
        Dim Flag As Boolean = False
        Try
            CheckReportStatusForHosts = False
            ' Keeps the text after the first "-", e.g. "Weekly-Perms" becomes "Perms". With no
            ' "-", InStr gives 0 and Mid from position 1 keeps the whole name.
            Dim ReportName As String = Mid(StrReportName, InStr(StrReportName, "-") + 1)
            If LstServerNames.Count > 0 Then
                For Each server In LstServerNames
                    If Not String.IsNullOrEmpty(server) Then
                        ' The SQL back end stores the status table as BRtblStatus, while the
                        ' Access back end uses tblStatus with no prefix.
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            StrDBPrefix = ""
                        Else : StrDBPrefix = "BR"
                        End If
                        ' Server and report name are wrapped by Quotes and the host gets the same
                        ' leading double backslash as the account queries; strSrc is passed
                        ' through to HasData by reference.
                        If HasData("Select * from [" & StrDBPrefix & "tblStatus] where [Src] = " & Quotes("\\" & server) & "  And [ReportName] = " & Quotes(ReportName), strSrc) = False Then
                            CheckReportStatusForHosts = True
                            If Not String.IsNullOrEmpty(server) Then
                                ' The Contains check stops a host that appears twice in
                                ' LstServerNames from being added twice.
                                If Not NonComputers.Contains(server) Then
                                    NonComputers.Add(server)
                                End If
                            End If

                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "HostSelChangedForObjectEnumeration_Profile")
        End Try
    End Function

    ''' <summary>
    ''' Turns each host in NonComputers into a bare name, then prepares the Enumerator tables for
    ''' the active back end. When NonComputers is empty only the data handler settings are changed.
    ''' </summary>
    Private Sub PrepareUserGroupReports(ByVal NonComputers As List(Of String))
        Dim Gindex As Short
        Dim strAccount As String
        Dim HostName As String
        Dim objEntryAll As NTFSManagerAnalyser.Enumerator

        'Initialize the variables used
        HostName = ""
        ' Resource and tab are set on the shared GObj_DataHandler before the Enumerator receives
        ' the same handler object.
        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        objEntryAll = New NTFSManagerAnalyser.Enumerator
        objEntryAll.GObj_DataHandler = GObj_DataHandler

        Gindex = 0
        Dim LstAllAccounts As String() = Nothing
        If NonComputers.Count > 0 Then
            ' The array is sized to the list count, so Gindex runs from 0 to Count - 1 and stays
            ' in bounds.
            ReDim LstAllAccounts(NonComputers.Count - 1)
        End If

        If NonComputers.Count > 0 Then
            For Each strnames As String In NonComputers
                HostName = strnames
                strAccount = HostName
                ' Drops everything up to the first backslash, e.g. "DOM\acct" becomes "acct";
                ' names without a backslash are kept whole.
                If InStr(strAccount, "\", CompareMethod.Binary) <> 0 Then strAccount = Mid(strAccount, InStr(strAccount, "\", CompareMethod.Binary) + 1)
                LstAllAccounts(Gindex) = strAccount
                Gindex = Gindex + 1
            Next

            ' Table preparation is keyed by the "Enumerator" name and uses CheckDb for Access or
            ' CheckSQLDBTables for SQL Server.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        End If

        objEntryAll = Nothing
        LstAllAccounts = Nothing
    End Sub

    ''' <summary>
    ''' Builds a comma-separated list of quoted account types from the three checkboxes, then
    ''' refreshes the account buttons.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByRef lsvSecsStatus As ListView, ByRef lstFilterAccnts As List(Of String), ByRef strReportName As String)
        On Error Resume Next
        Dim strFilterType As String = ""

        If chkUser.CheckState = CheckState.Checked Then
            ' Each checked type adds its value plus a comma, e.g. only chkUser checked gives
            ' "'User',", and the trailing comma is cut below to leave "'User'".
            strFilterType = strFilterType & "'User',"
        End If
        ' The group types use the checkbox captions, passed through Quotes, as their values.
        If chkGlobalGroup.CheckState = CheckState.Checked Then strFilterType = strFilterType & "" & Quotes(chkGlobalGroup.Text) & ","
        If chkLocalGroup.CheckState = CheckState.Checked Then strFilterType = strFilterType & "" & Quotes(chkLocalGroup.Text) & ","
        ' Nothing is trimmed when no box is checked, so the string stays empty.
        If Not ISEmpty(strFilterType) Then strFilterType = Strings.Left(strFilterType, Len(strFilterType) - 1)
        UpdateAccountButtons()
    End Sub

    ''' <summary>
    ''' Multi-server version of LoadAllAccountsListToListView. Every server name is written into the
    ''' SQL text instead of a parameter, and DISTINCT collapses duplicate account rows.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next
        'call the generic routine to fill datagrid
        Dim adpAccounts As System.Data.OleDb.OleDbDataAdapter
        Dim cnAccounts As System.Data.OleDb.OleDbConnection
        Dim cnSQLAccounts As SqlClient.SqlConnection
        Dim dtsAccounts As DataSet
        Dim strQuery As String = String.Empty
        Dim strserverlist As String = String.Empty

        For Each server As String In Servernames
            ' Each name gets the double-backslash prefix, and single quotes are doubled so it
            ' stays one SQL literal, e.g. FS01 and FS'02 become '\\FS01','\\FS''02' once the
            ' trailing comma is cut.
            strserverlist &= "'\\" & Replace(server, "'", "''") & "',"
        Next
        If Not ISEmpty(strserverlist) Then strserverlist = Strings.Left(strserverlist, Len(strserverlist) - 1)

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If ISEmpty(strFilter) Then
                ' Same IN (...) rule for strFilter as the single-server routine; only the filtered
                ' form is ordered by account name.
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] " & _
                "where [ServerName] in ( " & strserverlist & ")"
            Else : strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] " & _
                "where [ServerName] in (" & strserverlist & ") " & _
                " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If ISEmpty(strFilter) Then
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [" & _
                Replace(strDBName, "]", "]]") & "].dbo.[EnumerationtblAllAccounts] " & _
                "where [ServerName] in ( " & strserverlist & ")"
            Else
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [" & _
                Replace(strDBName, "]", "]]") & "].dbo.[EnumerationtblAllAccounts] " & _
                "where [ServerName] in (" & strserverlist & ") " & _
                        " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If

        cnAccounts = Nothing
        adpAccounts = Nothing
        cnSQLAccounts = Nothing

        ' The grid is cleared before loading, so a failed load shows an empty grid, not stale
        ' rows.
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If OpenOLEDBConnection(cnAccounts, strDBName) Then
                ' No parameters are added here because the server list is already inside strQuery.
                adpAccounts = New System.Data.OleDb.OleDbDataAdapter(strQuery, cnAccounts)
                dtsAccounts = New DataSet
                adpAccounts.Fill(dtsAccounts, "ResultTable")
                objgrdview.DataSource = dtsAccounts.Tables("ResultTable")
            End If
            CloseOLEDBConnection(cnAccounts)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If OpenSQLConnection(cnSQLAccounts, "") Then
                Dim adpSQLAccounts As SqlClient.SqlDataAdapter
                adpSQLAccounts = New SqlClient.SqlDataAdapter(strQuery, cnSQLAccounts)
                dtsAccounts = New DataSet
                adpSQLAccounts.Fill(dtsAccounts, "ResultTable")
                objgrdview.DataSource = dtsAccounts.Tables("ResultTable")
                adpSQLAccounts = Nothing
            End If
            CloseSQLConnection(cnSQLAccounts, False)
        End If
    End Sub

    ''' <summary>
    ''' Adds the typed account to lvwSelectedAccounts after validation and a duplicate check, then
    ''' refreshes the dependent buttons.
    ''' </summary>
    Private Sub AddAccount_Click(sender As Object, e As EventArgs) Handles ShowPermissionsButton.Click
        Dim strAccntName As String
        Dim strMsgstring As String = String.Empty
        Dim blnValidAccountname As Boolean

        strAccntName = Trim(FileNameTextBox.Text)

        ' A blank entry skips validation, leaving blnValidAccountname False, so it gets the format
        ' warning below.
        If Not String.IsNullOrEmpty(strAccntName) Then
            blnValidAccountname = IsValidAccountName(strAccntName)
        End If

        If blnValidAccountname = True Then
            If ListItemPresent(lvwSelectedAccounts, strAccntName) = False Then
                ' The item key is the lower-cased name while the visible text keeps the typed
                ' casing, e.g. "DOM\Acct" is keyed "dom\acct".
                lvwSelectedAccounts.Items.Add(LCase(strAccntName), strAccntName, "")
                FileNameTextBox.Text = String.Empty
            Else : MessageBox.Show(Quotes(strAccntName) & " already exists in the list.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else : MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        ' After every attempt, valid or not, the first item is selected whenever the list is
        ' non-empty, and the remove button follows whether any items remain.
        If lvwSelectedAccounts.Items.Count > 0 Then
            cmdRemoveAccntFromList.Enabled = True
            lvwSelectedAccounts.Items(0).Selected = True
        Else : cmdRemoveAccntFromList.Enabled = False
        End If
        If FileNameTextBox.Enabled = True Then FileNameTextBox.Focus()
        UpdateAccountButtons()
        ' cmdCancel depends only on whether any accounts are listed, whatever happened to this
        ' entry.
        cmdCancel.Enabled = If(lvwSelectedAccounts.Items.Count > 0, True, False)
    End Sub

    ''' <summary>
    ''' Shows the account-name format help as a balloon anchored to FileNameTextBox.
    ''' </summary>
    Private Sub ShowAccountTooltip(sender As System.Object, e As System.EventArgs) Handles RefreshButton.Click
        ShowBalloonTip("Enter user or group account names for which you" & vbNewLine & _
         "would like to view permissions on files/folders. " & vbNewLine & vbNewLine & "Example. " & vbNewLine & "For Builtin account, BUILTIN\Administrators" & vbNewLine & "For domain account, <Domain Name>\<account Name>" & vbNewLine & _
         "For Local account, <Server Name>\<Account name>", FileNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
        ShowBalloonTip("Enter user or group account names for which you" & vbNewLine & _
         "would like to view permissions on files/folders. " & vbNewLine & vbNewLine & "Example. " & vbNewLine & "For Builtin account, BUILTIN\Administrators" & vbNewLine & "For domain account, <Domain Name>\<account Name>" & vbNewLine & _
         "For Local account, <Server Name>\<Account name>", FileNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Configures the form's one HelpToolTip and shows the message on ctrl_name for 10000 ms (10
    ''' seconds). The title, icon and balloon settings stay on HelpToolTip for later uses.
    ''' </summary>
    Private Sub ShowBalloonTip(ByVal str_message As String, ByRef ctrl_name As IWin32Window, Optional ByVal str_Tooltip_header As String = "", Optional ByRef lint_icon_type As System.Windows.Forms.ToolTipIcon = Windows.Forms.ToolTipIcon.None)


        Dim obj_Tooltip As ToolTip = HelpToolTip
        obj_Tooltip.ToolTipTitle = str_Tooltip_header 'this is the tooltip title.
        obj_Tooltip.ToolTipIcon = lint_icon_type 'this is the icon that is displayed next to the title.
        obj_Tooltip.ShowAlways = False
        obj_Tooltip.IsBalloon = True 'this property determines whether this tooltip should be drawn as a balloon tooltip.
        obj_Tooltip.BackColor = Drawing.Color.AliceBlue
        obj_Tooltip.Show(str_message, ctrl_name, 10000) 'this generates the tooltip to be displayed

        ' This only drops the local reference; HelpToolTip itself is the form's component and
        ' keeps working.
        obj_Tooltip = Nothing


    End Sub

    ''' <summary>
    ''' A click on the form's own surface removes any balloon that is showing.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        'turns off the visiblity of the tooltip
        HelpToolTip.RemoveAll()
    End Sub

    Private Sub OnAccountKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles FileNameTextBox.KeyDown
        ' Enter adds the account just as the button does.
        If eventArgs.KeyValue = Keys.Enter Then
            ' The button is passed as sender so the handler runs exactly as it does for a real
            ' click.
            AddAccount_Click(ShowPermissionsButton, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Needed besides OnMouseDown because clicks inside the text box go to the text box, not to the
    ''' form's OnMouseDown.
    ''' </summary>
    Private Sub ClearTipsOnMouseDown(sender As Object, e As MouseEventArgs) Handles FileNameTextBox.MouseDown
        HelpToolTip.RemoveAll()
    End Sub

    ''' <summary>
    ''' Opens the new account-profile flow for ReportComboBox; a failure is logged, not raised.
    ''' </summary>
    Private Sub CreateProfile_Click(sender As System.Object, e As System.EventArgs) Handles NextButton.Click
        Try
            'Now Dispay Dialog for new Account Profile
            CreateAccountProfile(ReportComboBox)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "CreateProfile_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Server-mode counterpart of UpdateCancelButtonState: a real ReportComboBox selection enables
    ''' cmdCancel, while the "--Select a Profile--" entry, blank text or no selection disables it.
    ''' An empty list or another mode leaves it unchanged.
    ''' </summary>
    Private Sub UpdateHostProfileButtonState(sender As Object, e As EventArgs) Handles ReportComboBox.SelectedIndexChanged
        If ServerRadioButton.Checked = True Then
            If ReportComboBox.Items.Count > 0 Then
                If ReportComboBox.SelectedItem IsNot Nothing AndAlso ReportComboBox.SelectedItem.ToString() <> "--Select a Profile--" AndAlso Not (ReportComboBox.SelectedItem.ToString() = "") Then
                    cmdCancel.Enabled = True
                Else
                    cmdCancel.Enabled = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Edits the selected account profile by name; an empty list, no selection, or item data of -1
    ''' does nothing.
    ''' </summary>
    Private Sub EditAccountProfile_Click(sender As Object, e As EventArgs) Handles HelpButton.Click
        Dim strProfileName As String = String.Empty
        Dim strMessage As String = String.Empty

        Try
            If ReportComboBox.Items.Count > 0 Then
                If ReportComboBox.SelectedIndex >= 0 Then
                    If GetItemData(ReportComboBox, ReportComboBox.SelectedIndex) <> -1 Then
                        strProfileName = GetItemString(ReportComboBox, ReportComboBox.SelectedIndex)
                        EditAccountProfile(strProfileName)
                    End If
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "cmdEditAccountProf_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one list-view row per dictionary key not already present; column 1 takes the first
    ''' string in the key's list as text and the second, if any, as Tag.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As System.Windows.Forms.ListView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))
        Try
            If dctUserAccounts.Keys.Count > 0 Then
                For Each Key As String In dctUserAccounts.Keys
                    Dim lstAccounts As New List(Of String)
                    ' The key comes from the dictionary itself, so the lookup finds it and
                    ' replaces the empty list created just above.
                    dctUserAccounts.TryGetValue(Key, lstAccounts)
                    If ListItemPresent(objListView, Key) = False Then
                        Dim objListViewItem As ListViewItem = objListView.Items.Add(Key, Key, "")
                        ' SubItems(0) of a ListViewItem is the item's own text, so a freshly added
                        ' item has a count of 1 and a new subitem is inserted at index 1 instead.
                        If objListViewItem.SubItems.Count > 1 Then
                            If lstAccounts.Count > 0 Then
                                objListViewItem.SubItems(0).Text = lstAccounts(0).ToString()
                                If lstAccounts.Count >= 2 Then objListViewItem.SubItems(0).Tag = lstAccounts(1).ToString()
                            End If
                        Else
                            Dim objListViewSubItem As New ListViewItem.ListViewSubItem
                            ' With an empty list the inserted subitem stays blank; e.g. a list
                            ' {"a","b"} gives column-1 text "a" and Tag "b".
                            If lstAccounts.Count > 0 Then
                                objListViewSubItem.Text = lstAccounts(0).ToString()
                                If lstAccounts.Count >= 2 Then objListViewSubItem.Tag = lstAccounts(1).ToString()
                            End If
                            objListViewItem.SubItems.Insert(1, objListViewSubItem)
                        End If

                    End If
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "AddAccountFromProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the BRtblSharedFoldersList rows for ReportID from the list view, with per-folder
    ''' options from objArgsCollection looked up by the folder path text.
    ''' </summary>
    Private Sub SaveSharedFolders2(ByRef objListView As ListView, ByRef ReportID As String, ByRef objArgsCollection As Collection, ByRef strfilesharingDB_name As String)
        On Error Resume Next
        Dim lngMinIndex As Short
        Dim objConnection As Object = Nothing
        Dim ObjArgs As SharedFolderOptions
        Dim objRecordset As Object = Nothing
        Dim strFoldername As String = ""
        Dim strComputerName As String
        Dim strErrorMessage As String = String.Empty

        ' Called with a [ReportID] condition before the new rows are written for the same report
        ' ID.
        ZapSQLTable("[" & "BRtblSharedFoldersList" & "]", strfilesharingDB_name, "[ReportID] = " & Quotes(ReportID))

        If OpenDBConnectionEx(objConnection, strfilesharingDB_name) Then
            If OpenRecordsetEx(objConnection, objRecordset, _
            "Select * from [BRtblSharedFoldersList] where 1=2") Then
                For lngMinIndex = 0 To objListView.Items.Count - 1
                    ' Clearing Err before each row makes the check below reflect only this row's
                    ' Collection lookup.
                    Err.Clear()
                    If Not String.IsNullOrEmpty(objListView.Items(lngMinIndex).Text) Then
                        ObjArgs = objArgsCollection.Item(objListView.Items(lngMinIndex).Text)
                        ' A path with no entry in objArgsCollection raises an error that Resume
                        ' Next skips, so that row is left out of the table.
                        If Err.Number = 0 Then
                            objRecordset.AddNew()
                            ' Takes the text between the leading "\\" and the next backslash, e.g.
                            ' "\\FS01\Share" gives InStr 7, length 4, and "FS01".
                            strComputerName = Mid(objListView.Items(lngMinIndex).Text, 3, InStr(3, objListView.Items(lngMinIndex).Text, "\", CompareMethod.Binary) - 3)
                            strFoldername = objListView.Items(lngMinIndex).Tag
                            ' The Tag text has this literal marker removed before it is stored as
                            ' DomainName.
                            strFoldername = strFoldername.Replace("*$^&@", "")
                            objRecordset("ServerName") = strComputerName
                            objRecordset("Folder Path") = objListView.Items(lngMinIndex).Text
                            objRecordset("Include subFolders") = ObjArgs.IncludeSubFolders
                            objRecordset("Folder Level") = ObjArgs.SubFolderLevel
                            objRecordset("ReportID") = ReportID
                            objRecordset("DomainName") = strFoldername
                            ' Each row is saved as soon as it is filled; the recordset and
                            ' connection are closed only after the loop.
                            objRecordset.Update()
                        End If
                    End If
                Next lngMinIndex
                CloseRecordsetEx(objRecordset)
            End If
            CloseDBConnectionEx(objConnection)
        End If

    End Sub

    ''' <summary>
    ''' Has no body and no Handles clause, so nothing in this file attaches it.
    ''' </summary>
    Private Sub OnEmptyLoad(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' Has no body, so the frame paints with its default drawing only.
    ''' </summary>
    Private Sub OnEmptyPaint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles frUserListServerSelection.Paint

    End Sub

    ''' <summary>
    ''' Fills the server tree with computers only when EnumerateDomainsInForest returns True;
    ''' otherwise the tree is left as it is.
    ''' </summary>
    Private Sub AddDomain_Click(sender As Object, e As EventArgs) Handles NavigateButton.Click
        Try
            If ADConnectionManager.EnumerateDomainsInForest() = True Then
                FillTreeWithDomainsEX(tvwUserListServers, False, False, "computers", False)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "cmdAddDomain_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the binding options into fresh locals, then fills the tree with computers, passing
    ''' True as the last argument where AddDomain_Click passes False.
    ''' </summary>
    Private Sub AddServer_Click(sender As Object, e As EventArgs) Handles EnumerateToolButton.Click
        Try
            Dim strNamingContext As String = ""
            Dim blnUseSSL As Boolean = False
            ADConnectionManager.GetBindingOptions(strNamingContext, blnUseSSL, Nothing)
            FillTreeWithDomainsEX(tvwUserListServers, False, False, "computers", True)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "tsAdd_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Has no body, so the folders frame paints with its default drawing only.
    ''' </summary>
    Private Sub OnPanelPaintEmpty(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles frFolders.Paint

    End Sub
End Class
End Namespace
