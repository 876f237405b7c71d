' Runs a built-in folder or file permissions report for the folder paths passed in by the caller.
' RunBuiltinReport can first empty the report tables. It then reads each folder's collection
' options and the status of the previous run to decide which folders to collect, building four
' parallel arrays: folder path, include-child flag, inheritance mode and collection date. It
' clears old data for those folders and passes the arrays to an NTFSManagerDataCom.BuiltinReports
' object for search or file reports. Finally it records a status row per folder, and the Access or
' SQL Server back end decides which database name and table-clearing routine each step uses.
Imports VB = Microsoft.VisualBasic

Imports Microsoft.VisualBasic
Imports System.Collections.ObjectModel
Imports NTFSManagerCommon
Imports System.Windows.Forms
Imports System.IO
Imports System.ComponentModel

Imports Pelvera.Windows.Application
Imports NTFSManagerDataCom
Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.Collector
Imports Data

Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32
Partial Public Class Reports

    ''' <summary>
    ''' A nonzero pLng_ProcessCancel marks an interactive run: it enables the refresh prompt and
    ''' sends progress to the on-screen text boxes, while zero selects the power-export text boxes.
    ''' vTVObject should be an array of folder paths; when it is Nothing or not an array, no folder
    ''' is collected. pStr_CurHandle is written back with the cancel text box contents.
    ''' </summary>
    Private Sub RunBuiltinReport(ByRef pstr_ReportName As String, ByRef pLng_ProcessCancel As Integer, ByRef pBln_IsFromMenu As Boolean, ByRef pobjSelection As ObjectTypeEnum, Optional ByRef vTVObject As Object = Nothing, Optional ByRef pStr_CurHandle As String = Nothing)

        ' Any runtime error jumps to ErrHandler, which logs it and resumes at Exit_Line, so errors
        ' are logged rather than raised to the caller.
        On Error GoTo ErrHandler

        Dim lbln_includechildpermission, lbln_IncludeChild, lbln_Cancel As Boolean
        Dim lDlgResult As DialogResult
        Dim lInt_InheritMode As Short
        Dim lstr_ReportStatus As String
        Dim lInt_tableIndex, lCnt, lInt_FileVerifiedCount, lInt_Folderverfiedcount, lindex As Short
        Dim ObjectBottom As NTFSManagerDataCom.BuiltinReports
        Dim lobj_UserAndGroupConnection, lrst_UserAndPermFile, lrst_UserAndPerFolder As Object
        Dim lstr_CollectionDate, lStr_DBName, lstr_CollectionParameter As String
        Dim strTables() As String
        Dim includechildpermArr(), str_BuiltinRepInh(), datearr(), inhermodearr() As Object

        lbln_Cancel = False
        ' Created up front for the folder search branches; the file branch replaces it with a new
        ' instance.
        ObjectBottom = New NTFSManagerDataCom.BuiltinReports


        lstr_ReportStatus = String.Empty
        lstr_CollectionDate = String.Empty
        datearr = Nothing

        lobj_UserAndGroupConnection = Nothing
        lrst_UserAndPermFile = Nothing
        lrst_UserAndPerFolder = Nothing

        Dim lstr_ScheduleDateString As String

        Dim lstr_ScheduleDateStringFile As String

        With _dataHandler

            ' Setting the column count to zero clears any columns left in the shared grid by a
            ' previous report.
            .GGrid.ColumnCount = 0

            lStr_DBName = .DbName("Enumerator")


            ' Only menu-started runs wipe existing results. Every table in Tables is emptied and
            ' this report's status rows are removed. The work sits inside the per-folder loop, so
            ' it repeats for each non-blank entry, with the same outcome as doing it once.
            If pBln_IsFromMenu Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then 'Access
                    If Not IsNothing(vTVObject) And IsArray(vTVObject) Then
                        For lInt_tableIndex = 0 To UBound(vTVObject)
                            If Trim(vTVObject(lInt_tableIndex)) <> "" Then
                                For lindex = 0 To UBound(Tables)
                                    DeleteTableRows((Tables(lindex)), .DbName("."), "")
                                    DeleteTableRows("tblStatus", .DbName("."), "ReportName = " & DatabaseModule.Quotes(pstr_ReportName))
                                Next
                            End If
                        Next
                    End If
                Else  'SQL Server
                    If Not IsNothing(vTVObject) And IsArray(vTVObject) Then
                        For lInt_tableIndex = 0 To UBound(vTVObject)

                            If Trim(vTVObject(lInt_tableIndex)) <> "" Then
                                For lindex = 0 To UBound(Tables)
                                    ' On SQL Server the same clearing goes through ZapSQLTable
                                    ' against the per-machine database, whose name joins a fixed
                                    ' prefix to the machine name. The status table here is the
                                    ' PowerSearch-prefixed one.
                                    DatabaseModule.ZapSQLTable((Tables(lindex)), "NTFSSecurityManager-" & System.Environment.MachineName, "")
                                    DatabaseModule.ZapSQLTable("[PowerSearchtblStatus]", "NTFSSecurityManager-" & System.Environment.MachineName, "ReportName = " & DatabaseModule.Quotes(pstr_ReportName))
                                Next
                            End If
                        Next
                    End If
                End If

            End If

            lInt_Folderverfiedcount = 0
            lInt_FileVerifiedCount = 0

            If Not IsNothing(vTVObject) And IsArray(vTVObject) Then

                ' Reads the report-wide include-child-permissions flag once; every folder's
                ' collection parameter shares it. IIf evaluates both database-name calls whatever
                ' the back end, then returns the Access name for MDB and the single SQL database
                ' name otherwise.
                Call GetReportLevelOptionsForFolderPermissions(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), pstr_ReportName, lbln_includechildpermission, lbln_Cancel, False, False)

                For lInt_tableIndex = 0 To UBound(vTVObject)

                    If Trim(vTVObject(lInt_tableIndex)) <> "" Then

                        Call GetFolderOptionsForSharedFolder(vTVObject(lInt_tableIndex), IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), pstr_ReportName, lbln_IncludeChild, lInt_InheritMode, lstr_CollectionDate)

                        ' The collection parameter identifies a folder's status row by joining
                        ' path, include-child flag, inheritance mode and report-wide flag with
                        ' pipes. For example, include-child True, mode 1 and flag False give
                        ' path|True|1|False.
                        lstr_CollectionParameter = vTVObject(lInt_tableIndex) & "|" & lbln_IncludeChild & "|" & lInt_InheritMode & "|" & lbln_includechildpermission

                        Call GetBuiltinReportStatus(lstr_CollectionParameter, pstr_ReportName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), lstr_ReportStatus, .GetTableResName("Power Search"))

                        ' Status C means the previous collection was canceled, and the user is
                        ' asked only on interactive runs. lDlgResult is never reset, so an answer
                        ' keeps applying to later folders. Before any prompt it is None, which
                        ' falls to the final Else branch.
                        If lstr_ReportStatus = "C" And pLng_ProcessCancel <> 0 Then
                            lDlgResult = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        End If

                        If lDlgResult = DialogResult.Yes Then

                            lInt_Folderverfiedcount += 1

                            ' ReDim Preserve to the new count leaves one extra empty slot at the
                            ' end. After two folders each array has three elements, with indices 0
                            ' and 1 filled and 2 empty. All four arrays stay aligned by index.
                            ReDim Preserve str_BuiltinRepInh(lInt_Folderverfiedcount)
                            str_BuiltinRepInh(lInt_Folderverfiedcount - 1) = vTVObject(lInt_tableIndex)

                            ReDim Preserve includechildpermArr(lInt_Folderverfiedcount)
                            includechildpermArr(lInt_Folderverfiedcount - 1) = lbln_IncludeChild

                            ReDim Preserve inhermodearr(lInt_Folderverfiedcount)
                            inhermodearr(lInt_Folderverfiedcount - 1) = lInt_InheritMode

                            ReDim Preserve datearr(lInt_Folderverfiedcount)
                            datearr(lInt_Folderverfiedcount - 1) = lstr_CollectionDate

                        ElseIf lDlgResult = DialogResult.No Then
                            ' Answering No abandons the whole run, including folders already
                            ' accepted. Apart from the menu-run wipe, nothing has been cleared or
                            ' collected yet.
                            Exit Sub
                        Else

                            ' Reached when no prompt has been answered, so the folder is collected
                            ' as usual.
                            lInt_Folderverfiedcount += 1

                            ReDim Preserve str_BuiltinRepInh(lInt_Folderverfiedcount)
                            str_BuiltinRepInh(lInt_Folderverfiedcount - 1) = vTVObject(lInt_tableIndex)

                            ReDim Preserve includechildpermArr(lInt_Folderverfiedcount)
                            includechildpermArr(lInt_Folderverfiedcount - 1) = lbln_IncludeChild

                            ReDim Preserve inhermodearr(lInt_Folderverfiedcount)
                            inhermodearr(lInt_Folderverfiedcount - 1) = lInt_InheritMode

                            ReDim Preserve datearr(lInt_Folderverfiedcount)
                            datearr(lInt_Folderverfiedcount - 1) = lstr_CollectionDate

                        End If

                    End If

                Next lInt_tableIndex

            End If

            ' Everything below runs only if at least one folder was accepted.
            If lInt_Folderverfiedcount > 0 Then

                ' strTables(0) and strTables(1) are passed on as the two result tables, and the
                ' SQL step opens them into the recordsets named for files and folders
                ' respectively.
                strTables = VB6.CopyArray(Tables)

                If Not (IsSearchReport) And pstr_ReportName <> "Report214" And pstr_ReportName <> "Report224" And pstr_ReportName <> "Report215" And pstr_ReportName <> "Report225" And pstr_ReportName <> "Report255" Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then 'SQL Server
                        ' The Where 1=2 filter returns no rows, so these recordsets open only the
                        ' table structure. If either fails to open, the run stops before any data
                        ' is cleared.
                        If GetSQLRecordSet(lobj_UserAndGroupConnection, lrst_UserAndPermFile, "NTFSSecurityManager-" & System.Environment.MachineName, "Select * from " & strTables(0) & " Where 1=2") = False Then
                            Exit Sub
                        End If

                        If GetSQLRecordSet(lobj_UserAndGroupConnection, lrst_UserAndPerFolder, "NTFSSecurityManager-" & System.Environment.MachineName, "Select * from " & strTables(1) & " Where 1=2") = False Then
                            Exit Sub
                        End If

                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then 'Access
                    End If

                End If

                ' Removes earlier results only for the accepted folders; the trailing empty array
                ' slot is passed along too.
                Call ClearReportData(pstr_ReportName, str_BuiltinRepInh, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")))

                If pobjSelection = ObjectTypeEnum.ObjectTypeFolders Then
                    ' Non-search reports other than Report214, Report224 and Report255 do nothing
                    ' here. A non-search report with one of those names matches no branch either,
                    ' because both ElseIf branches need IsSearchReport.
                    If Not (IsSearchReport) And pstr_ReportName <> "Report214" And pstr_ReportName <> "Report224" And pstr_ReportName <> "Report255" Then

                    ElseIf IsSearchReport And Not (IsAuditReport) Then

                        ' The data component receives paths, connection, error log and window
                        ' handle, plus the permission filters chosen for the search.
                        ObjectBottom.AppPath = GStr_AppPath
                        ObjectBottom.ReportId = pstr_ReportName
                        ObjectBottom.ConnectionMGRObject = _connectionManager
                        ObjectBottom.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                        ObjectBottom.MainWindowHandle = PermissionsReportFolderNameWindowHandle

                        ObjectBottom.SelectedAceTypes = SelectedAceTypes
                        ObjectBottom.BasicPermissions = BasicPermissions
                        ObjectBottom.CommonPermissions = CommonPermissions
                        ObjectBottom.AdvancedPermissions = AdvancedPermissions
                        ObjectBottom.ReportName = ReportName
                        ObjectBottom.IsSearchReport = IsSearchReport

                        ObjectBottom.ExactPermissions = ExactPermissions
                        ObjectBottom.TimeStampName = _dataHandler.Gstr_TableTimeStamp
                        ObjectBottom.InheritanceMode = InheritanceMode
                        ObjectBottom.IsBasic = IsBasic

                        ' Interactive runs send progress to the visible text boxes and the cancel
                        ' control. Otherwise the power-export text boxes are used and
                        ' IsInteractive is N.
                        If pLng_ProcessCancel <> 0 Then

                            ObjectBottom.IsInteractive = "Y"
                            ObjectBottom.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            ObjectBottom.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            ObjectBottom.PermissionReportCancel = PermissionReportCancel
                        Else
                            ObjectBottom.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            ObjectBottom.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                            ObjectBottom.IsInteractive = "N"
                        End If

                        ' IncludeFiles chooses between searching folder permissions only and
                        ' searching file permissions. Both calls receive the same parallel arrays
                        ' and report-wide flag.
                        If Not (IncludeFiles) Then

                            ObjectBottom.SearchSharedFolderPermissions(str_BuiltinRepInh, includechildpermArr, inhermodearr, strTables(0), strTables(1), lbln_includechildpermission, datearr)
                        Else
                            ObjectBottom.SearchShareFilePermissions(str_BuiltinRepInh, includechildpermArr, inhermodearr, strTables(0), strTables(1), lbln_includechildpermission, datearr)
                        End If

                    ElseIf IsSearchReport And IsAuditReport Then

                        ' The audit branch sets only the interactive and progress properties on
                        ' the existing instance before calling the same search methods.
                        If pLng_ProcessCancel <> 0 Then

                            ObjectBottom.IsInteractive = "Y"
                            ObjectBottom.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            ObjectBottom.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            ObjectBottom.PermissionReportCancel = PermissionReportCancel
                        Else
                            ObjectBottom.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            ObjectBottom.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                            ObjectBottom.IsInteractive = "N"
                        End If

                        If Not (IncludeFiles) Then

                            ObjectBottom.SearchSharedFolderPermissions(str_BuiltinRepInh, includechildpermArr, inhermodearr, strTables(0), strTables(1), lbln_includechildpermission, datearr)
                        Else

                            ObjectBottom.SearchShareFilePermissions(str_BuiltinRepInh, includechildpermArr, inhermodearr, strTables(0), strTables(1), lbln_includechildpermission, datearr)
                        End If

                    End If

                ElseIf pobjSelection = ObjectTypeEnum.ObjectTypeFiles Then

                    ' File selection collects only for search reports or for Report215 and
                    ' Report225.
                    If Not (IsSearchReport) And pstr_ReportName <> "Report215" And pstr_ReportName <> "Report225" Then

                    Else
                        ' A fresh instance is used, so none of the search filter properties apply
                        ' here. Only the base settings and progress targets are assigned.
                        ObjectBottom = New NTFSManagerDataCom.BuiltinReports


                        ObjectBottom.AppPath = GStr_AppPath
                        ObjectBottom.ReportId = pstr_ReportName
                        ObjectBottom.ConnectionMGRObject = _connectionManager
                        ObjectBottom.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                        ObjectBottom.MainWindowHandle = PermissionsReportFolderNameWindowHandle



                        If pLng_ProcessCancel <> 0 Then
                            ObjectBottom.IsInteractive = "Y"
                            ObjectBottom.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            ObjectBottom.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            ObjectBottom.PermissionReportCancel = PermissionReportCancel
                        Else
                            ObjectBottom.IsInteractive = "N"
                            ObjectBottom.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            ObjectBottom.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                        End If

                        ObjectBottom.GetShareFilePermissions(str_BuiltinRepInh, includechildpermArr, inhermodearr, strTables(0), strTables(1), lbln_includechildpermission, datearr)

                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    ' For SQL runs, the recordsets and the connection are closed for every report
                    ' except these four. They are still Nothing if they were never opened.
                    If Not (pstr_ReportName = "Report214" Or pstr_ReportName = "Report224" Or pstr_ReportName = "Report215" Or pstr_ReportName = "Report225") Then
                        CloseRecordsetEx(lrst_UserAndPermFile)
                        CloseRecordsetEx(lrst_UserAndPerFolder)

                        CloseDBConnectionEx(lobj_UserAndGroupConnection)

                    End If

                End If

                ' Walks every slot, including the trailing empty one, which the blank check skips.
                For lCnt = 0 To UBound(str_BuiltinRepInh)
                    If Trim(str_BuiltinRepInh(lCnt)) <> "" Then
                        lstr_CollectionParameter = str_BuiltinRepInh(lCnt) & "|" & includechildpermArr(lCnt) & "|" & inhermodearr(lCnt) & "|" & lbln_includechildpermission

                        If Not (_cancelTextBox Is Nothing) Then

                            ' The cancel text box text goes back to the caller through
                            ' pStr_CurHandle.
                            pStr_CurHandle = _cancelTextBox.Text

                        End If

                        ' A non-empty cancel text box means the run was stopped. Its text is
                        ' stored as the status of the first accepted folder only, and the loop
                        ' ends. Otherwise every folder is marked D with the current time.
                        If Not (_cancelTextBox Is Nothing) AndAlso _cancelTextBox.Text <> "" Then

                            ' Timestamp format: two-digit day, abbreviated month, comma,
                            ' four-digit year, then 12-hour time with an AM/PM designator.
                            lstr_ScheduleDateString = Date.Now.ToString("dd MMM, yyyy hh:mm:ss tt")

                            Call SetFolderPermissionReportStatus(lstr_CollectionParameter, pstr_ReportName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), _cancelTextBox.Text, CurrentWindowHandle, lstr_ScheduleDateString)

                            Exit For

                        Else

                            lstr_ScheduleDateStringFile = Date.Now.ToString("dd MMM, yyyy hh:mm:ss tt")

                            Call SetFolderPermissionReportStatus(lstr_CollectionParameter, pstr_ReportName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), "D", CurrentWindowHandle, lstr_ScheduleDateStringFile)

                        End If

                    End If

                Next

            End If

        End With

Exit_Line:

        ' Releases the working arrays on normal completion and after an error. The early Exit Sub
        ' returns skip this step.
        str_BuiltinRepInh = Nothing
        inhermodearr = Nothing
        includechildpermArr = Nothing
        strTables = Nothing
        Exit Sub

ErrHandler:
        ' The log context names the selection type, and folder runs of Report213 get their own
        ' label. Errors for any other selection type are not logged.
        If pobjSelection = ObjectTypeEnum.ObjectTypeFolders Then
            If pstr_ReportName = "Report213" Then
                WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - Folders-GetFolderPermissions(Builtin Report)")
            Else
                WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - Folder")
            End If

        ElseIf pobjSelection = ObjectTypeEnum.ObjectTypeFiles Then
            WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - File")
        End If

        ' Resume clears the error state and continues at the cleanup.
        Resume Exit_Line
    End Sub
End Class
