' Saves the option choices for a named task into the back-end database, with one routine per
' option group. Every routine replaces the task's data the same way: it deletes the task's
' existing rows, opens a connection, opens an empty recordset on the target table to get its
' columns, appends rows with AddNew/Update, then closes the recordset and the connection. At each
' of those steps, NTFSManagerCommon.ADConnectionManager.BackEndDatabase chooses between two paths.
' The MDB path uses the plain table name, DbName and ADODB objects created here; the SQL path uses
' the prefixed table name, SingleSQLDbName and the "Ex" helpers. Boolean choices are stored as "Y"
' or "N" strings, and any exception is written to the log instead of reaching the caller.
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Saves four account-handling flags for TaskName as one row, replacing any row the task
    ''' already had. The ByRef parameters are only read, so the caller's variables never change.
    ''' Example: ResetAllAccountMode True and the other three False give Y, N, N, N in the matching
    ''' columns.
    ''' </summary>
    Private Sub SaveGrantApplyRules(ByVal TaskName As String, ByRef ResetAllAccountMode As Boolean, ByRef RemoveExplicitAccount As Boolean, ByRef ResetExistAccountMode As Boolean, ByRef ModifyExistAccountMode As Boolean)
        Dim pConnection As Object = Nothing
        Dim pRecordsetAccount As Object = Nothing
        ' oResult stays False unless the empty recordset below opens, and in that case no row is
        ' added.
        Dim oResult As Boolean = False
        Dim blnSuccessful As Boolean = False
        Dim strResetAllAccountMode, strRemoveExplicitAccount, strResetExistAccountMode, strModifyExistAccountMode As String
        strResetAllAccountMode = String.Empty
        strRemoveExplicitAccount = String.Empty
        strResetExistAccountMode = String.Empty
        strModifyExistAccountMode = String.Empty
        Try
            ' The same backend test is repeated at every step. Both branches of each pair must
            ' change together, because a connection or recordset opened by one helper family is
            ' closed by that family's matching helper.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Deletes the task's existing rows before anything is written, so saving twice for
                ' the same task leaves one row, not two. This delete is its own call and does not
                ' use the connection opened on the next line.
                mGlob.Zap("tblGrantSelectedApplyRules", StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(TaskName))
                pConnection = CreateObject("ADODB.Connection")
                blnSuccessful = mGlob.OpenConnection(pConnection, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            Else
                ' On the SQL backend the table name carries the "PermissionManager" prefix and
                ' sits in the single SQL database. pConnection is not created here; it is handed
                ' to OpenDBConnectionEx as it stands.
                mGlob.ZapSQLTable("[PermissionManagertblGrantSelectedApplyRules]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(TaskName))
                blnSuccessful = mGlob.OpenDBConnectionEx(pConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            ' If the connection did not open, nothing is written and nothing is closed, but the
            ' delete above has already run.
            If blnSuccessful Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    pRecordsetAccount = CreateObject("ADODB.Recordset")
                    ' The filter 1=2 matches no row, so the recordset comes back empty and only
                    ' supplies the table's columns for AddNew. A forward-only cursor with
                    ' optimistic locking is enough for appending.
                    oResult = mGlob.OpenRecordSet(pRecordsetAccount, "Select * from [tblGrantSelectedApplyRules] where 1=2", pConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    ' The SQL path opens the same empty, column-only recordset through
                    ' OpenRecordsetEx, with the connection passed first.
                    oResult = mGlob.OpenRecordsetEx(pConnection, pRecordsetAccount, "Select * from [PermissionManagertblGrantSelectedApplyRules] where 1=2")
                End If
                If oResult Then
                    ' IIf returns Object, which is turned into a String on assignment: True gives
                    ' "Y" and False gives "N".
                    strResetAllAccountMode = IIf(ResetAllAccountMode, "Y", "N")
                    strRemoveExplicitAccount = IIf(RemoveExplicitAccount, "Y", "N")
                    strResetExistAccountMode = IIf(ResetExistAccountMode, "Y", "N")
                    strModifyExistAccountMode = IIf(ModifyExistAccountMode, "Y", "N")
                    Err.Clear()
                    If Err.Number = 0 Then
                        ' Columns are set by name, so the order of these assignments need not
                        ' follow the parameter order or the table layout.
                        pRecordsetAccount.AddNew()
                        pRecordsetAccount("TaskName") = TaskName
                        pRecordsetAccount("ResetAllAccountMode") = strResetAllAccountMode
                        pRecordsetAccount("ResetExistAccountMode") = strResetExistAccountMode
                        pRecordsetAccount("ModifyExistAccountMode") = strModifyExistAccountMode
                        pRecordsetAccount("RemoveExplicitAccount") = strRemoveExplicitAccount
                        pRecordsetAccount.Update()
                    End If
                    ' The recordset is closed only when it was opened. The connection is closed
                    ' after this in either case.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call mGlob.CloseRecordset(pRecordsetAccount, True)
                    Else
                        Call mGlob.CloseRecordsetEx(pRecordsetAccount)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseConnection(pConnection)
                Else
                    Call mGlob.CloseDBConnectionEx(pConnection)
                End If
            End If
        Catch ex As Exception
            ' Inside a VB Catch block the Err object holds the caught exception, so Err.Number and
            ' Err.Description describe ex. The routine label passed here is the string shown, not
            ' this method's name.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveSelectedApplyontoOption")
        End Try
    End Sub
    ''' <summary>
    ''' Saves one apply-onto choice for TaskName as a single replacing row. ApplyOntoName goes into
    ''' Name and ApplyOntoMode into Mode. Example: Name "X" with Mode True is stored as ("X", "Y").
    ''' </summary>
    Private Sub SaveGrantApplyOntoOption(ByVal TaskName As String, ByRef ApplyOntoName As String, ByRef ApplyOntoMode As Boolean)
        Dim pConnection As Object = Nothing
        Dim pRecordsetAccount As Object = Nothing
        Dim strMode As String
        Dim oResult As Boolean = False
        Dim blnSuccessful As Boolean = False
        strMode = String.Empty
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' MDB path: the task's rows in tblGrantSelectedApplyontoOption in the Permission
                ' Manager database are removed first, as in the other routines.
                mGlob.Zap("tblGrantSelectedApplyontoOption", StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(TaskName))
                pConnection = CreateObject("ADODB.Connection")
                blnSuccessful = mGlob.OpenConnection(pConnection, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            Else
                ' SQL path: the same table with the PermissionManager prefix, in the single SQL
                ' database.
                mGlob.ZapSQLTable("[PermissionManagertblGrantSelectedApplyontoOption]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(TaskName))
                blnSuccessful = mGlob.OpenDBConnectionEx(pConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If blnSuccessful Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    pRecordsetAccount = CreateObject("ADODB.Recordset")
                    ' The empty, column-only recordset again, this time for the apply-onto table.
                    oResult = mGlob.OpenRecordSet(pRecordsetAccount, "Select * from [tblGrantSelectedApplyontoOption] where 1=2", pConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    oResult = mGlob.OpenRecordsetEx(pConnection, pRecordsetAccount, "Select * from [PermissionManagertblGrantSelectedApplyontoOption] where 1=2")
                End If
                If oResult Then
                    ' Only the mode is converted. The name is written exactly as passed, with no
                    ' check for an empty string.
                    strMode = IIf(ApplyOntoMode, "Y", "N")
                    Err.Clear()
                    If Err.Number = 0 Then
                        ' This adds exactly one row per call, since nothing here loops.
                        pRecordsetAccount.AddNew()
                        pRecordsetAccount("TaskName") = TaskName
                        pRecordsetAccount("Name") = ApplyOntoName
                        pRecordsetAccount("Mode") = strMode
                        pRecordsetAccount.Update()
                    End If
                    ' The close helper must match the open helper chosen above for the same
                    ' backend.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call mGlob.CloseRecordset(pRecordsetAccount, True)
                    Else
                        Call mGlob.CloseRecordsetEx(pRecordsetAccount)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseConnection(pConnection)
                Else
                    Call mGlob.CloseDBConnectionEx(pConnection)
                End If
            End If
        Catch ex As Exception
            ' Logged under the same routine label that SaveGrantApplyRules uses, so log entries
            ' from the two routines carry the same label.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveSelectedApplyontoOption")
        End Try
    End Sub
    ''' <summary>
    ''' Writes each string in BasicPermissions as its own (TaskName, Name) row. The target is the
    ''' Power Search database, while the other routines here write to the Permission Manager
    ''' database.
    ''' </summary>
    Private Sub SavePowerSearchBasicPermissions(ByVal TaskName As String)
        Dim pConnection As Object = Nothing
        Dim pRecordsetAccount As Object = Nothing
        Dim oResult As Boolean = False
        Dim blnSuccessful As Boolean = False
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Replaces the task's rows in tblSelectedBasicPermissions in the Power Search MDB.
                mGlob.Zap("tblSelectedBasicPermissions", StartupHelpers.GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & mGlob.Quotes(TaskName))
                pConnection = CreateObject("ADODB.Connection")
                blnSuccessful = mGlob.OpenConnection(pConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                ' On SQL the table is prefixed "PowerSearch" and is looked up through
                ' SingleSQLDbName("Power Search").
                mGlob.ZapSQLTable("[PowerSearchtblSelectedBasicPermissions]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & mGlob.Quotes(TaskName))
                blnSuccessful = mGlob.OpenDBConnectionEx(pConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If blnSuccessful Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    pRecordsetAccount = CreateObject("ADODB.Recordset")
                    ' Empty recordset, used only to get the table's columns for the appends below.
                    oResult = mGlob.OpenRecordSet(pRecordsetAccount, "Select * from [tblSelectedBasicPermissions] where 1=2", pConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    oResult = mGlob.OpenRecordsetEx(pConnection, pRecordsetAccount, "Select * from [PowerSearchtblSelectedBasicPermissions] where 1=2")
                End If
                If oResult Then

                    ' Entries are written in the order they come: a duplicate string gives a
                    ' duplicate row, and an empty collection leaves the task with no rows once the
                    ' delete has run.
                    For Each Name As String In BasicPermissions
                        If Err.Number = 0 Then
                            ' Each entry gets its own AddNew/Update pair, so each row is posted
                            ' before the next begins.
                            pRecordsetAccount.AddNew()
                            pRecordsetAccount("TaskName") = TaskName
                            pRecordsetAccount("Name") = Name
                            pRecordsetAccount.Update()
                        End If
                    Next
                    ' The recordset is closed after the whole collection has been written.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call mGlob.CloseRecordset(pRecordsetAccount, True)
                    Else
                        Call mGlob.CloseRecordsetEx(pRecordsetAccount)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseConnection(pConnection)
                Else
                    Call mGlob.CloseDBConnectionEx(pConnection)
                End If
            End If
        Catch ex As Exception
            ' The routine label logged is "SaveSelectedBasicPermissions", not this method's name.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveSelectedBasicPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Writes each string in ApplyPermissionList as a (TaskName, Name) row in
    ''' tblRevokeSelectedPermissions, replacing the task's earlier rows.
    ''' </summary>
    Private Sub SaveRevokeSelectedPermissions(ByVal TaskName As String)
        Dim pConnection As Object = Nothing
        Dim pRecordsetAccount As Object = Nothing
        Dim oResult As Boolean = False
        Dim blnSuccessful As Boolean = False
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Deletes rows for this task only, because the filter is built from TaskName
                ' through mGlob.Quotes.
                mGlob.Zap("tblRevokeSelectedPermissions", StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(TaskName))
                pConnection = CreateObject("ADODB.Connection")
                blnSuccessful = mGlob.OpenConnection(pConnection, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            Else
                mGlob.ZapSQLTable("[PermissionManagertblRevokeSelectedPermissions]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(TaskName))
                blnSuccessful = mGlob.OpenDBConnectionEx(pConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If blnSuccessful Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    pRecordsetAccount = CreateObject("ADODB.Recordset")
                    ' Empty, column-only recordset on the revoke-permissions table.
                    oResult = mGlob.OpenRecordSet(pRecordsetAccount, "Select * from [tblRevokeSelectedPermissions] where 1=2", pConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    oResult = mGlob.OpenRecordsetEx(pConnection, pRecordsetAccount, "Select * from [PermissionManagertblRevokeSelectedPermissions] where 1=2")
                End If
                If oResult Then

                    ' Example: if ApplyPermissionList holds "A" and "B" and TaskName is "T", this
                    ' writes two rows, ("T", "A") and ("T", "B"). An empty list writes none.
                    For Each Name As String In ApplyPermissionList
                        If Err.Number = 0 Then
                            pRecordsetAccount.AddNew()
                            pRecordsetAccount("TaskName") = TaskName
                            pRecordsetAccount("Name") = Name
                            pRecordsetAccount.Update()
                        End If
                    Next
                    ' Closing follows the same backend test as opening, so the pairs stay matched.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call mGlob.CloseRecordset(pRecordsetAccount, True)
                    Else
                        Call mGlob.CloseRecordsetEx(pRecordsetAccount)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseConnection(pConnection)
                Else
                    Call mGlob.CloseDBConnectionEx(pConnection)
                End If
            End If
        Catch ex As Exception
            ' The routine label logged is "SaveSelectedAdvancedPermissions".
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveSelectedAdvancedPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Stores seven revoke flags for TaskName in one row of tblRevokeoptions, each as "Y" or "N".
    ''' The parameters come in near-identical pairs, such as RevokeAllAccount and
    ''' RevokeAllAccountsoption; each pair is two separate columns and must not be merged.
    ''' </summary>
    Private Sub SaveRevokeOptions(ByVal TaskName As String, ByRef RevokeSelectedAccount As Boolean, ByRef RevokeAllAccount As Boolean, ByRef RevokeAllAccountsoption As Boolean, ByRef RevokeSelectedAccountsoption As Boolean, ByRef RevokeAllpermissions As Boolean, ByRef RevokeSelectedpermissions As Boolean, ByRef ExactPermissionMode As Boolean)
        Dim pConnection As Object = Nothing
        Dim pRecordsetAccount As Object = Nothing
        Dim oResult As Boolean = False
        Dim blnSuccessful As Boolean = False
        ' Each string starts empty and is set from its flag only when the recordset opens; it is
        ' written only after that.
        Dim strRevokeSelectedAccount, strRevokeAllAccount, strRevokeSelectedAccountsoption, strRevokeAllAccountsoption, strRevokeAllpermissions, strRevokeSelectedpermissions, strExactPermissionMode As String
        strRevokeSelectedAccount = String.Empty
        strRevokeAllAccount = String.Empty
        strRevokeAllAccountsoption = String.Empty
        strRevokeSelectedAccountsoption = String.Empty
        strRevokeAllpermissions = String.Empty
        strRevokeSelectedpermissions = String.Empty
        strExactPermissionMode = String.Empty
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Replaces the task's existing options row in the MDB database.
                mGlob.Zap("tblRevokeoptions", StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(TaskName))
                pConnection = CreateObject("ADODB.Connection")
                blnSuccessful = mGlob.OpenConnection(pConnection, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            Else
                ' SQL path: same table with the PermissionManager prefix.
                mGlob.ZapSQLTable("[PermissionManagertblRevokeoptions]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(TaskName))
                blnSuccessful = mGlob.OpenDBConnectionEx(pConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If blnSuccessful Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    pRecordsetAccount = CreateObject("ADODB.Recordset")
                    ' The empty recordset supplies the columns for the single AddNew below.
                    oResult = mGlob.OpenRecordSet(pRecordsetAccount, "Select * from [tblRevokeoptions] where 1=2", pConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    oResult = mGlob.OpenRecordsetEx(pConnection, pRecordsetAccount, "Select * from [PermissionManagertblRevokeoptions] where 1=2")
                End If
                If oResult Then
                    ' Each flag is converted the same way. Example: RevokeSelectedAccount True and
                    ' ExactPermissionMode False give "Y" and "N".
                    strRevokeSelectedAccount = IIf(RevokeSelectedAccount, "Y", "N")
                    strRevokeAllAccount = IIf(RevokeAllAccount, "Y", "N")
                    strRevokeAllAccountsoption = IIf(RevokeAllAccountsoption, "Y", "N")
                    strRevokeSelectedAccountsoption = IIf(RevokeSelectedAccountsoption, "Y", "N")
                    strRevokeAllpermissions = IIf(RevokeAllpermissions, "Y", "N")
                    strRevokeSelectedpermissions = IIf(RevokeSelectedpermissions, "Y", "N")
                    strExactPermissionMode = IIf(ExactPermissionMode, "Y", "N")
                    Err.Clear()
                    If Err.Number = 0 Then
                        ' Each column is set from the string of the same name, so adding a flag
                        ' means a parameter, a string, a conversion line and an assignment line
                        ' here.
                        pRecordsetAccount.AddNew()
                        pRecordsetAccount("TaskName") = TaskName
                        pRecordsetAccount("RevokeSelectedAccount") = strRevokeSelectedAccount
                        pRecordsetAccount("RevokeAllAccount") = strRevokeAllAccount
                        pRecordsetAccount("RevokeAllAccountsoption") = strRevokeAllAccountsoption
                        pRecordsetAccount("RevokeSelectedAccountsoption") = strRevokeSelectedAccountsoption
                        pRecordsetAccount("RevokeAllpermissions") = strRevokeAllpermissions
                        pRecordsetAccount("RevokeSelectedpermissions") = strRevokeSelectedpermissions
                        pRecordsetAccount("ExactPermissionMode") = strExactPermissionMode
                        pRecordsetAccount.Update()
                    End If
                    ' The recordset and then the connection are closed, using the helpers that
                    ' match the backend.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call mGlob.CloseRecordset(pRecordsetAccount, True)
                    Else
                        Call mGlob.CloseRecordsetEx(pRecordsetAccount)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseConnection(pConnection)
                Else
                    Call mGlob.CloseDBConnectionEx(pConnection)
                End If
            End If
        Catch ex As Exception
            ' Logged under the label "SaveRevokeoption".
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveRevokeoption")
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the two list routines above, this one writes the names passed in NameList rather than
    ''' a collection on the form. NameList is ByRef but only read. Each name becomes a (TaskName,
    ''' Name) row in tblRevokeSelectedAceTypes.
    ''' </summary>
    Private Sub SaveRevokeSelectedAceTypes(ByVal TaskName As String, ByRef NameList As List(Of String))
        Dim pConnection As Object = Nothing
        Dim pRecordsetAccount As Object = Nothing
        Dim oResult As Boolean = False
        Dim blnSuccessful As Boolean = False
        Try
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Deletes the task's earlier rows before the connection is opened.
                mGlob.Zap("tblRevokeSelectedAceTypes", StartupHelpers.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(TaskName))
                pConnection = CreateObject("ADODB.Connection")
                blnSuccessful = mGlob.OpenConnection(pConnection, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            Else
                mGlob.ZapSQLTable("[PermissionManagertblRevokeSelectedAceTypes]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(TaskName))
                blnSuccessful = mGlob.OpenDBConnectionEx(pConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If blnSuccessful Then
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    pRecordsetAccount = CreateObject("ADODB.Recordset")
                    ' Empty, column-only recordset on the ACE types table.
                    oResult = mGlob.OpenRecordSet(pRecordsetAccount, "Select * from [tblRevokeSelectedAceTypes] where 1=2", pConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    oResult = mGlob.OpenRecordsetEx(pConnection, pRecordsetAccount, "Select * from [PermissionManagertblRevokeSelectedAceTypes] where 1=2")
                End If
                If oResult Then

                    ' If NameList is Nothing, For Each throws, and control goes to the Catch after
                    ' the delete has already run. An empty list writes no rows.
                    For Each Name As String In NameList
                        ' Err is cleared for each name in this loop, unlike the loops in the two
                        ' list routines above.
                        Err.Clear()
                        If Err.Number = 0 Then
                            pRecordsetAccount.AddNew()
                            pRecordsetAccount("TaskName") = TaskName
                            pRecordsetAccount("Name") = Name
                            pRecordsetAccount.Update()
                        End If
                    Next
                    ' Once every name has been appended, the recordset is closed with the helper
                    ' for the current backend.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call mGlob.CloseRecordset(pRecordsetAccount, True)
                    Else
                        Call mGlob.CloseRecordsetEx(pRecordsetAccount)
                    End If
                End If
                ' The connection is closed only on this path, after a successful open.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call mGlob.CloseConnection(pConnection)
                Else
                    Call mGlob.CloseDBConnectionEx(pConnection)
                End If
            End If
        Catch ex As Exception
            ' The routine label logged is "SaveSelectedAceList".
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveSelectedAceList")
        End Try
    End Sub
End Class
End Namespace
