' Lists saved Permission Manager templates of five kinds (Grant, Revoke, Copy, ApplyCAP,
' RevokeCAP) in one list view, and lets the user delete the selected one, view its settings, or
' edit and rerun it. ReloadReports fills lstSavedReports from the DomainTreeHelpers loaders and
' tags each row with its kind in SubItems(2). The Edit, Delete and Details handlers read that tag
' to choose a routine, a table list or a summary loader. Editing opens the matching wizard modally
' with a fresh PermissionManagerinfo; if the user agrees, a PermissionAnalyser runs over that same
' object, and the result is logged, recorded and shown. Deleting removes the template's rows,
' keyed on TaskName, from every table of its kind in the MDB file or the SQL back end, then
' reloads the list.
Option Explicit On

Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports Pelvera.Windows.Application.UI
Imports ReportScheduling

Namespace NTFSMANAGER
Public Class frmPermissionsTemplate

    ''' <summary>
    ''' Module label passed to WriteToLog throughout this form; the one exception is
    ''' LoadSavedSearchInformationForGrantPermissions, which logs under its own labels.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSManager-Main-frmPermissionTemplate"
    ''' <summary>
    ''' Backing field for IsSearchLoaded. It starts False, and each of the three Remove*Search
    ''' functions sets it back to False after a successful delete and reload.
    ''' </summary>
    Dim _isSearchLoaded As Boolean = False
    ''' <summary>
    ''' Backing field for MObjReportInfo, the shared settings object. The edit routines flag it
    ''' before opening a wizard, and Grant and Revoke reruns fill it from the saved tables.
    ''' </summary>
    Private objReportinfo As PermissionManagerinfo
    ''' <summary>
    ''' Text of the placeholder row added when no template of any kind exists.
    ''' EnableManipulationItems and CheckReportExists compare row 0 with it, ignoring case, to tell
    ''' the placeholder from a real template.
    ''' </summary>
    Public Const NO_REPORT As String = "No saved search(s) found. "
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Fills the template list as the form loads. An error is logged and the form still opens,
    ''' possibly with an empty or partly filled list.
    ''' </summary>
    Private Sub frmSearchMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try

            ReloadReports()

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmSearchMain_Load")
        End Try

    End Sub
    ''' <summary>
    ''' Appends one row per template name in DctItems, with its description and the given
    ''' templatetype. The Edit, Delete and Details handlers later read the type text from
    ''' SubItems(2). It must be one of the exact spellings they test for ("Grant", "Copy",
    ''' "ApplyCAP", "RevokeCAP"), or the row falls through to the Revoke handling. Rows are only
    ''' appended, never replaced, so ReloadReports clears the list before calling this.
    ''' </summary>
    Public Sub AddReportsToListView(ByVal DctItems As Dictionary(Of String, String), ByVal templatetype As String)
        Try
            ' An empty dictionary adds nothing. A Nothing dictionary throws on Count, and the
            ' error is caught and logged.
            If DctItems.Count > 0 Then
                For Each strReportName As String In DctItems.Keys
                    Dim strDescription As String = String.Empty
                    ' Reading a value by key does not change the dictionary, so the enumeration
                    ' over Keys is not disturbed. The key always exists because it comes from the
                    ' same dictionary.
                    DctItems.TryGetValue(strReportName, strDescription)
                    ' The unsaved working-search entry is never listed, whatever its letter case.
                    If Not String.Equals(strReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                        ' Empty or Nothing names are skipped as well, so the list can end up with
                        ' fewer rows than DctItems.Count.
                        If Not String.IsNullOrEmpty(strReportName) Then
                            ' The name serves as both the item key and its visible text, with the
                            ' "report" image. The new row is the last item, which the next line
                            ' fetches back.
                            lstSavedReports.Items.Add(strReportName, strReportName, "report")
                            Dim item As ListViewItem = lstSavedReports.Items(lstSavedReports.Items.Count - 1)
                            ' A row created by Items.Add holds only its text as SubItems(0), so
                            ' new rows take the Else branch: the description is inserted at index
                            ' 1 and the type at index 2. Example: a Grant template "Finance"
                            ' described as "Share rights" ends up as the columns Finance | Share
                            ' rights | Grant.
                            If item.SubItems.Count > 1 Then
                                item.SubItems(0).Text = strDescription
                                item.SubItems(1).Text = templatetype
                            Else
                                Dim desc As New ListViewItem.ListViewSubItem
                                desc.Text = strDescription
                                Dim objTemplateType As New ListViewItem.ListViewSubItem
                                objTemplateType.Text = templatetype
                                item.SubItems.Insert(1, desc)
                                item.SubItems.Insert(2, objTemplateType)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddReportsToListView")
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the whole list from storage. It clears the list, then loads and appends the five
    ''' kinds in a fixed order, so rows appear grouped as Grant, Revoke, Copy, ApplyCAP, RevokeCAP.
    ''' It runs on load and again after every successful deletion.
    ''' </summary>
    Public Sub ReloadReports()

        Dim DctGrantItems As New Dictionary(Of String, String)
        Dim DctRevokeItems As New Dictionary(Of String, String)
        Dim dctCopyItems As New Dictionary(Of String, String)
        Dim Dctgrantcap As New Dictionary(Of String, String)
        Dim Dctrevokecap As New Dictionary(Of String, String)

        ' If a loader throws, control jumps to the catch. The list then keeps only the kinds
        ' already appended, and the button and placeholder steps are skipped.
        Try

            ' Clearing first stops a reload from duplicating rows, because AddReportsToListView
            ' only appends.
            lstSavedReports.Items.Clear()
            ' Each of the five loaders is asked for the "Permission Manager" category and returns
            ' name-to-description pairs for one kind. The tag passed alongside is what later
            ' routes the row.
            DctGrantItems = DomainTreeHelpers.LoadSavedReportsforGrant("Permission Manager")
            AddReportsToListView(DctGrantItems, "Grant")
            DctRevokeItems = DomainTreeHelpers.LoadSavedReportsforRevoke("Permission Manager")
            AddReportsToListView(DctRevokeItems, "Revoke")
            dctCopyItems = DomainTreeHelpers.LoadSavedReportsforCopy("Permission Manager")
            AddReportsToListView(dctCopyItems, "Copy")
            Dctgrantcap = DomainTreeHelpers.LoadSavedReportsforApplyCAP("Permission Manager")
            AddReportsToListView(Dctgrantcap, "ApplyCAP")
            Dctrevokecap = DomainTreeHelpers.LoadSavedReportsforRevokeCAP("Permission Manager")
            AddReportsToListView(Dctrevokecap, "RevokeCAP")

            ' Runs while the list holds only real templates, before any placeholder is added. An
            ' empty list therefore disables all three buttons.
            EnableManipulationItems()

            ' The raw dictionaries are passed rather than the list, so the placeholder decision
            ' rests on what storage returned.
            CheckReportExists(DctGrantItems, Dctgrantcap, DctRevokeItems, Dctrevokecap, dctCopyItems)

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ReloadReports")
        End Try
    End Sub
    ''' <summary>
    ''' Adds the NO_REPORT placeholder when all five dictionaries are empty. It then selects the
    ''' first row if that row is a real template, giving Edit, Delete and Details a selection to act
    ''' on.
    ''' </summary>
    Private Sub CheckReportExists(ByVal DctGrantItems As Dictionary(Of String, String), ByVal dctgrantcap As Dictionary(Of String, String), ByVal DctRevokeItems As Dictionary(Of String, String), ByVal dctrevokecap As Dictionary(Of String, String), ByVal dctCopyItems As Dictionary(Of String, String))
        Dim lstItem As ListViewItem
        Dim blnResult As Boolean = False

        ' The test uses dictionary counts, not list rows. A dictionary holding only skipped names
        ' (the unsaved entry or an empty name) counts as non-empty, so the list stays empty, no
        ' placeholder is added and nothing is selected.
        blnResult = (DctGrantItems.Count = 0 And DctRevokeItems.Count = 0 And dctCopyItems.Count = 0 And dctgrantcap.Count = 0 And dctrevokecap.Count = 0)
        If blnResult Then
            lstItem = New ListViewItem
            lstItem.Text = NO_REPORT
            lstSavedReports.Items.Add(lstItem)
        End If

        ' Row 0 is the first Grant template when one exists; otherwise it is the first row of the
        ' next non-empty kind in load order.
        blnResult = (lstSavedReports.Items.Count > 0)
        If blnResult Then
            If Not String.Equals(lstSavedReports.Items(0).Text, NO_REPORT, StringComparison.InvariantCultureIgnoreCase) Then
                lstSavedReports.Items(0).Selected = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Enables Edit, Delete and Details only when row 0 is a real template. An empty list, or one
    ''' showing the placeholder, disables all three.
    ''' </summary>
    Public Sub EnableManipulationItems()
        Try
            If lstSavedReports.Items.Count > 0 AndAlso Not String.Equals(lstSavedReports.Items(0).Text, NO_REPORT, StringComparison.InvariantCultureIgnoreCase) Then
                ' Inside this branch the count is already known to be above zero, so each IIf
                ' yields True and all three buttons end up enabled.
                EditButton.Enabled = CBool(IIf(lstSavedReports.Items.Count > 0, True, False))
                DeleteButton.Enabled = CBool(IIf(lstSavedReports.Items.Count > 0, True, False))
                DetailsButton.Enabled = CBool(IIf(lstSavedReports.Items.Count > 0, True, False))
            Else
                EditButton.Enabled = False
                DeleteButton.Enabled = False
                DetailsButton.Enabled = False
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnableManipulationItems")
        End Try
    End Sub
    ''' <summary>
    ''' Reads a saved template's settings by ReportName through the DomainTreeHelpers Grant getters
    ''' and copies them onto objsavedinformation, along with the report key and name.
    ''' EditGrantReport and EditRevokeReport call it with MObjReportInfo before a rerun. Any failure
    ''' jumps to Err_Handler, is logged, and resumes at Exit_Handler. objsavedinformation is written
    ''' only after every getter has returned, so a failing getter leaves it untouched, while a
    ''' failure during the assignments leaves it partly updated.
    ''' </summary>
    Private Sub LoadSavedSearchInformationForGrantPermissions(ByRef ReportName As String, ByRef objsavedinformation As PermissionManagerinfo)
        On Error GoTo Err_Handler
        Dim arrItems() As Object = Nothing
        Dim strSelectedAceTypes As String = String.Empty
        Dim lstCheckedSharedFolderList As New List(Of String)
        Dim lstCheckedPermissions As New List(Of String)
        Dim lstCheckedAccounts As New List(Of String)
        Dim strApplyonto As String = String.Empty
        Dim applypermvalue As Boolean = False
        Dim blnresetposition As Boolean = False
        Dim addwithexist As Boolean = False
        Dim blnleafposition As Boolean = False
        Dim blnRemoveChildInheritancebyExplicitaces As Boolean = False
        Dim blnAllowInheritance As Boolean = False
        Dim blnCopyInheritance As Boolean = False
        Dim blnRemoveInheritance As Boolean = False
        Dim blnIncludeDescendants As Boolean = False

        ' Repaints the form before the wait cursor is set and the reads begin.
        Me.Refresh()
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Each getter fills the local passed to it. A setting a getter does not fill keeps its
        ' False or empty starting value.
        DomainTreeHelpers.GetSavedShareFolderListforGrant(ReportName, lstCheckedSharedFolderList)
        DomainTreeHelpers.GetSelectedAceListforGrant(ReportName, strSelectedAceTypes)
        DomainTreeHelpers.GetSelectedPermissionsforGrant(ReportName, lstCheckedPermissions)
        DomainTreeHelpers.GetSelectedApplyontooptionforGrant(ReportName, strApplyonto, applypermvalue)
        ' Eight Boolean flags come back from one call, in parameter order. Swapping two arguments
        ' would quietly cross two settings, because all of them share the same type.
        DomainTreeHelpers.GetSelectedApplyRules(ReportName, blnresetposition, blnRemoveChildInheritancebyExplicitaces, blnleafposition, addwithexist, blnAllowInheritance, blnCopyInheritance, blnRemoveInheritance, blnIncludeDescendants)

        'Get selected accounts (user accounts and group accounts)
        lstCheckedAccounts = DomainTreeHelpers.GetSelectedAccountsForGrant(ReportName)
        ''Set the information to Report informtaion structure object
        objsavedinformation.ApplyPermissions = lstCheckedPermissions
        ' The counter stores the last index, not the count: three folders give "2", and no folders
        ' give "-1".
        objsavedinformation.SharedFolderCounter = CStr(lstCheckedSharedFolderList.Count - 1)
        objsavedinformation.GroupsRequired = False
        objsavedinformation.SharedFolderList = lstCheckedSharedFolderList
        objsavedinformation.IsDialogCancelled = False
        objsavedinformation.SelectedAceTypes = strSelectedAceTypes
        objsavedinformation.SelectedApplyonto = strApplyonto
        ' ReportKey comes from the global mGlob.REPORT_ID, the same value the edit routines stamp
        ' on MObjReportInfo before opening their wizard.
        objsavedinformation.ReportKey = mGlob.REPORT_ID
        objsavedinformation.SearchReportName = ReportName
        objsavedinformation.SelectedAccounts = lstCheckedAccounts
        objsavedinformation.ResetAllPermissions = blnresetposition
        objsavedinformation.AddwithExistAccPermissions = addwithexist
        objsavedinformation.ResetExistAccPermissions = blnleafposition
        objsavedinformation.RemoveChildExplicity = blnRemoveChildInheritancebyExplicitaces
        objsavedinformation.IncludeDescendants = blnIncludeDescendants
        objsavedinformation.ApplyImmediate = applypermvalue
        objsavedinformation.AllowInheritance = blnAllowInheritance
        objsavedinformation.CopyInheritance = blnCopyInheritance
        objsavedinformation.RemoveInheritance = blnRemoveInheritance

        ' Unlocks window updating on the normal path. Exit_Handler repeats the call so the error
        ' path unlocks too.
        mGlob.LockWindowUpdate(0)
' Both the normal and the error path end here. The cursor is restored and window updates are
' unlocked, with errors ignored so the cleanup cannot re-enter the handler.
Exit_Handler:
        On Error Resume Next
        If Not IsNothing(arrItems) Then
            arrItems = Nothing
        End If
        Windows.Forms.Cursor.Current = Cursors.Default
        mGlob.LockWindowUpdate(0)
        Exit Sub
Err_Handler:
        ' Logs under its own module and routine labels instead of MODULE_NAME. Resume then clears
        ' the error state and continues at the cleanup.
        Call WriteToLog(Err.Number, Err.Description, "frmARKBuiltinReport", "PrepareFolderPermissionsReport")
        Resume Exit_Handler
    End Sub
    ''' <summary>
    ''' Closes the form only when a row is selected; with no selection the click does nothing.
    ''' </summary>
    Private Sub cmdclose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim slctreport As String = String.Empty
        Try
            If lstSavedReports.SelectedItems.Count > 0 Then
                slctreport = lstSavedReports.SelectedItems(0).Text
                Me.Close()
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdGenerate_Click")
        End Try

    End Sub
    ''' <summary>
    ''' Deletes the selected template after a Yes/No confirmation. The kind in SubItems(2), compared
    ''' ignoring case, picks the removal routine. Grant and Copy have their own table lists,
    ''' ApplyCAP and RevokeCAP pass their tables to RemoveRevokeSearch, and any other kind uses
    ''' RemoveRevokeSearch's default revoke tables. Each removal routine reloads the list itself.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        Dim SearchName As String = String.Empty
        Dim Reporttype As String = String.Empty
        Dim ActionResult As DialogResult = Nothing
        Try
            If lstSavedReports.SelectedItems.Count > 0 Then
                SearchName = lstSavedReports.SelectedItems(0).Text
                ' The placeholder row has no SubItems(2), so reading it here would throw and be
                ' logged. EnableManipulationItems keeps this button disabled while the placeholder
                ' is the first row.
                Reporttype = lstSavedReports.SelectedItems(0).SubItems(2).Text
                ActionResult = (MessageBox.Show("Do you want to delete search " & mGlob.Quotes(SearchName) & "?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question))

                If (ActionResult = DialogResult.Yes) Then
                    If String.Equals(Reporttype, "Grant", StringComparison.InvariantCultureIgnoreCase) Then
                        RemoveGrantSearch(SearchName)
                    ElseIf String.Equals(Reporttype, "Copy", StringComparison.InvariantCultureIgnoreCase) Then
                        RemoveCopySearch(SearchName)
                    ElseIf String.Equals(Reporttype, "ApplyCAP", StringComparison.InvariantCultureIgnoreCase) Then
                        ' Three ApplyCAP tables are cleared instead of the nine revoke defaults;
                        ' ParentWindow is left at its default of Nothing.
                        RemoveRevokeSearch(SearchName, , New String() {"tblApplyCAPSharedFoldersList", "tblCentralPolicyDetails", "tblApplyCAPSearchReports"})
                    ElseIf String.Equals(Reporttype, "RevokeCAP", StringComparison.InvariantCultureIgnoreCase) Then
                        ' Four RevokeCAP tables are cleared, one at a time, in the order listed.
                        RemoveRevokeSearch(SearchName, , New String() {"tblRevokeCAPSharedFoldersList", "tblRevokeCentralPolicyDetails", "tblRevokeCAPOptions", "tblRevokeCAPSearchReports"})
                    Else
                        ' Rows tagged "Revoke", and any tag not matched above, are removed from
                        ' the default revoke tables.
                        RemoveRevokeSearch(SearchName)
                    End If
                End If

            Else
                ' Reached when no row is selected, for example after the user has clicked empty
                ' space in the list and cleared the selection.
                MessageBox.Show("Select any one report from the list of report.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CmdDelete_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every row for SearchName from each Revoke table (or from the tables given, as the
    ''' Apply CAP and Revoke CAP templates give theirs), then rebuilds the list. Tables are
    ''' cleared one at a time. An exception stops the loop with earlier tables already cleared,
    ''' skips the reload and returns False.
    ''' </summary>
    Public Function RemoveRevokeSearch(ByVal SearchName As String, Optional ByVal ParentWindow As IWin32Window = Nothing, Optional ByVal arrTables() As String = Nothing) As Boolean

        Dim ReturnValue As Boolean = False

        Dim arrNTFSAuditorTables() As String, objTable As String
        Try
            ' If() takes arrTables when it is not Nothing, otherwise the nine revoke tables. An
            ' empty array clears nothing but still reloads the list and returns True.
            arrNTFSAuditorTables = If(arrTables, New String() {"tblRevokeSharedFoldersList", "tblRevokeAccountsList", "tblRevokeReportHostInputSettings", "tblRevokeHostsListForObjectEnum", "tblRevokeSelectedAceTypes", "tblRevokeSearchReports", "tblRevokeoptions", "tblRevokeSelectedPermissions", "tblRevokeAccountEnumerationInfo"})
            Dim arrIndex As Integer
            For arrIndex = 0 To arrNTFSAuditorTables.Length - 1

                'Get the current table
                objTable = arrNTFSAuditorTables(arrIndex)

                'Delete the search from each table(Shares, accounts, permissions ... )
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' MDB back end: rows are removed from the named table in the local
                    ' PermissionManager.dat file, filtered on TaskName equal to the search name
                    ' wrapped by mGlob.Quotes.
                    mGlob.Zap(objTable, mGlob.CurrentPath("PermissionManager.dat", True), "[TaskName]=" & mGlob.Quotes(SearchName))
                Else
                    ' SQL back end: the table name gets a "PermissionManager" prefix, so
                    ' tblRevokeSearchReports becomes PermissionManagertblRevokeSearchReports. The
                    ' second argument is built from the local computer name.
                    mGlob.ZapSQLTable("PermissionManager" & objTable, "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & mGlob.Quotes(SearchName))
                End If
            Next

            'Reload reports
            ReloadReports()

            ' Cleared only after every table and the reload have succeeded. On an exception the
            ' flag keeps its value and False is returned.
            IsSearchLoaded = False
            ReturnValue = True
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveSearch")
        End Try

        Return ReturnValue

    End Function
    ''' <summary>
    ''' Deletes every row for SearchName from the ten Grant tables, one table at a time, then
    ''' rebuilds the list and returns True. An exception stops the loop with the earlier tables
    ''' already cleared, skips the reload, is logged, and gives False.
    ''' </summary>
    Public Function RemoveGrantSearch(ByVal SearchName As String, Optional ByVal ParentWindow As IWin32Window = Nothing) As Boolean
        Dim ReturnValue As Boolean = False

        Dim arrNTFSAuditorTables() As String, objTable As String
        Try

            ' Ten tables, each keyed by TaskName. Their order only decides which tables are
            ' already cleared if a later delete fails.
            arrNTFSAuditorTables = New String() {"tblGrantSharedFoldersList", "tblGrantAccountsList", "tblGrantReportHostInputSettings", "tblGrantHostsListForObjectEnum", "tblGrantSelectedAceTypes", "tblGrantSelectedApplyRules", "tblGrantSelectedApplyontoOption", "tblGrantAccountEnumerationInfo", "tblGrantSearchReports", "tblGrantSelectedPermissions"}
            Dim arrIndex As Integer

            For arrIndex = 0 To arrNTFSAuditorTables.Length - 1

                'Get the current table
                objTable = arrNTFSAuditorTables(arrIndex)

                'Delete the search from each table(Shares, accounts, permissions ... )
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' MDB back end: deletes from the table in PermissionManager.dat where TaskName
                    ' equals the quoted search name.
                    mGlob.Zap(objTable, mGlob.CurrentPath("PermissionManager.dat", True), "[TaskName]=" & mGlob.Quotes(SearchName))
                Else
                    ' SQL back end: names take the "PermissionManager" prefix, for example
                    ' PermissionManagertblGrantSearchReports.
                    mGlob.ZapSQLTable("PermissionManager" & objTable, "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & mGlob.Quotes(SearchName))
                End If
            Next

            'Reload reports
            ReloadReports()

            ' Reached only when every delete and the reload have succeeded.
            IsSearchLoaded = False
            ReturnValue = True
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveSearch")
        End Try

        Return ReturnValue
    End Function
    ''' <summary>
    ''' Opens the editor for the selected template's kind, read from SubItems(2). Here the kind is
    ''' compared exactly, which matches because AddReportsToListView writes these same spellings.
    ''' Any other value, including "Revoke", goes to EditRevokeReport. ApplyCAP and RevokeCAP must
    ''' first pass the DAC version check, and Copy in evaluation mode must pass ReportExists.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditButton.Click
        Dim Reporttype As String = String.Empty
        ' The OS major and minor versions are read up front for CheckPrerequisitesforDac, which
        ' reads the build number itself.
        Dim vers As Integer = Environment.OSVersion.Version.Major
        Dim verminor As Integer = Environment.OSVersion.Version.Minor

        Try
            If lstSavedReports.SelectedItems.Count > 0 Then

                Reporttype = lstSavedReports.SelectedItems(0).SubItems(2).Text

                If String.Equals("Grant", Reporttype) Then
                    EditGrantReport()
                ElseIf String.Equals("ApplyCAP", Reporttype) Then
                    ' A failed check has already shown its own message where it gives one, so this
                    ' branch simply returns.
                    If CheckPrerequisitesforDac(vers, verminor) Then
                        EditApplyCAP()
                    Else
                        Exit Sub
                    End If
                ElseIf String.Equals("RevokeCAP", Reporttype) Then
                    If CheckPrerequisitesforDac(vers, verminor) Then
                        RevokeCAP()
                    Else
                        Exit Sub
                    End If
                ElseIf String.Equals("Copy", Reporttype) Then
                    ' In evaluation mode, a Copy template can be edited only while fewer than ten
                    ' Copy runs are recorded. Otherwise the limit message is shown and no wizard
                    ' opens.
                    If gVssEvalType = VSSEvalType.VssEvalTypeEval Then
                        If Not ReportExists() Then
                            MsgBox("This Evaluation version allows you to perform up to a maximum of 10 copy operations during the Evaluation period.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            Exit Sub
                        End If
                        EditCopyReport()
                    Else
                        EditCopyReport()
                    End If

                Else
                    EditRevokeReport()
                End If
            Else
                MessageBox.Show("Select any one report from the list of report.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdEdit_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Counts rows in tblViewReport whose TaskName starts with "&lt;Copy Permissions&gt;", the same
    ''' task name EditCopyReport passes to AddCopyPermisssionReport. It returns True while the count
    ''' is below ten, which is how cmdEdit_Click decides whether another Copy edit is allowed in
    ''' evaluation mode. On Error Resume Next continues past any failure, so an unopened connection
    ''' or recordset ends at the final Return.
    ''' </summary>
    Private Function ReportExists() As Boolean
        On Error Resume Next
        Dim objConnection As Object = Nothing, objRecordset As Object = Nothing
        Dim recordOpen As Boolean = False
        Dim strSQL As String
        Dim Isisexists As Boolean = False
        Dim TotalBuiltinReport As Integer = 0
        Dim StrResource As String = String.Empty

        ' MDB uses a late-bound ADODB connection to the ViewReport database. SQL opens through
        ' mGlob and also fetches a resource prefix that goes in front of the table name.
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            objConnection = CreateObject("ADODB.Connection")
            Isisexists = mGlob.OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("ViewReport"))
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            Isisexists = mGlob.OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"))
            StrResource = StartupHelpers.GObj_DataHandler.GetTableResName("ViewReport")
        End If

        If Isisexists Then
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                objRecordset = CreateObject("ADODB.Recordset")
                ' The % in the Like pattern matches any TaskName that begins with "<Copy
                ' Permissions>". The ORDER BY does not affect the count.
                strSQL = "Select * from [tblViewReport] Where TaskName like '<Copy Permissions>%' ORDER BY Date"
                recordOpen = mGlob.OpenRecordSet(objRecordset, strSQL, objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                strSQL = "Select * from [" & StrResource & "tblViewReport] Where TaskName like '<Copy Permissions>%' ORDER BY Date"
                recordOpen = mGlob.OpenRecordsetEx(objConnection, objRecordset, strSQL)
            End If
            If recordOpen Then
                ' Stops at the tenth row. Nine matching rows count up to 9, reach EOF and give
                ' True; a tenth row makes the count 10 and gives False at once.
                While Not objRecordset.EOF
                    TotalBuiltinReport = TotalBuiltinReport + 1
                    If TotalBuiltinReport >= 10 Then
                        Return False
                    End If
                    objRecordset.MoveNext()
                End While
                Return True
            Else
                ' Reached only when the recordset did not open. The connection is then closed
                ' below, and the function returns its default.
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseRecordset(objRecordset, True)
                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If
        End If

        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            mGlob.CloseConnection(objConnection)
        Else
            mGlob.CloseDBConnectionEx(objConnection)
        End If

        ' The function name is never assigned a value, so this returns False.
        Return ReportExists

    End Function
    ''' <summary>
    ''' Returns True only on Windows 6.2 with build 9200 or 8400. Any other 6.x minor version shows
    ''' a message and returns False. A major version other than 6 exits without a message and
    ''' returns the default False. Example: 6.2 build 9200 gives True, 6.1 gives the message and
    ''' False, and 10.0 gives False with no message.
    ''' </summary>
    Private Function CheckPrerequisitesforDac(ByVal val1 As Integer, ByVal val2 As Integer) As Boolean

        Select Case val1
            Case 6
                Select Case val2
                    Case 2
                        If Environment.OSVersion.Version.Build = 9200 Or Environment.OSVersion.Version.Build = 8400 Then
                            CheckPrerequisitesforDac = True
                        Else
                            MsgBox("The DAC feature can run on either Windows 8 or Windows Sever 2012 computer only.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            CheckPrerequisitesforDac = False
                        End If
                    Case Else
                        MsgBox("The DAC feature can run on either Windows 8 or Windows Sever 2012 computer only.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        CheckPrerequisitesforDac = False
                End Select
                Exit Function
            Case Else
                Exit Function
        End Select
    End Function
    ''' <summary>
    ''' Edits the selected Revoke template in frmRevokePermissionWizard and optionally reruns it.
    ''' The wizard receives a new PermissionManagerinfo and the template name, and every later step
    ''' reads that same object after the wizard closes. Cancel, or IsDialogCancelled set on the
    ''' object, disposes the wizard and stops. Otherwise the user is asked whether to run the
    ''' changes now.
    ''' </summary>
    Private Sub EditRevokeReport()
        Dim SearchName As String = String.Empty
        Dim objselcinfo As New PermissionManagerinfo
        Dim objDlgresult As New DialogResult
        Dim objAnalyser As PermissionAnalyser = Nothing
        Try
            SearchName = lstSavedReports.SelectedItems(0).Text
            Dim frmrev As New frmRevokePermissionWizard

            ' MObjReportInfo is flagged as a search report with the global report ID before the
            ' wizard opens, so the property must already hold an object.
            MObjReportInfo.IsSearchReport = True
            MObjReportInfo.ReportKey = mGlob.REPORT_ID

            frmrev.ManagerSelectionInfoObject = objselcinfo
            frmrev.IsSearchLoaded = True
            frmrev.SearchReportName = SearchName

            objDlgresult = frmrev.ShowDialog()

            ' OrElse skips the flag check once the dialog has returned Cancel.
            If Not (objDlgresult = DialogResult.Cancel OrElse objselcinfo.IsDialogCancelled) Then
                Dim Actionresult As DialogResult = (MessageBox.Show("Search '" & SearchName & "' updated successfully. Do you want to run this Changes now?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question))
                If (Actionresult = DialogResult.Yes) Then

                    objAnalyser = New PermissionAnalyser
                    SearchName = lstSavedReports.SelectedItems(0).Text

                    LoadSavedSearchInformationForGrantPermissions(SearchName, MObjReportInfo)

                    MObjReportInfo.ReportCategory = "Permission Manager"
                    MObjReportInfo.IspermissionReport = True
                    MObjReportInfo.IsSearchReport = True
                    MObjReportInfo.SearchReportName = SearchName

                    objAnalyser = New PermissionAnalyser
                    ' The analyser works on objselcinfo, the object handed to the wizard;
                    ' MObjReportInfo is updated separately above.
                    objAnalyser.BRSelectionInfoObject = objselcinfo

                    'The assets hosts lazy enumeration
                    ValidateNetworkOperation(objselcinfo.SharedFolderList)
                    ' The host check runs first and only warns, so Collect still runs even when a
                    ' share's domain could not be determined.
                    objAnalyser.Collect("RevokeRules")

                    ' The log, status report, details view and stored report all read objselcinfo
                    ' after Collect has returned, in that fixed order.
                    Call mGlob.Revokepermissionlognew("<Revoke permissions>", objselcinfo.SharedFolderList, objselcinfo.SelectedAccounts, objselcinfo.ApplyPermissions, objselcinfo.SelectedAceTypeList, objselcinfo.SelectedApplyonto, objselcinfo.SearchReportName, objselcinfo.SelectedOptions)
                    'Write Report status in the Report List Report the report list the status
                    TaskStatusReport(objselcinfo.IsErrorFreeStatus, objselcinfo.ErrorDescription)

                    ' Shows the applied details modally; AddRevokeReport runs only after the user
                    ' closes that form.
                    LoadAppliedrevokepermssiondetail("<Revoke permission Report>", objselcinfo.SharedFolderList, objselcinfo.SelectedAccounts, objselcinfo.ApplyPermissions, objselcinfo.SelectedAceTypeList, objselcinfo.SelectedApplyonto, objselcinfo.SearchReportName)

                    DomainTreeHelpers.AddRevokeReport("<Revoke permissions>", objselcinfo.SharedFolderList, objselcinfo.SelectedAccounts, objselcinfo.ApplyPermissions, objselcinfo.SelectedAceTypeList, objselcinfo.SelectedApplyonto, objselcinfo.SearchReportName, objselcinfo.SelectedOptions, objselcinfo.IsErrorFreeStatus, objselcinfo.ErrorDescription)

                    objAnalyser = Nothing

                End If
                ' On the accepted path the wizard is closed rather than disposed; on cancel it is
                ' disposed instead.
                objselcinfo = Nothing
                frmrev.Close()
                frmrev = Nothing
            Else
                frmrev.Dispose()
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EditRevokeReport")

        End Try

    End Sub
    ''' <summary>
    ''' Same flow as EditRevokeReport for a Grant template. frmGrantPermissionWizard edits it, and
    ''' on Yes the analyser runs "GrantRules", followed in order by the grant log, status, details
    ''' view and stored Grant report. Grant passes SelectedAceTypes as a string where Revoke passes
    ''' SelectedAceTypeList.
    ''' </summary>
    Private Sub EditGrantReport()
        Dim SearchName As String = String.Empty
        Dim objselcinfo As New PermissionManagerinfo
        Dim objDlgresult As New DialogResult
        Dim objAnalyser As PermissionAnalyser = Nothing
        Try
            SearchName = lstSavedReports.SelectedItems(0).Text
            Dim frmgrant As New frmGrantPermissionWizard
            MObjReportInfo.IsSearchReport = True
            MObjReportInfo.ReportKey = mGlob.REPORT_ID
            frmgrant.ManagerSelectionInfoObject = objselcinfo
            frmgrant.IsSearchLoaded = True
            frmgrant.SearchReportName = SearchName
            objDlgresult = frmgrant.ShowDialog()
            ' Cancel from the dialog, or the cancel flag set on objselcinfo, skips the rerun
            ' prompt and disposes the wizard.
            If Not (objDlgresult = DialogResult.Cancel OrElse objselcinfo.IsDialogCancelled) Then
                Dim Actionresult As DialogResult = (MessageBox.Show("Search '" & SearchName & "' updated successfully. Do you want to run this Changes now?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question))
                If (Actionresult = DialogResult.Yes) Then
                    objAnalyser = New PermissionAnalyser
                    SearchName = lstSavedReports.SelectedItems(0).Text
                    LoadSavedSearchInformationForGrantPermissions(SearchName, MObjReportInfo)

                    MObjReportInfo.ReportCategory = "Permission Manager"
                    MObjReportInfo.IspermissionReport = True
                    MObjReportInfo.IsSearchReport = True
                    MObjReportInfo.SearchReportName = SearchName


                    objAnalyser = New PermissionAnalyser
                    objAnalyser.BRSelectionInfoObject = objselcinfo

                    'The assets hosts lazy enumeration
                    ValidateNetworkOperation(objselcinfo.SharedFolderList)

                    'Grant permissons
                    objAnalyser.Collect("GrantRules")
                    ' Logged under "<Grant permissions>", the same task name used for the stored
                    ' report two steps later.
                    Call mGlob.Grantpermissionlognew("<Grant permissions>", objselcinfo.SharedFolderList, objselcinfo.SelectedAccounts, objselcinfo.ApplyPermissions, objselcinfo.SelectedAceTypes, objselcinfo.SelectedApplyonto, objselcinfo.SearchReportName, objselcinfo.SelectedOptions)
                    'Write Report status in the Report List Report the report list the status
                    TaskStatusReport(objselcinfo.IsErrorFreeStatus, objselcinfo.ErrorDescription)
                    ' Modal: AddGrantReport below waits until the details form is closed.
                    LoadAppliedGrantpermissionsDetail("<Grant permissions Report>", objselcinfo.SharedFolderList, objselcinfo.SelectedAccounts, objselcinfo.ApplyPermissions, objselcinfo.SelectedAceTypes, objselcinfo.SelectedApplyonto, objselcinfo.SearchReportName)
                    DomainTreeHelpers.AddGrantReport("<Grant permissions>", objselcinfo.SharedFolderList, objselcinfo.SelectedAccounts, objselcinfo.ApplyPermissions, objselcinfo.SelectedAceTypes, objselcinfo.SelectedApplyonto, objselcinfo.SearchReportName, objselcinfo.SelectedOptions, objselcinfo.IsErrorFreeStatus, objselcinfo.ErrorDescription)
                    objAnalyser = Nothing
                End If
                objselcinfo = Nothing
                frmgrant.Close()
                frmgrant = Nothing
            Else
                frmgrant.Dispose()
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EditGrantReport")
        End Try

    End Sub
    ''' <summary>
    ''' Checks each UNC path in the list and warns for every share whose host computer's domain
    ''' cannot be determined. It only warns: nothing is returned, and the caller goes on either way.
    ''' The wait cursor is shown during the loop and replaced by the arrow afterward. With no
    ''' handler here, an exception goes to the caller's catch before the cursor is reset.
    ''' </summary>
    Private Sub ValidateNetworkOperation(ByVal hostlist As List(Of String))
        Dim HostName As String = String.Empty
        Dim errMessage As String = String.Empty
        Me.Cursor = Cursors.WaitCursor
        For Each strTargetFolderName As String In hostlist
            ' Only paths from which a computer name can be taken are checked; the others are
            ' skipped without a message.
            If mGlob.GetComputerNameFromUncPath(strTargetFolderName, HostName) Then
                Dim childDomain As String = String.Empty, trustingDomain As String = String.Empty
                Dim unknownError As Object = vbNullString
                ' childDomain is read after the call to decide whether the lookup gave a usable
                ' domain.
                If mGlob.GetComputerDomainName(HostName, Nothing, Nothing, True, Me.Handle.ToInt32, childDomain, trustingDomain, unknownError) Then
                    ' A lookup that succeeds but yields an empty child domain still gets a warning
                    ' for that share.
                    If mGlob.ISEmpty(childDomain) Then
                        MsgBox("Unable to determine the domain to which the computer belongs for the share " & strTargetFolderName, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    End If
                Else
                    errMessage = "An unknown error occurred."
                    ' unknownError starts as vbNullString, which is Nothing, so the generic text
                    ' stays unless the lookup supplied error details.
                    If Not IsNothing(unknownError) Then
                        errMessage = CStr(unknownError(1))
                        unknownError = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs for the share " & strTargetFolderName, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                End If
            End If
        Next
        Me.Cursor = Cursors.Arrow
    End Sub
    ''' <summary>
    ''' Shows the saved settings of the selected template in a SearchSettingsForm. The summary
    ''' loader is chosen from the kind in SubItems(2), ignoring case, and any unmatched kind,
    ''' including "Revoke", uses the revoke summary. The form is created before the selection check,
    ''' so it is created even when nothing is selected.
    ''' </summary>
    Private Sub cmdDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DetailsButton.Click
        Dim detailreport As New SearchSettingsForm
        Dim SearchName As String = String.Empty
        Dim ReportType As String = String.Empty
        Try
            If lstSavedReports.SelectedItems.Count > 0 Then
                SearchName = lstSavedReports.SelectedItems(0).Text
                ReportType = lstSavedReports.SelectedItems(0).SubItems(2).Text

                If String.Equals(ReportType, "Grant", StringComparison.InvariantCultureIgnoreCase) Then
                    detailreport.LoadSearchSummaryforGrant(SearchName)
                    detailreport.ShowDialog()
                    detailreport = Nothing
                ElseIf String.Equals(ReportType, "Copy", StringComparison.InvariantCultureIgnoreCase) Then
                    detailreport.LoadSearchSummaryforCopy(SearchName)
                    detailreport.ShowDialog()
                    detailreport = Nothing
                ElseIf String.Equals(ReportType, "ApplyCAP", StringComparison.InvariantCultureIgnoreCase) Then

                    detailreport.LoadSearchSummaryforApplyCAP(SearchName)
                    detailreport.ShowDialog()
                    detailreport = Nothing
                ElseIf String.Equals(ReportType, "RevokeCAP", StringComparison.InvariantCultureIgnoreCase) Then

                    detailreport.LoadSearchSummaryforRevokeCAP(SearchName)
                    detailreport.ShowDialog()
                    detailreport = Nothing
                Else
                    detailreport.LoadSearchSummaryforRevoke(SearchName)
                    detailreport.ShowDialog()
                    detailreport = Nothing
                End If
            Else
                MessageBox.Show("Select any one report from the list of report.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CmdDetails_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Status updater whose ProcessStart event starts a grant run; showprocessMessage forwards
    ''' status text to it.
    ''' </summary>
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(True)
    ''' <summary>
    ''' Each ProcessStart creates a fresh PermissionAnalyser and calls GrantRules on it; no
    ''' selection object is assigned to that analyser here.
    ''' </summary>
    Private Sub objStatusUpdater_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        Dim objnewanalyser As New PermissionAnalyser
        objnewanalyser.GrantRules()
    End Sub
    Public Sub showprocessMessage(ByVal ProcessMessage As String)
        objStatusUpdater.OnProcessStatusUpdate(ProcessMessage)
    End Sub

    ''' <summary>
    ''' Shows the applied Grant details modally, with the View Log button made visible. Errors are
    ''' logged and the caller carries on.
    ''' </summary>
    Private Sub LoadAppliedGrantpermissionsDetail(ByVal TaskName As String, ByVal SharedFolderList As List(Of String), ByVal objSelectedAccounts As List(Of String), ByVal objApplypermissions As List(Of String), ByVal Acetype As String, ByVal Applyonto As String, ByVal ReportName As String)
        Try
            Dim detailreport As New SearchSettingsForm
            detailreport.LoadAppliedpermissionDetailsforGrant(TaskName, SharedFolderList, objSelectedAccounts, objApplypermissions, Acetype, Applyonto, ReportName)
            detailreport.ViewLogButton.Visible = True
            detailreport.ShowDialog()
            detailreport = Nothing

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadAppliedGrantpermissionsDetail")
        End Try
    End Sub

    ''' <summary>
    ''' Revoke counterpart of the Grant details view; the ACE types arrive as a list rather than the
    ''' Grant string.
    ''' </summary>
    Private Sub LoadAppliedrevokepermssiondetail(ByVal TaskName As String, ByVal SharedFolderList As List(Of String), ByVal objSelectedAccounts As List(Of String), ByVal objApplypermissions As List(Of String), ByVal Acetype As List(Of String), ByVal Applyonto As String, ByVal ReportName As String)
        Dim detailreport As New SearchSettingsForm
        Try
            detailreport.loadAppliedpermissionDetailforRevoke(TaskName, SharedFolderList, objSelectedAccounts, objApplypermissions, Acetype, Applyonto, ReportName)
            detailreport.ViewLogButton.Visible = True
            detailreport.ShowDialog()
            detailreport = Nothing

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CmdDetails_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Edits the selected RevokeCAP template in frmRevokeCAP and, on Yes, reruns it through the
    ''' "RevokeCAPRules" collection. It does not reload saved settings into MObjReportInfo. It
    ''' stores the report before showing the applied details.
    ''' </summary>
    Private Sub RevokeCAP()
        Dim SearchName As String = String.Empty
        Dim objselcinfocap As New PermissionManagerinfo
        Dim objDlgresult As New DialogResult
        Dim objAnalyser As PermissionAnalyser = Nothing
        Try
            SearchName = lstSavedReports.SelectedItems(0).Text
            Dim frmcap As New frmRevokeCAP

            MObjReportInfo.IsSearchReport = True
            MObjReportInfo.ReportKey = mGlob.REPORT_ID

            frmcap.ManagerSelectionInfoObject = objselcinfocap
            frmcap.IsSearchLoaded = True
            frmcap.SearchReportName = SearchName

            objDlgresult = frmcap.ShowDialog()

            ' Cancel, or the cancel flag set by the wizard, disposes frmcap and ends without a
            ' rerun.
            If Not (objDlgresult = DialogResult.Cancel OrElse objselcinfocap.IsDialogCancelled) Then
                Dim Actionresult As DialogResult = (MessageBox.Show("Search '" & SearchName & "' updated successfully. Do you want to run this Changes now?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question))
                If (Actionresult = DialogResult.Yes) Then
                    objAnalyser = New PermissionAnalyser

                    SearchName = lstSavedReports.SelectedItems(0).Text

                    MObjReportInfo.ReportCategory = "Permission Manager"
                    MObjReportInfo.IspermissionReport = True
                    MObjReportInfo.IsSearchReport = True
                    MObjReportInfo.SearchReportName = SearchName

                    objAnalyser = New PermissionAnalyser
                    objAnalyser.BRSelectionInfoObject = objselcinfocap

                    'The assets hosts lazy enumeration
                    ValidateNetworkOperation(objselcinfocap.SharedFolderList)

                    ' The policy name, revoke choices, and subfolder and subfile flags from the
                    ' wizard's object feed both the log and the details view.
                    objAnalyser.Collect("RevokeCAPRules")
                    Call mGlob.RevokeCAPlognew("<Revoke Central Access Policy>", objselcinfocap.SharedFolderList, objselcinfocap.PolicyName, objselcinfocap.RevokeCAP, objselcinfocap.RevokeSpecifiedCAP, objselcinfocap.ApplySubDirs, objselcinfocap.ApplySubFiles, objselcinfocap.SearchReportName)

                    'Write Report status in the Report List Report the report list the status
                    Call TaskStatusReport(objselcinfocap.IsErrorFreeStatus, objselcinfocap.ErrorDescription)

                    ' Stored before the details are shown, so the report is already recorded if
                    ' the details view fails.
                    DomainTreeHelpers.AddRevokeCAPReport("<Revoke Central Access Policy>", objselcinfocap.SharedFolderList, objselcinfocap.PolicyName, objselcinfocap.SearchReportName, objselcinfocap.SelectedOptions, objselcinfocap.IsErrorFreeStatus, objselcinfocap.ErrorDescription)

                    DomainTreeHelpers.LoadAppliedRevokeCAPDetail("<Revoke Central Access Policy Report>", objselcinfocap.SharedFolderList, objselcinfocap.PolicyName, objselcinfocap.RevokeCAP, objselcinfocap.RevokeSpecifiedCAP, objselcinfocap.ApplySubDirs, objselcinfocap.ApplySubFiles, objselcinfocap.SearchReportName)

                    objAnalyser = Nothing
                End If
                objselcinfocap = Nothing
                frmcap.Close()
                frmcap = Nothing
            Else
                frmcap.Dispose()
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EditRevokeCAP")

        End Try


    End Sub
    ''' <summary>
    ''' Edits the selected ApplyCAP template in frmApplyCAP. On Yes it runs the "ApplyCAP"
    ''' collection, logs, writes the status, stores the report and then shows its details, all from
    ''' the wizard's object.
    ''' </summary>
    Private Sub EditApplyCAP()
        Dim SearchName As String = String.Empty
        Dim objselcinfo As New PermissionManagerinfo
        Dim objDlgresult As New DialogResult
        Dim objAnalyser As PermissionAnalyser = Nothing
        Try
            SearchName = lstSavedReports.SelectedItems(0).Text
            Dim frmgrantcap As New frmApplyCAP
            MObjReportInfo.IsSearchReport = True
            MObjReportInfo.ReportKey = mGlob.REPORT_ID
            frmgrantcap.ManagerSelectionInfoObject = objselcinfo
            frmgrantcap.IsSearchLoaded = True
            frmgrantcap.SearchReportName = SearchName
            objDlgresult = frmgrantcap.ShowDialog()

            If Not (objDlgresult = DialogResult.Cancel OrElse objselcinfo.IsDialogCancelled) Then
                Dim Actionresult As DialogResult = (MessageBox.Show("Search '" & SearchName & "' updated successfully. Do you want to run this Changes now?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question))
                If (Actionresult = DialogResult.Yes) Then

                    objAnalyser = New PermissionAnalyser
                    SearchName = lstSavedReports.SelectedItems(0).Text

                    MObjReportInfo.ReportCategory = "Permission Manager"
                    MObjReportInfo.IspermissionReport = True
                    MObjReportInfo.IsSearchReport = True
                    MObjReportInfo.SearchReportName = SearchName


                    objAnalyser = New PermissionAnalyser
                    objAnalyser.BRSelectionInfoObject = objselcinfo

                    'The assets hosts lazy enumeration
                    ValidateNetworkOperation(objselcinfo.SharedFolderList)
                    ' Runs after the host check, using objselcinfo as filled by the wizard.
                    objAnalyser.Collect("ApplyCAP")
                    Call mGlob.ApplyCAPlognew("<Apply Central Access Policy>", objselcinfo.SharedFolderList, objselcinfo.PolicyName, objselcinfo.SelectedOptions, objselcinfo.SearchReportName)
                    'Write Report status in the Report List Report the report list the status
                    Call TaskStatusReport(objselcinfo.IsErrorFreeStatus, objselcinfo.ErrorDescription)

                    DomainTreeHelpers.AddApplyCAPReport("<Apply Central Access Policy>", objselcinfo.SharedFolderList, objselcinfo.PolicyName, objselcinfo.SearchReportName, objselcinfo.SelectedOptions, objselcinfo.IsErrorFreeStatus, objselcinfo.ErrorDescription)
                    DomainTreeHelpers.LoadAppliedApplyCAPDetail("<Apply Central Access Policy Report>", objselcinfo.SharedFolderList, objselcinfo.PolicyName, objselcinfo.SelectedOptions, objselcinfo.SearchReportName)

                    objAnalyser = Nothing

                End If
                objselcinfo = Nothing
                frmgrantcap.Close()
                frmgrantcap = Nothing
            Else
                frmgrantcap.Dispose()
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EditApplyCAP")

        End Try


    End Sub
    ''' <summary>
    ''' Edits the selected Copy template in FrmCopyPermissionsWizard and, on Yes, runs the
    ''' "Copyrules" collection. The log, details and stored report use the source and target folder
    ''' lists and the CopyPermission list view from the wizard's object. The stored task name
    ''' "&lt;Copy Permissions&gt;" matches the prefix ReportExists counts.
    ''' </summary>
    Private Sub EditCopyReport()
        Dim SearchName As String = String.Empty
        Dim objselcinfo As New PermissionManagerinfo
        Dim objDlgresult As New DialogResult
        Dim objAnalyser As PermissionAnalyser = Nothing
        Try
            SearchName = lstSavedReports.SelectedItems(0).Text
            Dim frmcopy As New FrmCopyPermissionsWizard
            MObjReportInfo.IsSearchReport = True
            MObjReportInfo.ReportKey = mGlob.REPORT_ID

            frmcopy.ManagerSelectionInfoObject = objselcinfo
            frmcopy.IsSearchLoaded = True
            frmcopy.SearchReportName = SearchName

            objDlgresult = frmcopy.ShowDialog()
            If Not (objDlgresult = DialogResult.Cancel OrElse objselcinfo.IsDialogCancelled) Then
                Dim Actionresult As DialogResult = (MessageBox.Show("Search '" & SearchName & "' updated successfully. Do you want to run this Changes now?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question))

                If (Actionresult = DialogResult.Yes) Then

                    objAnalyser = New PermissionAnalyser
                    SearchName = lstSavedReports.SelectedItems(0).Text

                    MObjReportInfo.ReportCategory = "Permission Manager"
                    MObjReportInfo.IspermissionReport = True
                    MObjReportInfo.IsSearchReport = True
                    MObjReportInfo.SearchReportName = SearchName


                    objAnalyser = New PermissionAnalyser
                    objAnalyser.BRSelectionInfoObject = objselcinfo

                    'The assets hosts lazy enumeration
                    ValidateNetworkOperation(objselcinfo.SharedFolderList)

                    objAnalyser.Collect("Copyrules")

                    Call mGlob.Copypermissionlognew("<Copy permissions>", objselcinfo.SourceFolderList, objselcinfo.TargetFolderList, objselcinfo.CopyPermission, objselcinfo.SearchReportName, objselcinfo.SelectedOptions)
                    'Write Report status in the Report List Report the report list the status
                    TaskStatusReport(objselcinfo.IsErrorFreeStatus, objselcinfo.ErrorDescription)
                    ' Details are shown modally before the report is stored, as for Grant and
                    ' Revoke.
                    LoadAppliedCopytpermissionsDetail("<Copy permissions Report>", objselcinfo.SourceFolderList, objselcinfo.TargetFolderList, objselcinfo.CopyPermission, objselcinfo.SearchReportName)
                    DomainTreeHelpers.AddCopyPermisssionReport("<Copy Permissions>", objselcinfo.SourceFolderList, objselcinfo.TargetFolderList, objselcinfo.CopyPermission, objselcinfo.SearchReportName, objselcinfo.SelectedOptions, objselcinfo.IsErrorFreeStatus, objselcinfo.ErrorDescription)
                    objAnalyser = Nothing
                End If
                objselcinfo = Nothing
                frmcopy.Close()
                frmcopy = Nothing
            Else
                frmcopy.Dispose()
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EditCopyReport")
        End Try
    End Sub
    ''' <summary>
    ''' Shows the applied Copy details; the permissions are passed as the wizard's ListView rather
    ''' than a list of strings.
    ''' </summary>
    Private Sub LoadAppliedCopytpermissionsDetail(ByVal TaskName As String, ByVal SourceFolderList As List(Of String), ByVal TargetFolderList As List(Of String), ByVal objcopypermissions As ListView, ByVal ReportName As String)
        Dim detailreport As New SearchSettingsForm
        Try
            detailreport.LoadAppliedpermissionDetailsforCopy(TaskName, SourceFolderList, TargetFolderList, objcopypermissions, ReportName)
            detailreport.ViewLogButton.Visible = True
            detailreport.ShowDialog()
            detailreport = Nothing

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadAppliedCopytpermissionsDetail")
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every row for SearchName from the thirteen Copy tables, then reloads the list and
    ''' returns True. An exception partway leaves the earlier tables cleared, skips the reload, is
    ''' logged, and returns False.
    ''' </summary>
    Public Function RemoveCopySearch(ByVal SearchName As String, Optional ByVal ParentWindow As IWin32Window = Nothing) As Boolean

        Dim ReturnValue As Boolean = False
        Dim arrNTFSAuditorTables() As String, objTable As String
        Try
            ' Thirteen tables covering the source and target folders, accounts, owner and index
            ' data, all filtered on TaskName.
            arrNTFSAuditorTables = New String() {"tblCopySourceFoldersList", "tblCopyTargetFoldersList", "tblCopyAccountsList", "tblCopyReportHostInputSettings", "tblCopyHostsListForObjectEnum", "tblCopySelectedAccounts", _
                                                 "tblCopySelectedApplyRules", "tblCopyOwner", "tblCopyAccountEnumerationInfo", "tblCopySearchReports", "tblCopyShareIndex", "tblCopyAccountIndex", "tblCopyCheckedAccounts"}
            Dim arrIndex As Integer
            For arrIndex = 0 To arrNTFSAuditorTables.Length - 1

                'Get the current table
                objTable = arrNTFSAuditorTables(arrIndex)

                'Delete the search from each table(Shares, accounts, permissions ... )
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.Zap(objTable, mGlob.CurrentPath("PermissionManager.dat", True), "[TaskName]=" & mGlob.Quotes(SearchName))
                Else
                    ' SQL names take the "PermissionManager" prefix, for example
                    ' PermissionManagertblCopyOwner.
                    mGlob.ZapSQLTable("PermissionManager" & objTable, "NTFSSecurityManager-" & My.Computer.Name, "[TaskName]=" & mGlob.Quotes(SearchName))
                End If
            Next

            'Reload reports
            ReloadReports()

            IsSearchLoaded = False
            ReturnValue = True
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveSearch")
        End Try

        Return ReturnValue

    End Function
    ''' <summary>
    ''' Plain flag; this form only ever sets it to False, after a successful deletion.
    ''' </summary>
    Public Property IsSearchLoaded() As Boolean
        Get
            Return _isSearchLoaded
        End Get
        Set(ByVal value As Boolean)
            _isSearchLoaded = value
        End Set
    End Property
    ''' <summary>
    ''' Settings object shared across the edit routines. Nothing in this form assigns it, so it must
    ''' be set from outside before any edit runs, or the first flag assignment throws and is logged.
    ''' </summary>
    Public Property MObjReportInfo() As PermissionManagerinfo
        Get
            Return objReportinfo
        End Get
        Set(ByVal value As PermissionManagerinfo)
            objReportinfo = value
        End Set
    End Property
End Class
End Namespace
