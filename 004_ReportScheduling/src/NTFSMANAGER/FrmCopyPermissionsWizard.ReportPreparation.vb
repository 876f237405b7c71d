' Saves and prepares copy-permission report tasks for the wizard form, against either an Access
' (MDB) or a SQL back end chosen by ADConnectionManager.BackEndDatabase. IsValidSearchReport
' checks whether a task name is still unused. SaveReportDetails replaces any row with that name by
' a new row holding the task's profiles and Y/N flags. When the user checks a source item,
' GetSourceFolderPermissions keeps a single item checked, reloads the permission lists and checks
' every result row. The Collect methods copy columns of the checked ResultsList rows into side
' lists, and PrepareFolderPermissionsReport packs the selections into _permissionManagerInfo and
' sets DialogResult to OK. Errors are logged through WriteToLog and never rethrown to the caller.
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon
Imports System.IO
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

#Region "Variable Declaration"
    ''' <summary>
    ''' Stores one report task row. Any existing row with the same TaskName is deleted first, so
    ''' saving again under a name overwrites it and adds no second row. The caller gets no signal of
    ''' failure, because exceptions are only logged.
    ''' </summary>
    Private Sub SaveReportDetails(ByVal sTaskName As String, ByVal sDescription As String, ByVal stType As String, ByVal sUserProfile As String, ByVal bCopySharesToUser As Boolean, ByVal sSourceProfile As String, ByVal sTargetProfile As String, ByVal bCopySharesToLocalGroup As Boolean, ByVal bCopySharesToGlobalGroup As Boolean)
        Dim objCon As Object = Nothing
        Dim objRS As Object = Nothing
        Dim bConnectionState As Boolean = False
        Dim bRSState As Boolean = False
        Try
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                ' On MDB the table is tblCopySearchReports in the Permission Manager database. On
                ' SQL the same table carries a PermissionManager prefix inside a single shared
                ' database.
                mGlob.Zap("tblCopySearchReports", StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(sTaskName))
                objCon = CreateObject("ADODB.Connection")
                bConnectionState = mGlob.OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            Else
                mGlob.ZapSQLTable("[PermissionManagertblCopySearchReports]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(sTaskName))
                bConnectionState = mGlob.OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            ' Nothing is inserted when the connection fails to open. The delete above has already
            ' run at that point, so a failed open leaves no row for the task.
            If bConnectionState = True Then
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    objRS = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 matches no rows, so the recordset opens empty with only
                    ' the table's columns, ready for AddNew without loading existing data.
                    bRSState = mGlob.OpenRecordSet(objRS, "Select * from [tblCopySearchReports] where 1=2", objCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    bRSState = mGlob.OpenRecordsetEx(objCon, objRS, "Select * from [PermissionManagertblCopySearchReports] where 1=2")
                End If
                If bRSState = True Then
                    Err.Clear()
                    If (Err.Number = 0) Then
                        objRS.AddNew()
                        objRS("TaskName") = sTaskName
                        objRS("Description") = sDescription
                        objRS("TYPE") = stType
                        objRS("UserProfile") = sUserProfile
                        ' Boolean options are stored as one-character text. For example,
                        ' bCopySharesToUser = True writes User = "Y" and False writes "N".
                        objRS("User") = IIf(bCopySharesToUser = True, "Y", "N")
                        objRS("SourceShareProfile") = sSourceProfile
                        objRS("TargetShareProfile") = sTargetProfile
                        objRS("LocalGroup") = IIf(bCopySharesToLocalGroup = True, "Y", "N")
                        objRS("GlobalGroup") = IIf(bCopySharesToGlobalGroup = True, "Y", "N")
                        objRS.Update()
                    End If
                    ' The recordset is closed only when it opened, and with the helper that
                    ' matches the back end that opened it.
                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        mGlob.CloseRecordset(objRS, True)
                    Else
                        mGlob.CloseRecordsetEx(objRS)
                    End If
                End If
                ' The connection is closed only when it opened successfully.
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseConnection(objCon)
                Else
                    mGlob.CloseDBConnectionEx(objCon)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "SaveReportDetails")
        End Try
    End Sub
    ''-------------------------
    ''Function:IsValidSearchReport
    ''Purpose:check for valid search report
    ''-------------------------
    Private Function IsValidSearchReport(ByVal sTaskName As String) As Boolean

        Dim objCon As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim bConnectionState As Boolean = False
        Dim bRsState As Boolean = False
        ' bDeviceTable is the result. It starts False and becomes True only when the count is 0,
        ' so a name is valid only if no saved row uses it. A failed connection, a closed recordset
        ' or any exception leaves it False.
        Dim bDeviceTable As Boolean = False
        Dim sArchDb As String = String.Empty

        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objCon = CreateObject("ADODB.Connection")
                bConnectionState = mGlob.OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))

                If bConnectionState = True Then

                    objRecordset = CreateObject("ADODB.Recordset")
                    ' The Execute result replaces the recordset created on the line above.
                    ' FldCount is the number of rows already saved under this task name, e.g. 1
                    ' once SaveReportDetails has stored it, which makes the name invalid.
                    objRecordset = objCon.Execute("Select count(*) as FldCount from [tblCopySearchReports] where [TaskName]=" & mGlob.Quotes(sTaskName))

                    ' state is nonzero only when the recordset is open. A closed result skips the
                    ' check and keeps False.
                    If objRecordset.state Then
                        If objRecordset("FldCount").Value = 0 Then
                            bDeviceTable = True
                        ElseIf objRecordset("FldCount").Value > 0 Then
                            bDeviceTable = False
                        End If
                    End If
                End If

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRecordset, True)
                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objCon)
                Else
                    mGlob.CloseDBConnectionEx(objCon)
                End If
            Else
                bConnectionState = mGlob.OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                ' On SQL the table name is the prefix from GetTableResName followed by
                ' tblCopySearchReports. SaveReportDetails writes the literal PermissionManager
                ' prefix instead.
                sArchDb = StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager")
                If bConnectionState = True Then

                    objRecordset = CreateObject("ADODB.Recordset")
                    objRecordset = objCon.Execute("Select count(*) as FldCount from [" & sArchDb & "tblCopySearchReports] where [TaskName]=" & mGlob.Quotes(sTaskName))

                    If objRecordset.state Then
                        If objRecordset("FldCount").Value = 0 Then
                            bDeviceTable = True
                        ElseIf objRecordset("FldCount").Value > 0 Then
                            bDeviceTable = False
                        End If
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    mGlob.CloseRecordset(objRecordset, True)
                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    mGlob.CloseConnection(objCon)
                Else
                    mGlob.CloseDBConnectionEx(objCon)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "IsValidSearchReport")
        End Try
        ' True means the task name may be used for a new report.
        Return bDeviceTable
    End Function
    ''-------------------------
    ''Function:PrepareFolderPermissionsReport
    ''Purpose:copy permissions from source to destination
    ''Return :No return type
    ''-------------------------
    Private Sub PrepareFolderPermissionsReport(ByRef strReportName As String, ByRef lVSourceFolders As ListView, ByRef lvDestinationFolder As ListView, ByRef lvCheckedItems As ListView.CheckedListViewItemCollection, ByVal szDescription As String)
        ' Uses unstructured error handling. Any failure jumps to the error label, is logged, and
        ' resumes at the exit block, which restores the cursor and window updates. DialogResult is
        ' set to OK only when every step before it succeeded.
        On Error GoTo PrepareFolderPermissionsReport_Error
        Dim lValue As Integer
        Dim i As Short, iSRCounter As Integer
        Dim szSourcFolderList As New List(Of String)
        Dim szTargetFolerList As New List(Of String)
        Dim szSelectedOptions As New List(Of String)
        Dim szCheckSourceFolderCollection As New List(Of String)
        Dim szCheckSecuritySettingsCollection As New List(Of String)
        Dim szSelectedAccounts As New List(Of String)
        Me.Refresh()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        iSRCounter = 0
        ' CheckedItems(0) raises an error when no source item is checked, and control goes to the
        ' error label before anything is collected. Otherwise the first checked source's text
        ' becomes the source folder name.
        _reportFileName = lVSourceFolders.CheckedItems(0).Text
        ' i is a Short, so these loops index at most 32767 items.
        For i = 0 To lVSourceFolders.Items.Count - 1
            If (lVSourceFolders.Items(i).Checked = True) Then
                szSourcFolderList.Add(lVSourceFolders.Items(i).Text)
            End If
        Next
        ' Every destination item is taken, checked or not. iSRCounter ends equal to the
        ' destination count, e.g. 3 items give SharedFolderCounter = 3.
        For i = 0 To lvDestinationFolder.Items.Count - 1
            szTargetFolerList.Add(lvDestinationFolder.Items(i).Text)
            iSRCounter = iSRCounter + 1
        Next
        ' Checked indices are integers added to a List(Of String), so they are stored as decimal
        ' text, e.g. index 2 becomes "2".
        For Each lValue In ResultsList.CheckedIndices
            szCheckSecuritySettingsCollection.Add(lValue)
        Next
        Dim lviTmp As System.Windows.Forms.ListViewItem
        For Each lviTmp In ResultsList.CheckedItems
            ' Account names are trimmed, and blank ones are skipped.
            If (Not String.IsNullOrEmpty(lviTmp.Text.Trim)) Then
                szSelectedAccounts.Add(lviTmp.Text.Trim)
            End If
        Next
        For Each lValue In SourcePermissionsList.CheckedIndices
            szCheckSourceFolderCollection.Add(lValue)
        Next
        ' SelectedOptions holds one to four captions in a fixed order: the copy mode (always), the
        ' replace scope (only when ReplaceExistingCheckBox is checked), then the inherit and
        ' advanced captions when those boxes are checked.
        If (CopyAllRadio.Checked = True) Then
            szSelectedOptions.Add(CopyAllRadio.Text)
        ElseIf (FolderRadio.Checked = True) Then
            szSelectedOptions.Add(FolderRadio.Text)
        Else
            ' ShareRadio is recorded whenever neither of the other two copy-mode radios is
            ' checked.
            szSelectedOptions.Add(ShareRadio.Text)
        End If
        If (ReplaceExistingCheckBox.CheckState = CheckState.Checked) Then
            If (AllUsersRadio.Checked = True) Then
                szSelectedOptions.Add(AllUsersRadio.Text)
            ElseIf (GlobalGroupRadio.Checked = True) Then
                szSelectedOptions.Add(GlobalGroupRadio.Text)
            Else
                szSelectedOptions.Add(UserRadio.Text)
            End If
        End If
        If (InheritPermissionsCheckBox.CheckState = CheckState.Checked) Then
            szSelectedOptions.Add(InheritPermissionsCheckBox.Text)
        End If
        If (AdvancedCheck.Checked = True) Then
            szSelectedOptions.Add(AdvancedCheck.Text)
        End If

        _permissionManagerInfo.SourceFolderName = _reportFileName
        _permissionManagerInfo.Count = szCheckSourceFolderCollection
        _permissionManagerInfo.SourceIndex = szCheckSecuritySettingsCollection
        _permissionManagerInfo.SelectedOptions = szSelectedOptions
        _permissionManagerInfo.SourceFolderList = szSourcFolderList
        _permissionManagerInfo.TargetFolderList = szTargetFolerList
        _permissionManagerInfo.Flaglist = Flagslist
        _permissionManagerInfo.SID = SID
        ' The same radio and checkbox states are also stored as separate Booleans. The radio names
        ' differ from the properties they set, e.g. GlobalGroupRadio sets CopyInheritance and
        ' UserRadio sets RemoveInheritance.
        _permissionManagerInfo.ResetAllPermissions = IIf(CopyAllRadio.Checked = True, True, False)
        _permissionManagerInfo.AddwithExistAccPermissions = IIf(FolderRadio.Checked = True, True, False)
        _permissionManagerInfo.ResetExistAccPermissions = IIf(ShareRadio.Checked = True, True, False)
        _permissionManagerInfo.AllowInheritance = IIf(AllUsersRadio.Checked = True, True, False)
        _permissionManagerInfo.CopyInheritance = IIf(GlobalGroupRadio.Checked = True, True, False)
        _permissionManagerInfo.RemoveInheritance = IIf(UserRadio.Checked = True, True, False)
        _permissionManagerInfo.RemoveChildExplicity = IIf(InheritPermissionsCheckBox.CheckState = CheckState.Checked, True, False)
        _permissionManagerInfo.IncludeDescendants = IIf(AdvancedCheck.Checked = True, True, False)
        _permissionManagerInfo.CopyPermission = ResultsList
        _permissionManagerInfo.Rights = Rights
        _permissionManagerInfo.SharedFolderCounter = iSRCounter
        _permissionManagerInfo.GroupsRequired = 0
        _permissionManagerInfo.SharedFolderList = szTargetFolerList
        _permissionManagerInfo.IsDialogCancelled = False
        _permissionManagerInfo.SearchReportName = strReportName
        _permissionManagerInfo.SelectedAccounts = szSelectedAccounts

        _permissionManagerInfo.ResetAllPermissions = IIf(CopyAllRadio.Checked = True, True, False)
        _permissionManagerInfo.AddwithExistAccPermissions = IIf(FolderRadio.Checked = True, True, False)
        _permissionManagerInfo.ResetExistAccPermissions = IIf(ShareRadio.Checked = True, True, False)
        _permissionManagerInfo.AllowInheritance = IIf(AllUsersRadio.Checked = True, True, False)
        _permissionManagerInfo.CopyInheritance = IIf(GlobalGroupRadio.Checked = True, True, False)
        _permissionManagerInfo.RemoveInheritance = IIf(UserRadio.Checked = True, True, False)
        _permissionManagerInfo.RemoveChildExplicity = IIf(InheritPermissionsCheckBox.CheckState = CheckState.Checked, True, False)
        mGlob.LockWindowUpdate(False)
        ' Reached only when no error occurred. Setting DialogResult on a form shown with
        ' ShowDialog ends the dialog with this result.
        DialogResult = Windows.Forms.DialogResult.OK
PrepareFolderPermissionsReport_Exit:
        ' Resume Next inside the exit block stops a cleanup failure from jumping back to the error
        ' label.
        On Error Resume Next
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        mGlob.LockWindowUpdate(False)
        Exit Sub
PrepareFolderPermissionsReport_Error:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "PrepareFolderPermissionsReport")
        Resume PrepareFolderPermissionsReport_Exit
    End Sub
    ''--------------------------------------------------------------------------------------------------------------  
    ''Function:   CollectSelectedPermissions
    ''Purpose:    To collect the Selected permission in the Individual or Consolidated permission
    ''Return :    --
    ''---------------------------------------------------------------------------------------------------------------
    Public Sub CollectSelectedPermissions()
        ' Rebuilds Rights from column 2 of each checked ResultsList row, in checked order.
        ' _checkedCount and _copyIndex are form fields shared with the other Collect methods, so
        ' afterwards they hold this call's final values.
        Try
            Rights.Items.Clear()
            _checkedCount = ResultsList.CheckedItems.Count
            For _copyIndex = 0 To _checkedCount - 1
                Rights.Items.Add(ResultsList.CheckedItems.Item(_copyIndex).SubItems(2).Text)
            Next _copyIndex
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "CollectSelectedPermissions")
        End Try
    End Sub
    ''--------------------------------------------------------------------------------------------------------------  
    ''Function:   CollectACETypes
    ''Purpose:    To collect the ACE types of the Selected permissions
    ''Return :    --
    ''---------------------------------------------------------------------------------------------------------------
    Public Sub CollectACETypes()
        ' Follows the same walk as CollectSelectedPermissions but reads column 1. Entry n here
        ' therefore matches entry n in Rights when both run over the same checked rows.
        Try
            _aceTypesList.Items.Clear()
            _checkedCount = ResultsList.CheckedItems.Count
            For _copyIndex = 0 To _checkedCount - 1
                _aceTypesList.Items.Add(ResultsList.CheckedItems.Item(_copyIndex).SubItems(1).Text)
            Next _copyIndex
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "CollectACETypes")
        End Try
    End Sub
    ''--------------------------------------------------------------------------------------------------------------  
    ''Function:   CollectApplyOnTo
    ''Purpose:    To collect whether the permission is applied to same folder or sub folder
    ''Return :    --
    ''---------------------------------------------------------------------------------------------------------------

    Public Sub CollectApplyOnTo()
        Try
            ' Column 4 is read only for a directory source. For a file source _applyOnList keeps
            ' its previous items and is not cleared. When nothing is checked, CheckedItems(0)
            ' throws and the error is logged.
            If Directory.Exists(SourcePermissionsList.CheckedItems(0).Text) = True Then
                _applyOnList.Items.Clear()
                _checkedCount = ResultsList.CheckedItems.Count
                For _copyIndex = 0 To _checkedCount - 1
                    _applyOnList.Items.Add(ResultsList.CheckedItems.Item(_copyIndex).SubItems(4).Text)
                Next _copyIndex
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "CollectApplyOnTo")
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Runs on every check or uncheck in SourcePermissionsList, including the changes this handler
    ''' makes itself.
    ''' </summary>
    Private Sub GetSourceFolderPermissions(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles SourcePermissionsList.ItemChecked

        Dim objNode As System.Windows.Forms.ListViewItem
        Try
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' The dependent options are reset, and Next stays disabled until permissions have
            ' loaded for the new source.
            SubfoldersCheck.Checked = False
            InheritCheck.Checked = False
            NextButton.Enabled = False
            ' Keeps a single source checked. When a second item is checked, every other checked
            ' item is unchecked, leaving only e.Item. Each uncheck raises ItemChecked again, and
            ' those nested calls see fewer checked items.
            If SourcePermissionsList.CheckedItems.Count >= 2 Then
                For Each objNode In SourcePermissionsList.CheckedItems
                    If e.Item.Text <> objNode.Text Then
                        objNode.Checked = False
                    End If
                Next
            End If
            If (SourcePermissionsList.CheckedItems.Count <> 0) Then
                ResultsList.Items.Clear()
                PrimaryListView.View = View.Details
                ' The IFlag and PFlag columns are added only the first time, when the view has no
                ' columns yet.
                If PrimaryListView.Columns.Count = 0 Then
                    PrimaryListView.Columns.Add("IFlag")
                    PrimaryListView.Columns.Add("PFlag")
                End If
                If PrimaryListView.Items.Count <> 0 Then
                    PrimaryListView.Items.Clear()
                End If
                If SecondaryListView.Items.Count <> 0 Then
                    SecondaryListView.Items.Clear()
                End If
                SetupColumns()
                ' A path that is not an existing directory, including one that no longer exists,
                ' takes the file branch.
                If (Directory.Exists(SourcePermissionsList.CheckedItems(0).Text) = False) Then
                    DisplayFilePermissions()
                Else
                    DisplayDirectoryPermissions()
                End If
                NextButton.Enabled = True
                ' Every loaded permission starts checked, and SelectAllCheckBox is set to match.
                For _currentItemIndex = 0 To ResultsList.Items.Count - 1
                    ResultsList.Items(_currentItemIndex).Checked = True
                Next _currentItemIndex
                SelectAllCheckBox.Checked = True
            End If

            ' With nothing checked, Next is enabled again. ResultsList keeps whatever it last
            ' showed, because the clearing block above did not run.
            If SourcePermissionsList.CheckedItems.Count = 0 Then
                NextButton.Enabled = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "GetSourceFolderPermissions")
        End Try
        ' Sits outside the Try, so the default cursor returns even after a logged error.
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
End Class
End Namespace
