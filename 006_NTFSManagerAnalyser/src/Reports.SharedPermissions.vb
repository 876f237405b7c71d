' Collects share and NTFS permission data for one report over a list of shared folder names, hands
' the work to an external collector, and then records a status for each entry.
' CollectSharedPermissions can first empty the permission and status tables. It then reads
' report-level and per-entry options and builds four parallel arrays, indexed alike, that hold the
' name, share-group flag, share-access value and auditing text. A stored status of C lets an
' interactive user choose to refresh or stop. It then picks a collector by object type and report
' ID, either the late-bound NTFSSecurityManagerRPT.Resources object or a
' NTFSManagerDataCom.BuiltinReports instance, and finally writes D or the cancel text as each
' entry's status.
Option Strict Off
Option Explicit On

Imports NTFSManagerCommon.mGlob
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSManagerCollector.NTFSManagerCollector
Imports Data


Partial Public Class Reports

    ''' <summary>
    ''' Runs one collection pass for sReportID over the names in tableList. A windowHandle above
    ''' zero enables the refresh prompt, bClearTables empties the tables first, objType selects
    ''' folder or file collection, and cancelStatus hands back the cancel text box contents read
    ''' while statuses are written. A tableList that is Nothing or not an array collects nothing.
    ''' </summary>
    Private Sub CollectSharedPermissions(ByRef sReportID As String, ByRef windowHandle As Integer, ByRef bClearTables As Boolean, ByRef objType As ObjectTypeEnum, Optional ByRef tableList As Object = Nothing, Optional ByRef cancelStatus As String = vbNullString)

        ' Any runtime error below jumps to PermissionsError, which logs it and resumes at CleanUp,
        ' so no exception escapes to the caller.
        On Error GoTo PermissionsError

        Dim bSkip As Boolean
        Dim bShareGroup As Boolean
        Dim iMB As DialogResult
        Dim iShareAccess As Short
        Dim sStatus As String
        Dim lcVar As Short
        Dim lcVar1 As Short
        Dim lcVar2 As Short
        Dim tableCount As Short
        Dim tableIndex As Short
        Dim rptResources As Object

        Dim builtinReport As NTFSManagerDataCom.BuiltinReports
        Dim sqlConnection As Object
        Dim rsShareProp As Object
        Dim rsShareSecurity As Object

        Dim sAuditing As String
        Dim sDbName As String
        Dim sTableInfo As String
        Dim tableNames() As String
        Dim cancelTime As New System.DateTime
        Dim logTime As New System.DateTime

        ' Parallel arrays: index i in each one describes the same tableList name. Each ReDim
        ' Preserve to tableCount leaves one extra empty slot at the end, and the status loop skips
        ' it through its blank-name test.
        Dim Share_Folder_PermissionArray() As Object = Nothing
        Dim ShareGroupNames_Folder_PermissionArray() As Object = Nothing
        Dim ShareAccess_Folder_PermissionArray() As Object = Nothing
        Dim Folder_AuditingArray() As Object = Nothing

        sStatus = String.Empty
        sAuditing = String.Empty
        Folder_AuditingArray = Nothing
        sqlConnection = Nothing
        rsShareProp = Nothing
        rsShareSecurity = Nothing

        With _dataHandler
            .GGrid.ColumnCount = 0

            sDbName = .DbName("Enumerator")

            ' Clearing runs once for each nonblank tableList entry, and each pass works over every
            ' name in Tables plus the tblStatus rows for this report ID, not just the tables for
            ' that entry. With SQL the deletes go through the connection named after this
            ' computer, and tblStatus carries the Gstr_TableTimeStamp prefix.
            If bClearTables Then
                ' clean up permission tables
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    If Not IsNothing(tableList) And IsArray(tableList) Then
                        For lcVar = 0 To UBound(tableList)
                            If Trim$(tableList(lcVar)) <> "" Then
                                For tableIndex = 0 To UBound(Tables)
                                    DatabaseModule.DeleteTableRows(Tables(tableIndex), .DbName("."), "")
                                    DatabaseModule.DeleteTableRows("tblStatus", .DbName("."), "ReportName = " & DatabaseModule.Quotes(sReportID))
                                Next
                            End If
                        Next
                    End If
                Else
                    If Not IsNothing(tableList) And IsArray(tableList) Then

                        For lcVar = 0 To UBound(tableList)
                            If Trim$(tableList(lcVar)) <> "" Then
                                For tableIndex = 0 To UBound(Tables)
                                    DatabaseModule.ZapSQLTable(Tables(tableIndex), ("NTFSSecurityManager-") & My.Computer.Name, "")
                                    DatabaseModule.ZapSQLTable("[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", ("NTFSSecurityManager-") & My.Computer.Name, "ReportName = " & DatabaseModule.Quotes(sReportID))
                                Next
                            End If
                        Next

                    End If
                End If
            End If

            tableCount = 0
            lcVar2 = 0
            ' IIf evaluates both of its arguments, so DbName and SingleSQLDbName are both called
            ' here and in every later IIf, whichever back end is chosen. The bSkip value left
            ' after the report-level options call is the one placed in every key and passed to
            ' every collector.
            If Not IsNothing(tableList) And IsArray(tableList) Then

                ' delete previous report records
                GetReportLevelOptionsForFolderPermissions(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), sReportID, bSkip, False, IncludeMembership, IncludeSID)

                For lcVar = 0 To UBound(tableList)
                    If Trim(tableList(lcVar)) <> "" Then

                        ' Per-entry options come back in bShareGroup, iShareAccess and sAuditing,
                        ' and are copied below into the parallel arrays at the same index.
                        GetFolderOptionsForSharedFolder(tableList(lcVar), IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), sReportID, bShareGroup, iShareAccess, sAuditing)

                        ' Key layout is name|shareGroup|shareAccess|skip, with Booleans written as
                        ' True or False, for example "Shares|True|3|False". It must match the key
                        ' rebuilt before SetFolderPermissionReportStatus.
                        sTableInfo = tableList(lcVar) & "|" & bShareGroup & "|" & iShareAccess & "|" & bSkip

                        ' sStatus receives the stored status for this key and report; C marks an
                        ' earlier canceled run.
                        DatabaseModule.GetBuiltinReportStatus(sTableInfo, sReportID, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), sStatus, _dataHandler.Gstr_TableTimeStamp)

                        ' The prompt appears only for interactive runs. iMB keeps its value across
                        ' entries, so an earlier Yes stays in effect for later entries, and an
                        ' entry reached with no prompt falls to the last branch while iMB is still
                        ' at its default.
                        If sStatus = "C" And windowHandle > 0 Then
                            iMB = MessageBox.Show("The previous data collection was canceled." & Chr(13) & Chr(10) & "Do you want to refresh data ?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        End If
                        ' for yes
                        If iMB = DialogResult.Yes And windowHandle > 0 Then
                            ' A Yes answer stores the entry exactly as the final branch does.
                            tableCount = tableCount + 1

                            ReDim Preserve Share_Folder_PermissionArray(tableCount)
                            Share_Folder_PermissionArray(tableCount - 1) = tableList(lcVar)

                            ReDim Preserve ShareGroupNames_Folder_PermissionArray(tableCount)
                            ShareGroupNames_Folder_PermissionArray(tableCount - 1) = bShareGroup

                            ReDim Preserve ShareAccess_Folder_PermissionArray(tableCount)
                            ShareAccess_Folder_PermissionArray(tableCount - 1) = iShareAccess

                            ReDim Preserve Folder_AuditingArray(tableCount)
                            Folder_AuditingArray(tableCount - 1) = sAuditing

                        ElseIf iMB = DialogResult.No And windowHandle > 0 Then
                            ' No returns at once, before any collection or status write and
                            ' without passing through CleanUp; entries already stored are dropped.
                            Exit Sub
                        Else
                            ' Example with tableList = {"A", "", "B"}: A lands at index 0, the
                            ' blank entry is skipped, and B lands at index 1. tableCount ends at 2
                            ' and each array has three slots, the last one empty.
                            tableCount = tableCount + 1

                            ReDim Preserve Share_Folder_PermissionArray(tableCount)
                            Share_Folder_PermissionArray(tableCount - 1) = tableList(lcVar)

                            ReDim Preserve ShareGroupNames_Folder_PermissionArray(tableCount)
                            ShareGroupNames_Folder_PermissionArray(tableCount - 1) = bShareGroup

                            ReDim Preserve ShareAccess_Folder_PermissionArray(tableCount)
                            ShareAccess_Folder_PermissionArray(tableCount - 1) = iShareAccess

                            ReDim Preserve Folder_AuditingArray(tableCount)
                            Folder_AuditingArray(tableCount - 1) = sAuditing

                        End If

                    End If
                Next
            End If

            ' Nothing is collected or written when no nonblank entry was stored.
            If tableCount > 0 Then

                ' Late-bound COM object whose properties and methods are resolved at run time,
                ' which Option Strict Off permits. It receives the window handles used to show
                ' status, folder name and cancel state.
                rptResources = CreateObject("NTFSSecurityManagerRPT.Resources")
                With rptResources
                    .WndHandle = windowHandle
                    .ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                    .DBFileName = _dataHandler.DbName(".")
                    .ReportID = sReportID
                    .ReportStatusWndHandle = PermissionsReportStatusWindowHandle
                    .FolderNameWndHandle = PermissionsReportFolderNameWindowHandle
                    .ReportCancelStatus = PermissionsReportCancelWindowHandle
                End With

                ' tableNames(0) is paired with rsShareProp and tableNames(1) with rsShareSecurity,
                ' and both names are passed to each collector, so Tables must hold at least two
                ' names.
                tableNames = VB6.CopyArray(Tables)

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then

                    rptResources.IsMDB = False

                    ' Where 1=2 matches no rows, so each recordset carries only the table's
                    ' columns. If either open fails, the method returns with no logging and no
                    ' status writes.
                    If Not NTFSManagerCommon.mGlob.GetSQLRecordSet(sqlConnection, rsShareProp, "NTFSSecurityManager-" & My.Computer.Name, "Select * from " & tableNames(0) & " Where 1=2") Then
                        Exit Sub
                    End If

                    If Not NTFSManagerCommon.mGlob.GetSQLRecordSet(sqlConnection, rsShareSecurity, "NTFSSecurityManager-" & My.Computer.Name, "Select * from " & tableNames(1) & " Where 1=2") Then
                        Exit Sub
                    End If

                    rptResources.rsShareProp = rsShareProp
                    rptResources.rsShareSecurity = rsShareSecurity
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    ' For MDB no recordsets are opened; the collector works from the DBFileName
                    ' set above.
                    rptResources.IsMDB = True
                End If

                ' Existing report data for the stored names is cleared before collection starts.
                ClearReportData(sReportID, Share_Folder_PermissionArray, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")))

                ' For folders, Report214/224 and Report211/222 go to BuiltinReports, and for
                ' files, Report215/225 and Report212/223 do; only this path receives the auditing
                ' array. Every other ID uses the Resources object's folder or file method. An
                ' objType that is neither folders nor files skips collection but still reaches the
                ' status loop.
                If objType = ObjectTypeEnum.ObjectTypeFolders Then
                    If sReportID <> "Report214" And sReportID <> "Report224" And sReportID <> "Report211" And sReportID <> "Report222" Then
                        Call rptResources.GetFolderPermissions(Share_Folder_PermissionArray, ShareGroupNames_Folder_PermissionArray, ShareAccess_Folder_PermissionArray, tableNames(0), tableNames(1), bSkip)
                    ElseIf sReportID = "Report214" Or sReportID = "Report224" Or sReportID = "Report211" Or sReportID = "Report222" Then

                        builtinReport = New NTFSManagerDataCom.BuiltinReports()
                        With builtinReport
                            .AppPath = DatabaseModule.GStr_AppPath
                            .ReportId = sReportID

                            .ConnectionMGRObject = _connectionManager

                            .ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                            .MainWindowHandle = PermissionsReportFolderNameWindowHandle
                            .TimeStampName = _dataHandler.Gstr_TableTimeStamp

                            .IncludeMembership = IncludeMembership
                            .IncludeSID = IncludeSID
                            .ValidatorInfo = ValidatorInfo

                            ' A non-zero handle marks the run interactive and wires in the
                            ' on-screen text boxes and cancel control; zero switches to the
                            ' PowerExport text boxes. A negative handle counts as interactive
                            ' here, while the refresh prompt above needs a positive one.
                            If windowHandle <> 0 Then
                                .IsInteractive = "Y"
                                .PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                                .PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                                .PermissionReportCancel = PermissionReportCancel
                            Else
                                .PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                                .PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                                .IsInteractive = "N"
                            End If

                            ' Within the builtin path, the two ID pairs each call a different
                            ' collection method on the same configured object.
                            If sReportID = "Report214" Or sReportID = "Report224" Then
                                .GetShareFolderPermissions(Share_Folder_PermissionArray, ShareGroupNames_Folder_PermissionArray, ShareAccess_Folder_PermissionArray, tableNames(0), tableNames(1), bSkip, Folder_AuditingArray)
                            ElseIf sReportID = "Report211" Or sReportID = "Report222" Then
                                .GetSharesPermissionsForFolders(Share_Folder_PermissionArray, ShareGroupNames_Folder_PermissionArray, ShareAccess_Folder_PermissionArray, tableNames(0), tableNames(1), bSkip, Folder_AuditingArray)
                            End If

                        End With

                    End If

                ElseIf objType = ObjectTypeEnum.ObjectTypeFiles Then

                    If sReportID <> "Report215" And sReportID <> "Report225" And sReportID <> "Report212" And sReportID <> "Report223" Then

                        Call rptResources.GetFilePermissions(Share_Folder_PermissionArray, ShareGroupNames_Folder_PermissionArray, ShareAccess_Folder_PermissionArray, tableNames(0), tableNames(1), bSkip)
                    Else

                        builtinReport = New NTFSManagerDataCom.BuiltinReports()

                        With builtinReport
                            .AppPath = DatabaseModule.GStr_AppPath
                            .ReportId = sReportID

                            .ConnectionMGRObject = _connectionManager

                            .ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                            .MainWindowHandle = PermissionsReportFolderNameWindowHandle
                            .TimeStampName = _dataHandler.Gstr_TableTimeStamp

                            .IncludeMembership = IncludeMembership
                            .IncludeSID = IncludeSID
                            .ValidatorInfo = ValidatorInfo

                            ' Same interactive or PowerExport wiring as the folder branch, applied
                            ' to file collection.
                            If windowHandle <> 0 Then
                                .IsInteractive = "Y"
                                .PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                                .PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                                .PermissionReportCancel = PermissionReportCancel
                            Else
                                .IsInteractive = "N"
                                .PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                                .PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                            End If

                            If sReportID = "Report215" Or sReportID = "Report225" Then
                                .GetShareFilePermissions(Share_Folder_PermissionArray, ShareGroupNames_Folder_PermissionArray, ShareAccess_Folder_PermissionArray, tableNames(0), tableNames(1), bSkip, Folder_AuditingArray)
                            ElseIf sReportID = "Report212" Or sReportID = "Report223" Then
                                .GetSharePermisisonsForFiles(Share_Folder_PermissionArray, ShareGroupNames_Folder_PermissionArray, ShareAccess_Folder_PermissionArray, tableNames(0), tableNames(1), bSkip, Folder_AuditingArray)
                            End If
                        End With
                    End If

                End If

                ' For SQL, the recordsets and connection opened above are closed here except for
                ' Report214, 224, 215 and 225. With MDB they were never opened.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                    ' only builtin report 4,5
                    If Not (sReportID = "Report214" Or sReportID = "Report224" Or sReportID = "Report215" Or sReportID = "Report225") Then
                        Call NTFSManagerCommon.mGlob.CloseRecordsetEx(rsShareProp)
                        Call NTFSManagerCommon.mGlob.CloseRecordsetEx(rsShareSecurity)
                        Call NTFSManagerCommon.mGlob.CloseDBConnectionEx(sqlConnection)
                    End If
                End If

                For lcVar1 = 0 To UBound(Share_Folder_PermissionArray)
                    If Trim$(Share_Folder_PermissionArray(lcVar1)) <> "" Then

                        ' Rebuilt in the same layout as the key made before
                        ' GetBuiltinReportStatus. The Boolean stored as Object concatenates as
                        ' True or False, so the two keys match.
                        sTableInfo = Share_Folder_PermissionArray(lcVar1) & "|" & ShareGroupNames_Folder_PermissionArray(lcVar1) & "|" & ShareAccess_Folder_PermissionArray(lcVar1) & "|" & bSkip
                        ' cancelStatus is overwritten for each entry, so the caller gets the text
                        ' read last.
                        If _cancelTextBox IsNot Nothing Then
                            cancelStatus = _cancelTextBox.Text
                        End If

                        If _cancelTextBox IsNot Nothing Then
                            ' Non-empty cancel text is written as the current entry's status and
                            ' ends the loop, so later entries get no status row. Otherwise the
                            ' entry is marked D. The time string uses a two-digit day, abbreviated
                            ' month name, four-digit year and a 12-hour clock with AM or PM.
                            If _cancelTextBox.Text <> "" Then
                                cancelTime = DateTime.Now
                                Dim sTime As String = cancelTime.ToString("dd MMM, yyyy hh:mm:ss tt")

                                SetFolderPermissionReportStatus(sTableInfo, sReportID, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), _cancelTextBox.Text, CurrentWindowHandle, sTime)

                                Exit For
                            Else
                                logTime = DateTime.Now
                                Dim sTime As String = logTime.ToString("dd MMM, yyyy hh:mm:ss tt")

                                SetFolderPermissionReportStatus(sTableInfo, sReportID, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), "D", CurrentWindowHandle, sTime)
                            End If
                        Else
                            ' With no cancel text box, every nonblank entry is marked D.
                            logTime = DateTime.Now
                            Dim sTime As String = logTime.ToString("dd MMM, yyyy hh:mm:ss tt")
                            SetFolderPermissionReportStatus(sTableInfo, sReportID, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), "D", CurrentWindowHandle, sTime)

                        End If
                    End If
                Next

            End If
        End With

' Reached both after normal completion and, through Resume, after any error.
CleanUp:
        Share_Folder_PermissionArray = Nothing
        ShareAccess_Folder_PermissionArray = Nothing
        ShareGroupNames_Folder_PermissionArray = Nothing
        tableNames = Nothing
        Exit Sub
PermissionsError:
        ' The log label depends on objType and, for folders, on whether the report is Report213.
        ' Any other objType writes no log entry, and Resume clears the error either way.
        If objType = ObjectTypeEnum.ObjectTypeFolders Then
            If sReportID = "Report213" Then
                Call WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - Folders-GetFolderPermissions(Builtin Report)")
            Else
                Call WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - Folder")
            End If
        ElseIf objType = ObjectTypeEnum.ObjectTypeFiles Then
            Call WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - File")
        End If
        Resume CleanUp

    End Sub

End Class
