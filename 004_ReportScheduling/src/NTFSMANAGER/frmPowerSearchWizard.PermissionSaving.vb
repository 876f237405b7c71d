' Saves the Power Search wizard's choices to the back-end database and gathers the permissions
' checked in its tree views. Each Save method follows the same steps: it deletes the task's
' existing rows, opens a connection and an empty recordset, adds new rows and closes both objects.
' Every step branches on ADConnectionManager.BackEndDatabase. The MDB path uses bare table names
' with Zap, OpenConnection and OpenRecordSet, while the other path adds the "PowerSearch" prefix
' to each table name and uses the Ex helpers. CollectSelectedPermissions rebuilds the three
' permission lists that SaveSelectedAdvancedPermissions and SaveSelectedCommonPermissions read, so
' it has to run before them. Apart from SaveAccountsListForSearch, each method logs failures
' through WriteToLog and returns normally instead of raising them.
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region "Private Sub save selected advanced permissions"
    ''' <summary>
    ''' Replaces the task's rows in the advanced-permissions table with one row per entry in
    ''' AdvancedPermissions, each holding TaskName and Name. The delete runs before the connection
    ''' is opened, so if the open fails the task is left with no rows and nothing new is written.
    ''' </summary>
    Private Sub SaveSelectedAdvancedPermissions(ByVal strTaskName As String)
        Dim objConnection As Object
        Dim objRecordset As Object
        Dim blnOpenConn As Boolean
        objConnection = Nothing
        objRecordset = Nothing
        blnOpenConn = False
        Dim blnOpenRecordset As Boolean = False
        Try
            ' On the non-MDB path the table name is built as
            ' "[PowerSearchtblSelectedAdvancedPermissions]" and the database comes from
            ' SingleSQLDbName instead of DbName.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap("tblSelectedAdvancedPermissions", GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & Quotes(strTaskName))
                objConnection = CreateObject("ADODB.Connection")
                blnOpenConn = OpenConnection(objConnection, GObj_DataHandler.DbName("Power Search"))
            Else
                ZapSQLTable("[" & "PowerSearch" & "tblSelectedAdvancedPermissions" & "]", GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & Quotes(strTaskName))
                blnOpenConn = OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If blnOpenConn = True Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 is never true, so the recordset opens with the table's
                    ' columns but no rows. It serves only as a target for AddNew, and optimistic
                    ' locking lets Update write each new row.
                    blnOpenRecordset = OpenRecordSet(objRecordset, "Select * from [tblSelectedAdvancedPermissions] where 1=2", objConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnOpenRecordset = OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & "PowerSearch" & "tblSelectedAdvancedPermissions" & "] where 1=2")
                End If
                If blnOpenRecordset = True Then
                    For Each pobjItem As String In AdvancedPermissions
                        ' A row is added only while Err.Number is 0. Once it is nonzero, the loop
                        ' still runs to the end but adds nothing more.
                        If Err.Number = 0 Then
                            objRecordset.AddNew()
                            objRecordset("TaskName") = strTaskName
                            objRecordset("Name") = pobjItem
                            objRecordset.Update()
                        End If
                    Next
                    ' Closing follows the same back-end branch as opening, so MDB objects go to
                    ' CloseRecordset and CloseConnection and the others go to the Ex variants.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRecordset, True)
                    Else
                        CloseRecordsetEx(objRecordset)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            ' The error is logged and the Sub returns normally, so the caller gets no sign that
            ' the save failed.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveSelectedAdvancedPermissions")
        End Try
    End Sub
#End Region

#Region "Private Sub save selected common permissions"
    ''' <summary>
    ''' Works the same way as SaveSelectedAdvancedPermissions, but writes CommonPermissions into the
    ''' common-permissions table, one row per entry.
    ''' </summary>
    Private Sub SaveSelectedCommonPermissions(ByVal strTaskName As String)
        Dim objConnection As Object
        Dim objRecordset As Object
        Dim blnOpenConn As Boolean
        objConnection = Nothing
        objRecordset = Nothing
        blnOpenConn = False
        Dim blnOpenRecordset As Boolean = False
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap("tblSelectedCommonPermissions", GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & Quotes(strTaskName))
                objConnection = CreateObject("ADODB.Connection")
                blnOpenConn = OpenConnection(objConnection, GObj_DataHandler.DbName("Power Search"))
            Else
                ZapSQLTable("[" & "PowerSearch" & "tblSelectedCommonPermissions" & "]", GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & Quotes(strTaskName))
                blnOpenConn = OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If blnOpenConn = True Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    blnOpenRecordset = OpenRecordSet(objRecordset, "Select * from [tblSelectedCommonPermissions] where 1=2", objConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnOpenRecordset = OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & "PowerSearch" & "tblSelectedCommonPermissions" & "] where 1=2")
                End If
                If blnOpenRecordset = True Then
                    For Each pobjItem As String In CommonPermissions
                        If Err.Number = 0 Then
                            objRecordset.AddNew()
                            objRecordset("TaskName") = strTaskName
                            objRecordset("Name") = pobjItem
                            objRecordset.Update()
                        End If
                    Next
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRecordset, True)
                    Else
                        CloseRecordsetEx(objRecordset)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveSelectedCommonPermissions")
        End Try
    End Sub
#End Region


#Region "Private Sub save report details"
    ''' <summary>
    ''' Writes a single row for the task into tblSearchReports after deleting any earlier row. The
    ''' three Boolean flags are stored as text. For example, blnUser=True, blnLocalGroup=False and
    ''' blnGlobalGroup=True give User="Y", LocalGroup="N" and GlobalGroup="Y". strReportType goes
    ''' into the TYPE column and strReportName goes into ReportType.
    ''' </summary>
    Private Sub SaveReportDetails(ByVal strTaskName As String, ByVal strDescription As String, ByVal strReportType As String, ByVal lngInheritanceMode As Integer, ByVal strUserProfile As String, ByVal blnUser As Boolean, ByVal blnLocalGroup As Boolean, ByVal blnGlobalGroup As Boolean, ByVal strReportName As String, ByVal strIsBasic As String)
        Dim blnSuccess As Boolean
        Dim objConnection As Object
        Dim objRecordset As Object
        blnSuccess = False
        objConnection = Nothing
        objRecordset = Nothing
        Dim blnOpenRecordset As Boolean = False
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap("tblSearchReports", GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & Quotes(strTaskName))
                objConnection = CreateObject("ADODB.Connection")
                blnSuccess = OpenConnection(objConnection, GObj_DataHandler.DbName("Power Search"))
            Else
                ZapSQLTable("[" & "PowerSearch" & "tblSearchReports" & "]", GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & Quotes(strTaskName))
                blnSuccess = OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If blnSuccess = True Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    blnOpenRecordset = OpenRecordSet(objRecordset, "Select * from [tblSearchReports] where 1=2", objConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)

                Else
                    blnOpenRecordset = OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & "PowerSearch" & "tblSearchReports" & "] where 1=2")

                End If
                If blnOpenRecordset = True Then
                    ' Clearing Err here means the check below always sees 0, so the row is written
                    ' whatever error state earlier calls left behind.
                    Err.Clear()
                    If Err.Number = 0 Then
                        objRecordset.AddNew()
                        objRecordset("TaskName") = strTaskName
                        objRecordset("Description") = strDescription
                        objRecordset("TYPE") = strReportType
                        objRecordset("Inheritance Mode") = lngInheritanceMode
                        objRecordset("UserProfile") = strUserProfile
                        objRecordset("User") = IIf(blnUser = True, "Y", "N")

                        objRecordset("LocalGroup") = IIf(blnLocalGroup = True, "Y", "N")

                        objRecordset("GlobalGroup") = IIf(blnGlobalGroup = True, "Y", "N")
                        objRecordset("ReportType") = strReportName
                        objRecordset("IsBasic") = strIsBasic
                        objRecordset.Update()
                    End If
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRecordset, True)
                    Else
                        CloseRecordsetEx(objRecordset)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)

                End If
            End If
        Catch ex As Exception
            ' Any failure while deleting, opening or writing ends here, and the old row may
            ' already be gone.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveReportDetails")
        End Try
    End Sub
#End Region

#Region "Public Sub save Permissions built-in report level options "
    ''' <summary>
    ''' Handles only the SQL back end, with no check on BackEndDatabase, and writes into the
    ''' database path the caller supplies. Nothing happens if strDBFullPath or strReportID is empty.
    ''' The ByRef flags are only read and are stored as "Y" or "N". For example, Hide=True,
    ''' Files=False and Exact=False give "Y", "N" and "N".
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptionsSQLForSearch(ByVal strTaskName As String, ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef IncludeFiles As Boolean, ByRef blnExactPermissions As Boolean)
        On Error GoTo ErrorHandler
        Dim objConnection As Object
        objConnection = Nothing
        Dim strHideIdenticalPermissions As String
        Dim strExactPermissions As String
        Dim strIncludeFiles As String = String.Empty
        strHideIdenticalPermissions = String.Empty
        strExactPermissions = String.Empty
        Dim objRecordsetDB As Object = Nothing
        ' Both values must be non-empty, otherwise the method goes straight to Cleanup without
        ' touching the database.
        If Not ISEmpty(strDBFullPath) And Not ISEmpty(strReportID) Then
            If OpenDBConnectionEx(objConnection, strDBFullPath) Then
                ' The 1=2 filter opens an empty recordset that only supplies the column layout for
                ' the new row.
                If OpenRecordsetEx(objConnection, objRecordsetDB, "SELECT * FROM [" & "PowerSearch" & "tblFolderPermReportLevelOptions" & "] WHERE 1=2") = True Then
                    strHideIdenticalPermissions = IIf(blnHideIdenticalPermissions = True, "Y", "N")
                    strIncludeFiles = IIf(IncludeFiles = True, "Y", "N")
                    strExactPermissions = IIf(blnExactPermissions = True, "Y", "N")
                    ' The new row is filled in while still pending. The delete below runs between
                    ' filling the fields and Update, so the replacement row is already built
                    ' before the old one is removed.
                    objRecordsetDB.AddNew()
                    objRecordsetDB.Fields("TaskName").Value = strTaskName
                    objRecordsetDB.Fields("ReportID").Value = strReportID
                    objRecordsetDB.Fields("Hide Identical Permissions").Value = strHideIdenticalPermissions
                    objRecordsetDB.Fields("Include Files").Value = strIncludeFiles
                    objRecordsetDB.Fields("Show Exact Permissions").Value = strExactPermissions
                    ' The task's old row is deleted only now, when the new one is ready to be
                    ' written.
                    ZapSQLTable("[" & "PowerSearch" & "tblFolderPermReportLevelOptions" & "]", strDBFullPath, "[TaskName] = " & Quotes(strTaskName))
                    objRecordsetDB.Update()
                    CloseRecordsetEx(objRecordsetDB)
                End If

                CloseDBConnectionEx(objConnection)
            End If
        End If
