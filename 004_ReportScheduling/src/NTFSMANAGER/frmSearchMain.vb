' Shows the saved Power Search searches in a list and lets the user run, edit, delete or view the
' details of the selected one. ReloadReports pulls name-to-description pairs from
' DomainTreeHelpers, fills the list through AddReportsToListView and then sets button states from
' the list, so the list must be filled first. Running a search goes through
' PrepareFolderPermissionsReport, which reads the saved settings from the Access or SQL back end
' into MObjReportInfo and reports failure through mPrepareFailed. Callers check that flag before
' tagging the info as a permission search and closing with a dialog result. Deleting clears the
' search's rows from each listed Power Search table and then reloads the list.
Option Explicit On

Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmSearchMain
    ''' <summary>
    ''' Passed to WriteToLog by each handler so that log entries can be traced to this form.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSMANAGER-Main-frmSearchMain"

    ''' <summary>
    ''' Backing field of IsSearchLoaded; RemoveSearch clears it after a deletion.
    ''' </summary>
    Dim mIsSearchLoad As Boolean = False
    ''' <summary>
    ''' Backing field of MObjReportInfo, the object that PrepareFolderPermissionsReport fills and
    ''' that the generate and edit handlers then tag as a Power Search permission report. The caller
    ''' must set it before those handlers run, because they write into it; if it is Nothing, those
    ''' writes fail into the logged error path.
    ''' </summary>
    Dim mReportInfo As BuiltinReportSelectionInfo
    ''' <summary>
    ''' These three flags are filled by GetReportDetails through the IsUser, IsLocalGroup and
    ''' IsGlobalGroup properties passed ByRef while a search is prepared; VB copies each result back
    ''' through the property setter.
    ''' </summary>
    Dim mIsUser As Boolean = False
    Dim mIsLocalGroup As Boolean = False
    Dim mIsGlobalGroup As Boolean = False
    ''' <summary>
    ''' Reset to False at the start of each PrepareFolderPermissionsReport call and set only by its
    ''' error handler; the generate and edit handlers read it right after that call to decide
    ''' whether to go on.
    ''' </summary>
    Dim mPrepareFailed As Boolean = False

    ''' <summary>
    ''' Text of the single row shown when no saved searches exist; other methods compare it
    ''' case-insensitively to tell that row from a real search, so it is never selected or acted on.
    ''' </summary>
    Public Const NO_REPORT As String = "No saved search(s) found. "

    Public Property IsSearchLoaded() As Boolean
        Get
            Return mIsSearchLoad
        End Get
        Set(ByVal value As Boolean)
            mIsSearchLoad = value
        End Set
    End Property

    Public Property MObjReportInfo() As BuiltinReportSelectionInfo
        Get
            Return mReportInfo
        End Get
        Set(ByVal value As BuiltinReportSelectionInfo)
            mReportInfo = value
        End Set
    End Property

    Public Property IsUser() As Boolean
        Get
            Return mIsUser
        End Get
        Set(ByVal value As Boolean)
            mIsUser = value
        End Set
    End Property

    Public Property IsLocalGroup() As Boolean
        Get
            Return mIsLocalGroup
        End Get
        Set(ByVal value As Boolean)
            mIsLocalGroup = value
        End Set
    End Property

    Public Property IsGlobalGroup() As Boolean
        Get
            Return mIsGlobalGroup
        End Get
        Set(ByVal value As Boolean)
            mIsGlobalGroup = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the list as soon as the form loads, so the buttons reflect the saved searches before
    ''' any click.
    ''' </summary>
    Private Sub frmSearchMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load
        Try
            ReloadReports()
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
                                                     MODULE_NAME, _
                                                     "frmSearchMain_Load")

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the list from scratch: each key is a search name shown as the item text with the
    ''' "report" image, and its value, the description, goes into the second column. An empty
    ''' dictionary yields the single NO_REPORT row instead. If the dictionary holds only the
    ''' unsaved-search placeholder or empty names, nothing is added and the list stays empty, which
    ''' EnableManipulationItems treats the same as having no searches.
    ''' </summary>
    Public Sub AddReportsToListView(ByVal DctItems As Dictionary(Of String, String))
        Dim objViewHeader As ListViewItem.ListViewSubItem
        Dim objNewItem As ListViewItem
        Dim reportID As String
        Dim description As String
        Try
            lstSavedReports.Items.Clear()
            If DctItems.Count > 0 Then
                For Each reportID In DctItems.Keys
                    description = String.Empty
                    ' The key comes from the same dictionary, so the lookup finds it; description
                    ' is reset on each pass so that a previous row's value is never carried into
                    ' this one.
                    DctItems.TryGetValue(reportID, description)
                    ' The in-progress unsaved search is skipped whatever its letter case, so only
                    ' saved searches can be run, edited or deleted.
                    If Not String.Equals(reportID, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                        If Not String.IsNullOrEmpty(reportID) Then
                            objNewItem = lstSavedReports.Items.Add(reportID, reportID, "report")
                            If objNewItem.SubItems.Count > 1 Then
                                objNewItem.SubItems.Item(0).Text = description
                            Else
                                objViewHeader = New ListViewItem.ListViewSubItem
                                objViewHeader.Text = description
                                ' A new item has only its own text subitem, so the description is
                                ' inserted at index 1 to land in the second column.
                                objNewItem.SubItems.Insert(1, objViewHeader)
                            End If
                        End If
                    End If
                Next
            Else
                Dim objListViewItem = New ListViewItem
                objListViewItem.Text = NO_REPORT
                lstSavedReports.Items.Add(objListViewItem)
            End If
            ' Selecting the first real row lets Generate, Edit and Details act without a click;
            ' the NO_REPORT row is left unselected.
            If lstSavedReports.Items.Count > 0 Then
                If Not String.Equals(lstSavedReports.Items(0).Text, NO_REPORT, StringComparison.InvariantCultureIgnoreCase) Then
                    lstSavedReports.Items(0).Selected = True
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
                                                     MODULE_NAME, _
                                                     "AddReportsToListView")
        End Try
    End Sub
    ''' <summary>
    ''' The list must be rebuilt before EnableManipulationItems, because that method sets the
    ''' buttons from the list's current rows. If loading throws, the error is logged and the list
    ''' keeps its previous contents.
    ''' </summary>
    Public Sub ReloadReports()

        Dim DctColl As Dictionary(Of String, String)
        DctColl = New Dictionary(Of String, String)
        Try
            DctColl = DomainTreeHelpers.LoadSavedSearchReports()
            AddReportsToListView(DctColl)
            EnableManipulationItems()
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
                                                   MODULE_NAME, _
                                                   "ReloadReports")

        End Try
    End Sub

    Public Sub EnableManipulationItems()
        Try
            ' Buttons are enabled only when the list has at least one row and its first row is not
            ' NO_REPORT. An empty list, which happens when every stored name was skipped, disables
            ' them all.
            If lstSavedReports.Items.Count > 0 AndAlso String.Equals(lstSavedReports.Items(0).Text, NO_REPORT, StringComparison.InvariantCultureIgnoreCase) = False Then
                CmdEdit.Enabled = IIf(lstSavedReports.Items.Count > 0, True, False)
                CmdDelete.Enabled = IIf(lstSavedReports.Items.Count > 0, True, False)
                CmdDetails.Enabled = IIf(lstSavedReports.Items.Count > 0, True, False)
                CmdGenerate.Enabled = IIf(lstSavedReports.Items.Count > 0, True, False)

            Else
                CmdEdit.Enabled = False
                CmdDelete.Enabled = False
                CmdDetails.Enabled = False
                CmdGenerate.Enabled = False
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
                                                   MODULE_NAME, _
                                                   "EnableManipulationItems")

        End Try
    End Sub
    ''' <summary>
    ''' Reads each stored setting of the named search, copies it into objRptPowerSearch and then
    ''' closes the form. Any failure jumps to ERROR_HANDLER, which logs it, sets mPrepareFailed and
    ''' resumes at EXIT_HANDLER. The success path falls through that same label, so on both paths
    ''' the folder array is erased, the default cursor returns and LockWindowUpdate(0) runs.
    ''' </summary>
    Private Sub PrepareFolderPermissionsReport(ByRef strReportname As String, ByRef objRptPowerSearch As BuiltinReportSelectionInfo)
        On Error GoTo ERROR_HANDLER
        mPrepareFailed = False
        Dim blnIncludePropagated As Boolean = False
        Dim blnHideIdenticalPermissions As Boolean = False
        Dim blnIncludeFiles As Boolean = False
        Dim objListAceType As New List(Of String)
        Dim objBasicPermissionls As New List(Of String)
        Dim objAdvPermissionls As New List(Of String)
        Dim objCommonPermissionls As New List(Of String)
        Dim blnExactpermissions As Boolean
        Dim intInheritanceMode As Integer = 0
        Dim StrRegardingPermission As String = String.Empty
        Dim strDescription As String = String.Empty
        Dim strLoadOptions As String = String.Empty
        Dim strHostname As String = String.Empty
        Dim strHostdomain As String = String.Empty
        Dim strLocalAdmin As String = String.Empty
        Dim strMachinename As String = String.Empty
        Dim isbasic As String = String.Empty
        Dim arrSFName() As Object = Nothing
        ' Refresh repaints the form before the wait cursor appears and the database reads begin.
        Me.Refresh()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' The database name depends on the back end: Access uses the Power Search name from DbName
        ' and any other back end uses the single SQL database name.
        ' GetSearchPermReportLevelOptions then branches on the same setting to pick its query.
        GetSearchPermReportLevelOptions(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                                            StartupHelpers.GObj_DataHandler.DbName("Power Search"), _
                                            StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search")), _
                                            strReportname, blnHideIdenticalPermissions, blnIncludeFiles, blnExactpermissions)

        DomainTreeHelpers.GetSavedShareFolderList(strReportname, arrSFName)

        DomainTreeHelpers.GetSelectedAceList(strReportname, objListAceType)

        DomainTreeHelpers.GetSelectedBasicPermissions(strReportname, objBasicPermissionls)

        DomainTreeHelpers.GetSelectedAdvancedPermissions(strReportname, objAdvPermissionls)

        DomainTreeHelpers.GetSelectedCommonPermissions(strReportname, objCommonPermissionls)
        ' IsUser, IsLocalGroup and IsGlobalGroup are properties passed ByRef, so their new values
        ' reach the form's fields through the setters when the call returns.
        DomainTreeHelpers.GetReportDetails(strReportname, _
                                                           blnIncludePropagated, intInheritanceMode, StrRegardingPermission, _
                                                           strDescription, IsUser, IsLocalGroup, IsGlobalGroup, strHostname, strHostdomain)
        ' GetReportLevelOptions fills isbasic along with the other outputs; a value equal to "Y"
        ' sets IsBasic, and an empty or any other value clears it.
        DomainTreeHelpers.GetReportLevelOptions(strReportname, strLoadOptions, strLocalAdmin, strMachinename, isbasic)
        '==========================
        If isbasic = "Y" Then
            objRptPowerSearch.IsBasic = True
        Else
            objRptPowerSearch.IsBasic = False
        End If
        ' The counter holds the last index rather than the count: three folders give 2, and an
        ' empty array gives -1. If the array is still Nothing, reading Length raises an error that
        ' goes to ERROR_HANDLER and flags the preparation as failed.
        objRptPowerSearch.SharedFolderCounter = (arrSFName.Length - 1)
        objRptPowerSearch.GroupsRequired = False
        objRptPowerSearch.SharedFolderList = arrSFName
        objRptPowerSearch.IsDialogCancelled = False
        objRptPowerSearch.SelectedAceTypes = objListAceType
        objRptPowerSearch.BasicPermissions = objBasicPermissionls
        objRptPowerSearch.ReportKey = mGlob.REPORT_ID
        objRptPowerSearch.AdvancedPermissions = objAdvPermissionls
        objRptPowerSearch.CommonPermissions = objCommonPermissionls
        objRptPowerSearch.SearchReportName = strReportname
        objRptPowerSearch.IncludeFiles = blnIncludeFiles
        objRptPowerSearch.ExactPermissions = blnExactpermissions
        objRptPowerSearch.InheritanceMode = intInheritanceMode
        mGlob.LockWindowUpdate(0)
        ' On success the form closes here, before control returns to the handler that sets the
        ' dialog result.
        Me.Close()
EXIT_HANDLER:
        ' Resume Next keeps any error during cleanup from re-entering the error handler.
        On Error Resume Next
        If Not IsNothing(arrSFName) Then
            Erase arrSFName
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
        mGlob.LockWindowUpdate(0)
        Exit Sub
ERROR_HANDLER:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
                                                    MODULE_NAME, _
                                                    "PrepareFolderPermissionsReport")
        ' Callers read this flag rather than catching an exception, because the On Error handler
        ' absorbs the error after logging it.
        mPrepareFailed = True
        Resume EXIT_HANDLER
    End Sub
    ''' <summary>
    ''' Runs the selected search: its settings are loaded into MObjReportInfo, which is then tagged
    ''' as a Power Search permission search, and the form closes with OK. With no selection, the
    ''' user is told to pick one and nothing changes. If preparation fails, the dialog result is
    ''' left untouched.
    ''' </summary>
    Private Sub cmdGenerate_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles CmdGenerate.Click
        Dim strReportname As String = String.Empty
        Try
            If lstSavedReports.SelectedItems.Count > 0 Then
                strReportname = lstSavedReports.SelectedItems.Item(0).Text
                ' MObjReportInfo is a property passed ByRef, so VB writes the parameter back
                ' through the setter after the call.
                PrepareFolderPermissionsReport(strReportname, MObjReportInfo)
                If mPrepareFailed Then Exit Sub
                MObjReportInfo.ReportCategory = "Power Search"
                MObjReportInfo.IspermissionReport = True
                MObjReportInfo.IsSearchReport = True
                MObjReportInfo.SearchReportName = strReportname
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MessageBox.Show("Select a search to run.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        Catch ex As Exception

            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
                                                     MODULE_NAME, _
                                                     "cmdGenerate_Click")

        End Try
    End Sub
    ''' <summary>
    ''' Looks up the row for strReportID in the folder-permission options table and turns its three
    ''' Y/N columns into flags; the Access branch queries tblFolderPermReportLevelOptions and the
    ''' SQL branch queries its PowerSearch-prefixed copy. Only blnHideIdenticalPermissions is reset
    ''' here. When no row is found, or neither back end matches, the other two flags keep whatever
    ''' values the caller passed in. Any error jumps straight to the cleanup at ExitHandler and
    ''' leaves the flags as set so far.
    ''' </summary>
    Sub GetSearchPermReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, _
                                        ByRef blnHideIdenticalPermissions As Boolean, _
                                        ByRef blnIncludeFiles As Boolean, ByRef blnExactpermissions As Boolean)

        On Error GoTo ExitHandler


        ' Late-bound ADO objects, so each member access on them is resolved at run time.
        Dim CnLocal As Object = Nothing
        Dim objRstAdvOptions As Object = Nothing

        blnHideIdenticalPermissions = False

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            'Access   ****************************************
            CnLocal = CreateObject("ADODB.Connection")
            objRstAdvOptions = CreateObject("ADODB.Recordset")

            If mGlob.OpenConnection(CnLocal, strDBFullPath) Then
                If mGlob.OpenRecordSet(objRstAdvOptions, _
                "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [TaskName] = " & mGlob.Quotes(strReportID), _
                CnLocal, _
                DomainTreeHelpers.CursorType.adOpenForwardOnly, _
                DomainTreeHelpers.LockType.adLockReadOnly) Then
                    If Not objRstAdvOptions.EOF Then
                        ' A column value equal to "Y" turns the flag on; any other value turns it
                        ' off.
                        blnHideIdenticalPermissions = IIf(objRstAdvOptions("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(objRstAdvOptions("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(objRstAdvOptions("Show Exact Permissions").Value = "Y", True, False)
                    End If
                    mGlob.CloseRecordset(objRstAdvOptions, True)
                End If
                mGlob.CloseConnection(CnLocal)
            End If

        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            'SQL   ****************************************
            'Use strDBFullPath to connect with Single Database
            If mGlob.OpenDBConnectionEx(CnLocal, strDBFullPath) Then

                If mGlob.OpenRecordsetEx(CnLocal, _
                                                                                       objRstAdvOptions, _
                                                                                       "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] WHERE " & _
                                                                                       "[TaskName] = " & _
                                                                                       mGlob.Quotes(strReportID)) Then

                    If Not objRstAdvOptions.EOF Then
                        blnHideIdenticalPermissions = IIf((objRstAdvOptions("Hide Identical Permissions").Value = "Y"), True, False)
                        blnIncludeFiles = IIf((objRstAdvOptions("Include Files").Value = "Y"), True, False)
                        blnExactpermissions = IIf((objRstAdvOptions("Show Exact Permissions").Value = "Y"), True, False)

                    End If
                    mGlob.CloseRecordsetEx(objRstAdvOptions)

                End If
                mGlob.CloseDBConnectionEx(CnLocal)
            End If
        End If

ExitHandler:

        ' ADO State is nonzero while an object is open, so these checks close only objects that
        ' are still open, such as when an error skipped the helper close calls.
        If Not objRstAdvOptions Is Nothing AndAlso objRstAdvOptions.State Then
            objRstAdvOptions.Close()
        End If

        If Not CnLocal Is Nothing AndAlso CnLocal.State Then
            CnLocal.Close()
        End If

        CnLocal = Nothing
        objRstAdvOptions = Nothing

    End Sub


    ''' <summary>
    ''' Asks for confirmation, naming the selected search, and deletes it only on Yes; with nothing
    ''' selected the click does nothing.
    ''' </summary>
    Private Sub CmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdDelete.Click
        Dim strSearchName As String = String.Empty
        Dim response As DialogResult = Nothing
        Try
            If lstSavedReports.SelectedItems.Count > 0 Then
                strSearchName = lstSavedReports.SelectedItems.Item(0).Text
                response = MessageBox.Show("Do you want to delete " & _
                mGlob.Quotes(strSearchName) & "?", "NTFS Security Manager", _
                        MessageBoxButtons.YesNo, _
                        MessageBoxIcon.Question)
                If response = Windows.Forms.DialogResult.Yes Then
                    RemoveSearch(strSearchName)
                End If
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
                                                     MODULE_NAME, _
                                                     "CmdDelete_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the rows whose TaskName equals SearchName from each table in arrTables in turn, then
    ''' reloads the list and clears IsSearchLoaded. It returns True only when the loop finishes
    ''' without an exception. A failure partway through leaves the earlier tables already cleared
    ''' and returns False.
    ''' </summary>
    Public Function RemoveSearch(ByVal SearchName As String, Optional ByVal ParentWindow As System.Windows.Forms.IWin32Window = Nothing) As Boolean
        Dim blnresult As Boolean = False
        Dim arrTables As String() = New String() {"tblSharedFoldersList", "tblAccountsList", "tblFolderPermReportLevelOptions", "tblReportHostInputSettings", _
                                                  "tblHostsListForObjectEnum", "tblStatus", "tblError", "tblSelectedAceTypes", "tblSelectedBasicPermissions", _
                                                  "tblSelectedAdvancedPermissions", "tblSearchReports", "tblFolders-PowerSearch-Property ", _
                                                  "tblFolders-PowerSearch-Security"}
        Try
            Dim objDataEnumerate As String
            For Each objDataEnumerate In arrTables
                Dim TableName As String = String.Empty
                ' The SQL back end keeps each table under a bracketed PowerSearch prefix, so
                ' tblError becomes [PowerSearchtblError]; the Access branch uses the bare name
                ' inside PowerSearch.dat.
                TableName = "[PowerSearch" & objDataEnumerate & "]"

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Dim strTableName As String = objDataEnumerate
                    mGlob.Zap(strTableName, _
                    NTFSManagerCommon.mGlob.CurrentPath("PowerSearch.dat", True), _
                    "[TaskName]=" & mGlob.Quotes(SearchName))
                Else
                    ' The SQL database name is built from this machine's name, so the deletion
                    ' targets the database that belongs to the current computer.
                    mGlob.ZapSQLTable(TableName, _
                     "NTFSSecurityManager-" & My.Computer.Name, _
                       "[TaskName]=" & mGlob.Quotes(SearchName))
                End If
            Next
            ReloadReports()
            IsSearchLoaded = False
            blnresult = True
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
                                                               MODULE_NAME, _
                                                               "RemoveSearch")
        End Try
        Return blnresult
    End Function

    ''' <summary>
    ''' Opens the Power Search wizard on the selected search with a fresh selection object, then
    ''' asks whether to run the updated search. The edit counts as a success only when the dialog
    ''' result is not Cancel and the selection object is not flagged as cancelled. Running repeats
    ''' the generate steps but closes with Yes rather than OK. Every other outcome ends by reloading
    ''' the list, so that edited names or descriptions appear.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles CmdEdit.Click
        Dim winEditReport As frmPowerSearchWizard
        Dim strFoldername As String = String.Empty
        Dim objRptSelectionInfo As New BuiltinReportSelectionInfo
        Dim response As DialogResult = New DialogResult()
        Try
            If lstSavedReports.SelectedItems.Count > 0 Then
                strFoldername = lstSavedReports.SelectedItems.Item(0).Text
                winEditReport = New frmPowerSearchWizard
                ' These values are set on MObjReportInfo, not on the object handed to the wizard,
                ' before a possible run below.
                MObjReportInfo.IsSearchReport = True
                MObjReportInfo.ReportKey = mGlob.REPORT_ID

                winEditReport.BRSelectionInfoObject = objRptSelectionInfo
                winEditReport.IsSearchLoaded = True
                winEditReport.SearchReportName = strFoldername
                response = winEditReport.ShowDialog()
                ' The wizard is disposed before its outcome is checked; the outcome is still
                ' readable from response and objRptSelectionInfo.
                winEditReport.Dispose()
                winEditReport = Nothing
                If Not (response = Windows.Forms.DialogResult.Cancel) AndAlso Not (objRptSelectionInfo.IsDialogCancelled) Then
                    Dim MsgResponse As DialogResult = MessageBox.Show("Search '" & strFoldername & "' updated successfully. Do you want to run this search now?", "NTFS Security Manager", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If MsgResponse = Windows.Forms.DialogResult.Yes Then
                        strFoldername = lstSavedReports.SelectedItems.Item(0).Text
                        PrepareFolderPermissionsReport(strFoldername, MObjReportInfo)
                        ' If preparation fails, the list is reloaded and the form stays open.
                        If mPrepareFailed Then ReloadReports() : Exit Sub
                        MObjReportInfo.ReportCategory = "Power Search"
                        MObjReportInfo.IspermissionReport = True
                        MObjReportInfo.IsSearchReport = True
                        MObjReportInfo.SearchReportName = strFoldername
                        Me.DialogResult = Windows.Forms.DialogResult.Yes
                        Me.Close()
                        Exit Sub
                    End If
                End If
            End If
            ReloadReports()
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
                                                     MODULE_NAME, _
                                                     "cmdEdit_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Shows a modal summary of the selected search's settings and disposes the dialog afterwards;
    ''' with no selection nothing happens.
    ''' </summary>
    Private Sub cmdShowSummary_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles CmdDetails.Click
        Dim objfrminfo As New SearchSettingsForm
        Dim strFoldername As String = String.Empty
        Try
            If lstSavedReports.SelectedItems.Count > 0 Then
                strFoldername = lstSavedReports.SelectedItems.Item(0).Text
                objfrminfo.LoadSearchSummary(strFoldername)
                objfrminfo.ShowDialog()
                objfrminfo.Dispose()
                objfrminfo = Nothing
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
                                                    MODULE_NAME, _
                                                    "cmdShowSummary_Click")
        End Try
    End Sub

End Class
End Namespace
