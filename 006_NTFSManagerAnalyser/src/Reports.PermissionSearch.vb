' Runs and validates permission searches over chosen shared folders for built-in reports, passing
' the scanning itself to an NTFSManagerDataCom.BuiltinReports object.
' SearchSharedFolderPermissions can first empty the report tables. It then collects per-share
' options into four parallel arrays, clears earlier report data, runs the search and writes a
' status row for each queued share. ValidateFolderPermissionsInputs builds similar arrays from a
' plain array of share names and hands them to a folder or file validation call, which reports
' back through ValidationStatus. Both methods read members of this partial class, such as Tables,
' AuditReportInfoSelection and the window handles, and both pick the MDB or SQL Server database
' name from ADConnectionManager.BackEndDatabase.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSManagerCommon
Imports Data

Partial Public Class Reports
#Region "Private Data"
    Private Enum ReportCategory
        ReportCategory_Unknown = 0
        ReportCategory_DOMAIN_USER_RESOURCE_REPORTS = 1
        ReportCategory_PERMISSIONS_REPORTS = 2
    End Enum

#End Region
#Region "Properties"
    ''' <summary>
    ''' Selects the validation branch in ValidateFolderPermissionsInputs. Folders and Files each
    ''' have a branch, while ObjectTypeAll matches neither, so no validation runs and
    ''' ValidationStatus keeps the value it was given.
    ''' </summary>
    Public Enum ObjectTypeEnum
        ObjectTypeAll = 0
        ObjectTypeFolders = 1
        ObjectTypeFiles = 2
    End Enum
#End Region
#Region "Private Methods"
    ''' <summary>
    ''' strReportID keys the status rows for this report. A nonzero WndHandle makes the run
    ''' interactive, with a prompt and form text boxes. ABForced empties the report tables first,
    ''' and strCancelStatus receives the cancel text box's text.
    ''' </summary>
    Private Sub SearchSharedFolderPermissions(ByRef strReportID As String, ByRef WndHandle As Integer, ByRef ABForced As Boolean, Optional ByRef strCancelStatus As String = Nothing)
        ' Any runtime error is logged and control jumps to ExitRoutine, so the caller gets no
        ' error back and cannot tell a failed run from a finished one.
        On Error GoTo ErrorHandler
        Dim msgResult As DialogResult
        Dim bOwnerUsingLongName As Boolean
        Dim bOwnerUsingLongPath As Boolean
        Dim bSetTablesFlag As Boolean
        Dim iPathType As Short
        Dim strStatus As String
        Dim dataHandler As DataHandler = _dataHandler
        Dim builtinReport As NTFSManagerDataCom.BuiltinReports = New NTFSManagerDataCom.BuiltinReports
        bSetTablesFlag = False
        strStatus = String.Empty
        dataHandler.GGrid.ColumnCount = 0
        Dim strEnumeratorDb As String = dataHandler.DbName("Enumerator")
        Dim iIndex As Short
        Dim iShareCount As Short
        Dim iTable As Short
        Dim strParam As String
        Dim arrTables() As String
        Dim arrShares As Object()
        Dim arrLongPath As Object()
        Dim arrPathType As Object()
        Dim arrDomains As Object()
        Dim accessShare As NTFSManagerCommon.ShareFolderWrapper
        Dim share As NTFSManagerCommon.ShareFolderWrapper
        Dim sqlShare As NTFSManagerCommon.ShareFolderWrapper
        ' The arrays stay Nothing until a share is queued, which is why all later use of them sits
        ' behind the iShareCount > 0 check.
        arrShares = Nothing
        arrLongPath = Nothing
        arrPathType = Nothing
        arrDomains = Nothing
        'we need to clear the reports status tables. When the Users refreshes the data we have to 
        'clear the builtin reports stauts tables
        If ABForced = True Then
            ' The MDB back end deletes rows through DeleteTableRows on DbName("."). The SQL Server
            ' back end uses ZapSQLTable against a database named from the machine name instead.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then 'Access BackEnd
                If Not (IsNothing(AuditReportInfoSelection)) Then
                    If AuditReportInfoSelection.ShareWrapper.Count > 0 Then
                        ' Work is done only for shares with a nonblank name: each table listed in
                        ' Tables is emptied, along with this report's rows in tblStatus.
                        For Each accessShare In AuditReportInfoSelection.ShareWrapper
                            If Trim(accessShare.ShareName) <> "" Then
                                For iTable = 0 To UBound(Tables)
                                    Call DatabaseModule.DeleteTableRows(Tables(iTable), dataHandler.DbName("."), "")
                                    Call DatabaseModule.DeleteTableRows("tblStatus", dataHandler.DbName("."), "ReportName = " & DatabaseModule.Quotes(strReportID))
                                Next
                            End If
                        Next
                    End If
                End If
            Else 'SQL SERVER Database
                If Not (IsNothing(AuditReportInfoSelection)) Then
                    If AuditReportInfoSelection.ShareWrapper.Count > 0 Then
                        For Each sqlShare In AuditReportInfoSelection.ShareWrapper
                            If Trim(sqlShare.ShareName) <> "" Then
                                For iTable = 0 To UBound(Tables)
                                    ' The SQL database name is "NTFSSecurityManager-" plus the
                                    ' computer name, so machine SRV01 gives
                                    ' "NTFSSecurityManager-SRV01". On this back end the status
                                    ' rows live in [PowerSearchtblStatus] rather than tblStatus.
                                    Call DatabaseModule.ZapSQLTable(Tables(iTable), "NTFSSecurityManager" & "-" & My.Computer.Name, "")
                                    Call DatabaseModule.ZapSQLTable("[PowerSearchtblStatus]", "NTFSSecurityManager" & "-" & My.Computer.Name, "ReportName = " & DatabaseModule.Quotes(strReportID))
                                Next
                            End If
                        Next
                    End If
                End If
            End If
        End If

        ' iShareCount counts the queued shares, and it also serves as the next free index in the
        ' four parallel arrays.
        iShareCount = 0

        If (Not IsNothing(AuditReportInfoSelection)) Then
            If AuditReportInfoSelection.ShareWrapper.Count > 0 Then
                ' Set status tables.
                Call GetReportLevelOptionsForFolderPermissions(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, dataHandler.DbName("."), dataHandler.SingleSQLDbName(".")), strReportID,
                    bOwnerUsingLongName, bSetTablesFlag, False, False)

                For Each share In AuditReportInfoSelection.ShareWrapper
                    If Trim(share.ShareName) <> "" Then
                        ' The values of bOwnerUsingLongPath and iPathType after this call are what
                        ' get stored for this share and used to build its status key.
                        Call GetFolderOptionsForSharedFolder(share.ShareName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, dataHandler.DbName("."), dataHandler.SingleSQLDbName(".")), strReportID, bOwnerUsingLongPath, iPathType, share.DomainName)
                        ' Status key format is share|longpath|pathtype|longname. Share "Data" with
                        ' True, 2 and False gives "Data|True|2|False", because VB renders Booleans
                        ' as True or False when concatenated.
                        strParam = share.ShareName & "|" & bOwnerUsingLongPath & "|" & iPathType & "|" & bOwnerUsingLongName

                        ' strStatus is checked after this call. A stored status of "C" is the only
                        ' case that leads to the refresh prompt, and only in interactive runs.
                        DatabaseModule.GetBuiltinReportStatus(strParam, strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, dataHandler.DbName("."), dataHandler.SingleSQLDbName(".")), strStatus, dataHandler.GetTableResName("Power Search"))
                        If strStatus = "C" And WndHandle <> 0 Then
                            msgResult = MessageBox.Show("The previous data collection was canceled." & vbCrLf & _
                         "Do you want to refresh data ?", "NTFS Security Manager", MessageBoxButtons.YesNo,
                            MessageBoxIcon.Question)
                        End If
                        ' msgResult is assigned only when the stored status is "C" and a window
                        ' is given (WndHandle not 0), and it keeps its value across later shares.
                        ' While it is still None, the Else branch queues the share just as Yes
                        ' would. Answering No ends the whole method, so no share is searched or
                        ' given a status, including shares already queued.
                        If msgResult = DialogResult.Yes Then
                            iShareCount = iShareCount + 1
                            ' ReDim to iShareCount leaves one spare slot at the end of each array.
                            ' After two shares, arrShares has indexes 0 to 2 and index 2 stays
                            ' Nothing, which the status loop skips through its Trim check.
                            ReDim Preserve arrShares(iShareCount)
                            arrShares(iShareCount - 1) = share.ShareName
                            ReDim Preserve arrLongPath(iShareCount)
                            arrLongPath(iShareCount - 1) = bOwnerUsingLongPath
                            ReDim Preserve arrPathType(iShareCount)
                            arrPathType(iShareCount - 1) = iPathType
                            ReDim Preserve arrDomains(iShareCount)
                            arrDomains(iShareCount - 1) = share.DomainName
                        Else
                            If msgResult = DialogResult.No Then
                                Exit Sub
                            End If
                            ' Queues the share exactly as the Yes branch does.
                            iShareCount = iShareCount + 1
                            ReDim Preserve arrShares(iShareCount)
                            arrShares(iShareCount - 1) = share.ShareName
                            ReDim Preserve arrLongPath(iShareCount)
                            arrLongPath(iShareCount - 1) = bOwnerUsingLongPath
                            ReDim Preserve arrPathType(iShareCount)
                            arrPathType(iShareCount - 1) = iPathType
                            ReDim Preserve arrDomains(iShareCount)
                            arrDomains(iShareCount - 1) = share.DomainName
                        End If
                    End If
                Next
            End If
        End If
        ' Nothing below runs when no share was queued, so no data is cleared and no status rows
        ' are written.
        If iShareCount > 0 Then
            ' Only the first two entries of the copied Tables are passed to the search. With fewer
            ' than two entries, the indexing raises an error that ends up in ErrorHandler.
            arrTables = VB6.Support.CopyArray(Tables)
            ' Earlier report data for the queued shares is removed before the search, so results
            ' from a previous run are not mixed in.
            Call ClearReportData(strReportID, arrShares, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, dataHandler.DbName("."), dataHandler.SingleSQLDbName(".")))
            ' The search runs only when both flags are True. Otherwise the status loop below still
            ' marks every queued share "D" without searching it.
            If IsSearchReport = True And IsAuditReport = True Then
                ' Interactive runs pass the form's progress and cancel text boxes to the search,
                ' while non-interactive runs pass the PowerExport text boxes instead.
                If WndHandle <> 0 Then
                    builtinReport.IsInteractive = "Y"
                    builtinReport.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                    builtinReport.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                    builtinReport.PermissionReportCancel = PermissionReportCancel
                Else
                    builtinReport.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                    builtinReport.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                    builtinReport.IsInteractive = "N"
                End If
                builtinReport.AuditReportInfoSelection = AuditReportInfoSelection
                builtinReport.AdvancedPermissions = AuditReportInfoSelection.Permissions
                ' Also stored on this class, so other code in the class sees the permissions that
                ' this run used.
                AdvancedPermissions = AuditReportInfoSelection.Permissions

                builtinReport.AppPath = DatabaseModule.GStr_AppPath
                builtinReport.ReportId = strReportID
                builtinReport.ConnectionMGRObject = _connectionManager
                builtinReport.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"

                'Handle of the Form where the status panel displays
                builtinReport.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                builtinReport.ReportName = ReportName
                builtinReport.IsSearchReport = IsSearchReport
                builtinReport.TimeStampName = _dataHandler.Gstr_TableTimeStamp

                ' IncludeFiles chooses between the folder-level search and the search that also
                ' covers files. Both take the same argument list.
                If AuditReportInfoSelection.IncludeFiles = False Then
                    builtinReport.SearchSharedFolderAuditPermissions(arrShares, arrLongPath, arrPathType, arrTables(0), arrTables(1), bOwnerUsingLongName, arrDomains)
                Else
                    builtinReport.SearchShareFileAuditPermissions(arrShares, arrLongPath, arrPathType, arrTables(0), arrTables(1), bOwnerUsingLongName, arrDomains)
                End If
            End If
            ' UBound is iShareCount because of the spare slot, and the Trim check skips that
            ' trailing Nothing entry.
            For iIndex = 0 To UBound(arrShares)
                If Trim(arrShares(iIndex)) <> "" Then
                    strParam = arrShares(iIndex) & "|" & arrLongPath(iIndex) & "|" & arrPathType(iIndex) & "|" & bOwnerUsingLongName
                    ' Reread for each share, so the caller ends up with the cancel text as it was
                    ' at the last share processed.
                    If Not _cancelTextBox Is Nothing Then
                        strCancelStatus = _cancelTextBox.Text
                    End If
                    ' A nonempty cancel text is stored as this share's status and the loop stops,
                    ' so the shares after it get no status row. Without cancel text, each share is
                    ' marked "D".
                    If Not _cancelTextBox Is Nothing AndAlso _cancelTextBox.Text <> "" Then
                        ' Formats the time as a two-digit day, abbreviated month name, year and
                        ' 12-hour time with an AM/PM marker. Month names and the marker follow the
                        ' current culture.
                        Dim timeStamp As String = DateTime.Now.ToString("dd MMM, yyyy hh:mm:ss tt")
                        Call SetFolderPermissionReportStatus(strParam, strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, dataHandler.DbName("."), dataHandler.SingleSQLDbName(".")), _cancelTextBox.Text,
                           CurrentWindowHandle, timeStamp)
                        Exit For
                    Else
                        Dim timeStamp As String = DateTime.Now.ToString("dd MMM, yyyy hh:mm:ss tt")
                        Call SetFolderPermissionReportStatus(strParam, strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, dataHandler.DbName("."), dataHandler.SingleSQLDbName(".")), "D",
                            CurrentWindowHandle, timeStamp)
                    End If
                End If
            Next
        End If
        ' Only the local reference is released; the _dataHandler field keeps its object.
        dataHandler = Nothing
