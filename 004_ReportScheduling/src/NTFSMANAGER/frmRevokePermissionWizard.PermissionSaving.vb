' Writes a revoke-permission wizard's selections to the back-end database, keyed by task name, and
' collects the checked permission nodes of a tree into three lists. Each save method branches on
' ADConnectionManager.BackEndDatabase: the MDB branch uses plain table names, and the other branch
' uses the same table with a database-name prefix such as PowerSearch or PermissionManager. The
' save methods follow one order: run Zap or ZapSQLTable with a [TaskName] filter, open the
' connection, open an empty recordset, add rows, then close the recordset and the connection.
' SearchSubNodes walks the tree and feeds AddSelecetedPermisisonstoList, which fills
' BasicPermissions, AdvancedPermissions and CommonPermissions. The advanced and common lists are
' what the first two save methods write out.
#Region "Imports"

Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.Common.NTFSManagerCommon
#End Region

Namespace NTFSMANAGER

Partial Public Class frmRevokePermissionWizard
    Inherits Form

    ''' <summary>
    ''' Writes one row per entry of AdvancedPermissions into the Power Search database, each row
    ''' holding the task name and the permission text. Errors are logged under this method's name
    ''' and not raised, so the caller gets no signal that saving failed.
    ''' </summary>
    Private Sub SaveSelectedAdvancedPermissions(strTaskName As String)
        Dim adoCon As Object = Nothing
        Dim adoRst As Object = Nothing
        Dim blnConnection As Boolean = False
        Dim blnRecordset As Boolean = False
        Dim strAdvancedPermission As String

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' The filter is the task name wrapped by Quotes, so Zap works on this task's rows
                ' before the new ones are added.
                mGlob.Zap("tblSelectedAdvancedPermissions", StartupHelpers.GObj_DataHandler.DbName("Power Search"), ("[TaskName] = " & mGlob.Quotes(strTaskName)))
                ' In the MDB branch the connection object is created here; in the other branch
                ' adoCon is handed to OpenDBConnectionEx while still Nothing.
                adoCon = CreateObject("ADODB.Connection")
                blnConnection = mGlob.OpenConnection(adoCon, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                mGlob.ZapSQLTable("[PowerSearchtblSelectedAdvancedPermissions]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"), ("[TaskName] = " & mGlob.Quotes(strTaskName)))
                blnConnection = mGlob.OpenDBConnectionEx(adoCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            ' Nothing is written when the connection did not open.
            If blnConnection Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    adoRst = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 is never true, so the recordset opens with the table's
                    ' columns and no rows, serving only as a target for AddNew.
                    blnRecordset = mGlob.OpenRecordSet(adoRst, "Select * from [tblSelectedAdvancedPermissions] where 1=2", adoCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    blnRecordset = mGlob.OpenRecordsetEx(adoCon, adoRst, "Select * from [PowerSearchtblSelectedAdvancedPermissions] where 1=2")
                End If

                If blnRecordset Then

                    ' With an empty AdvancedPermissions no row is added, but Zap has already run
                    ' for the task above.
                    For Each strAdvancedPermission In AdvancedPermissions
                        If Err.Number = 0 Then
                            ' AddNew starts a row, the fields are set and Update writes it; e.g.
                            ' task 'T1' with two permissions gives two rows, both with TaskName
                            ' 'T1'.
                            adoRst.AddNew()
                            adoRst("TaskName") = strTaskName
                            adoRst("Name") = strAdvancedPermission
                            adoRst.Update()
                        End If
                    Next

                    ' The close helper matches the branch that opened the recordset:
                    ' CloseRecordset for MDB, CloseRecordsetEx otherwise.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(adoRst, True)
                    Else
                        mGlob.CloseRecordsetEx(adoRst)
                    End If
                End If
                ' The connection is closed only when it opened, and after the recordset, if one
                ' opened.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(adoCon)
                Else
                    mGlob.CloseDBConnectionEx(adoCon)
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveSelectedAdvancedPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as SaveSelectedAdvancedPermissions, but reads CommonPermissions and
    ''' writes to the selected common permissions table.
    ''' </summary>
    Private Sub SaveSelectedCommonPermissions(strTaskName As String)
        Dim adoCon As Object = Nothing
        Dim adoRst As Object = Nothing
        Dim blnConnection As Boolean = False
        Dim blnRecordset As Boolean = False
        Dim strCommonPermission As String

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.Zap("tblSelectedCommonPermissions", StartupHelpers.GObj_DataHandler.DbName("Power Search"), ("[TaskName] = " & mGlob.Quotes(strTaskName)))
                adoCon = CreateObject("ADODB.Connection")
                blnConnection = mGlob.OpenConnection(adoCon, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                mGlob.ZapSQLTable("[PowerSearchtblSelectedCommonPermissions]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"), ("[TaskName] = " & mGlob.Quotes(strTaskName)))
                blnConnection = mGlob.OpenDBConnectionEx(adoCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If blnConnection Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    adoRst = CreateObject("ADODB.Recordset")
                    blnRecordset = mGlob.OpenRecordSet(adoRst, "Select * from [tblSelectedCommonPermissions] where 1=2", adoCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    ' The SQL branch passes the connection first and the recordset second, the
                    ' reverse of OpenRecordSet in the MDB branch.
                    blnRecordset = mGlob.OpenRecordsetEx(adoCon, adoRst, "Select * from [PowerSearchtblSelectedCommonPermissions] where 1=2")
                End If
                If blnRecordset Then

                    For Each strCommonPermission In CommonPermissions
                        If Err.Number = 0 Then
                            adoRst.AddNew()
                            adoRst("TaskName") = strTaskName
                            adoRst("Name") = strCommonPermission
                            adoRst.Update()
                        End If
                    Next

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(adoRst, True)
                    Else
                        mGlob.CloseRecordsetEx(adoRst)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(adoCon)
                Else
                    mGlob.CloseDBConnectionEx(adoCon)
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveSelectedCommonPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a single row describing the task's report. strReportName is stored in the TYPE column
    ''' and the three booleans are stored as 'Y' or 'N'.
    ''' </summary>
    Private Sub SaveReportDetails(strTaskName As String, strDescription As String, strReportName As String, strUserProfile As String, strShareProfile As String,
                                 blnUsers As Boolean, blnLocalGroups As Boolean, blnGlobalGroups As Boolean)
        Dim adoCon As Object = Nothing
        Dim adoRst As Object = Nothing
        Dim blnConnection As Boolean = False
        Dim blnRecordset As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Report details go to the Permission Manager database, while the permission lists
                ' above go to Power Search.
                mGlob.Zap("tblRevokeSearchReports", StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), ("[TaskName] = " & mGlob.Quotes(strTaskName)))
                adoCon = CreateObject("ADODB.Connection")
                blnConnection = mGlob.OpenConnection(adoCon, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            Else
                mGlob.ZapSQLTable("[PermissionManagertblRevokeSearchReports]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"), ("[TaskName] = " & mGlob.Quotes(strTaskName)))
                blnConnection = mGlob.OpenDBConnectionEx(adoCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If blnConnection Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    adoRst = CreateObject("ADODB.Recordset")
                    blnRecordset = mGlob.OpenRecordSet(adoRst, "Select * from [tblRevokeSearchReports] where 1=2", adoCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    blnRecordset = mGlob.OpenRecordsetEx(adoCon, adoRst, "Select * from [PermissionManagertblRevokeSearchReports] where 1=2")
                End If

                If blnRecordset Then
                    ' Err.Clear sets Err.Number to 0, so the check below passes and the row is
                    ' written whenever the recordset opened.
                    Err.Clear()
                    If Err.Number = 0 Then
                        adoRst.AddNew()
                        adoRst("TaskName") = strTaskName
                        adoRst("Description") = strDescription
                        adoRst("TYPE") = strReportName
                        adoRst("UserProfile") = strUserProfile
                        adoRst("ShareProfile") = strShareProfile
                        ' IIf turns each flag into text; e.g. blnUsers True and blnLocalGroups
                        ' False give User 'Y' and LocalGroup 'N'.
                        adoRst("User") = IIf(blnUsers, "Y", "N")
                        adoRst("LocalGroup") = IIf(blnLocalGroups, "Y", "N")
                        adoRst("GlobalGroup") = IIf(blnGlobalGroups, "Y", "N")
                        adoRst.Update()
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(adoRst, True)
                    Else
                        mGlob.CloseRecordsetEx(adoRst)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(adoCon)
                Else
                    mGlob.CloseDBConnectionEx(adoCon)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveReportDetails")
        End Try
    End Sub

    ''' <summary>
    ''' Stores the folder-permission report options for a task and report ID as one row of 'Y'/'N'
    ''' flags. It always uses the SQL helpers and never checks the back-end setting. The three flags
    ''' are passed ByRef but are only read.
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptionsSQLForSearch(strTaskName As String, strDBFullPath As String, strReportID As String, ByRef blnHideIdenticalPermissions As Boolean,
                                                              ByRef IncludeFiles As Boolean, ByRef blnExactPermissions As Boolean)
        ' Any error jumps to errHandler, which logs it and resumes at ExitHere.
        On Error GoTo errHandler
        Dim dbHostingreport As Object = Nothing, rstADHostingreport As Object = Nothing
        Dim bFolderPermExceptionReportHideIdenticalPermissions As String, strIncludeFiles As String, strbFolderPermExceptionReportExactPermissions As String

        strIncludeFiles = String.Empty
        strbFolderPermExceptionReportExactPermissions = String.Empty
        ' An empty database path or report ID skips the whole save, and ZapSQLTable is never run
        ' for the task.
        If Not (ISEmpty(strDBFullPath)) And Not (ISEmpty(strReportID)) Then
            If OpenDBConnectionEx(dbHostingreport, strDBFullPath) Then
                If OpenRecordsetEx(dbHostingreport, rstADHostingreport, "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] WHERE 1=2") Then
                    ' E.g. hide True, include files False and exact True give 'Y', 'N' and 'Y' in
                    ' the three option columns.
                    bFolderPermExceptionReportHideIdenticalPermissions = IIf(blnHideIdenticalPermissions = True, "Y", "N")
                    strIncludeFiles = IIf(IncludeFiles = True, "Y", "N")
                    strbFolderPermExceptionReportExactPermissions = IIf(blnExactPermissions = True, "Y", "N")
                    rstADHostingreport.AddNew()
                    ' Fields are set through .Value here, while the other save methods assign to
                    ' the field directly.
                    rstADHostingreport("TaskName").Value = strTaskName
                    rstADHostingreport("ReportID").Value = strReportID
                    rstADHostingreport("Hide Identical Permissions").Value = bFolderPermExceptionReportHideIdenticalPermissions
                    rstADHostingreport("Include Files").Value = strIncludeFiles
                    rstADHostingreport("Show Exact Permissions").Value = strbFolderPermExceptionReportExactPermissions
                    ' The task's old row is deleted only now, when the new one is ready to be
                    ' written.
                    ZapSQLTable("[PowerSearchtblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & Quotes(strTaskName))
                    rstADHostingreport.Update()
                    CloseRecordsetEx(rstADHostingreport)
                End If
                CloseDBConnectionEx(dbHostingreport)
            End If
        End If
ExitHere:
        ' ExitHere is reached on both the normal and the error path, and any object still set is
        ' passed to its close helper.
        If Not rstADHostingreport Is Nothing Then CloseRecordsetEx(rstADHostingreport)
        If Not dbHostingreport Is Nothing Then CloseDBConnectionEx(dbHostingreport)
        Exit Sub
errHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveFolderPermBuiltinReportLevelOptionsSQLForSearch")
        Resume ExitHere
    End Sub

    ''' <summary>
    ''' Sorts a node's text into a list by the first letters of its Tag, compared without regard to
    ''' case: 'b' goes to BasicPermissions, 'a' to AdvancedPermissions and 'F1' to
    ''' CommonPermissions. Tags starting with 'Root', and any other tags, are ignored.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoList(CurrentNode As TreeNode)
        Dim NodeTag As String = String.Empty
        Dim strPermissionText As String = String.Empty

        Try
            ' The Tag only selects the list; the node's Text is what gets stored.
            NodeTag = CStr(CurrentNode.Tag)

            If Not (NodeTag.StartsWith("Root", StringComparison.InvariantCultureIgnoreCase)) Then
                strPermissionText = CurrentNode.Text
                ' E.g. a tag 'B2' with text 'Read' adds 'Read' to BasicPermissions.
                If (NodeTag.StartsWith("b", StringComparison.InvariantCultureIgnoreCase)) Then
                    ' Contains keeps each text once per list, so a second call for the same node
                    ' adds nothing.
                    If (BasicPermissions.Contains(strPermissionText) = False) Then
                        BasicPermissions.Add(strPermissionText)
                    End If

                ElseIf (NodeTag.StartsWith("a", StringComparison.InvariantCultureIgnoreCase)) Then
                    If (AdvancedPermissions.Contains(strPermissionText) = False) Then
                        AdvancedPermissions.Add(strPermissionText)
                    End If
                ElseIf (NodeTag.StartsWith("F1", StringComparison.InvariantCultureIgnoreCase)) Then
                    If (CommonPermissions.Contains(strPermissionText) = False) Then
                        CommonPermissions.Add(strPermissionText)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddSelecetedPermisisonstoList")
        End Try
    End Sub


    ''' <summary>
    ''' Walks the subtree under PresentNode depth-first and passes each checked node to
    ''' AddSelecetedPermisisonstoList. Unchecked nodes are still descended into, so a checked child
    ''' under an unchecked parent is found.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode)
        Dim SubNode As TreeNode

        Try
            If (PresentNode.Checked) Then
                AddSelecetedPermisisonstoList(PresentNode)
            End If
            If (PresentNode.Nodes.Count > 0) Then

                For Each SubNode In PresentNode.Nodes
                    ' A checked child is passed here and again at the start of the recursive call
                    ' below; the Contains checks in AddSelecetedPermisisonstoList keep it from
                    ' being listed twice.
                    If (SubNode.Checked) Then
                        AddSelecetedPermisisonstoList(SubNode)
                    End If

                    ' The method makes one nested call per tree level, so the depth of the tree
                    ' sets the call depth.
                    SearchSubNodes(SubNode)
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SearchSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one row per item of objListView, using the item's Text as Account Name, with the same
    ''' ServerName and ReportID on every row.
    ''' </summary>
    Public Sub SaveAccountsListForSearch(ByRef objListView As ListView, strTaskName As String, strReportID As String, strHostName As String, strDBName As String)
        Dim dbHostingReport As Object = Nothing, rstADHostingreport As Object = Nothing
        Dim intRowCount As Integer
        Dim blnConnection As Boolean = False
        Dim blnRecordSet As Boolean = False

        ' strDBName is used as given in both branches, unlike the methods above, which look the
        ' database name up by key.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Zap("tblAccountsList", strDBName, ("[TaskName] = " & Quotes(strTaskName)))
            dbHostingReport = CreateObject("ADODB.Connection")
            blnConnection = OpenConnection(dbHostingReport, strDBName)
        Else
            ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, ("[TaskName] = " & Quotes(strTaskName)))
            blnConnection = OpenDBConnectionEx(dbHostingReport, strDBName)
        End If

        If blnConnection Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rstADHostingreport = CreateObject("ADODB.Recordset")
                blnRecordSet = OpenRecordSet(rstADHostingreport, "Select * from [tblAccountsList] where 1=2", dbHostingReport, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
            Else
                blnRecordSet = OpenRecordsetEx(dbHostingReport, rstADHostingreport, "Select * from [PowerSearchtblAccountsList] where 1=2")
            End If
            If blnRecordSet Then
                ' There is no Try here, so an exception reaches the caller after the old rows are
                ' already deleted.
                For intRowCount = 0 To objListView.Items.Count - 1

                    rstADHostingreport.AddNew()

                    ' TaskName is left unset when the task name is empty or only blanks.
                    If Not ISEmpty(Trim(strTaskName)) Then rstADHostingreport("TaskName").Value = strTaskName
                    rstADHostingreport("ServerName").Value = strHostName
                    ' Rows follow the list view's item order, from index 0 to Count - 1.
                    rstADHostingreport("Account Name").Value = objListView.Items(intRowCount).Text
                    rstADHostingreport("ReportID").Value = strReportID

                    rstADHostingreport.Update()
                Next
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rstADHostingreport, True)
                Else
                    CloseRecordsetEx(rstADHostingreport)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(dbHostingReport)
            Else
                CloseDBConnectionEx(dbHostingReport)
            End If
        End If


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(rstADHostingreport, True)
        Else
            CloseRecordsetEx(rstADHostingreport)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(dbHostingReport)
        Else
            CloseDBConnectionEx(dbHostingReport)
        End If
    End Sub

End Class
End Namespace
