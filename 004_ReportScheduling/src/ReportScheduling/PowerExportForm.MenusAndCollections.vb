Imports NTFSManagerCommon
Imports NTFSManagerCommon.mGlob

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Values are compared against gTaskSettings.ScheduledReportCategory; 2 selects permissions
    ''' reports.
    ''' </summary>
    Public Enum ReportCategory As Integer
        BuiltinReportCategory_Unknown = 0
        BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS = 1
        BuiltinReportCategory_PERMISSIONS_REPORTS = 2
    End Enum
    ''' <summary>
    ''' The task schedule type codes kept in TaskSchedule.m_lScheduleType (the numbers
    ''' ArchiveExportForm writes and DomainTreeHelpers' task scheduler code reads).
    ''' </summary>
    Private Enum CScheduleType As Integer
        CScheduleType_Daily = 0
        CScheduleType_Weekly = 1
        CScheduleType_Monthly = 2
        CScheduleType_MonthlyDOW = 3
        CScheduleType_Once = 4
        CScheduleType_OnStartUp = 5
        CScheduleType_OnLogon = 6
        CScheduleType_OnIdle = 7
    End Enum

#Region "Menu handlers for save and load MRU"
    Private Sub OnSavedUserProfileChanged(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles DomainComboBox.SelectedIndexChanged
        Dim objColl As New Dictionary(Of String, List(Of String))
        Try
            If DomainComboBox.Items.Count > 0 Then
                ' Both the placeholder and empty text skip loading, though the remove button state
                ' is still updated.
                If (DomainComboBox.Text.ToString <> "--Select a Profile--") And _
                (DomainComboBox.Text.ToString <> "") Then
                    'KEY: to load user accounts
                    DomainTreeHelpers.GetSavedUserAccounts(DomainComboBox.Text, objColl)
                    'KEY: to add user accounts from profile
                    AddAccountsFromProfile(lvwSelectedAccounts, objColl)
                End If
            End If
            'KEY: to update the state of the remove button
            UpdateRemoveButtonState()
        Catch ex As Exception
            ' Inside a Catch, Err.Number and Err.Description describe the caught exception.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "cboSavedUserProfiiles")
        End Try

    End Sub
    Private Sub OnCreateProfileClick2(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        'KEY: user_profile- to create new user profile
        DomainTreeHelpers.CreateAccountProfile(DomainComboBox)
    End Sub
    Private Sub OnEditProfileClick(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        Dim selectedProfile As String = String.Empty
        Dim strIndex As String = String.Empty
        Try
            If DomainComboBox.Items.Count > 0 Then
                If DomainComboBox.SelectedIndex >= 0 Then
                    ' Entries whose item data is -1 are never opened for editing, even when
                    ' selected.
                    If Not (Compatibility.VB6.Support.GetItemData(DomainComboBox, DomainComboBox.SelectedIndex) = -1) Then
                        selectedProfile = Compatibility.VB6.Support.GetItemString(DomainComboBox, DomainComboBox.SelectedIndex)
                        'KEY: user_profile- to edit the desired profile
                        DomainTreeHelpers.EditAccountProfile(selectedProfile)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "cmdEditUserProf_Click")
        End Try

    End Sub
    Private Sub OnResetClick(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click
        Try
            If lvwSelectedAccounts.Items.Count > 0 Then
                'KEY: to clear the items listview The selected accounts
                lvwSelectedAccounts.Items.Clear()
            End If
            ' This placeholder text is the value OnSavedUserProfileChanged treats as no profile
            ' selected.
            DomainComboBox.Text = "--Select a Profile--"
            ' In any mode other than "Create", stored accounts are reloaded, but only for
            ' permissions reports.
            If Not gTaskSettings.Mode = "Create" Then
                'KEY: to load the accounts of the scheduled task for permissions reports
                If gTaskSettings.ScheduledReportCategory = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                    ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both called
                    ' whatever the back end is; only the chosen result is passed on. This also
                    ' needs a selected report node, or the call throws into the Catch.
                    DomainTreeHelpers.LoadAccountsListForScanProfilePowerExport(lvwSelectedAccounts, Trim(Me.TxtTaskName.Text), tvwReports.SelectedNode.Name, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo"))
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "cmdReset_Click")
        End Try

    End Sub
    Private Sub OnShowProfileTip(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        DomainTreeHelpers.ShowTipForUserProfile(StatusToolTip, DomainComboBox, DomainComboBox)
    End Sub

#End Region

#Region "Collection management"

    ''' <summary>
    ''' Walks the top-level nodes of the share tree, adds each checked, marked node, then searches
    ''' its sub nodes.
    ''' </summary>
    Public Sub CollectSelectedUsers23(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        '''Purpose:
        '''Collect the selected details
        Dim ShareNode As TreeNode
        Dim FolderToScan As String = String.Empty
        Dim imageKey As String = String.Empty
        Dim blnSelected As Boolean = False
        Dim indexOfComaSeparator As Integer = 0
        Try
            For Each ShareNode In trvShareFolder.Nodes
                If (ShareNode IsNot Nothing) And (ShareNode.ImageKey = "checked1") Then
                    imageKey = ShareNode.Tag
                End If
                'KEY: to validate the checked node
                If ShareNode.ImageKey = "checked1" Then
                    FolderToScan = ShareNode.Tag
                    ' Removes every occurrence of the marker and trims. A tag of "*$^&@ C:\Data"
                    ' gives "C:\Data".
                    Dim FolderPath As String = FolderToScan.Replace("*$^&@", "").Trim
                    ' Only tags that begin with the marker are added, and nothing is added once
                    ' the run is cancelled.
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(FolderToScan) AndAlso FolderToScan.StartsWith("*$^&@") Then
                        ' Top-level nodes have no parent folder, so an empty string is passed.
                        AddCollectedUsersToListView(lvwFolders, ShareNode.Text, FolderPath, "")
                    End If
                End If

                'KEY: to search the sub nodes
                SearchSharesSubNodesUsers(ShareNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            'KEY: to write error description to error log file
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Adds this node if it is checked and marked, then does the same for each direct sub node
    ''' before recursing into it. Parent folder text comes from the grandparent node.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers23(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        '''Purpose:
        '''Traverse sub nodes
        Dim SubNode As TreeNode
        Dim FolderToScan As String = String.Empty
        Dim imageKey As String = String.Empty
        Dim blnSelected As Boolean = False
        Dim indexOfComaSeparator As Integer = 0
        Try
            If (PresentNode IsNot Nothing) And (PresentNode.ImageKey = "checked1") Then
                imageKey = PresentNode.Tag
            End If
            'KEY: to validate the checked node
            If PresentNode.ImageKey = "checked1" Then
                FolderToScan = PresentNode.Tag
            End If

            Dim PresentFolderPath As String = FolderToScan.Replace("*$^&@", "").Trim
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(FolderToScan) AndAlso FolderToScan.StartsWith("*$^&@") Then
                ' Uses the grandparent node's text; a node nearer the root has no grandparent,
                ' so an empty string is passed.
                AddCollectedUsersToListView(lvwFolders, PresentNode.Text, PresentFolderPath, If(PresentNode.Parent IsNot Nothing AndAlso PresentNode.Parent.Parent IsNot Nothing, PresentNode.Parent.Parent.Text, ""))
            End If


            'KEY: to validate that more subnoodes are present??
            If PresentNode.Nodes.Count > 0 Then
                'KEY: to search the sub nodes thru recursion
                For Each SubNode In PresentNode.Nodes
                    'KEY: to validate the sub node
                    If Not SubNode Is Nothing Then
                        imageKey = String.Empty
                        imageKey = SubNode.Tag
                        ' Cleared for each sub node so a path from an earlier sibling is never
                        ' reused.
                        FolderToScan = String.Empty
                        'KEY: to validate whether the present node is checked
                        If SubNode.ImageKey = "checked1" Then
                            FolderToScan = SubNode.Tag
                            Dim FolderPath As String = FolderToScan.Replace("*$^&@", "").Trim
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(FolderToScan) AndAlso FolderToScan.StartsWith("*$^&@") Then
                                'KEY: to add parent and sub node account information  to the listview
                                AddCollectedUsersToListView(lvwFolders, SubNode.Text, FolderPath, If(SubNode.Parent IsNot Nothing AndAlso SubNode.Parent.Parent IsNot Nothing, SubNode.Parent.Parent.Text, ""))
                            End If
                        End If
                    End If
                    'KEY: to search sub node through recursion
                    SearchSharesSubNodesUsers(SubNode, blnIsCancelled, blnCollect)
                Next

            End If

        Catch ex As Exception
            'KEY: to write error description to error log file
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "SearchSharesSubNodes")
        End Try
    End Sub


    Private Sub AddCollectedUsersToListView(ByRef lvwList As Windows.Forms.ListView, ByRef strAccount As String, ByRef strFolder As String, ByVal parentFolder As String)
        '''Purpose:
        '''add the collected folder details to listview
        Try
            'KEY: to validate whether the account has already been added
            If DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strAccount) = False Then

                Call AddAccountItem(lvwSelectedAccounts, strAccount, strFolder, parentFolder)

                With lvwSelectedAccounts
                    ' Selects the last row of lvwSelectedAccounts.
                    .Items(lvwSelectedAccounts.Items.Count - 1).Selected = True

                End With

            End If
        Catch ex As Exception
            'KEY: to write error description to error log file
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "AddCollectedUsersToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Next is enabled only while at least one folder remains.
    ''' </summary>
    Private Sub OnRemoveFolderClick(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        'KEY: to remove the selected folder
        RemoveListItem(lvwFolders)
        'KEY: to enable or disable the next button based on folder path count
        cmdNext.Enabled = lvwFolders.Items.Count > 0
    End Sub

    ''' <summary>
    ''' Removes every selected item, then selects a neighbour of the last removed position so the
    ''' list keeps a selection.
    ''' </summary>
    Public Sub RemoveListItem(ByRef lvFolder As ListView)
        '''Purpose:
        '''Removes the selected items from listview
        Dim item As ListViewItem
        Dim x As Integer = 0
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                'KEY: Remove all the selected items.
                For Each item In lvFolder.SelectedItems
                    'KEY: to get the index of selected item
                    x = item.Index
                    lvFolder.Items.Remove(item)
                Next
            End If
            If lvFolder.Items.Count > 0 Then
                If Not x = -1 Then
                    'KEY: if the item is not last item
                    If x < (lvFolder.Items.Count) Then
                        lvFolder.Items(x).Selected = True
                    Else
                        lvFolder.Items(x - 1).Selected = True
                    End If
                Else
                    ' Selects the last item when x is -1.
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            'KEY: to enable or disable the remove button
            Me.ResetButton.Enabled = (Me.lvwFolders.Items.Count > 0)
        Catch ex As Exception
            'KEY: to write error description to error log file
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "RemoveListItem")
            'KEY: to select the last item
            If lvFolder.Items.Count > 0 Then
                ' After a failure the last item is selected, so the list is not left without a
                ' selection.
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same removal as RemoveListItem, but no item is reselected afterwards.
    ''' </summary>
    Public Sub RemoveListItem_y(ByRef lvFolder As ListView)
        '''Purpose:
        '''Removes the selected items from listview
        Dim item As ListViewItem
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                'KEY: Remove all the selected items.
                For Each item In lvFolder.SelectedItems
                    lvFolder.Items.Remove(item)
                Next
            End If
            'KEY: to enable or disable the remove button
            Me.ResetButton.Enabled = (Me.lvwFolders.Items.Count > 0)
        Catch ex As Exception
            'KEY: to write error description to error log file
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "RemoveListItem")
        End Try
    End Sub

#End Region

End Class
End Namespace
