' Gathers the permissions a user ticks in the wizard's tree and saves the wizard's choices to
' whichever back end `ADConnectionManager.BackEndDatabase` selects: an Access MDB through ADODB
' objects made with `CreateObject`, or SQL through the `...Ex` helpers.
' `CollectSelectedPermissions` walks `FolderTreeView` depth-first and hands each checked node to
' `ApplySelectedPermisisonstoAccessList`, which fills the shared `ApplyPermissionList`. The save
' methods follow one pattern: delete the task's existing rows, open a connection, open an empty
' recordset with a `where 1=2` query, add rows with `AddNew`/`Update`, then close the recordset
' before the connection. `UpdateServersForSearchReports` renames host rows stored under the
' current domain so they belong to a task.
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports Pelvera.NTFSManager.Common
Imports System.IO
Imports NTFSManagerCommon
Imports Pelvera.NTFSManager.DomainScanner
Imports Pelvera.NTFSManager.NetFileEnumerator
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports System.Management
Imports System.Windows.Forms
Imports NTFSMANAGER.ReportScheduling

Namespace NTFSMANAGER

Partial Public Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form

#Region "Variable Declaration"

#End Region

#Region "Functions"
    ''' <summary>
    ''' Returns the Apply-onto combo's text. If the text matches "This folder, subfolders and files"
    ''' ignoring case, it returns that phrase in its fixed casing. For example, "this folder,
    ''' SUBFOLDERS and files" comes back as "This folder, subfolders and files". If reading the
    ''' combo throws, the error is logged and an empty string is returned.
    ''' </summary>
    Public Function GetSelectedApplyonto() As String
        Dim strApplyonto As String = String.Empty
        Try
            ' Both branches yield the same words; only the comparison that ignores case decides
            ' whether the fixed spelling is used.
            If Not String.Equals(_cboPermissionLevel.Text.ToString(), "This folder, subfolders and files", StringComparison.InvariantCultureIgnoreCase) Then
                strApplyonto = _cboPermissionLevel.Text.ToString()
            Else
                strApplyonto = "This folder, subfolders and files"
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "GetSelectedApplyonto")
        End Try
        Return strApplyonto
    End Function

    ''' <summary>
    ''' Rebuilds `ApplyPermissionList` from scratch on each call, so entries from an earlier run
    ''' never carry over. Nodes are visited in tree order, each parent before its children. That
    ''' order matters because a right is skipped only when a broader right is already in the list.
    ''' </summary>
    Public Sub CollectSelectedPermissions()
        Try

            ApplyPermissionList.Clear()
            ' Checks each root first, then descends into it, so a checked root's right is recorded
            ' before any right from its subtree.
            For Each CurrentNode As TreeNode In FolderTreeView.Nodes
                If CurrentNode.Checked = True Then
                    ApplySelectedPermisisonstoAccessList(CurrentNode)
                End If
                ' Recursion runs whether or not the root is checked, so checked children under an
                ' unchecked parent are still collected.
                SearchSubPermissionnodes(CurrentNode)
            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "CollectSelectedPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Visits every descendant depth-first, handling each child before that child's own children.
    ''' The node passed in is not reassigned despite `ByRef`. A leaf (`Nodes.Count` = 0) ends the
    ''' recursion.
    ''' </summary>
    Public Sub SearchSubPermissionnodes(ByRef PresentNode As TreeNode)
        If PresentNode.Nodes.Count > 0 Then
            For Each CurrentNode As TreeNode In PresentNode.Nodes
                If CurrentNode.Checked = True Then
                    ApplySelectedPermisisonstoAccessList(CurrentNode)
                End If
                SearchSubPermissionnodes(CurrentNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds the node's text to `ApplyPermissionList` when it is one of the listed rights. A right
    ''' is not added if a broader right that covers it is already present. Text that matches no case
    ''' is ignored. Coverage depends only on what was added earlier. If "Read" is visited before
    ''' "Full Control", both stay in the list. If "Full Control" comes first, "Read" is dropped. A
    ''' right is never checked against itself, so the same checked text seen twice is added twice.
    ''' </summary>
    Public Sub ApplySelectedPermisisonstoAccessList(ByVal CurrentNode As TreeNode)
        ' `Select Case True` runs only the first case whose comparison is true, so each node adds
        ' at most one entry.
        Select Case True
            Case (CurrentNode.Text = "Full Control")
                ' Full Control has no broader right, so it is always added.
                ApplyPermissionList.Add("Full Control")
            Case (CurrentNode.Text = "Modify")
                If ApplyPermissionList.Contains("Full Control") = False Then
                    ApplyPermissionList.Add("Modify")
                End If
            Case (CurrentNode.Text = "Read and Execute (List folder contents)")
                If ApplyPermissionList.Contains("Full Control") = False AndAlso ApplyPermissionList.Contains("Modify") = False Then
                    ApplyPermissionList.Add("Read and Execute (List folder contents)")
                End If
            Case (CurrentNode.Text = "Read")
                ' Read is covered by Full Control, Modify, or Read and Execute.
                If ApplyPermissionList.Contains("Full Control") = False AndAlso ApplyPermissionList.Contains("Modify") = False AndAlso ApplyPermissionList.Contains("Read and Execute (List folder contents)") = False Then
                    ApplyPermissionList.Add("Read")
                End If
            ' Write is covered only by Full Control or Modify, not by any read right.
            Case (CurrentNode.Text = "Write")
                If ApplyPermissionList.Contains("Full Control") = False AndAlso ApplyPermissionList.Contains("Modify") = False Then
                    ApplyPermissionList.Add("Write")
                End If
            Case (CurrentNode.Text = "Traverse Folder/Execute File")
                If ApplyPermissionList.Contains("Full Control") = False AndAlso ApplyPermissionList.Contains("Modify") = False AndAlso ApplyPermissionList.Contains("Read and Execute (List folder contents)") = False Then
                    ApplyPermissionList.Add("Traverse Folder/Execute File")
                End If
            ' The fine-grained read rights are also covered by plain Read, one level more than
            ' Traverse needs.
            Case (CurrentNode.Text = "List Folder/Read Data")
                If ApplyPermissionList.Contains("Full Control") = False AndAlso ApplyPermissionList.Contains("Modify") = False AndAlso ApplyPermissionList.Contains("Read and Execute (List folder contents)") = False AndAlso ApplyPermissionList.Contains("Read") = False Then
                    ApplyPermissionList.Add("List Folder/Read Data")
                End If
            Case (CurrentNode.Text = "Read Attributes")
                If ApplyPermissionList.Contains("Full Control") = False AndAlso ApplyPermissionList.Contains("Modify") = False AndAlso ApplyPermissionList.Contains("Read and Execute (List folder contents)") = False AndAlso ApplyPermissionList.Contains("Read") = False Then
                    ApplyPermissionList.Add("Read Attributes")
                End If
            Case (CurrentNode.Text = "Read Extended Attributes")
                If ApplyPermissionList.Contains("Full Control") = False AndAlso ApplyPermissionList.Contains("Modify") = False AndAlso ApplyPermissionList.Contains("Read and Execute (List folder contents)") = False AndAlso ApplyPermissionList.Contains("Read") = False Then
                    ApplyPermissionList.Add("Read Extended Attributes")
                End If
            ' The fine-grained write rights are covered by Full Control, Modify, or Write.
            Case (CurrentNode.Text = "Create Files/Write Data")
                If ApplyPermissionList.Contains("Full Control") = False AndAlso ApplyPermissionList.Contains("Modify") = False AndAlso ApplyPermissionList.Contains("Write") = False Then
                    ApplyPermissionList.Add("Create Files/Write Data")
                End If
            Case (CurrentNode.Text = "Create Folders/Append Data")
                If ApplyPermissionList.Contains("Full Control") = False AndAlso ApplyPermissionList.Contains("Modify") = False AndAlso ApplyPermissionList.Contains("Write") = False Then
                    ApplyPermissionList.Add("Create Folders/Append Data")
                End If
            Case (CurrentNode.Text = "Write Attributes")
                If ApplyPermissionList.Contains("Full Control") = False AndAlso ApplyPermissionList.Contains("Modify") = False AndAlso ApplyPermissionList.Contains("Write") = False Then
                    ApplyPermissionList.Add("Write Attributes")
                End If
            Case (CurrentNode.Text = "Write Extended Attributes")
                If ApplyPermissionList.Contains("Full Control") = False AndAlso ApplyPermissionList.Contains("Modify") = False AndAlso ApplyPermissionList.Contains("Write") = False Then
                    ApplyPermissionList.Add("Write Extended Attributes")
                End If
            ' Delete Subfolders and Files, Change Permissions and Take Ownership are covered only
            ' by Full Control, so Modify does not suppress them.
            Case (CurrentNode.Text = "Delete Subfolders and Files")
                If ApplyPermissionList.Contains("Full Control") = False Then
                    ApplyPermissionList.Add("Delete Subfolders and Files")
                End If
            Case (CurrentNode.Text = "Delete")
                If ApplyPermissionList.Contains("Full Control") = False AndAlso ApplyPermissionList.Contains("Modify") = False Then
                    ApplyPermissionList.Add("Delete")
                End If
            Case (CurrentNode.Text = "Read Permissions")
                If ApplyPermissionList.Contains("Full Control") = False AndAlso ApplyPermissionList.Contains("Modify") = False AndAlso ApplyPermissionList.Contains("Read and Execute (List folder contents)") = False AndAlso ApplyPermissionList.Contains("Read") = False Then
                    ApplyPermissionList.Add("Read Permissions")
                End If
            Case (CurrentNode.Text = "Change Permissions")
                If ApplyPermissionList.Contains("Full Control") = False Then
                    ApplyPermissionList.Add("Change Permissions")
                End If
            Case (CurrentNode.Text = "Take Ownership")
                If ApplyPermissionList.Contains("Full Control") = False Then
                    ApplyPermissionList.Add("Take Ownership")
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Replaces the task's stored shared-folder rows with one row per item in `lvwObjectList`. With
    ''' `On Error Resume Next`, any failing statement is passed over and the loop continues with the
    ''' next statement.
    ''' </summary>
    Private Sub SaveGrantSharedFoldersList(ByRef lvwObjectList As System.Windows.Forms.ListView, ByRef strReportID As String, ByRef strTaskName As String, ByRef ColObjectListInfo As VB.Collection, ByRef strSearchDBFullPath As String, ByVal PrefixforTableName As String)
        On Error Resume Next

        Dim blnIncludeSubfolders As Boolean
        Dim introw As Int16
        Dim intFolderLevel As Int16
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim objFolderInfo As ReportScheduling.SharedFolderOptions
        Dim strFolderPath As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim blnOK As Boolean = False
        Dim blnRecordSet As Boolean = False
        Dim strIncludeImage As String = String.Empty

        ' A missing or empty list returns before anything is deleted, so the task's earlier rows
        ' stay in place.
        If lvwObjectList Is Nothing Then
            Exit Sub
        Else
            If lvwObjectList.Items.Count = 0 Then
                Exit Sub
            End If
        End If

        ' The task's old rows are deleted before the connection opens. If the back end is neither
        ' MDB nor SQL, `blnOK` stays False and nothing is written. On SQL, the table name is built
        ' from `PrefixforTableName`.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            Call mGlob.Zap("tblGrantSharedFoldersList", strSearchDBFullPath, "[TaskName] = " & mGlob.Quotes(strTaskName))
            blnOK = mGlob.OpenConnection(objConnection, strSearchDBFullPath)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Call mGlob.ZapSQLTable("[" + PrefixforTableName + "tblGrantSharedFoldersList]", strSearchDBFullPath, "[TaskName] = " & mGlob.Quotes(strTaskName))
            blnOK = mGlob.OpenDBConnectionEx(objConnection, strSearchDBFullPath)
        End If

        If blnOK = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRecordSet = CreateObject("ADODB.Recordset")
                ' The `where 1=2` filter returns no rows. The recordset is opened only so that
                ' `AddNew` can append to it.
                blnRecordSet = mGlob.OpenRecordSet(objRecordSet, "Select * from [tblGrantSharedFoldersList] where 1=2", objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnRecordSet = mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [" + PrefixforTableName + "tblGrantSharedFoldersList] where 1=2")
            End If

            If blnRecordSet = True Then
                For introw = 0 To lvwObjectList.Items.Count - 1
                    strFolderPath = lvwObjectList.Items(introw).Text
                    ' The server name is the text between the leading `\\` and the next backslash.
                    ' For "\\SRV01\Share", `InStr(3, ..., "\")` returns 8, so `Mid` takes 8 - 3 =
                    ' 5 characters from position 3, giving "SRV01".
                    strServerName = Mid(strFolderPath, 3, InStr(3, strFolderPath, "\") - 3)
                    strIncludeImage = lvwObjectList.Items(introw).ImageKey
                    ' `ColObjectListInfo` is looked up with the lowercased path, so its keys must
                    ' be stored in lowercase.
                    objFolderInfo = CType(ColObjectListInfo.Item(LCase(strFolderPath)), ReportScheduling.SharedFolderOptions)
                    If objFolderInfo IsNot Nothing Then
                        blnIncludeSubfolders = objFolderInfo.IncludeSubFolders
                        intFolderLevel = objFolderInfo.SubFolderLevel
                    Else
                        ' Without stored options, the values are read from the item's subitems:
                        ' column 1 holds the include-subfolders flag and column 2 holds the level,
                        ' where "All" means 0.
                        If lvwObjectList.Items(introw).SubItems.Count > 2 Then
                            blnIncludeSubfolders = lvwObjectList.Items(introw).SubItems.Item(1).Text
                        End If
                        If lvwObjectList.Items(introw).SubItems.Count > 2 Then
                            If lvwObjectList.Items(introw).SubItems.Item(2).Text = "All" Then
                                intFolderLevel = 0
                            Else
                                intFolderLevel = lvwObjectList.Items(introw).SubItems.Item(2).Text
                            End If
                            intFolderLevel = 0
                        End If
                    End If
                    objRecordSet.AddNew()
                    objRecordSet("TaskName").Value = strTaskName
                    objRecordSet("ReportID").Value = strReportID
                    objRecordSet("ServerName").Value = strServerName
                    objRecordSet("Folder Path").Value = strFolderPath
                    objRecordSet("Folder Level").Value = intFolderLevel
                    objRecordSet("Include subFolders").Value = blnIncludeSubfolders
                    ' The item's `ImageKey` is written into the `DomainName` column.
                    objRecordSet("DomainName").Value = strIncludeImage

                    objRecordSet.Update()
                Next
                ' The recordset is closed with the helper that matches the back end, and always
                ' before its connection.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseRecordset(objRecordSet, True)
                Else
                    Call mGlob.CloseRecordsetEx(objRecordSet)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call mGlob.CloseConnection(objConnection)
            Else
                Call mGlob.CloseDBConnectionEx(objConnection)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Saves one row of report-level options for the task. The three flags are stored as "Y"/"N"
    ''' strings. Nothing happens if the database path or the report ID is empty. Errors jump to
    ''' `ErrHandler`, which logs them and resumes at `LineExit` for cleanup.
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptionsForSearch(ByVal strTaskName As String, ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef blnIncludeFiles As Boolean, ByRef blnExactPermissions As Boolean)
        On Error GoTo ErrHandler

        Dim blnOK As Boolean = False
        Dim objConn As Object = Nothing
        Dim objRS As Object = Nothing
        Dim blnRSFlag As Boolean = False
        Dim strShowExactPermissions As String
        Dim strHideIdenticalPermissions As String
        Dim strIncludeFiles As String

        If mGlob.ISEmpty(strDBFullPath) Then Exit Sub
        If mGlob.ISEmpty(strReportID) Then Exit Sub

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConn = CreateObject("ADODB.Connection")
            blnOK = mGlob.OpenConnection(objConn, strDBFullPath)
        Else
            blnOK = mGlob.OpenDBConnectionEx(objConn, strDBFullPath)
        End If

        If blnOK = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRS = CreateObject("ADODB.Recordset")
                blnRSFlag = mGlob.OpenRecordSet(objRS, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE 1=2", objConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
            Else
                ' On SQL, the table name uses the fixed "PowerSearch" prefix rather than a
                ' caller-supplied one.
                blnRSFlag = mGlob.OpenRecordsetEx(objConn, objRS, "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] WHERE 1=2")
            End If

            If blnRSFlag = True Then
                ' `IIf` maps each Boolean to "Y" when True and to "N" otherwise.
                strHideIdenticalPermissions = IIf(blnHideIdenticalPermissions = True, "Y", "N")
                strIncludeFiles = IIf(blnIncludeFiles = True, "Y", "N")
                strShowExactPermissions = IIf(blnExactPermissions = True, "Y", "N")

                objRS.AddNew()
                objRS("TaskName").Value = strTaskName
                objRS("ReportID").Value = strReportID
                objRS("Hide Identical Permissions").Value = strHideIdenticalPermissions
                objRS("Include Files").Value = strIncludeFiles
                objRS("Show Exact Permissions").Value = strShowExactPermissions
                ' The task's old row is deleted only now, when the new one is ready to be written.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.Zap("[tblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & mGlob.Quotes(strTaskName))
                Else
                    Call mGlob.ZapSQLTable("[PowerSearchtblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & mGlob.Quotes(strTaskName))
                End If
                ' The new row is written only after the delete above has run.
                objRS.Update()

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseRecordset(objRS, True)
                Else
                    Call mGlob.CloseRecordsetEx(objRS)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call mGlob.CloseConnection(objConn)
            Else
                Call mGlob.CloseDBConnectionEx(objConn)
            End If

        End If

' Shared cleanup for both the normal path and the error path. Whichever objects were created are
' closed with the helper that matches the back end.
LineExit:
        If objRS IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call mGlob.CloseRecordset(objRS, True)
            Else
                Call mGlob.CloseRecordsetEx(objRS)
            End If
        End If
        If objConn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call mGlob.CloseConnection(objConn)
            Else
                Call mGlob.CloseDBConnectionEx(objConn)
            End If
        End If

        Exit Sub

' Logs the error and resumes at `LineExit`, so objects opened before the failure still go through
' cleanup.
ErrHandler:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveFolderPermBuiltinReportLevelOptionsForSearch")
        Resume LineExit

    End Sub

    ''' <summary>
    ''' Moves the host rows in `tblGrantHostsListForObjectEnum` from the current domain to a task.
    ''' Every row whose `TaskName` equals `_currentDomain` gets `strTaskName` in its place. The
    ''' `strDBName` parameter is not used. The connection always targets the "Permission Manager"
    ''' database.
    ''' </summary>
    Private Sub UpdateServersForSearchReports(ByVal strDBName As String, ByVal strTaskName As String)

        Dim blnOK As Boolean = False
        Dim objADOConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim blnRecordSet As Boolean = False
        Dim strTableName As String = String.Empty
        Dim strSQL As String = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objADOConnection = CreateObject("ADODB.Connection")
                blnOK = mGlob.OpenConnection(objADOConnection, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
                ' MDB opens the file path from `DbName`, and the table name has no prefix.
                strSQL = "Update [tblGrantHostsListForObjectEnum] Set [TaskName]=" + mGlob.Quotes(strTaskName) + "where [TaskName]=" + mGlob.Quotes(Me._currentDomain)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnOK = mGlob.OpenDBConnectionEx(objADOConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                ' SQL adds the prefix from `GetTableResName` in front of the table name.
                strTableName = StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager")
                strSQL = "Update [" + strTableName + "tblGrantHostsListForObjectEnum] Set [TaskName]=" + mGlob.Quotes(strTaskName) + "where [TaskName]=" + mGlob.Quotes(Me._currentDomain)
            End If

            If blnOK Then
                ' The statement runs only after the connection has opened. If opening fails, the
                ' rows are left unchanged.
                objADOConnection.Execute(strSQL)
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseConnection(objADOConnection)
                Else
                    Call mGlob.CloseDBConnectionEx(objADOConnection)
                End If

            End If

        Catch ex As Exception
            ' Exceptions are logged through the `Err` object and are not rethrown to the caller.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "UpdateServersForSearchReports")
        End Try

    End Sub

#End Region



End Class

End Namespace
