' Drives the copy-permissions wizard's tab navigation, source-path entry and final report or
' saved-search step, and exposes internal fields through public properties. The navigation helpers
' read the selected tab's Text as a page number from "1" to "6" and move the tab control relative
' to it. OnPreviousClick and OnNextClick, wired to HelpButton and FinishButton, call these
' helpers, and the "&Finish" caption decides whether OnNextClick advances or completes. OnAddClick
' validates a typed UNC path, resolves its computer's workgroup and domain, and adds it to
' SourcePermissionsList, while OnResetSourceClick empties that list and restores the input
' controls. Errors in the handlers are written to the log rather than raised.
Option Explicit On
Imports System.Data.SqlClient
Imports System.IO
Imports NTFSManagerCommon
Imports System.Management
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports Pelvera.Windows.Application.UI

Namespace NTFSMANAGER
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    Friend WithEvents BackButton2 As Button
    Friend WithEvents CancelButton As Button
    Friend WithEvents DescriptionBox As RichTextBox
    Friend WithEvents MessageToolTip As ToolTip
    Friend WithEvents InfoToolTip As ToolTip
    Friend WithEvents HelpButton2 As Button
    Friend WithEvents BrowseButton As Button
    Friend WithEvents ErrorToolTip As ToolTip
    Friend WithEvents WarningToolTip As ToolTip
    Friend WithEvents StatusLabel As Label
    Friend WithEvents ContentPanel As Panel
    Friend WithEvents RemoveButton2 As Button
    Friend WithEvents ClearButton As Button
    Friend WithEvents ShareRadio As RadioButton
    Friend WithEvents FolderRadio As RadioButton
    Friend WithEvents OptionsPanel As Panel
    Friend WithEvents AllUsersRadio As RadioButton
    Friend WithEvents LocalGroupRadio As RadioButton
    Friend WithEvents GroupPanel As Panel
    Friend WithEvents ResetButton As Button
    Friend WithEvents UserRadio As RadioButton
    Friend WithEvents GlobalGroupRadio As RadioButton
    Friend WithEvents ApplyButton As Button
    Friend WithEvents SelectAllButton2 As Button
    Friend WithEvents InheritCheck As CheckBox
    Friend WithEvents SubfoldersCheck As CheckBox
    Friend WithEvents ViewButton As Button
    Friend WithEvents EditButton As Button
    Friend WithEvents AdvancedCheck As CheckBox
    Friend WithEvents SaveButton As Button

    Private WithEvents mobjProcessingDialog As ReportScheduling.ProgressDialogController

    ''' <summary>
    ''' Reads and writes _pageIndex directly; navigation in this class takes the current page from
    ''' MainTabs, not from this value.
    ''' </summary>
    Public Property DCOption As Integer
        Get
            Return _pageIndex
        End Get
        Set(ByVal value As Integer)
            _pageIndex = value
        End Set
    End Property

    Public Property SearchReportName As String
        Get
            Return _targetFolder
        End Get
        Set(ByVal value As String)
            _targetFolder = value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object but stored as Boolean. The setter converts with CBool, so Nothing becomes
    ''' False, the strings "True" and "False" convert, and any value CBool cannot convert throws
    ''' InvalidCastException to the caller.
    ''' </summary>
    Public Property IsInputFromProgram As Object
        Get
            Return _isLoadingAccounts
        End Get
        Set(ByVal value As Object)
            _isLoadingAccounts = CBool(value)
        End Set
    End Property
    Public Property CopyPermission As ListView
        Get
            Return _permissionsListView
        End Get
        Set(ByVal value As ListView)
            _permissionsListView = value
        End Set
    End Property
    ''' <summary>
    ''' Assigning replaces the form's PrimaryListView reference itself rather than copying items
    ''' into the existing control.
    ''' </summary>
    Public Property Flagslist As ListView
        Get
            Return PrimaryListView
        End Get
        Set(ByVal value As ListView)
            PrimaryListView = value
        End Set
    End Property
    Public Property SID As ListView
        Get
            Return SecondaryListView
        End Get
        Set(ByVal value As ListView)
            SecondaryListView = value
        End Set
    End Property
    ''' <summary>
    ''' OnNextClick reads this to choose the saved-search branch when Finish is pressed, so it must
    ''' be set before the last page is completed.
    ''' </summary>
    Public Property IsSearchLoaded As Boolean
        Get
            Return _isProcessing
        End Get
        Set(ByVal value As Boolean)
            _isProcessing = value
        End Set
    End Property
    Public Property TempReportName As String
        Get
            Return ReportPath
        End Get
        Set(ByVal value As String)
            ReportPath = value
        End Set
    End Property


    ''' <summary>
    ''' Write-only. OnNextClick reads the stored object's ReportKey on every non-search Finish, so
    ''' it must be assigned before the wizard is completed.
    ''' </summary>
    Public WriteOnly Property ManagerSelectionInfoObject() As PermissionManagerinfo
        Set(ByVal Value As PermissionManagerinfo)
            _permissionManagerInfo = Value
        End Set
    End Property
    Public Property IsInputFromActionPane As Boolean
        Get
            Return _isValidated
        End Get
        Set(ByVal value As Boolean)
            _isValidated = value
        End Set
    End Property

    Public Property SelectedUserEnumMode As Dictionary(Of Integer, String)
        Get
            Return _stepTitles
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _stepTitles = value
        End Set
    End Property

    Public Property SelectedDC As Dictionary(Of String, String)
        Get
            Return _sourceAccountMap
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _sourceAccountMap = value
        End Set
    End Property
    Public Property SelectedWk As Dictionary(Of String, String)
        Get
            Return _targetAccountMap
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _targetAccountMap = value
        End Set
    End Property
    Public Property IsUser As Boolean
        Get
            Return _hasSelectedAccounts
        End Get
        Set(ByVal value As Boolean)
            _hasSelectedAccounts = value
        End Set
    End Property

    Public Property IsLocalGroup As Boolean
        Get
            Return _isFinished
        End Get
        Set(ByVal value As Boolean)
            _isFinished = value
        End Set
    End Property

    Public Property IsGlobalGroup As Boolean
        Get
            Return _isDirty
        End Get
        Set(ByVal value As Boolean)
            _isDirty = value
        End Set
    End Property

    Public Property ApplyPermissionList As List(Of String)
        Get
            Return _pendingFolders
        End Get
        Set(ByVal value As List(Of String))
            _pendingFolders = value
        End Set
    End Property

    Public Property ApplyOnTo As ListView
        Get
            Return _applyOnList
        End Get
        Set(ByVal value As ListView)
            _applyOnList = value
        End Set
    End Property

    Public Property Rights As ListView
        Get
            Return _childPermissionsListView
        End Get
        Set(ByVal value As ListView)
            _childPermissionsListView = value
        End Set
    End Property

    Public Property SelectedACE As ListView
        Get
            Return _aceTypesList
        End Get
        Set(ByVal value As ListView)
            _aceTypesList = value
        End Set
    End Property

    ''' <summary>
    ''' Only tab text "1" blocks going back; any other caption allows it.
    ''' </summary>
    Public Function cangoback() As Boolean

        If MainTabs.SelectedTab.Text = "1" Then
            cangoback = False
        Else
            cangoback = True
        End If
    End Function
    ''' <summary>
    ''' Only tab text "6" blocks going forward.
    ''' </summary>
    Public Function cangofront() As Boolean
        If MainTabs.SelectedTab.Text = "6" Then
            cangofront = False
        Else
            cangofront = True
        End If
    End Function
    ''' <summary>
    ''' Treats the current tab's number as the next tab's zero-based index: on tab "3", CInt gives 3
    ''' and SelectTab(3) picks the fourth tab. A non-numeric tab caption makes CInt throw. No return
    ''' value is assigned, so callers get False.
    ''' </summary>
    Public Function gofront() As Boolean
        If cangofront() = True Then

            Dim totPage As Integer = CInt(MainTabs.SelectedTab.Text)
            MainTabs.SelectTab(totPage + 1 - 1)

        End If

    End Function
    ''' <summary>
    ''' Mirrors gofront: on tab "3", SelectTab(3 - 1 - 1) selects index 1, the second tab.
    ''' </summary>
    Public Function goback() As Boolean
        If cangoback() = True Then
            Dim totPage As Integer = CInt(MainTabs.SelectedTab.Text)
            MainTabs.SelectTab(totPage - 1 - 1)
        End If

    End Function
    ''' <summary>
    ''' Wired to HelpButton, which acts as Back. Resetting the caption to "&amp;Next" matters
    ''' because OnNextClick completes the wizard only when the caption is exactly "&amp;Finish", so
    ''' stepping back off the last page must turn the button into a plain forward step again.
    ''' </summary>
    Private Sub OnPreviousClick(sender As Object, e As EventArgs) Handles HelpButton.Click
        goback()
        FinishButton.Text = "&Next"
    End Sub
    ' Written from its callers (the Finish branches of OnNextClick): Back and Cancel are disabled
    ' while the report or the saved search is built, as the revoke wizard does with its buttons.
    Private Sub Reset_CtrlStates()
        HelpButton.Enabled = False
        BackButton.Enabled = False
    End Sub
    ''' <summary>
    ''' Shows a non-balloon tooltip at inX, inY relative to inControl for 1000 milliseconds. Title,
    ''' icon and colour are set on every call because the single MessageToolTip is shared by every
    ''' caller.
    ''' </summary>
    Private Sub ShowTip(ByVal inToolTip As String, ByVal inCaption As String, ByRef inControl As System.Windows.Forms.IWin32Window, ByVal inX As Integer, ByVal inY As Integer, Optional ByRef inToolIcon As System.Windows.Forms.ToolTipIcon = System.Windows.Forms.ToolTipIcon.None)

        With MessageToolTip

            .ToolTipTitle = inCaption
            .ToolTipIcon = inToolIcon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(inToolTip, inControl, inX, inY, 1000)
        End With

    End Sub
    ''' <summary>
    ''' Completes or advances the wizard depending on FinishButton's caption. On Finish with a
    ''' loaded search, the search is saved again under the comment text and marked as a search
    ''' report. On Finish otherwise, an empty comment produces an unsaved report built from both
    ''' permission lists and ResultsList's checked items, while a non-empty comment saves the search
    ''' under that name. Any other caption advances one page.
    ''' </summary>
    Private Sub OnNextClick(sender As Object, e As EventArgs) Handles FinishButton.Click
        Dim tmpReportID As String
        Try
            Dim tmpName As String
            tmpName = CommentTextBox.Text.Trim


            If FinishButton.Text = "&Finish" And IsSearchLoaded = True Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                ' Disabling Finish before the save starts keeps a second click from starting it
                ' again.
                FinishButton.Enabled = False
                Me.Reset_CtrlStates()
                SaveSearch(False, tmpName)
                _searchInfo.IsSearchReport = True

            Else
                If FinishButton.Text = "&Finish" Then

                    ' A comment of only spaces counts as empty because tmpName was trimmed.
                    If String.IsNullOrEmpty(tmpName) Then

                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        tmpName = "<New search(unsaved)>"
                        Me.Reset_CtrlStates()
                        FinishButton.Enabled = False
                        tmpReportID = REPORT_ID
                        Call Me.PrepareFolderPermissionsReport(tmpReportID, SourcePermissionsList, TargetPermissionsList, ResultsList.CheckedItems, tmpName)
                    Else
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        Me.Reset_CtrlStates()
                        FinishButton.Enabled = False
                        SaveSearch(False, tmpName)
                    End If

                    ' Removes "Report" from the key and converts the rest, so "Report12" yields
                    ' 12. VB treats Nothing as equal to "", so a missing key skips this step. A
                    ' remainder that is not a number, or is above 32767, makes CShort throw, and
                    ' the Catch below logs it.
                    If _permissionManagerInfo.ReportKey <> "" Then
                        _currentStep = CShort(Replace(_permissionManagerInfo.ReportKey, "Report", ""))
                    End If

                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                Else
                    gofront()
                End If


            End If

        Catch ex As Exception
            ' Inside Try/Catch, VB fills Err from the caught exception, so the log receives its
            ' number and message. Nothing is shown to the user.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "save search")
        End Try
    End Sub
    ''' <summary>
    ''' Validates the UNC path typed into TargetPathTextBox and adds it to SourcePermissionsList
    ''' with a workgroup/domain tag. Each rejection shows a message and jumps to GetOut, which skips
    ''' clearing the text box so the user can correct the entry. Unexpected runtime errors go to
    ''' ErrHandler and are logged.
    ''' </summary>
    Private Sub OnAddClick(sender As Object, e As EventArgs) Handles BrowseButton2.Click
        On Error GoTo ErrHandler

        Dim strComputerName As String = String.Empty
        Dim strComputerDomainName As String = String.Empty
        Dim strComputerWorkgroupName As String = String.Empty
        Dim strError As String = String.Empty
        Dim arrError As Object = Nothing
        Dim strTempUNC As String

        strError = String.Empty
        strTempUNC = Trim(TargetPathTextBox.Text)
        _isUpdating = False
        ' One trailing backslash is dropped, so "\\srv\share\" becomes "\\srv\share" before the
        ' validity and duplicate checks, and both spellings count as the same entry.
        If Strings.Right(strTempUNC, 1) = "\" Then
            strTempUNC = Mid$(strTempUNC, 1, Len(strTempUNC) - 1)
        End If

        If Not ReportScheduling.DomainTreeHelpers.IsValidUNCPath(strTempUNC) Then

            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")

            GoTo GetOut
        End If

        If ReportScheduling.DomainTreeHelpers.ListItemPresent(SourcePermissionsList, strTempUNC) Then

            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            GoTo GetOut
        End If
        ' When GB_FullVersion is False, the computer must resolve to a non-empty workgroup before
        ' the path is accepted.
        If mGlob.GB_FullVersion = False Then

            If mGlob.GetComputerNameFromUncPath(strTempUNC, strComputerName) = True Then

                If mGlob.GetComputerDomainName(strComputerName, "", "", True, Me.Handle.ToInt32, strComputerWorkgroupName, strComputerDomainName, arrError) = True Then

                    If mGlob.ISEmpty(strComputerWorkgroupName) = True Then
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        GoTo GetOut
                    End If

                Else
                    strError = "An unknown error occurred."

                    ' When the lookup returns error details, element 1 of arrError supplies the
                    ' text shown; otherwise the generic message stays.
                    If IsNothing(arrError) = False Then

                        strError = arrError(1)
                        arrError = Nothing
                    End If

                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strError, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    GoTo GetOut
                End If
            End If
        End If
        ' Runs in every edition and fills strComputerWorkgroupName and strComputerDomainName,
        ' which decide the tag below. If no computer name can be taken from the path, both names
        ' stay empty and the path is added with an empty tag.
        If mGlob.GetComputerNameFromUncPath(strTempUNC, strComputerName) = True Then

            If mGlob.GetComputerDomainName(strComputerName, "", "", True, Me.Handle.ToInt32, strComputerWorkgroupName, strComputerDomainName, arrError) = True Then

                If mGlob.ISEmpty(strComputerWorkgroupName) = True Then
                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    GoTo GetOut
                End If

            Else
                strError = "An unknown error occurred."
                If IsNothing(arrError) = False Then
                    strError = CStr(arrError(1))
                    arrError = Nothing
                End If

                MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strError, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                GoTo GetOut
            End If

        End If
        If mGlob.ISEmpty(strComputerWorkgroupName) = False And mGlob.ISEmpty(strComputerDomainName) = False Then

            Dim strMessage As String = String.Empty
            ' The tag is "D" followed by the workgroup, a backslash and the domain: workgroup "W"
            ' and domain "X" give "DW\X".
            strMessage = "D" & strComputerWorkgroupName & "\" & strComputerDomainName

            ' The path must exist as a folder or as a file. It is rejected only when both checks
            ' fail.
            If Directory.Exists(strTempUNC) = False And File.Exists(strTempUNC) = False Then
                MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                GoTo GetOut
            End If
            Me.AddSharePathToList(SourcePermissionsList, strTempUNC, SearchCollection, strMessage)
        Else
            If Directory.Exists(strTempUNC) = False And File.Exists(strTempUNC) = False Then
                MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                GoTo GetOut
            End If
            Me.AddSharePathToList(SourcePermissionsList, strTempUNC, SearchCollection, "")
        End If
        ' Refreshes the source-page controls now that the list has one more entry.
        Me.UpdateSourceOptionsState()


        ' Cleared only on success, because every failure jumps past this line to GetOut.
        TargetPathTextBox.Text = Nothing
