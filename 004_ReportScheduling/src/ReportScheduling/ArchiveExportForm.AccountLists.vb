' Handles the account and folder selection on the archive export form. Host rows are read from
' tblHostsListForObjectEnum by report name and enumeration object type, and any domain prefix is
' stripped from each host name. The hosts are then used to check status entries, run the account
' enumeration, fill the account grid or save the selection. Accounts move from dgAccountList into
' lvwSelectedAccounts. Each add is written to tblAccountsList and each remove deletes its row,
' while UpdateButtonStates keeps the buttons in step with both counts. Folder paths are checked,
' deduplicated and keyed by domain and computer before they are listed.
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSManagerCommon

Namespace ReportScheduling

Partial Friend Class ArchiveExportForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Returns True as soon as one host listed for the report and object type has no tblStatus row
	''' in the database at dbPath. Returns False when every host has a row, when there are no hosts,
	''' or when the connection or recordset fails to open. The host list is read from the database
	''' named by DbName("TempScheduleInfo"), while the status lookups go to dbPath.
	''' </summary>
	Private Function CheckReportStatus(ByRef reportName As String, ByRef objectType As String, ByRef dbPath As String) As Boolean
        '***********************************************************************
        '* Procedure - CheckReportStatus
        '*
        '* Purpose   - Checks whether a host of the report has no status entry
        '*
        '* Retruns   - True when a host without status entry was found
        '***********************************************************************
        Dim statusMissing As Boolean
        Dim VarSelRS As Object
        Dim VarDbObj As Object
        Dim isOpen As Boolean
        Dim hostName As String
        Dim statusQuery As String
        Dim statusReportName As String

        VarDbObj = Nothing
        VarSelRS = Nothing

        statusMissing = False

        ' Takes everything after the first hyphen, so "Reports-Enumeration-UserGroups" gives
        ' "Enumeration-UserGroups". With no hyphen, InStr returns 0 and Mid starts at 1, so the
        ' whole string is kept.
        statusReportName = Mid(objectType, InStr(objectType, "-") + 1)

        VarDbObj = CreateObject("ADODB.Connection")
        isOpen = mGlob.OpenConnection(VarDbObj, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))

        If isOpen = True Then
            VarSelRS = CreateObject("ADODB.Recordset")
            isOpen = mGlob.OpenRecordSet(VarSelRS, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & mGlob.Quotes(reportName) & " And [Enum Object Type] = " & mGlob.Quotes(objectType), VarDbObj, _
                                      mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)

            If isOpen = True Then
                Do While VarSelRS.EOF = False
                    hostName = VarSelRS("Host Name").Value

                    ' Keeps only the part after the first backslash, so "DOMAIN\HOST1" becomes
                    ' "HOST1". Names without a backslash are unchanged.
                    If InStr(hostName, "\") <> 0 Then
                        hostName = Mid(hostName, InStr(hostName, "\") + 1)
                    End If

                    ' Status rows store the source with a leading "\\", so the stripped name HOST1
                    ' is matched as "\\HOST1".
                    statusQuery = "Select * from tblStatus where [Src] = " & mGlob.Quotes("\\" & hostName) & "  And [ReportName] = " & mGlob.Quotes(statusReportName)

                    ' isOpen is reused here to hold the HasData result; False means this host has
                    ' no status row.
                    isOpen = mGlob.HasData(statusQuery, dbPath)

                    If isOpen = False Then
                        statusMissing = True
                        ' Leaves the loop at the first missing host and skips MoveNext, so the
                        ' remaining hosts are not checked.
                        GoTo NextPart
                    End If

                    VarSelRS.MoveNext
                Loop
NextPart:
                ' The flag is reset because the last HasData result may have left it False, so
                ' CloseRecordset receives True whichever way the loop ended.
                isOpen = True
                mGlob.CloseRecordset(VarSelRS, isOpen)
            End If

            mGlob.CloseConnection(VarDbObj)
        End If

        CheckReportStatus = statusMissing

    End Function

    ''' <summary>
    ''' Gathers the stripped host names of the report into one array and passes them in a single
    ''' call to the enumerator's Collect. Nothing is enumerated unless at least one host row exists.
    ''' </summary>
    Private Sub CollectReportHosts(ByRef reportName As String, ByRef objectType As String)
        '***********************************************************************
        '* Procedure - CollectReportHosts
        '*
        '* Purpose   - Enumerates the user accounts and groups of the hosts
        '*             listed for the report
        '***********************************************************************
        Dim noHosts As Boolean = True
        Dim VarSelRS As Object
        Dim VarDbObj As Object
        Dim enumerator As Object
        Dim hosts As String()
        Dim isOpen As Boolean
        Dim hostName As String
        Dim hostIndex As Integer

        VarSelRS = Nothing
        VarDbObj = Nothing
        enumerator = Nothing
        hosts = Nothing

        VarDbObj = CreateObject("ADODB.Connection")
        isOpen = mGlob.OpenConnection(VarDbObj, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))

        If isOpen = True Then
            VarSelRS = CreateObject("ADODB.Recordset")
            ' A client-side cursor makes RecordCount return the real row count, which the ReDim
            ' below needs to size the host array.
            VarSelRS.CursorLocation = 3 ' adUseClient

            isOpen = mGlob.OpenRecordSet(VarSelRS, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & mGlob.Quotes(reportName) & " And [Enum Object Type] = " & mGlob.Quotes(objectType), VarDbObj, _
                                        mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)

            If isOpen = True Then
                ' noHosts starts as True, so a failed connection or recordset leaves it True and
                ' Collect is never reached on an enumerator that is still Nothing.
                noHosts = VarSelRS.EOF()

                If noHosts = False Then
                    ' The shared data handler's resource and tab are set before it is handed to
                    ' the enumerator, so the enumerator works against the user-groups enumeration
                    ' tab.
                    StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
                    StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"

                    enumerator = New NTFSManagerAnalyser.Enumerator()
                    enumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
                    ' Makes sure the enumerator's tables exist in the active back end. No check is
                    ' made for any other database option.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If

                    ' Sizes the array to the row count, for example 3 rows give indices 0 to 2.
                    ' hostIndex starts at 0 by default and fills it in order.
                    ReDim hosts(VarSelRS.recordcount - 1)
                End If

                ' When noHosts is True the recordset is already at EOF, so this loop does nothing
                ' and hosts stays Nothing.
                Do While VarSelRS.EOF = False
                    hostName = VarSelRS("Host Name").Value

                    If InStr(hostName, "\") <> 0 Then
                        hostName = Mid(hostName, InStr(hostName, "\") + 1)
                    End If

                    hosts(hostIndex) = hostName
                    hostIndex = hostIndex + 1

                    VarSelRS.MoveNext()
                Loop

                isOpen = True
                mGlob.CloseRecordset(VarSelRS, isOpen)
            End If

            mGlob.CloseConnection(VarDbObj)
        End If

        If noHosts = False Then
            ' Runs after the connection is closed, because the host names are already copied into
            ' the array.
            enumerator.Collect(hosts, False)
        End If

        enumerator = Nothing
        hosts = Nothing

    End Sub

    ''' <summary>
    ''' Builds a quoted list of account types from the three checkboxes, then calls
    ''' LoadAllAccountsListToListView for each host listed under "Reports-Enumeration-UserGroups".
    ''' On Error Resume Next means any failure is skipped silently and the method carries on.
    ''' </summary>
    Private Sub LoadAccountsForReport(ByRef accountsList As ListView, ByRef reportId As String, ByRef dbPath As String)
        '***********************************************************************
        '* Procedure - LoadAccountsForReport
        '*
        '* Purpose   - Fills the account grid with the user accounts and groups
        '*             of the hosts listed for the report
        '***********************************************************************
        On Error Resume Next
        Dim VarDbObj As Object
        Dim VarSelRS As Object
        Dim accountTypes As String
        Dim hostName As String

        accountTypes = ""
        hostName = ""
        VarDbObj = Nothing
        VarSelRS = Nothing

        ' With User and the local group checked, this builds "'User','<local caption>',". The
        ' trailing comma is trimmed below. The group types use the checkbox captions, so those
        ' captions must match the stored account type values.
        If Me.chkUser.CheckState = System.Windows.Forms.CheckState.Checked Then
            accountTypes = accountTypes & "'User',"
        End If

        If Me.chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Checked Then
            accountTypes = accountTypes & "'" & Me.chkGlobalGroup.Text & "',"
        End If

        If Me.chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Checked Then
            accountTypes = accountTypes & "'" & Me.chkLocalGroup.Text & "',"
        End If

        ' When no box is checked the list stays empty and is passed on as an empty string.
        If mGlob.ISEmpty(accountTypes) = False Then
            accountTypes = Strings.Left(accountTypes, Len(accountTypes) - 1)
        End If

        VarDbObj = CreateObject("ADODB.Connection")

        If mGlob.OpenConnection(VarDbObj, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")) = True Then
            VarSelRS = CreateObject("ADODB.Recordset")
            If mGlob.OpenRecordSet(VarSelRS, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & mGlob.Quotes(reportId) & " And [Enum Object Type] = " & mGlob.Quotes("Reports-Enumeration-UserGroups"), VarDbObj, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly) Then
                Do While VarSelRS.EOF = False
                    hostName = VarSelRS("Host Name").Value

                    If InStr(hostName, "\") <> 0 Then
                        hostName = Mid(hostName, InStr(hostName, "\") + 1)
                    End If

                    ' Called once per host with the same type list and the same dbPath.
                    DomainTreeHelpers.LoadAllAccountsListToListView(dgAccountList, hostName, accountTypes, dbPath)

                    VarSelRS.MoveNext()
                Loop
                mGlob.CloseRecordset(VarSelRS, True)
            End If
            mGlob.CloseConnection(VarDbObj)
        End If

        ' Re-evaluates the buttons and filters from the grid row count after loading.
        UpdateButtonStates()

        VarSelRS = Nothing
        VarDbObj = Nothing

    End Sub

    ''' <summary>
    ''' Clears the list, then adds one item per tblAccountsList row of the report. Each item's key
    ''' is the lowercased account name and its text is the name as stored.
    ''' </summary>
    Private Sub LoadAccountsList(ByRef accountsList As ListView, ByRef reportId As String, ByRef dbPath As String)
        '***********************************************************************
        '* Procedure - LoadSelectedAccountsToListView
        '*
        '* Purpose   - Loads the Selected accounts (by the user) to the listview
        '***********************************************************************
        Dim VarSelRS As Object
        Dim VarDbObj As Object

        VarDbObj = Nothing
        VarSelRS = Nothing

        accountsList.Items.Clear()

        VarDbObj = CreateObject("ADODB.Connection")

        If mGlob.OpenConnection(VarDbObj, dbPath) = True Then
            VarSelRS = CreateObject("ADODB.Recordset")
            If mGlob.OpenRecordSet(VarSelRS, "Select * from [tblAccountsList] where [ReportID] = " & mGlob.Quotes(reportId), VarDbObj, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly) = True Then
                Do While VarSelRS.EOF = False
                    accountsList.Items.Add(LCase(VarSelRS("Account Name").Value), VarSelRS("Account Name").Value, "")

                    VarSelRS.MoveNext()
                Loop

                mGlob.CloseRecordset(VarSelRS, True)
            End If
            mGlob.CloseConnection(VarDbObj)
        End If

        ' Only the remove button is updated here; the other controls keep their current state.
        If accountsList.Items.Count > 0 Then
            Me.cmdRemoveAccntFromList.Enabled = True
        Else
            Me.cmdRemoveAccntFromList.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' For every host row of the report, with no object-type filter here, passes the whole
    ''' lvwSelectedAccounts list to SaveAccountsList. The host name is passed as stored, with any
    ''' backslash prefix kept.
    ''' </summary>
    Private Sub SaveSelectedAccounts(ByVal taskName As String, ByVal reportId As String, ByVal dbPath As String)
        '***********************************************************************
        '* Procedure - SaveSelectedAccounts
        '*
        '* Purpose   - Saves the selected accounts to tblAccountsList of temp DB
        '*
        '* Inputs    - p1 - Task Name
        '*             p2 - Report ID
        '*             p3 - Temp DB Path
        '***********************************************************************

        Dim VarDbObj As Object
        Dim VarSelRs As Object
        Dim hostName As String

        VarDbObj = Nothing
        VarSelRs = Nothing
        hostName = Nothing

        VarDbObj = CreateObject("ADODB.Connection")

        If mGlob.OpenConnection(VarDbObj, dbPath) = True Then
            VarSelRs = CreateObject("ADODB.Recordset")
            If mGlob.OpenRecordSet(VarSelRs, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & mGlob.Quotes(reportId), VarDbObj, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly) = True Then
                Do While VarSelRs.EOF = False
                    hostName = VarSelRs("Host Name").Value

                    DomainTreeHelpers.SaveAccountsList(lvwSelectedAccounts, taskName, reportId, hostName, dbPath, "")

                    VarSelRs.MoveNext()
                Loop
                mGlob.CloseRecordset(VarSelRs, True)
            End If
            mGlob.CloseConnection(VarDbObj)
        End If

    End Sub

    ''' <summary>
    ''' Copies the key, the text and the second column text of sourceItem into a new item of
    ''' targetList. The source item must have at least two subitems.
    ''' </summary>
    Private Sub CopyListItem(ByRef targetList As ListView, ByRef sourceItem As ListViewItem)

        Dim newItem As ListViewItem

        newItem = targetList.Items.Add(sourceItem.Name, sourceItem.Text, "")

        ' An item created by Items.Add holds only its own text as subitem 0, so normally the
        ' Insert branch runs and creates the second column.
        If newItem.SubItems.Count > 1 Then
            newItem.SubItems(1).Text = sourceItem.SubItems(1).Text
        Else
            newItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, sourceItem.SubItems(1).Text))
        End If

    End Sub

    ''' <summary>
    ''' An empty grid disables add, show and all three type filters. An empty selected list disables
    ''' remove.
    ''' </summary>
    Private Sub UpdateButtonStates()
        If Me.dgAccountList.Rows.Count > 0 Then
            Me.cmdAddAccntToList.Enabled = True
            Me.cmdShowAccounts.Enabled = True
            Me.chkUser.Enabled = True
            Me.chkLocalGroup.Enabled = True
            Me.chkGlobalGroup.Enabled = True
        Else
            Me.cmdAddAccntToList.Enabled = False
            Me.cmdShowAccounts.Enabled = False
            Me.chkUser.Enabled = False
            Me.chkLocalGroup.Enabled = False
            Me.chkGlobalGroup.Enabled = False
        End If

        If Me.lvwSelectedAccounts.Items.Count > 0 Then
            Me.cmdRemoveAccntFromList.Enabled = True
        Else
            Me.cmdRemoveAccntFromList.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Sets up both account lists in the same way: ascending sort, full-row details view, no label
    ''' editing, and columns Account Name and Account Type at 60% and 40% of the control width.
    ''' </summary>
    Private Sub InitializeAccountsLists()
        '***********************************************************************
        ' Procedure - SetupListView
        '
        ' Purpose   - To set the properties of the listview control when the
        '             form is loaded
        '
        ' Inputs    - None
        '
        ' Returns   - None
        '***********************************************************************

        Me.lvwAccountsList.Sort()
        Me.lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvwAccountsList.HideSelection = False
        ' Sort is called again after Sorting is set, so the ascending order takes effect.
        Me.lvwAccountsList.Sort()
        Me.lvwAccountsList.LabelEdit = False
        Me.lvwAccountsList.View = System.Windows.Forms.View.Details
        Me.lvwAccountsList.FullRowSelect = True

        Me.lvwAccountsList.Columns.Add("Account Name")
        Me.lvwAccountsList.Columns.Add("Account Type")

        ' The width goes to twips and back to pixels, so a 300 pixel list gets columns of about
        ' 180 and 120 pixels.
        Me.lvwAccountsList.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.lvwAccountsList.Width) * 0.6)
        Me.lvwAccountsList.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.lvwAccountsList.Width) * 0.4)

        '***********************************************************************
        ' Purpose - To set the properties of the Selected accounts listview control 
        ' when the form is loaded
        '***********************************************************************

        Me.lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvwSelectedAccounts.Sort()
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.LabelEdit = False
        Me.lvwSelectedAccounts.FullRowSelect = True
        Me.lvwSelectedAccounts.View = System.Windows.Forms.View.Details

        Me.lvwSelectedAccounts.Columns.Add("Account Name")
        Me.lvwSelectedAccounts.Columns.Add("Account Type")

        Me.lvwSelectedAccounts.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.lvwSelectedAccounts.Width) * 0.6)
        Me.lvwSelectedAccounts.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.lvwSelectedAccounts.Width) * 0.4)


    End Sub

    ''' <summary>
    ''' itemIndex must be a valid index in targetList.
    ''' </summary>
    Private Sub RemoveListItemAt(ByRef targetList As ListView, ByRef itemIndex As Integer)
        '***********************************************************************
        '* Procedure - RemoveListViewItem
        '*
        '* Purpose   - To remove an item from the listview
        '*
        '* Inputs    - p1 - Name of the listview
        '*             p2 - index for the item in the listview
        '***********************************************************************

        targetList.Items.RemoveAt(itemIndex)

    End Sub

    ''' <summary>
    ''' Cell 0 of the row becomes both the key and the text, and cell 1 becomes the second column.
    ''' Both cells must hold values, since ToString is called on each.
    ''' </summary>
    Private Sub AddGridRowToList(ByRef targetList As ListView, ByRef sourceRow As DataGridViewRow)

        Dim newItem As ListViewItem

        newItem = targetList.Items.Add(sourceRow.Cells(0).Value.ToString(), sourceRow.Cells(0).Value.ToString(), "")

        If newItem.SubItems.Count > 1 Then
            newItem.SubItems(0).Text = sourceRow.Cells(1).Value.ToString()
        Else
            ' A newly added item normally has only its own text subitem, so this places the
            ' account type in the second column.
            newItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, sourceRow.Cells(1).Value.ToString()))
        End If

    End Sub

    ''' <summary>
    ''' Adds each selected grid row whose account name is not yet in lvwSelectedAccounts, selects
    ''' it, and saves the list for the report picked in tvwReports.
    ''' </summary>
    Private Sub AddSelectedAccountsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddAccntToList.Click
        '***********************************************************************
        '* Procedure - cmdAddAccntToList_Click
        '*
        '* Purpose   - To add the account name and type from dgAccountList to 
        '* lvwSelectedAccounts
        '*
        '* Inputs    - eventArgs - Event arguments
        '*             eventSender - User event
        '*
        '* Retruns   - N/A
        '***********************************************************************

        Dim rowIndex As Long

        If Me.dgAccountList.Rows.Count > 0 Then
            If Me.dgAccountList.SelectedRows.Count > 0 Then

                For rowIndex = 0 To Me.dgAccountList.SelectedRows.Count - 1

                    ' Duplicates are found by the cell 0 text, so an account already selected is
                    ' skipped without a message.
                    If DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, Me.dgAccountList.SelectedRows(rowIndex).Cells(0).Value.ToString()) = False Then
                        AddGridRowToList(lvwSelectedAccounts, Me.dgAccountList.SelectedRows(rowIndex))

                        ' Looks the item up by the same cell 0 text that AddGridRowToList used as
                        ' its key.
                        lvwSelectedAccounts.Items(Me.dgAccountList.SelectedRows(rowIndex).Cells(0).Value.ToString()).Selected = True

                        ' Needs a node selected in tvwReports, since its Name is the report id.
                        ' The save writes the whole lvwSelectedAccounts list for every host of the
                        ' report.
                        SaveSelectedAccounts(Trim(TxtTaskName.Text), tvwReports.SelectedNode.Name, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
                    End If
                Next

            End If
        End If

        UpdateButtonStates()

    End Sub

    ''' <summary>
    ''' Removes only the first selected item. Its tblAccountsList row for the current report is
    ''' deleted before the item leaves the list.
    ''' </summary>
    Private Sub RemoveSelectedAccountClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveAccntFromList.Click
        '***********************************************************************
        '* Procedure - cmdRemoveAccntFromList_Click
        '*
        '* Purpose   - To remove the selected account name and type from 
        '* lvwSelectedAccounts
        '*
        '* Inputs    - eventArgs - Event arguments
        '*             eventSender - User event
        '*
        '* Retruns   - N/A
        '***********************************************************************

        If Me.lvwSelectedAccounts.Items.Count > 0 Then
            If Me.lvwSelectedAccounts.SelectedItems.Count > 0 Then
                ' The row is matched by report id and the item text, which holds the account name
                ' as stored.
                mGlob.Zap("tblAccountsList", StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"), "[ReportID] = " & mGlob.Quotes(tvwReports.SelectedNode.Name) & " And [Account Name] = " & mGlob.Quotes(lvwSelectedAccounts.SelectedItems(0).Text))
                RemoveListItemAt(lvwSelectedAccounts, lvwSelectedAccounts.SelectedItems(0).Index)

                If lvwSelectedAccounts.Items.Count > 0 Then
                    ' Moves the selection to the last item so the next click still has a target.
                    lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                End If
            End If
        End If

        UpdateButtonStates()

    End Sub

    ''' <summary>
    ''' Sets up a checkbox list in ascending, full-row details view with three columns, Folder Path,
    ''' Include sub-folders and Folder level, at 60%, 20% and 20% of its width. Any existing items
    ''' are cleared.
    ''' </summary>
    Private Sub InitializeFolderList(ByRef folderList As ListView)
        '***********************************************************************
        '* Procedure - SetupListView
        '* 
        '* Purpose   - To set the properties for the listview control when the
        '*             form is loaded
        '*
        '* Inputs    - p1 - Listview ctrl Name 
        '*
        '* Retruns   - N/A
        '***********************************************************************

        folderList.Sorting = System.Windows.Forms.SortOrder.Ascending
        folderList.Sort()
        folderList.LabelEdit = False
        folderList.FullRowSelect = True
        folderList.CheckBoxes = True
        folderList.HideSelection = False
        folderList.View = System.Windows.Forms.View.Details

        folderList.Items.Clear()

        folderList.Columns.Add("Folder Path")
        folderList.Columns.Add("Include sub-folders")
        folderList.Columns.Add("Folder level")

        folderList.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(folderList.Width) * 0.6)
        folderList.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(folderList.Width) * 0.2)
        folderList.Columns(2).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(folderList.Width) * 0.2)


    End Sub

    ''' <summary>
    ''' Trims the entered path and checks it as a UNC path. It rejects duplicates and, when
    ''' GB_FullVersion is False, requires the computer's domain to be in the evaluation domain list.
    ''' It then adds the folder, checks it and clears the text box.
    ''' </summary>
    Private Sub AddFolderClick(ByVal eventsender As System.Object, ByVal eventargs As System.EventArgs) Handles cmdAddFolder.Click
        '***********************************************************************
        '* Procedure - cmdAddFolder_Click
        '*
        '* Purpose   - To add the selected Folder to the listview control
        '*
        '* Inputs    - e - Event arguments
        '*             sender - User event
        '* Retruns   - N/A
        '***********************************************************************

        On Error GoTo ErrHandler

        Dim computerName As String
        Dim domainName As String
        Dim domainComputerName As String
        Dim errorInfo As Object
        Dim errorMessage As String
        Dim folderPath As String

        folderPath = ""
        computerName = ""
        domainName = ""
        domainComputerName = ""
        errorInfo = Nothing
        errorMessage = ""

        folderPath = Trim(Me.txtFolderPath.Text)

        ' Drops one trailing backslash, so "\\srv\share\" becomes "\\srv\share" and matches the
        ' duplicate check and the item key.
        If Microsoft.VisualBasic.Right(folderPath, 1) = "\" Then
            folderPath = Mid(folderPath, 1, Len(folderPath) - 1)
        End If

        If DomainTreeHelpers.IsValidUNCPath(folderPath) = False Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
            Exit Sub
        End If

        If DomainTreeHelpers.ListItemPresent(lvwFolders, folderPath) Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
            Exit Sub
        End If

        ' Runs only when GB_FullVersion is False. If the computer name cannot be taken from the
        ' path, this check is skipped. If the domain lookup fails or returns no domain, the method
        ' ends without adding.
        If GB_FullVersion = False Then
            If mGlob.GetComputerNameFromUncPath(folderPath, computerName) = True Then
                If mGlob.GetComputerDomainName(computerName, Nothing, Nothing, True, Handle.ToInt32, domainName, domainComputerName, errorInfo) = True Then
                    If mGlob.ISEmpty(domainName) = False Then
                        If DomainTreeHelpers.LookupEvaluationDomainList(domainName, NTFSManagerCommon.gvarAppEvaluationDomainList) = False Then
                            DomainTreeHelpers.ShowAppEvalDomainRestrictionMessage()
                            Exit Sub
                        End If
                    Else
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
                        Exit Sub
                    End If
                Else

                    errorMessage = "An unknown error occurred."
                    If IsNothing(errorInfo) = False Then
                        ' The second element of errorInfo is used as the message text shown to the
                        ' user.
                        errorMessage = errorInfo(1)
                        errorInfo = Nothing
                    End If

                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(computerName) & ":" & vbCrLf & errorMessage, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
                    Exit Sub
                End If
            End If
        End If

        ' The lookup runs again for every version to build the item key, and the return values are
        ' ignored here.
        mGlob.GetComputerNameFromUncPath(folderPath, computerName)
        mGlob.GetComputerDomainName(computerName, Nothing, Nothing, True, Handle.ToInt32, domainName, domainComputerName, errorInfo)

        If mGlob.ISEmpty(domainName) = False And mGlob.ISEmpty(domainComputerName) = False Then
            Dim folderKey As String = String.Empty
            ' Domain EXAMPLE and computer HOST1 give the key "DEXAMPLE\HOST1".
            folderKey = "D" & domainName & "\" & domainComputerName
            Me.AddFolderItem(lvwFolders, folderPath, _folderCollection, folderKey)
        Else
            ' When either name is empty, the folder is added with an empty key.
            Me.AddFolderItem(lvwFolders, folderPath, _folderCollection, "")
        End If

        ' The new item is found by its lowercased path and checked by default.
        lvwFolders.Items(LCase(folderPath)).Checked = True

        UpdateControlStates()

        Me.txtFolderPath.Text = vbNullString

        If IsNothing(errorInfo) = False Then
            errorInfo = Nothing
        End If

        Exit Sub

ErrHandler:

        ' Any runtime error is logged with the form and procedure names, and the sub ends without
        ' adding the folder or showing a message.
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "cmdAddFolder_Click")

    End Sub

End Class

End Namespace
