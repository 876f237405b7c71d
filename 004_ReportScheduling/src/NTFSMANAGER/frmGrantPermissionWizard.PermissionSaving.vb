' Saves the grant-permission wizard's selections to task-keyed tables, either in an Access (MDB)
' file through late-bound ADODB or in a SQL database through mGlob's "Ex" helpers, depending on
' the configured back end. Each save routine first deletes the rows already stored under the task
' name, then opens a connection and an empty recordset, adds the new rows and closes both. The
' three permission lists are filled by SearchSubNodes, which walks the permission tree and sorts
' checked nodes by their Tag prefix through AddSelecetedPermisisonstoList. The list-saving
' routines write whatever those lists hold at call time, so the tree walk has to come first.
' Errors are written to the log and not rethrown to the caller.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.PowerPacks
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.Win32
Imports System.Activities.Statements
Imports System.Security.Cryptography.X509Certificates

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form

#Region "TreeCheckBoxMethods"

    ''' <summary>
    ''' Replaces the task's stored ACE selection in the Permission Manager database with a single
    ''' row holding TaskName and AceName. AceName is passed ByRef but is only read here.
    ''' </summary>
    Private Sub SaveSelectedAceList(ByVal SearchTaskName As String, ByRef AceName As String)

        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim RetVal As Boolean = False
        Dim RecordSet As Boolean = False


        Try

            ' The MDB branch uses bare table names, while the SQL branch prefixes each table name
            ' with its database area, for example "PermissionManager" plus
            ' "tblGrantSelectedAceTypes".
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                ' The delete runs before the connection is opened, so if opening the connection
                ' fails afterwards, the task's old rows are gone and no new row is written.
                mGlob.Zap("tblGrantSelectedAceTypes", StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(SearchTaskName))

                cn = CreateObject("ADODB.Connection")
                RetVal = mGlob.OpenConnection(cn, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))

            Else
                mGlob.ZapSQLTable("[PermissionManagertblGrantSelectedAceTypes]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(SearchTaskName))

                RetVal = mGlob.OpenDBConnectionEx(cn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If

            If RetVal Then


                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    rs = CreateObject("ADODB.Recordset")
                    ' "where 1=2" matches no rows, so the recordset carries only the table's
                    ' columns and serves as an insert target. A forward-only cursor with
                    ' optimistic locking is enough for AddNew and Update.
                    RecordSet = mGlob.OpenRecordSet(rs, "Select * from [tblGrantSelectedAceTypes] where 1=2", cn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    RecordSet = mGlob.OpenRecordsetEx(cn, rs, "Select * from [PermissionManagertblGrantSelectedAceTypes] where 1=2")
                End If

                If (RecordSet) Then
                    Err.Clear()
                    If (Err.Number = 0) Then
                        ' AddNew stages a blank row, the field assignments fill it, and Update
                        ' commits it as one insert.
                        rs.AddNew()
                        rs("TaskName") = SearchTaskName
                        rs("Name") = AceName
                        rs.Update()
                    End If

                    ' The recordset is closed with the helper that matches the back end that
                    ' opened it. The connection is closed the same way just below.
                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        Call mGlob.CloseRecordset(rs, True)
                    Else
                        Call mGlob.CloseRecordsetEx(rs)
                    End If

                End If

                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseConnection(cn)
                Else
                    mGlob.CloseDBConnectionEx(cn)
                End If

            End If

        Catch ex As Exception
            ' The log call reads the legacy Err object, which Visual Basic fills when a Catch
            ' block handles an exception.
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveSelectedAceList")
            ' Objects are only released through CloseReportDbObjects on this error path. The
            ' normal path closes them explicitly above.
            mGlob.CloseReportDbObjects(cn, rs)
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the task's rows in the Power Search database's basic-permission table with one row
    ''' per entry in BasicPermissions. An empty list leaves the task with no rows, because the
    ''' delete has already run.
    ''' </summary>
    Private Sub SaveSelectedBasicPermissions(ByVal SearchTaskName As String)

        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim RetVal As Boolean = False
        Dim RecordSet As Boolean = False
        Dim strAceTypeName As String


        Try

            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                mGlob.Zap("tblSelectedBasicPermissions", StartupHelpers.GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & mGlob.Quotes(SearchTaskName))

                cn = CreateObject("ADODB.Connection")
                RetVal = mGlob.OpenConnection(cn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))

            Else
                ' The filter is built by concatenating the task name wrapped by mGlob.Quotes. Any
                ' quoting of special characters is up to that helper.
                mGlob.ZapSQLTable("[PowerSearchtblSelectedBasicPermissions]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & mGlob.Quotes(SearchTaskName))

                RetVal = mGlob.OpenDBConnectionEx(cn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If

            If RetVal Then


                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    rs = CreateObject("ADODB.Recordset")
                    RecordSet = mGlob.OpenRecordSet(rs, "Select * from [tblSelectedBasicPermissions] where 1=2", cn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    RecordSet = mGlob.OpenRecordsetEx(cn, rs, "Select * from [PowerSearchtblSelectedBasicPermissions] where 1=2")
                End If

                If (RecordSet) Then

                    ' Every row gets the same TaskName and a different Name. BasicPermissions is
                    ' deduplicated as it is filled, so the same name is not written twice for the
                    ' task.
                    For Each strAceTypeName In Me.BasicPermissions
                        ' Rows are only added while the legacy Err number is zero. A nonzero value
                        ' left over from earlier code skips the remaining inserts.
                        If (Err.Number = 0) Then
                            rs.AddNew()
                            rs("TaskName") = SearchTaskName
                            rs("Name") = strAceTypeName
                            rs.Update()
                        End If
                    Next


                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        Call mGlob.CloseRecordset(rs, True)
                    Else
                        Call mGlob.CloseRecordsetEx(rs)
                    End If

                End If

                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseConnection(cn)
                Else
                    mGlob.CloseDBConnectionEx(cn)
                End If

            End If

        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveSelectedBasicPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Works the same way as the basic-permission save, but reads AdvancedPermissions and writes to
    ''' the advanced-permission table of the Power Search database.
    ''' </summary>
    Private Sub SaveSelectedAdvancedPermissions(ByVal SearchTaskName As String)

        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim RetVal As Boolean = False
        Dim RecordSet As Boolean = False
        Dim strAceTypeName As String

        Try

            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                ' In MDB mode, the old rows for the task are removed before the connection used
                ' for the insert is opened.
                mGlob.Zap("tblSelectedAdvancedPermissions", StartupHelpers.GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & mGlob.Quotes(SearchTaskName))

                cn = CreateObject("ADODB.Connection")
                RetVal = mGlob.OpenConnection(cn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                mGlob.ZapSQLTable("[PowerSearchtblSelectedAdvancedPermissions]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & mGlob.Quotes(SearchTaskName))

                RetVal = mGlob.OpenDBConnectionEx(cn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If

            If RetVal Then

                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                    rs = CreateObject("ADODB.Recordset")
                    RecordSet = mGlob.OpenRecordSet(rs, "Select * from [tblSelectedAdvancedPermissions] where 1=2", cn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)

                Else
                    RecordSet = mGlob.OpenRecordsetEx(cn, rs, "Select * from [PowerSearchtblSelectedAdvancedPermissions] where 1=2")
                End If

                If (RecordSet) Then

                    ' There is one insert per entry. With three advanced permissions selected, the
                    ' task ends up with three rows that differ only in Name.
                    For Each strAceTypeName In Me.AdvancedPermissions
                        If (Err.Number = 0) Then
                            rs.AddNew()
                            rs("TaskName") = SearchTaskName
                            rs("Name") = strAceTypeName
                            rs.Update()
                        End If
                    Next

                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        Call mGlob.CloseRecordset(rs, True)
                    Else
                        Call mGlob.CloseRecordsetEx(rs)
                    End If

                End If

                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseConnection(cn)
                Else
                    mGlob.CloseDBConnectionEx(cn)
                End If

            End If

        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveSelectedAdvancedPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Works the same way as the other list saves, but reads CommonPermissions, which receives the
    ''' tree nodes whose Tag starts with "F1".
    ''' </summary>
    Private Sub SaveSelectedCommonPermissions(ByVal SearchTaskName As String)

        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim RetVal As Boolean = False
        Dim RecordSet As Boolean = False
        Dim strAceTypeName As String

        Try

            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                mGlob.Zap("tblSelectedCommonPermissions", StartupHelpers.GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & mGlob.Quotes(SearchTaskName))

                cn = CreateObject("ADODB.Connection")
                RetVal = mGlob.OpenConnection(cn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                ' The SQL table name carries the "PowerSearch" prefix, which matches the Power
                ' Search database passed to SingleSQLDbName.
                mGlob.ZapSQLTable("[PowerSearchtblSelectedCommonPermissions]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & mGlob.Quotes(SearchTaskName))

                RetVal = mGlob.OpenDBConnectionEx(cn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If

            If RetVal Then
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    rs = CreateObject("ADODB.Recordset")
                    RecordSet = mGlob.OpenRecordSet(rs, "Select * from [tblSelectedCommonPermissions] where 1=2", cn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    RecordSet = mGlob.OpenRecordsetEx(cn, rs, "Select * from [PowerSearchtblSelectedCommonPermissions] where 1=2")
                End If


                If (RecordSet) Then

                    ' When CommonPermissions is empty, the loop does nothing, and the recordset
                    ' and connection are still closed below.
                    For Each strAceTypeName In Me.CommonPermissions
                        If (Err.Number = 0) Then

                            rs.AddNew()
                            rs("TaskName") = SearchTaskName
                            rs("Name") = strAceTypeName
                            rs.Update()

                        End If
                    Next

                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        Call mGlob.CloseRecordset(rs, True)
                    Else
                        Call mGlob.CloseRecordsetEx(rs)
                    End If

                End If

                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseConnection(cn)
                Else
                    mGlob.CloseDBConnectionEx(cn)
                End If

            End If

        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveSelectedCommonPermissions")
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Replaces the task's report definition in the Permission Manager database with one row. The
    ''' three Boolean options are stored as the strings "Y" and "N" rather than as Boolean columns.
    ''' </summary>
    Private Sub SaveReportDetails(ByVal SearchTaskName As String, ByVal strDescription As String, ByVal strReportType As String, ByVal strReportOption As String, ByVal blnUser As Boolean, ByVal strShare As String, ByVal blnLocal As Boolean, ByVal blnGlobal As Boolean)

        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim RetVal As Boolean = False
        Dim RecordSet As Boolean = False

        Try

            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                ' The task's previous report row is removed first, so each task keeps at most the
                ' row written by this call, provided the insert succeeds.
                mGlob.Zap("tblGrantSearchReports", StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(SearchTaskName))

                cn = CreateObject("ADODB.Connection")
                RetVal = mGlob.OpenConnection(cn, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))

            Else
                mGlob.ZapSQLTable("[PermissionManagertblGrantSearchReports]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(SearchTaskName))

                RetVal = mGlob.OpenDBConnectionEx(cn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If


            If RetVal Then

                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    rs = CreateObject("ADODB.Recordset")
                    RecordSet = mGlob.OpenRecordSet(rs, "Select * from [tblGrantSearchReports] where 1=2", cn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    RecordSet = mGlob.OpenRecordsetEx(cn, rs, "Select * from [PermissionManagertblGrantSearchReports] where 1=2")
                End If


                If (RecordSet) Then
                    ' The legacy Err state is cleared before the insert so that the check below
                    ' starts from zero.
                    Err.Clear()
                    If (Err.Number = 0) Then
                        rs.AddNew()
                        rs("TaskName") = SearchTaskName
                        ' The report option argument goes into the UserProfile column, and
                        ' strShare goes into ShareProfile.
                        rs("Description") = strDescription
                        rs("TYPE") = strReportType
                        rs("UserProfile") = strReportOption
                        ' For example, blnUser=True, blnLocal=False and blnGlobal=True store "Y",
                        ' "N" and "Y" in User, LocalGroup and GlobalGroup.
                        rs("User") = IIf(blnUser, "Y", "N")
                        rs("ShareProfile") = strShare
                        rs("LocalGroup") = IIf(blnLocal, "Y", "N")
                        rs("GlobalGroup") = IIf(blnGlobal, "Y", "N")
                        rs.Update()
                    End If

                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        Call mGlob.CloseRecordset(rs, True)
                    Else
                        Call mGlob.CloseRecordsetEx(rs)
                    End If

                End If

                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseConnection(cn)
                Else
                    mGlob.CloseDBConnectionEx(cn)
                End If

            End If

        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveReportDetails")
            ' As in SaveSelectedAceList, the shared cleanup helper releases the connection and
            ' recordset only when an exception was caught.
            mGlob.CloseReportDbObjects(cn, rs)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one report-level options row for the task straight to the SQL database at
    ''' strDBFullPath. This routine takes no account of the MDB back-end setting. It does nothing
    ''' when the path or the report ID is empty. The three ByRef flags are only read, and each is
    ''' stored as "Y" or "N".
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptionsSQLForSearch(ByVal strTaskName As String, ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef IncludeFiles As Boolean, ByRef blnExactPermissions As Boolean)

        Dim cn As Object = Nothing
        Dim rs As Object = Nothing

        Dim mStrIncludeFiles As String = String.Empty
        Dim mStrHideIdentical As String
        Dim ExactPermissions As String = String.Empty

        ' Errors are handled with On Error GoTo rather than Try/Catch. Any failure jumps to L1,
        ' which logs it and resumes at the shared cleanup at L0.
        On Error GoTo L1

        If (Not mGlob.ISEmpty(strDBFullPath) And Not mGlob.ISEmpty(strReportID)) Then

            If mGlob.OpenDBConnectionEx(cn, strDBFullPath) Then

                ' The empty "WHERE 1=2" query gives an insertable recordset with the table's
                ' columns and no rows to fetch.
                If (mGlob.OpenRecordsetEx(cn, rs, "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] WHERE 1=2")) Then

                    ' For example, blnHideIdenticalPermissions=True, IncludeFiles=False and
                    ' blnExactPermissions=True give "Y", "N" and "Y" in the three option columns.
                    mStrHideIdentical = IIf(blnHideIdenticalPermissions, "Y", "N")
                    mStrIncludeFiles = IIf(IncludeFiles, "Y", "N")
                    ExactPermissions = IIf(blnExactPermissions, "Y", "N")

                    rs.AddNew()

                    ' ReportID comes from the strReportID argument, which the opening check
                    ' requires to be non-empty.
                    rs("TaskName").Value = strTaskName
                    rs("ReportID").Value = strReportID

                    rs("Hide Identical Permissions").Value = mStrHideIdentical
                    rs("Include Files").Value = mStrIncludeFiles
                    rs("Show Exact Permissions").Value = ExactPermissions

                    ' The task's old row is deleted only now, when the new one is ready to be
                    ' written.
                    Call mGlob.ZapSQLTable("[PowerSearchtblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & mGlob.Quotes(strTaskName))
                    ' Update commits the staged row after the delete has removed the task's
                    ' earlier row or rows.
                    rs.Update()

                    mGlob.CloseRecordsetEx(rs)

                End If

                mGlob.CloseDBConnectionEx(cn)

            End If
        End If

' L0 is the common exit for both the normal path and the error path. It closes any recordset or
' connection variable that is still set before leaving.
L0:
        If Not (rs Is Nothing) Then mGlob.CloseRecordsetEx(rs)
        If Not (cn Is Nothing) Then mGlob.CloseDBConnectionEx(cn)
        Exit Sub
L1:
        Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveFolderPermBuiltinReportLevelOptionsSQLForSearch")
        ' Resume L0 ends the error handler and continues with the cleanup, so the caller never
        ' sees the exception.
        Resume L0
    End Sub


    ''' <summary>
    ''' Sorts one tree node into a permission list by the prefix of its Tag, compared
    ''' case-insensitively, and adds the node's Text if that list does not already hold it. Nodes
    ''' whose Tag starts with "Root" are ignored.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoList(ByVal CurrentNode As TreeNode)

        Dim Tag As String = String.Empty
        Dim permissionName As String = String.Empty

        Try

            Tag = CStr(CurrentNode.Tag)
            ' Only non-root nodes are classified. For a node that passes this test but matches
            ' none of the prefixes below, nothing is added.
            If Not Tag.StartsWith("Root", StringComparison.InvariantCultureIgnoreCase) Then

                permissionName = CurrentNode.Text

                ' The prefixes are tested in order: "b" goes to BasicPermissions, "a" to
                ' AdvancedPermissions and "F1" to CommonPermissions. For example, a node with Tag
                ' "A7" and Text "Write" adds "Write" to AdvancedPermissions.
                If Tag.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                    ' The Contains check keeps each permission name once per list, so the save
                    ' routines write one row per distinct name.
                    If Me.BasicPermissions.Contains(permissionName) = False Then
                        Me.BasicPermissions.Add(permissionName)
                    End If

                ElseIf Tag.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                    If Me.AdvancedPermissions.Contains(permissionName) = False Then
                        Me.AdvancedPermissions.Add(permissionName)
                    End If

                ElseIf Tag.StartsWith("F1", StringComparison.InvariantCultureIgnoreCase) Then
                    If Me.CommonPermissions.Contains(permissionName) = False Then
                        Me.CommonPermissions.Add(permissionName)
                    End If

                End If

            End If


        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AddSelecetedPermisisonstoList")
        End Try


    End Sub


    ''' <summary>
    ''' Walks the subtree under PresentNode depth first and passes every checked node to
    ''' AddSelecetedPermisisonstoList, filling the lists that the save routines later write.
    ''' </summary>
    Sub SearchSubNodes(ByRef PresentNode As TreeNode)

        Dim CurrentNode As TreeNode

        Try

            ' The node itself is checked here, and each child is checked again before the
            ' recursive call. A checked child is therefore submitted twice, and the list's
            ' Contains check drops the second submission.
            If PresentNode.Checked Then
                AddSelecetedPermisisonstoList(PresentNode)
            End If

            ' A node without children ends the recursion at that branch.
            If PresentNode.Nodes.Count > 0 Then

                For Each CurrentNode In PresentNode.Nodes
                    If CurrentNode.Checked Then
                        AddSelecetedPermisisonstoList(CurrentNode)
                    End If

                    ' Recursion follows every child whether or not it is checked, so a checked
                    ' node under an unchecked parent is still collected.
                    SearchSubNodes(CurrentNode)

                Next


            End If

        Catch ex As Exception
            ' Each level has its own Try, so an exception in one branch is logged at that level,
            ' and the parent's loop carries on with the remaining siblings.
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SearchSubNodes")
        End Try

    End Sub

End Class
End Namespace
