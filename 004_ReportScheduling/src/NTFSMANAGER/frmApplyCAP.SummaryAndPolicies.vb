' Backs a central access policy wizard form. It records search-report tasks in either an Access or
' a SQL database, and it lists the shared paths, policy and options the user has chosen. Policies
' load when HelpLinkLabel starts the "CollectCAP" process. OnProcessStarted receives it and calls
' CollectAvailableCentralPolicy, which finds a domain controller from the first ItemListView entry
' and fills TypeComboBox. Picking a rule node in TreeView repeats that lookup and fills the notes,
' extra-text and result views for that rule within the chosen policy. Emptying ItemListView resets
' these controls and re-enables the link so policies can be collected again.
Imports NTFSManagerCommon
Imports DynamicAccessControl
Imports Pelvera.Windows.Application.UI
Imports ReportScheduling


Namespace NTFSMANAGER
Partial Public Class frmApplyCAP
    Inherits System.Windows.Forms.Form

#Region "Variables"
    ''' <summary>
    ''' Cleared and then replaced by the result of GetallavailableCAP each time policies are
    ''' collected.
    ''' </summary>
    Private _availableCaps As List(Of String)
    ''' <summary>
    ''' Rules with their permissions, fetched again on each rule selection and handed to
    ''' FindPolicyEntry.
    ''' </summary>
    Private _capsWithPermissions As List(Of String)
    ''' <summary>
    ''' Condition lines for the selected rule; cleared at each tree selection before being replaced.
    ''' </summary>
    Private _capConditions As List(Of String)
    Private _capDescriptions As List(Of String)
    ''' <summary>
    ''' The condition lines joined with vbCrLf, shown in NotesTextBox; reset to empty at each tree
    ''' selection.
    ''' </summary>
    Private _conditionsText As String
    Private _descriptionsText As String
#End Region

    ''' <summary>
    ''' Deletes any row with the same TaskName before inserting one new row with four fields, so
    ''' saving a task name again replaces its record instead of adding a duplicate. Errors are
    ''' logged and not rethrown, so the caller gets no sign of failure.
    ''' </summary>
    Private Sub SaveReportDetails(ByVal sTaskName As String, ByVal sDescription As String, ByVal sType As String, ByVal sShareprofile As String)
        'This procedure saves the current Search Report along with Available Profile

        Dim cnnADO As Object = Nothing
        Dim rsADO As Object = Nothing
        Dim bConnection As Boolean = False
        Dim bRecordSet As Boolean = False

        Try

            'Sets a Connection Object With Connection String
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                'ACCESS
                Call mGlob.Zap("tblApplyCAPSearchReports", StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(sTaskName))
                ' On Access a late-bound ADODB connection is created here; the SQL branch hands a
                ' Nothing cnnADO to OpenDBConnectionEx instead.
                cnnADO = CreateObject("ADODB.Connection")
                bConnection = mGlob.OpenConnection(cnnADO, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            Else
                'SQL
                Call mGlob.ZapSQLTable("[PermissionManagertblApplyCAPSearchReports]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(sTaskName))
                bConnection = mGlob.OpenDBConnectionEx(cnnADO, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If

            If bConnection = True Then
                'Checks for the Connection to take place
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    'ACCESS
                    rsADO = CreateObject("ADODB.Recordset")
                    'Opens a Recordset Object
                    bRecordSet = mGlob.OpenRecordSet(rsADO, "Select * from [tblApplyCAPSearchReports] where 1=2", cnnADO, DomainTreeHelpers.CursorType.adOpenForwardOnly, _
                                DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    'SQL
                    bRecordSet = mGlob.OpenRecordsetEx(cnnADO, rsADO, "Select * from [PermissionManagertblApplyCAPSearchReports] where 1=2")
                End If

                ' Both queries use "where 1=2", so the recordset has no rows and only provides an
                ' updatable shape of the table for AddNew.
                If bRecordSet = True Then
                    'For Inserting Records
                    'Search Report Details
                    Err.Clear()
                    If Err.Number = 0 Then
                        'Create an AddNew to Add Records
                        rsADO.AddNew()

                        ' Record Added to TaskName Field
                        rsADO("TaskName") = sTaskName
                        ' Record Added to Description Field
                        rsADO("Description") = sDescription
                        ' Record Added to TYPE Field
                        rsADO("TYPE") = sType
                        'Record Added to ShareProfile
                        rsADO("ShareProfile") = sShareprofile

                        ' Save the Record To the TblSearchReports
                        rsADO.Update()
                    End If

                    ' The recordset is closed before its connection, using the same Access or SQL
                    ' helper family that opened them.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        'ACCESS
                        Call mGlob.CloseRecordset(rsADO, True)
                        Call mGlob.CloseConnection(cnnADO)
                    Else
                        'SQL
                        Call mGlob.CloseRecordsetEx(rsADO)
                        Call mGlob.CloseDBConnectionEx(cnnADO)
                    End If
                Else
                    ' If no recordset was opened, only the connection needs closing.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        'ACCESS
                        Call mGlob.CloseConnection(cnnADO)
                    Else
                        'SQL
                        Call mGlob.CloseDBConnectionEx(cnnADO)
                    End If
                End If
            End If

        Catch exp As Exception
            ' Inside a Catch, the Err object holds the caught exception's number and message,
            ' which are passed to the log.
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "SaveReportDetails")
        End Try
    End Sub

#Region "Selection Summary"

    ''' <summary>
    ''' Rebuilds the summary text from scratch: bold headings, then normal lines for the shared
    ''' paths, the policy name and any checked options.
    ''' </summary>
    Private Sub LoadSelectionSummary()
        'This procedure is used to show the summary of the selected shared paths,
        'the central access policy and the selected options.

        Dim iLoop1 As Integer
        Dim iTotalShareFolder As Integer
        Dim sLine As String

        Try

            Dim sSourceShareFile As String = Nothing
            Dim sShareLevelAdded As String = Nothing
            Dim sFolderLevelAdded As String = Nothing
            Dim sFileLevelAdded As String = Nothing
            Dim sLine2 As String = Nothing
            Dim sLine3 As String = Nothing

            'Clear the Selection Summary Text box
            DescriptionRichTextBox.Clear()

            'append Blank Line
            Call DomainTreeHelpers.MakeBold(vbCrLf, DescriptionRichTextBox)


            'Source Share/files Information
            Call DomainTreeHelpers.MakeBold("Shared folder(s)/file(s):" & vbCrLf, DescriptionRichTextBox)
            ' Several paths are numbered from 1, for example items "a" and "b" become "1. a" and
            ' "2. b". A single path is shown unnumbered with one leading space.
            If ItemListView.Items.Count > 1 Then
                'If List contains more than 1 Item
                iTotalShareFolder = ItemListView.Items.Count - 1
                ' iTotalShareFolder is the last index, so the inclusive loop visits every item.
                For iLoop1 = 0 To (iTotalShareFolder)
                    sLine = ItemListView.Items(iLoop1).Text
                    ' Add the Task Information to the Selection Panel
                    Call DomainTreeHelpers.MakeNormal(iLoop1 + 1 & "." & Space(1) & sLine & vbCrLf, DescriptionRichTextBox)
                Next
            Else
                sLine = ItemListView.Items(0).Text
                Call DomainTreeHelpers.MakeNormal(Space(1) & sLine & vbCrLf, DescriptionRichTextBox)
            End If

            'append Blank Line
            Call DomainTreeHelpers.MakeBold(vbCrLf, DescriptionRichTextBox)


            'Add the Central Access Policy information
            Call DomainTreeHelpers.MakeBold("Central Access Policy Name:" & vbCrLf, DescriptionRichTextBox)

            ' Uses whatever text the combo shows, including the "No Central Access Policy" text
            ' set when the list is emptied.
            Call DomainTreeHelpers.MakeNormal(Space(1) & TypeComboBox.Text & vbCrLf, DescriptionRichTextBox)

            'Now Add the Selected Options information
            If EnableCheckBox.Checked = True Or OptionCheckBox.Checked = True Then
                'append Blank Line
                Call DomainTreeHelpers.MakeBold(vbCrLf, DescriptionRichTextBox)

                ' The heading appears only when at least one option box is checked, and each
                ' checked box then adds its own caption line.
                Call DomainTreeHelpers.MakeBold("Selected Options:" & vbCrLf, DescriptionRichTextBox)
                If EnableCheckBox.Checked = True Then
                    Call DomainTreeHelpers.MakeNormal(Space(1) & EnableCheckBox.Text & vbCrLf, DescriptionRichTextBox)
                End If
                If OptionCheckBox.Checked = True Then
                    Call DomainTreeHelpers.MakeNormal(Space(1) & OptionCheckBox.Text & vbCrLf, DescriptionRichTextBox)
                End If

            End If

        Catch exp As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "LoadSelectionSummary")
        End Try
    End Sub

#End Region

#Region "Central Access Policy"

    ''' <summary>
    ''' Finds the domain controller for the first listed path, fetches the available and applicable
    ''' policies from it and puts each applicable policy name in TypeComboBox.
    ''' </summary>
    Private Sub CollectAvailableCentralPolicy()
        'This procedure collects the available central access Policy from the Domain and Add it to Combo box list
        Dim objReports As Object
        Dim arr As Collections.Generic.List(Of String)
        Dim strSplitArr() As String
        Dim sItem As String

        Try

            arr = New Collections.Generic.List(Of String)
            ' The lists and combo are cleared first so repeated collections do not pile up
            ' duplicate entries.
            _availableCaps.Clear()
            _applicableCaps.Clear()
            TypeComboBox.Items.Clear()
            objStatusUpdater.OnProcessStatusUpdate("Collecting Available Central Access Policies...")

            'Retrieves Computer'sName
            Call mGlob.GetComputerNameFromUncPath(ItemListView.Items(0).Text, _computerName)

            'Create a New NTFSMANAGER Class
            objReports = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")
            objReports.WndHandle = 0
            ' Only the first listed item, its path and its second column, decides which domain
            ' controller is queried; AssignedDomainController is passed in as the target of this
            ' lookup.
            objReports.GetDCName(ItemListView.Items(0).SubItems(1).Text, ItemListView.Items(0).Text, Me.AssignedDomainController)
            'Release the Class Object
            objReports = Nothing

            ' Removes every "\\" and the surrounding spaces so the services get a bare name, for
            ' example "\\dc01 " becomes "dc01".
            Me.AssignedDomainController = Me.AssignedDomainController.Replace("\\", "").Trim

            _availableCaps = _accessControlService.GetallavailableCAP(Me.AssignedDomainController)

            _applicableCaps = _accessControlService.GetallapplicableCAP(Me.AssignedDomainController)

            ' Each entry is split on "#" and only the first segment is shown. For example,
            ' "PolicyA#more" shows "PolicyA", and an entry without "#" is shown whole.
            For Each sItem In _applicableCaps
                strSplitArr = Split(sItem, "#")
                'add the central polcies
                TypeComboBox.Items.Add(strSplitArr(0))
            Next

            ' The link is disabled only after a successful load. On an exception these lines are
            ' skipped, so the link stays usable for another try.
            HelpLinkLabel.Enabled = False
            TypeComboBox.Enabled = True
        Catch exp As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "CollectAvailableCentralPolicy")
            ' An exact "Access is denied" message, in any letter case, is shown to the user as is;
            ' every other failure gets the generic message.
            If Not String.Equals(exp.Message.ToString(), "Access is denied", StringComparison.InvariantCultureIgnoreCase) Then
                MsgBox("Unable to collect available central access policies.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Else
                MsgBox(exp.Message.ToString(), MsgBoxStyle.Exclamation, "NTFS Security Manager")
            End If
        End Try
    End Sub

#End Region

    Private Sub OnCollectCapLinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles HelpLinkLabel.LinkClicked
        Try
            ' Raises the "CollectCAP" process, which OnProcessStarted maps to
            ' CollectAvailableCentralPolicy.
            objStatusUpdater.StartProcess(Nothing, "CollectCAP", Nothing)
            ' Preselects the first policy only when there is more than one; with exactly one
            ' policy nothing is selected here.
            If TypeComboBox.Items.Count > 1 Then
                TypeComboBox.SelectedItem = TypeComboBox.Items(0)
            End If

        Catch exp As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "StartProcess")
        End Try
    End Sub

#Region "Status update"

    Private Sub OnProcessStarted(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        'perform your work in this event
        objStatusUpdater.MarqueeStyle = True
        ' Dispatches by process name after switching the status display to marquee; names other
        ' than "CollectCAP" do nothing.
        Select Case e.ProcessName
            Case "CollectCAP"
                Call CollectAvailableCentralPolicy()
        End Select
    End Sub
#End Region


#Region "get CAR Details"

    ''' <summary>
    ''' Collapsing any tree node empties the three detail views but leaves the tree selection as it
    ''' is.
    ''' </summary>
    Private Sub ClearCapDetails(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView.AfterCollapse
        ResultListView.Items.Clear()
        NotesTextBox.Clear()
        ExtraTextBox.Clear()
    End Sub


    ''' <summary>
    ''' Fills the detail views for a selected rule node: its conditions go to NotesTextBox, its
    ''' descriptions to ExtraTextBox, and its permission entry is looked up by FindPolicyEntry.
    ''' </summary>
    Private Sub OnCapTreeSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView.AfterSelect
        'This procedure shows the conditions, description and permissions of the selected central access rule
        'Declare the Variables
        Dim objReports As Object
        Dim arr As Collections.Generic.List(Of String)
        Dim sItem As String
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            _conditionsText = String.Empty
            _descriptionsText = String.Empty
            ResultListView.Items.Clear()
            _capConditions.Clear()
            _capDescriptions.Clear()

            ' Only nodes whose ImageKey is "Rule" load details; selecting any other node just
            ' clears the views.
            If TreeView.SelectedNode.ImageKey = "Rule" Then
                'if selected node is child node
                Call mGlob.GetComputerNameFromUncPath(ItemListView.Items(0).Text, _computerName)

                'Create a New NTFSMANAGER Class
                objReports = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")

                objReports.WndHandle = 0
                ' The domain controller is resolved again on every rule selection, from the first
                ' listed item as in CollectAvailableCentralPolicy.
                objReports.GetDCName(ItemListView.Items(0).SubItems(1).Text, ItemListView.Items(0).Text, Me.AssignedDomainController)

                'Release the Class Object
                objReports = Nothing

                Me.AssignedDomainController = Me.AssignedDomainController.Replace("\\", "").Trim
                ' The queries are keyed by domain controller, rule name and the policy selected in
                ' TypeComboBox. With no policy selected, SelectedItem is Nothing, ToString throws,
                ' and the catch logs it.
                _capConditions = _accessControlService.GetAvailableCARcondition(Me.AssignedDomainController, TreeView.SelectedNode.Text, TypeComboBox.SelectedItem.ToString)
                _capDescriptions = _accessControlService.GetAvailableCARdescription(Me.AssignedDomainController, TreeView.SelectedNode.Text, TypeComboBox.SelectedItem.ToString)
                For Each sItem In _capConditions

                    ' Joins the lines with vbCrLf and no separator before the first, for example
                    ' "A" and "B" become "A", a line break, then "B". A first item that is empty
                    ' leaves the text empty, so the next item is added without a separator.
                    If Not _conditionsText = String.Empty Then
                        _conditionsText = _conditionsText & vbCrLf & sItem.ToString
                    Else
                        _conditionsText = sItem.ToString
                    End If
                Next

                NotesTextBox.Clear()
                NotesTextBox.Text = _conditionsText

                For Each sItem In _capDescriptions

                    ' Same joining rule as for the conditions, applied to the description lines.
                    If Not _descriptionsText = String.Empty Then
                        _descriptionsText = _descriptionsText & vbCrLf & sItem.ToString
                    Else
                        _descriptionsText = sItem.ToString
                    End If
                Next

                ExtraTextBox.Clear()

                ExtraTextBox.Text = _descriptionsText

                ' Fetches the rules with permissions for the whole domain controller;
                ' FindPolicyEntry then picks the entry that matches the selected node's text.
                _capsWithPermissions = _accessControlService.GetallAvailableCARwithpermissions(Me.AssignedDomainController)

                Call FindPolicyEntry(_capsWithPermissions, TreeView.SelectedNode.Text)
            Else
                ResultListView.Items.Clear()
                NotesTextBox.Clear()
                ExtraTextBox.Clear()
            End If
            System.Windows.Forms.Cursor.Current = Cursors.Default
        Catch exp As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "GetCARDetails")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Disables the remove button whenever an item is drawn while the list is empty.
    ''' </summary>
    Private Sub UpdateRemoveButtonOnDraw(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewItemEventArgs) Handles ItemListView.DrawItem
        If ItemListView.Items.Count = 0 Then
            StepFourButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Entering the list enables the remove button even when nothing is selected; RemoveTargetItem
    ''' handles that case.
    ''' </summary>
    Private Sub EnableRemoveButton(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemListView.Enter
        'Enable the Remove Button
        StepFourButton.Enabled = True
    End Sub

#Region "Remove Share Path"

    ''' <summary>
    ''' Removes the selected paths and keeps a nearby item selected. When the list becomes empty, it
    ''' resets the policy, tree and detail controls.
    ''' </summary>
    Private Sub RemoveTargetItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles StepFourButton.Click
        'This procedure removes the Selected Item from the List Box
        Dim lvwSharePathSel As ListViewItem
        Dim iIndex As Integer = 0

        Try

            If ItemListView.SelectedItems.Count > 0 Then
                For Each lvwSharePathSel In ItemListView.SelectedItems
                    ' Retrieve the Current Index
                    iIndex = lvwSharePathSel.Index
                    ' After removal the item that moved into the freed index is selected, or the
                    ' new last item if the removed one was last. For example, removing index 2 of
                    ' 3 leaves 2 items, so index 1 is selected.
                    ItemListView.Items.Remove(lvwSharePathSel)
                    If ItemListView.Items.Count > 0 Then
                        If ItemListView.Items.Count > iIndex Then
                            ' Select The Control
                            ItemListView.Items(iIndex).Selected = True
                        Else
                            ItemListView.Items(ItemListView.Items.Count - 1).Selected = True
                        End If
                    End If

                Next
            Else
                ' With no selection, nothing is removed and the last item is selected instead.
                If ItemListView.Items.Count > 0 Then
                    ItemListView.Items(ItemListView.Items.Count - 1).Selected = True
                End If
            End If
            ' An empty list leaves nothing to resolve a domain controller from, so the policy
            ' combo is disabled with placeholder text. The collect link is re-enabled, and the
            ' tree and detail views are cleared.
            If ItemListView.Items.Count = 0 Then
                SelectionComboBox.Text = "--Select a Profile--"
                TypeComboBox.Items.Clear()
                TypeComboBox.Text = "No Central Access Policy"
                TypeComboBox.Enabled = False
                HelpLinkLabel.Enabled = True
                TreeView.Nodes.Clear()
                ResultListView.Items.Clear()
                NotesTextBox.Clear()
                ExtraTextBox.Clear()
            End If

        Catch exp As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "RemoveTargetItem")
            ' After a logged failure the last remaining item is reselected so the list still has a
            ' selection.
            If ItemListView.Items.Count > 0 Then
                ItemListView.Items(ItemListView.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub

#End Region


#Region "Validate SearchReport"

    ''' <summary>
    ''' Returns True only when the count query runs and finds zero rows for the task name. An
    ''' existing row gives False, and so does a failed connection or an exception, because
    ''' bFieldCount starts as False.
    ''' </summary>
    Private Function IsValidSearchReport(ByVal sTaskName As String) As Boolean
        'This procedure checks the Task Name Exists or not in the Table
        'If it does not exist return True (or) False

        Dim cnnADO As Object = Nothing
        Dim rsADO As Object = Nothing
        Dim bConnection As Boolean = False
        Dim bRecordSet As Boolean = False
        Dim bFieldCount As Boolean = False
        Dim strTableResName As String = String.Empty

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                'ACCESS
                cnnADO = CreateObject("ADODB.Connection")
                bConnection = mGlob.OpenConnection(cnnADO, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
                If bConnection = True Then
                    'Retrieve the total number of records added to the table
                    rsADO = CreateObject("ADODB.Recordset")
                    ' Counts the rows that match the quoted task name; only the FldCount value is
                    ' read.
                    rsADO = cnnADO.Execute("Select count(*) as FldCount from [tblApplyCAPSearchReports] where [TaskName]=" & mGlob.Quotes(sTaskName))
                    ' A nonzero state is treated as an open recordset before the count is read.
                    If rsADO.state Then
                        If rsADO("FldCount").Value = 0 Then
                            bFieldCount = True
                        ElseIf rsADO("FldCount").Value > 0 Then
                            bFieldCount = False
                        End If
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseRecordset(rsADO, True)
                Else
                    Call mGlob.CloseRecordsetEx(rsADO)
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    'ACCESS
                    Call mGlob.CloseConnection(cnnADO)
                Else
                    'SQL
                    Call mGlob.CloseDBConnectionEx(cnnADO)
                End If
            Else
                bConnection = mGlob.OpenDBConnectionEx(cnnADO, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                ' On SQL the table name is prefixed by GetTableResName; for example, a prefix "X"
                ' gives "[XtblApplyCAPSearchReports]".
                strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager")
                If bConnection = True Then
                    rsADO = CreateObject("ADODB.Recordset")
                    rsADO = cnnADO.Execute("Select count(*) as FldCount from [" & strTableResName & "tblApplyCAPSearchReports] where [TaskName]=" & mGlob.Quotes(sTaskName))

                    If rsADO.state Then
                        If rsADO("FldCount").Value = 0 Then
                            bFieldCount = True
                        ElseIf rsADO("FldCount").Value > 0 Then
                            bFieldCount = False
                        End If
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    Call mGlob.CloseRecordset(rsADO, True)
                Else
                    Call mGlob.CloseRecordsetEx(rsADO)
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    'ACCESS
                    Call mGlob.CloseConnection(cnnADO)
                Else
                    'SQL
                    Call mGlob.CloseDBConnectionEx(cnnADO)
                End If
            End If

        Catch exp As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "IsValidSearchReport")
        End Try

        Return bFieldCount
    End Function

#End Region

#Region "ToolTip"
    ''' <summary>
    ''' Reconfigures the shared PrimaryToolTip on every call, so the title and icon from the last
    ''' call stay until the next one. The tip is shown for 10000 ms, that is 10 seconds, at the
    ''' given control.
    ''' </summary>
    Private Sub ShowBalloonTip(ByVal sMessage As String, ByRef ctrlName As IWin32Window, Optional ByVal sTitle As String = "", _
Optional ByRef oIcon As ToolTipIcon = ToolTipIcon.None)
        With PrimaryToolTip
            .ToolTipTitle = sTitle
            .ToolTipIcon = oIcon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(sMessage, ctrlName, 10000)
        End With
    End Sub

    ''' <summary>
    ''' Shows the UNC path format help next to PageNameTextBox when OptionsButton is clicked.
    ''' </summary>
    Private Sub ShowAddSourceTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionsButton.Click
        'Give an ToolTip info to User
        Call ShowBalloonTip("Add source shared folder/file UNC path to the list" & vbNewLine &
          "The share UNC path " & vbNewLine & " should be in the format '\\ComputerName\SharedFolder'" & vbNewLine & vbNewLine & _
          "Example. " & vbNewLine & "\\fs01.example\sample folder" & vbNewLine & "\\fs02.example\test folder" & vbNewLine, _
          Me.PageNameTextBox, "Add UNC share path", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Profile help is delegated to the shared helper, with SelectionComboBox as the tip's anchor.
    ''' </summary>
    Private Sub ShowProfileTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Call DomainTreeHelpers.ShowTipForUserProfile(Me.SecondaryToolTip, Me.SelectionComboBox, Me.SelectionComboBox)
    End Sub

    ''' <summary>
    ''' Shows the import file format, one UNC share path per line, next to ItemListView when
    ''' ExportButton is clicked.
    ''' </summary>
    Private Sub ShowImportTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportButton.Click
        'Give an ToolTip info to User
        Call ShowBalloonTip("The file should contain the UNC sharepath" & vbNewLine & _
          "in the format '\\ComputerName\SharedFolder' with each entry in a separate line." & vbNewLine & vbNewLine & _
          "Example. " & vbNewLine & "\\fs02.example\sample folder" & vbNewLine & "\\fs01.example\test folder" & vbNewLine _
          , Me.ItemListView, "Import UNC sharepaths list", ToolTipIcon.Info)
    End Sub
#End Region

End Class
End Namespace