ExitRoutine:
        arrShares = Nothing
        arrPathType = Nothing
        arrLongPath = Nothing
        arrTables = Nothing
        Exit Sub
ErrorHandler:
        Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - Folder")
        Resume ExitRoutine
    End Sub
    ''' <summary>
    ''' varSharedFolders holds share names, and blank entries are skipped. ValidationStatus is set
    ''' only by the validation call; when no branch calls it, the value passed in is returned
    ''' unchanged.
    ''' </summary>
    Public Sub ValidateFolderPermissionsInputs(ByRef strReportID As String, ByRef WndHandle As Integer, ByRef ABForced As Boolean, ByRef ObjectType As ObjectTypeEnum,
                                               ByRef varSharedFolders As Object, ByRef ValidationStatus As Boolean)
        ' Errors are logged under a label that depends on ObjectType and strReportID, and then the
        ' method leaves without changing ValidationStatus.
        On Error GoTo Err_GetFolderPermissions
        Dim bCurFileOwnerUsingLongName As Boolean
        Dim bCurFileOwnerUsingLongPath As Boolean
        Dim lFileOrFiles As Short
        Dim iPathType As Short
        Dim arrfinalTest() As Object = Nothing
        Dim arrPerm() As Object = Nothing
        Dim arrFileLongPath() As Object = Nothing
        Dim lArrayElement As Short
        Dim arrParamArray As Object
        Dim strSQLDefaultCondition As String = String.Empty
        Dim strFinalTest As String = String.Empty
        Dim arrFileLongPathU() As Object = Nothing
        Dim DefaultSQLTables() As String
        Dim dataHandler As DataHandler = Me._dataHandler
        dataHandler.GGrid.ColumnCount = 0
        Dim db As String = dataHandler.DbName("Enumerator")

        If (Not IsNothing(varSharedFolders)) And IsArray(varSharedFolders) Then
            ' Unlike the search method, this passes IncludeMembership and IncludeSID to the
            ' report-level options instead of False.
            Call GetReportLevelOptionsForFolderPermissions(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, dataHandler.DbName("."), dataHandler.SingleSQLDbName(".")),
                strReportID, bCurFileOwnerUsingLongName, False, IncludeMembership, IncludeSID)
            'Build Params for each selected share from Reports Main Dialog
            For lArrayElement = 0 To UBound(varSharedFolders)
                If Trim(varSharedFolders(lArrayElement)) <> "" Then
                    ' The sixth argument here is strFinalTest, whose value after the call is saved
                    ' per share in arrFileLongPathU. The search method passes the share's domain
                    ' name in this position.
                    Call GetFolderOptionsForSharedFolder(varSharedFolders(lArrayElement), IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, dataHandler.DbName("."), dataHandler.SingleSQLDbName(".")),
                        strReportID, bCurFileOwnerUsingLongPath, iPathType, strFinalTest)

                    strSQLDefaultCondition = varSharedFolders(lArrayElement) & "|" & bCurFileOwnerUsingLongPath & "|" & iPathType & "|" & bCurFileOwnerUsingLongName
                    ' lFileOrFiles starts at the Short default of 0 and grows with the same
                    ' spare-slot pattern as the search method, so each array has one trailing
                    ' empty entry.
                    lFileOrFiles = lFileOrFiles + 1
                    ReDim Preserve arrfinalTest(lFileOrFiles)
                    arrfinalTest(lFileOrFiles - 1) = varSharedFolders(lArrayElement)
                    ReDim Preserve arrPerm(lFileOrFiles)
                    arrPerm(lFileOrFiles - 1) = bCurFileOwnerUsingLongPath
                    ReDim Preserve arrFileLongPath(lFileOrFiles)
                    arrFileLongPath(lFileOrFiles - 1) = iPathType
                    ReDim Preserve arrFileLongPathU(lFileOrFiles)
                    arrFileLongPathU(lFileOrFiles - 1) = strFinalTest
                End If
            Next
        End If
        If lFileOrFiles > 0 Then
            ' Created late-bound by ProgID, so a missing COM registration raises an error here
            ' that goes to the handler, and no validation runs.
            arrParamArray = CreateObject("NTFSSecurityManagerRPT.Resources")
            arrParamArray.WndHandle = WndHandle
            arrParamArray.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
            arrParamArray.DBFileName = dataHandler.DbName(".")
            arrParamArray.ReportID = strReportID
            arrParamArray.ReportStatusWndHandle = Me.PermissionsReportStatusWindowHandle
            arrParamArray.FolderNameWndHandle = Me.PermissionsReportFolderNameWindowHandle
            arrParamArray.ReportCancelStatus = Me.PermissionsReportCancelWindowHandle
            DefaultSQLTables = VB6.Support.CopyArray(Tables)
            ' For folders, only the four listed report IDs run validation. Any other ID leaves
            ' ValidationStatus as it was passed in.
            If ObjectType = ObjectTypeEnum.ObjectTypeFolders Then
                If strReportID = "Report214" Or strReportID = "Report224" Or strReportID = "Report211" _
                Or strReportID = "Report222" Then
                    Dim builtinReport As NTFSManagerDataCom.BuiltinReports = New NTFSManagerDataCom.BuiltinReports
                    builtinReport.AppPath = DatabaseModule.GStr_AppPath
                    builtinReport.ReportId = strReportID
                    builtinReport.ConnectionMGRObject = _connectionManager
                    builtinReport.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                    builtinReport.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                    builtinReport.TimeStampName = _dataHandler.Gstr_TableTimeStamp
                    builtinReport.IncludeMembership = IncludeMembership
                    builtinReport.IncludeSID = IncludeSID
                    builtinReport.ValidatorInfo = ValidatorInfo
                    ' Interactive runs get the form's text boxes and cancel control, and the rest
                    ' get the PowerExport text boxes, as in the search method.
                    If WndHandle <> 0 Then
                        builtinReport.IsInteractive = "Y"

                        builtinReport.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                        builtinReport.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                        builtinReport.PermissionReportCancel = PermissionReportCancel
                    Else
                        builtinReport.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                        builtinReport.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                        builtinReport.IsInteractive = "N"
                    End If


                    ' ValidationStatus is passed ByRef, and its value when this call returns is
                    ' what the caller receives.
                    builtinReport.ValidateShareFolderPermissions(arrfinalTest, arrPerm, arrFileLongPath, DefaultSQLTables(0), DefaultSQLTables _
                                                     (1), bCurFileOwnerUsingLongName, arrFileLongPathU, ValidationStatus)
                End If
            ElseIf ObjectType = ObjectTypeEnum.ObjectTypeFiles Then
                ' For files, validation runs for every report ID, unlike the folder branch.
                Dim builtinReport As NTFSManagerDataCom.BuiltinReports = New NTFSManagerDataCom.BuiltinReports
                builtinReport.AppPath = DatabaseModule.GStr_AppPath
                builtinReport.ReportId = strReportID
                builtinReport.ConnectionMGRObject = _connectionManager
                builtinReport.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                builtinReport.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                builtinReport.TimeStampName = _dataHandler.Gstr_TableTimeStamp
                builtinReport.IncludeMembership = IncludeMembership
                builtinReport.IncludeSID = IncludeSID
                builtinReport.ValidatorInfo = ValidatorInfo

                If WndHandle <> 0 Then
                    builtinReport.IsInteractive = "Y"
                    builtinReport.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                    builtinReport.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                    builtinReport.PermissionReportCancel = PermissionReportCancel
                Else
                    builtinReport.IsInteractive = "N"
                    builtinReport.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                    builtinReport.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                End If

                builtinReport.ValidateShareFilePermissions(arrfinalTest, arrPerm, arrFileLongPath, DefaultSQLTables(0), DefaultSQLTables(1), bCurFileOwnerUsingLongName,
                                                           arrFileLongPathU, ValidationStatus)
            End If
        End If
        dataHandler = Nothing
ExitRoutine:
        arrfinalTest = Nothing
        arrFileLongPath = Nothing
        arrPerm = Nothing
        DefaultSQLTables = Nothing
        Exit Sub
Err_GetFolderPermissions:
        ' ObjectTypeAll matches neither branch here, so an error during such a call is not logged.
        If ObjectType = ObjectTypeEnum.ObjectTypeFolders Then
            If strReportID = "Report213" Then
                Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - Folders-GetFolderPermissions(Builtin Report)")
            Else
                Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - Folder")
            End If
        ElseIf ObjectType = ObjectTypeEnum.ObjectTypeFiles Then
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - File")
        End If
        Resume ExitRoutine
    End Sub

    ''' <summary>
    ''' Builds a filter that excludes rows whose permissions column contains the text. For example,
    ''' "Write" becomes "([Permissions] Not like " plus the quoted "%Write%" and ")". When
    ''' IsSearchReport is True, strColumnName is ignored and [Permissions] is always used. An empty
    ''' permission or an error returns Nothing.
    ''' </summary>
    Private Function BuildPermissionsSqlCondition(ByVal strPermission As String, Optional ByVal strColumnName As String = "[Permissions]") As String
        On Error GoTo Err_GetUNCFolderPathNameSQLCondition
        Dim strCondition As String = Nothing
        If DatabaseModule.ISEmpty(strPermission) = False Then
            If IsSearchReport = False Then
                strCondition = "(" & strColumnName & " Not like " & DatabaseModule.Quotes("%" & strPermission & "%") & ")"
            Else
                strCondition = "([Permissions] Not like " & DatabaseModule.Quotes("%" & strPermission & "%") & ")"
            End If
        End If
Exitroutine:
        ' The result is assigned at the label, so the normal path and the error path both return
        ' through here, with Nothing after an error.
        BuildPermissionsSqlCondition = strCondition
        Exit Function
Err_GetUNCFolderPathNameSQLCondition:
        Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "GetUNCFolderPathNameSQLCondition")
        strCondition = Nothing
        Resume Exitroutine
    End Function
#End Region
End Class
