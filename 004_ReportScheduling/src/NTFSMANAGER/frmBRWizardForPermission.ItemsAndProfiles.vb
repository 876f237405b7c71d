' Manages the wizard's folder, account and saved-profile lists. It adds rows to these lists,
' removes the selected rows, and loads the accounts of a saved profile into lvwSelectedAccounts.
' Folder rows get two extra columns from ReportScheduling.SharedFolderOptions: whether subfolders
' are included, and the depth. Removing rows keeps a selection where possible and sets
' ShowFoldersButton.Enabled from lvwFolders. Profile creation, editing, tooltips and account
' loading are handed to DomainTreeHelpers, and every handler sends any exception to WriteToLog.
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32
Imports System.io
Imports System.security.AccessControl
Imports System.Windows.Forms.ListView
Imports System.Security.Principal
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon
Imports NTFSMANAGER.mGlobals
Imports System.Management

Namespace NTFSMANAGER
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Adds a row only if no row has the lower-cased name as its key, so names differing only in
    ''' case count as duplicates. ResultString becomes the row's image key. A new row starts with
    ''' one sub-item, the name, so the Else branches insert the columns. Column 1 gets the
    ''' IncludeSubFolders flag as text, such as "True". Column 2 gets the depth, where level 3 shows
    ''' "3" and level 0 shows "All". New rows are checked.
    ''' </summary>
    Private Sub AddUserItemToListView(ByRef LView As ListView, ByRef UserName As String, ByVal ResultString As String)
        Try
            If LView Is Nothing = False Then
                Err.Clear()
                Dim objItem As ListViewItem
                objItem = LView.Items(LCase(UserName))
                If objItem Is Nothing Then
                    objItem = LView.Items.Add(LCase(UserName), UserName, ResultString)
                    Dim IncludeSubFolder As Boolean
                    Dim SubFolderLevel As Short
                    Err.Clear()
                    ' SharedFolderOptions is keyed by the folder name and supplies that folder's
                    ' subfolder settings.
                    Dim ObjSource As New ReportScheduling.SharedFolderOptions
                    ObjSource.SharedFolderName = UserName
                    IncludeSubFolder = ObjSource.IncludeSubFolders
                    SubFolderLevel = ObjSource.SubFolderLevel
                    ObjSource = Nothing
                    If objItem.SubItems.Count > 1 Then
                        objItem.SubItems(0).Text = CStr(IncludeSubFolder)
                    Else
                        objItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(IncludeSubFolder)))
                    End If
                    If SubFolderLevel = 0 Then
                        If objItem.SubItems.Count > 2 Then
                            objItem.SubItems(1).Text = "All"
                        Else
                            objItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If objItem.SubItems.Count > 2 Then
                            objItem.SubItems(1).Text = CStr(SubFolderLevel)
                        Else
                            objItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(SubFolderLevel)))
                        End If
                    End If
                    objItem.Checked = True

                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "AddCollectedUsersToListview")
        End Try

    End Sub


    ''' <summary>
    ''' Whatever list is passed in, the duplicate check, the add and the selection all act on
    ''' lvwSelectedAccounts.
    ''' </summary>
    Private Sub AddSelectedAccount(ByRef LView As ListView, ByRef UserName As String, ByRef UserDomain As String, ByVal ResultString As String)
        Try
            If DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, UserName) = False Then

                AddAccountItem(lvwSelectedAccounts, UserName, UserDomain, ResultString)
                ' Selects the last row, on the assumption that AddAccountItem appends the new
                ' account at the end.
                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "AddCollectedUsersToListview")
        End Try

    End Sub


    ''' <summary>
    ''' Wired to ShowFoldersButton.Click. After removing rows it sets cmdCancel.Enabled from whether
    ''' any folders remain.
    ''' </summary>
    Private Sub OnRemoveFolderClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles ShowFoldersButton.Click
        Try
            RemoveListItem(lvwFolders)
            cmdCancel.Enabled = lvwFolders.Items.Count > 0
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "cmdRemove_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Remembers the index of the last removed row so the selection can move to a nearby row.
    ''' </summary>
    Public Sub RemoveListItem(ByRef lvFolder As ListView)
        Dim lListViewIndex As Integer = -1
        Try

            If lvFolder.SelectedItems.Count > 0 Then
                Dim item As ListViewItem

                For Each item In lvFolder.SelectedItems
                    lListViewIndex = item.Index
                    lvFolder.Items.Remove(item)
                Next item
            End If
            ' With 5 rows, removing index 2 selects the row that moves up into index 2. Removing
            ' index 4 leaves 4 rows, and since 4 is not below 4, index 3 is selected. If nothing
            ' was selected, the last row is selected.
            If lvFolder.Items.Count > 0 Then
                If lListViewIndex <> -1 Then
                    If lListViewIndex < lvFolder.Items.Count Then
                        lvFolder.Items(lListViewIndex).Selected = True
                    Else
                        lvFolder.Items(lListViewIndex - 1).Selected = True
                    End If
                Else

                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True

                End If
            End If

            ' Checks lvwFolders, not the list that was passed in.
            ShowFoldersButton.Enabled = lvwFolders.Items.Count > 0

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "RemoveListItem")
            ' After an error, falls back to selecting the last remaining row.
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True

            End If
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected rows like RemoveListItem but leaves the selection unchanged afterwards.
    ''' </summary>
    Public Sub RemoveListItem_rt(ByRef lvFolder As ListView)

        Try

            If lvFolder.SelectedItems.Count > 0 Then
                Dim item As ListViewItem
                For Each item In lvFolder.SelectedItems
                    lvFolder.Items.Remove(item)
                Next item
            End If

            ShowFoldersButton.Enabled = lvwFolders.Items.Count > 0

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "RemoveListItem")

        End Try
    End Sub


    Private Sub OnSavedProfileChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AccountProfileComboBox.SelectedIndexChanged
        Dim UserNames As New Dictionary(Of String, List(Of String))
        Try
            If AccountProfileComboBox.Items.Count > 0 Then
                ' Skips the placeholder text and empty text, so resetting the combo to the
                ' placeholder loads nothing.
                If Not AccountProfileComboBox.Text.ToString = "--Select a Profile--" And Not AccountProfileComboBox.Text.ToString = "" Then
                    ' Fills UserNames with the profile's accounts, each key mapped to a list of
                    ' strings, and AddAccountsFromProfile then adds them.
                    DomainTreeHelpers.GetSavedUserAccounts(AccountProfileComboBox.Text, UserNames)
                    AddAccountsFromProfile(lvwSelectedAccounts, UserNames)
                End If
            End If
            ' Runs even when nothing was loaded, so the account buttons always match the current
            ' list.
            UpdateAccountButtons()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "cboSavedUserProfiiles")
        End Try
    End Sub


    ''' <summary>
    ''' Has no Handles clause, so it runs only if attached elsewhere. It leaves profile creation to
    ''' DomainTreeHelpers and gives it the combo to update.
    ''' </summary>
    Private Sub OnCreateProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        DomainTreeHelpers.CreateAccountProfile(AccountProfileComboBox)
    End Sub

    Private Sub OnEditProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim ProfileText As String = String.Empty
        Dim ProfileID As String = String.Empty
        Try
            If AccountProfileComboBox.Items.Count > 0 Then
                If AccountProfileComboBox.SelectedIndex >= 0 Then
                    ' Entries whose item data is -1 are never opened for editing. Any other entry
                    ' is edited by its displayed text.
                    If Not VB6.GetItemData(AccountProfileComboBox, AccountProfileComboBox.SelectedIndex) = -1 Then
                        ProfileText = VB6.GetItemString(AccountProfileComboBox, AccountProfileComboBox.SelectedIndex)
                        DomainTreeHelpers.EditAccountProfile(ProfileText)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "cmdEditUserProf_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Wired to ViewPermissionsButton.Click. It empties the selected accounts and shows the
    ''' placeholder, which OnSavedProfileChanged treats as "no profile".
    ''' </summary>
    Private Sub OnResetClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ViewPermissionsButton.Click
        Try
            If lvwSelectedAccounts.Items.Count > 0 Then
                lvwSelectedAccounts.Items.Clear()
            End If
            AccountProfileComboBox.Text = "--Select a Profile--"
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmBRWizardForPermission", "cmdReset_Click")
        End Try
    End Sub

    Private Sub OnProfileTipRequested(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExportButton.Click
        ' Wired to ExportButton.Click. It passes the profile combo as both control arguments, so
        ' the tooltip both comes from and is shown on that combo.
        DomainTreeHelpers.ShowTipForUserProfile(StatusToolTip, AccountProfileComboBox, AccountProfileComboBox)
    End Sub

End Class

End Namespace