' Both the normal path and the error path reach this point, and it releases any recordset or
' connection variable that is not Nothing.
Cleanup:
        If Not objRecordsetDB Is Nothing Then
            CloseRecordsetEx(objRecordsetDB)
        End If
        If Not objConnection Is Nothing Then
            CloseDBConnectionEx(objConnection)
        End If
        Exit Sub
ErrorHandler:

        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveFolderPermBuiltinReportLevelOptionsSQLForSearch")
        ' Resume clears the error and jumps to Cleanup, so the objects are released and the Sub
        ' exits without raising.
        Resume Cleanup
    End Sub
#End Region


#Region "Public Sub to collect checked permissions"
    ''' <summary>
    ''' Empties the basic, advanced and common lists and then refills them from whichever tree the
    ''' checked radio button selects: _treeAccounts for all folders, or _treeSearchScope for
    ''' selected folders. Each top-level node is added if it is checked and is then passed to
    ''' SearchSubNodes, which tests it again. The Contains checks in AddSelecetedPermisisonstoList
    ''' keep the double visit from adding anything twice.
    ''' </summary>
    Public Sub CollectSelectedPermissions()
        Try

            BasicPermissions.Clear()
            AdvancedPermissions.Clear()
            CommonPermissions.Clear()
            If _rbAllFolders.Checked = True Then
                For Each ChildNode As TreeNode In _treeAccounts.Nodes
                    If ChildNode.Checked = True Then
                        AddSelecetedPermisisonstoList(ChildNode)
                    End If
                    SearchSubNodes(ChildNode)
                Next
            End If
            If _rbSelectedFolders.Checked = True Then
                For Each ChildNode As TreeNode In _treeSearchScope.Nodes
                    If ChildNode.Checked = True Then
                        AddSelecetedPermisisonstoList(ChildNode)
                    End If
                    SearchSubNodes(ChildNode)
                Next
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Sorts one checked node into a list by the prefix of its Tag, ignoring case. Tags starting
    ''' with "Root" are skipped, "b" goes to BasicPermissions, "a" to AdvancedPermissions and "F1"
    ''' to CommonPermissions, and any other tag is ignored. For example, a node with Tag "a7" and
    ''' Text "Delete" adds "Delete" to AdvancedPermissions once. Because the lists are keyed by node
    ''' text, two nodes in the same category with the same text count as one.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoList(ByVal CurrentNode As TreeNode)
        Dim currentTag As String = String.Empty
        Dim currentText As String = String.Empty
        Try
            ' If a node has no Tag, currentTag is Nothing and the StartsWith call throws. The
            ' catch logs the error and the node is skipped.
            currentTag = CurrentNode.Tag
            If currentTag.StartsWith("Root", StringComparison.InvariantCultureIgnoreCase) = False Then

                currentText = CurrentNode.Text
                If currentTag.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) = True Then
                    If Me.BasicPermissions.Contains(currentText) = False Then
                        Me.BasicPermissions.Add(currentText)
                    End If
                ElseIf currentTag.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) = True Then
                    If Me.AdvancedPermissions.Contains(currentText) = False Then
                        Me.AdvancedPermissions.Add(currentText)
                    End If
                ElseIf currentTag.StartsWith("F1", StringComparison.InvariantCultureIgnoreCase) = True Then
                    If Me.CommonPermissions.Contains(currentText) = False Then
                        Me.CommonPermissions.Add(currentText)
                    End If
                End If
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddSelecetedPermisisonstoList")
        End Try
    End Sub

    ''' <summary>
    ''' Walks the subtree depth-first and adds every checked node. Each checked child is added in
    ''' the loop and then added again by the recursive call on that child, and the duplicate checks
    ''' make the second add do nothing.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode)
        Try
            If PresentNode.Checked Then
                AddSelecetedPermisisonstoList(PresentNode)
            End If
            If PresentNode.Nodes.Count > 0 Then
                ' The Try surrounds the whole loop, so an exception in one child's subtree stops
                ' the remaining siblings at this level.
                For Each ChildNode As TreeNode In PresentNode.Nodes
                    If ChildNode.Checked Then
                        AddSelecetedPermisisonstoList(ChildNode)
                    End If
                    SearchSubNodes(ChildNode)
                Next
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSubNodes")
        End Try
    End Sub
#End Region

#Region "Public Sub save accounts list for search"
    ''' <summary>
    ''' Replaces the task's rows in tblAccountsList with one row per item in the list view. Each row
    ''' holds the host name, the item's Text as the account name and the report ID. The database
    ''' name comes from the caller rather than from DbName. This method has no error handler, so
    ''' exceptions reach the caller.
    ''' </summary>
    Public Sub SaveAccountsListForSearch(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim blnOpenConn As Boolean
        Dim intLoop As Integer
        Dim objConnection As Object
        Dim objRecordset As Object
        objConnection = Nothing
        objRecordset = Nothing
        blnOpenConn = False
        Dim blnOpenRecordset As Boolean = False
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' Rows are deleted by task name even when strTaskName is blank, and the insert loop
            ' below leaves TaskName unset in that case.
            Zap("tblAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))
            objConnection = CreateObject("ADODB.Connection")
            blnOpenConn = OpenConnection(objConnection, strDBName)
        Else
            ZapSQLTable("[" & "PowerSearch" & "tblAccountsList" & "]", strDBName, "[TaskName] = " & Quotes(strTaskName))
            blnOpenConn = OpenDBConnectionEx(objConnection, strDBName)
        End If
        If blnOpenConn = True Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRecordset = CreateObject("ADODB.Recordset")
                blnOpenRecordset = OpenRecordSet(objRecordset, "Select * from [tblAccountsList] where 1=2", objConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
            Else
                blnOpenRecordset = OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & "PowerSearch" & "tblAccountsList" & "] where 1=2")
            End If
            If blnOpenRecordset = True Then
                ' An empty list view means no rows are added, but the task's old rows have already
                ' been deleted.
                For intLoop = 0 To objListView.Items.Count - 1
                    objRecordset.AddNew()
                    ' TaskName is written only if it is non-blank after trimming. For "  " the
                    ' column keeps its default value.
                    If Not ISEmpty(Trim(strTaskName)) Then
                        objRecordset("TaskName").Value = strTaskName
                    End If
                    objRecordset("ServerName").Value = strHostName
                    objRecordset("Account Name").Value = objListView.Items(intLoop).Text
                    objRecordset("ReportID").Value = strReportID
                    objRecordset.Update()
                Next
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objRecordset, True)
                Else
                    CloseRecordsetEx(objRecordset)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
        ' These close calls run on every path that reaches this point, both when the branch above
        ' has already closed the objects and when the connection or recordset never opened.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(objRecordset, True)
        Else
            CloseRecordsetEx(objRecordset)
        End If
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(objConnection)
        Else
            CloseDBConnectionEx(objConnection)
        End If
    End Sub
#End Region
End Class
End Namespace