GetOut:

        If IsNothing(arrError) = False Then
            arrError = Nothing
        End If

        Exit Sub
' Reached on any runtime error after On Error GoTo. It logs the error and ends the handler without
' showing a message.
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "btnAdd_Click")

    End Sub
    ''' <summary>
    ''' Wired to NextButton, which acts as a reset for the source page. It does nothing when
    ''' SourcePermissionsList is empty. Otherwise it clears both lists and the path box, re-enables
    ''' the input controls, puts the profile combo back to its placeholder text and unchecks
    ''' select-all.
    ''' </summary>
    Private Sub OnResetSourceClick(sender As Object, e As EventArgs) Handles NextButton.Click
        Try


            If SourcePermissionsList.Items.Count <> 0 Then
                ' clear all the controls 
                SourcePermissionsList.Items.Clear()
                ResultsList.Items.Clear()
                TargetPathTextBox.Clear()
                TargetPathTextBox.Enabled = True
                PreviousButton.Enabled = True
                CloseButton.Enabled = True
                RefreshButton.Enabled = True
                AddButton.Enabled = True
                SourceDriveComboBox.Enabled = True
                ExportButton.Enabled = True
                SourceDriveComboBox.Text = "--Select a Profile--"
                SelectAllCheckBox.Checked = False
                ' The button that triggered the reset is left disabled; this method does not
                ' enable it again.
                NextButton.Enabled = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Reset SourceFolderslist")
        End Try

    End Sub
End Class
End Namespace
