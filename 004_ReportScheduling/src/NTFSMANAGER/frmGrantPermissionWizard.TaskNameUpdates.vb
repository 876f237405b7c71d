Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form

    Private Sub UpdateServersForSearchReports2(ByVal ObjTaskname As String, ByVal NewTaskname As String)
        Dim ActiveConnection As Object = Nothing
        Dim ActiveRecordset As Object = Nothing
        Dim bln_ConnectionOpen As Boolean = False
        Dim bln_RecordsetOpen As Boolean = False
        Dim Strsql As String
        Try
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                ActiveConnection = CreateObject("ADODB.Connection")
                bln_ConnectionOpen = OpenConnection(ActiveConnection, GObj_DataHandler.DbName("Power Search"))
            ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                bln_ConnectionOpen = OpenDBConnectionEx(ActiveConnection, GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If (bln_ConnectionOpen) Then
                Strsql = "Update " & "[" & "tblHostsListForObjectEnum" & "] Set " & "[TaskName]=" & Quotes(NewTaskname) & "where " & "[TaskName]=" & Quotes(_currentDomain)
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    ActiveRecordset = CreateObject("ADODB.Recordset")
                    bln_RecordsetOpen = OpenRecordSet(ActiveRecordset, "Select " & "[TaskName]" & " from " & "tblHostsListForObjectEnum" & " where " & "[Taskname]=" & Quotes(ObjTaskname), ActiveConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                    bln_RecordsetOpen = OpenRecordsetEx(ActiveConnection, ActiveRecordset, "Select " & "[TaskName]" & " from " & "tblHostsListForObjectEnum" & " where " & "[Taskname]=" & Quotes(ObjTaskname))
                End If
                If (bln_RecordsetOpen) Then

                    While Not ActiveRecordset.EOF
                        ActiveRecordset("TaskName") = NewTaskname
                        ActiveRecordset.Update()
                        ActiveRecordset.MoveNext()
                    End While
                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        CloseRecordset(ActiveRecordset, True)
                    Else
                        CloseRecordsetEx(ActiveRecordset)
                    End If
                End If
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    CloseConnection(ActiveConnection)
                Else
                    CloseDBConnectionEx(ActiveConnection)
                End If
            End If
        Catch excp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "UpdateServersForSearchReports")
        End Try
    End Sub

    Private Sub UpdateHostSettingsForSearchReports(ByVal ObjTaskname As String, ByVal NewTaskname As String)
        Dim ActiveConnection As Object = Nothing
        Dim ActiveRecordset As Object = Nothing
        Dim bln_ConnectionOpen As Boolean = False
        Dim bln_RecordsetOpen As Boolean = False
        Dim Strsql As String = String.Empty
        Dim StrTableName As String = String.Empty
        Try
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                ActiveConnection = CreateObject("ADODB.Connection")
                bln_ConnectionOpen = OpenConnection(ActiveConnection, GObj_DataHandler.DbName("Permission Manager"))
                Strsql = "Update " & "[" & "tblGrantReportHostInputSettings" & "] Set " & "[TaskName]=" & Quotes(NewTaskname) & "where " & "[TaskName]=" & Quotes(ObjTaskname)
            ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                bln_ConnectionOpen = OpenDBConnectionEx(ActiveConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                StrTableName = GObj_DataHandler.GetTableResName("Permission Manager")
                Strsql = "Update " & "[" & StrTableName & "tblGrantReportHostInputSettings" & "] Set " & "[TaskName]=" & Quotes(NewTaskname) & "where " & "[TaskName]=" & Quotes(ObjTaskname)
            End If
            If (bln_ConnectionOpen) Then
                ActiveConnection.Execute(Strsql)
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    CloseConnection(ActiveConnection)
                Else
                    CloseDBConnectionEx(ActiveConnection)
                End If
            End If
        Catch excp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "UpdateHostSettingsForSearchReports")
        End Try
    End Sub

    Private Sub RenameTaskInReportHostSettings(ByVal ObjTaskname As String, ByVal NewTaskname As String)

        Dim ActiveConnection As Object = Nothing
        Dim ActiveRecordset As Object = Nothing
        Dim bln_ConnectionOpen As Boolean = False
        Dim bln_RecordsetOpen As Boolean = False
        Try
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                ActiveConnection = CreateObject("ADODB.Connection")
                bln_ConnectionOpen = OpenConnection(ActiveConnection, GObj_DataHandler.DbName("Power Search"))
            ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                bln_ConnectionOpen = OpenDBConnectionEx(ActiveConnection, GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If (bln_ConnectionOpen) Then
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    ActiveRecordset = CreateObject("ADODB.Recordset")
                    bln_RecordsetOpen = OpenRecordSet(ActiveRecordset, "Select " & "[TaskName]" & " from " & "tblReportHostInputSettings" & " where " & "[Taskname]=" & Quotes(ObjTaskname), ActiveConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                    bln_RecordsetOpen = OpenRecordsetEx(ActiveConnection, ActiveRecordset, "Select " & "[TaskName]" & " from " & "tblReportHostInputSettings" & " where " & "[Taskname]=" & Quotes(ObjTaskname))
                End If
                If (bln_RecordsetOpen) Then
                    While Not ActiveRecordset.EOF
                        ActiveRecordset("TaskName") = NewTaskname
                        ActiveRecordset.Update()
                        ActiveRecordset.MoveNext()
                    End While
                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        CloseRecordset(ActiveRecordset, True)
                    Else
                        CloseRecordsetEx(ActiveRecordset)
                    End If
                End If
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    CloseConnection(ActiveConnection)
                Else
                    CloseDBConnectionEx(ActiveConnection)
                End If
            End If
        Catch excp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "UpdateHostSettingsForSearchReports")
        End Try
    End Sub

    Private Sub SaveSelectedApplyRules(ByVal ObjTaskname As String, ByRef blnResetAllAccountMode As Boolean, ByRef blnResetExistAccountMode As Boolean, ByRef blnModifyExistAccountMode As Boolean, ByRef blnRemoveExplicitAccount As Boolean, ByRef blnAllowInheritance As Boolean, ByRef blnCopyInheritance As Boolean, ByRef blnRemoveInheritance As Boolean, ByRef blnIncludeDescendants As Boolean)
        Dim ActiveConnection As Object = Nothing
        Dim ActiveRecordset As Object = Nothing
        Dim bln_ConnectionOpen As Boolean = False
        Dim bln_RecordsetOpen As Boolean = False
        Dim StrResetAllAccountMode As String = String.Empty
        Dim StrResetExistAccountMode As String = String.Empty
        Dim StrModifyExistAccountMode As String = String.Empty
        Dim StrRemoveExplicitAccount As String = String.Empty
        Dim StrIncludeDescendants As String = String.Empty
        Dim StrAllowInheritance As String = String.Empty
        Dim StrCopyInheritance As String = String.Empty
        Dim StrRemoveInheritance As String = String.Empty
        Try
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                Zap("tblGrantSelectedApplyRules", GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & Quotes(ObjTaskname))
                ActiveConnection = CreateObject("ADODB.Connection")
                bln_ConnectionOpen = OpenConnection(ActiveConnection, GObj_DataHandler.DbName("Permission Manager"))
            ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                ZapSQLTable("[PermissionManagertblGrantSelectedApplyRules]", GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & Quotes(ObjTaskname))
                bln_ConnectionOpen = OpenDBConnectionEx(ActiveConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If (bln_ConnectionOpen) Then
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    ActiveRecordset = CreateObject("ADODB.Recordset")
                    bln_RecordsetOpen = OpenRecordSet(ActiveRecordset, "Select " & "*" & " from " & "[tblGrantSelectedApplyRules]" & " where " & "1=2", ActiveConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                    bln_RecordsetOpen = OpenRecordsetEx(ActiveConnection, ActiveRecordset, "Select " & "*" & " from " & "[PermissionManagertblGrantSelectedApplyRules]" & " where " & "1=2")
                End If
                If (bln_RecordsetOpen) Then

                    StrResetAllAccountMode = IIf(blnResetAllAccountMode = True, "Y", "N")
                    StrResetExistAccountMode = IIf(blnResetExistAccountMode = True, "Y", "N")
                    StrModifyExistAccountMode = IIf(blnModifyExistAccountMode = True, "Y", "N")
                    StrRemoveExplicitAccount = IIf(blnRemoveExplicitAccount = True, "Y", "N")
                    StrIncludeDescendants = IIf(blnIncludeDescendants = True, "Y", "N")
                    StrAllowInheritance = IIf(blnAllowInheritance = True, "Y", "N")
                    StrCopyInheritance = IIf(blnCopyInheritance = True, "Y", "N")
                    StrRemoveInheritance = IIf(blnRemoveInheritance = True, "Y", "N")

                    Err.Clear()

                    If (Err.Number = 0) Then
                        ActiveRecordset.AddNew()
                        ActiveRecordset("TaskName") = ObjTaskname
                        ActiveRecordset("ResetAllAccountMode") = StrResetAllAccountMode
                        ActiveRecordset("ResetExistAccountMode") = StrResetExistAccountMode
                        ActiveRecordset("ModifyExistAccountMode") = StrModifyExistAccountMode
                        ActiveRecordset("RemoveExplicitAccount") = StrRemoveExplicitAccount
                        ActiveRecordset("IncludeDescendants") = StrIncludeDescendants
                        ActiveRecordset("AllowInheritance") = StrAllowInheritance
                        ActiveRecordset("CopyInheritance") = StrCopyInheritance
                        ActiveRecordset("RemoveInheritance") = StrRemoveInheritance
                        ActiveRecordset.Update()
                    End If
                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        CloseRecordset(ActiveRecordset, True)
                    ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                        CloseRecordsetEx(ActiveRecordset)
                    End If
                End If
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    CloseConnection(ActiveConnection)
                ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                    CloseDBConnectionEx(ActiveConnection)
                End If
            End If
        Catch excp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveSelectedApplyontoOption")
        End Try
    End Sub

    Private Sub SaveSelectedApplyontoOption(ByVal ObjTaskname As String, ByRef ObjApplyontoName As String, ByRef Isprovisional As Boolean)
        Dim ActiveConnection As Object = Nothing
        Dim ActiveRecordset As Object = Nothing
        Dim bln_ConnectionOpen As Boolean = False
        Dim bln_RecordsetOpen As Boolean = False
        Dim ObjApplyontoMode As String = String.Empty
        Try
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                Zap("tblGrantSelectedApplyontoOption", GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & Quotes(ObjTaskname))
                ActiveConnection = CreateObject("ADODB.Connection")
                bln_ConnectionOpen = OpenConnection(ActiveConnection, GObj_DataHandler.DbName("Permission Manager"))
            ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                ZapSQLTable("[PermissionManagertblGrantSelectedApplyontoOption]", GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & Quotes(ObjTaskname))
                bln_ConnectionOpen = OpenDBConnectionEx(ActiveConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If (bln_ConnectionOpen) Then
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    ActiveRecordset = CreateObject("ADODB.Recordset")
                    bln_RecordsetOpen = OpenRecordSet(ActiveRecordset, "Select " & "*" & " from " & "[tblGrantSelectedApplyontoOption]" & " where " & "1=2", ActiveConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                    bln_RecordsetOpen = OpenRecordsetEx(ActiveConnection, ActiveRecordset, "Select " & "*" & " from " & "[PermissionManagertblGrantSelectedApplyontoOption]" & " where " & "1=2")
                End If
                If (bln_RecordsetOpen) Then

                    ObjApplyontoMode = IIf(Isprovisional = True, "Y", "N")
                    Err.Clear()

                    If (Err.Number = 0) Then
                        ActiveRecordset.AddNew()
                        ActiveRecordset("TaskName") = ObjTaskname
                        ActiveRecordset("Name") = ObjApplyontoName
                        ActiveRecordset("Mode") = ObjApplyontoMode
                        ActiveRecordset.Update()
                    End If
                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        CloseRecordset(ActiveRecordset, True)
                    ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                        CloseRecordsetEx(ActiveRecordset)
                    End If
                End If
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    CloseConnection(ActiveConnection)
                ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                    CloseDBConnectionEx(ActiveConnection)
                End If
            End If
        Catch excp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveSelectedApplyontoOption")
        End Try
    End Sub

    Private Sub SaveSelectedAdvancedPermissions2(ByVal ObjTaskname As String)
        Dim ActiveConnection As Object = Nothing
        Dim ActiveRecordset As Object = Nothing
        Dim bln_ConnectionOpen As Boolean = False
        Dim bln_RecordsetOpen As Boolean = False
        Try
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                Zap("tblGrantSelectedPermissions", GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & Quotes(ObjTaskname))
                ActiveConnection = CreateObject("ADODB.Connection")
                bln_ConnectionOpen = OpenConnection(ActiveConnection, GObj_DataHandler.DbName("Permission Manager"))
            Else
                ZapSQLTable("[PermissionManagertblGrantSelectedPermissions]", GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & Quotes(ObjTaskname))
                bln_ConnectionOpen = OpenDBConnectionEx(ActiveConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If (bln_ConnectionOpen) Then
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    ActiveRecordset = CreateObject("ADODB.Recordset")
                    bln_RecordsetOpen = OpenRecordSet(ActiveRecordset, "Select " & "*" & " from " & "[tblGrantSelectedPermissions]" & " where " & "1=2", ActiveConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    bln_RecordsetOpen = OpenRecordsetEx(ActiveConnection, ActiveRecordset, "Select " & "*" & " from " & "[PermissionManagertblGrantSelectedPermissions]" & " where " & "1=2")
                End If
                If (bln_RecordsetOpen) Then

                    For Each pr_item As String In ApplyPermissionList
                        If (Err.Number = 0) Then
                            ActiveRecordset.AddNew()
                            ActiveRecordset("TaskName") = ObjTaskname
                            ActiveRecordset("Name") = pr_item
                            ActiveRecordset.Update()
                        End If
                    Next
                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        CloseRecordset(ActiveRecordset, True)
                    Else
                        CloseRecordsetEx(ActiveRecordset)
                    End If
                End If
                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    CloseConnection(ActiveConnection)
                Else
                    CloseDBConnectionEx(ActiveConnection)
                End If
            End If
        Catch excp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveSelectedAdvancedPermissions")
        End Try
    End Sub
End Class
End Namespace
